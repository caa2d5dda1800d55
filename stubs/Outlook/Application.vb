' Stand-in for the mail client's object model: the application, its MAPI namespace, and the
' windows the engine's stand-in host opens (explorer and compose inspectors).
Namespace Microsoft.Office.Interop.Outlook
    Public Class Application
        Private ReadOnly m_session As New [NameSpace](Me)
        Public Property ActiveInspectorWindow As Inspector
        Private ReadOnly m_explorer As New Explorer

        Public ReadOnly Property Version() As String
            Get
                ' Fixed here; Outlook reports the version actually installed.
                Return "16.0.0.0"
            End Get
        End Property

        ''' <summary>
        ''' The type argument is ignored here, while Outlook supports only "MAPI".
        ''' </summary>
        Public Function GetNamespace(ByVal type As String) As [NameSpace]
            Return m_session
        End Function

        Public ReadOnly Property Session() As [NameSpace]
            Get
                Return m_session
            End Get
        End Property

        Public Function ActiveInspector() As Inspector
            Return ActiveInspectorWindow
        End Function

        Public Function ActiveExplorer() As Explorer
            Return m_explorer
        End Function

        ''' <summary>A new unsent item (mail only).</summary>
        Public Function CreateItem(ByVal itemType As OlItemType) As Object
            ' Any item type gives a mail item in this stub; Outlook creates an item of the
            ' requested type.
            Return New MailItem()
        End Function
    End Class

    Public Class Explorer
    End Class

    Public Class Inspector
        Public Sub New(ByVal item As Object)
            CurrentItem = item
        End Sub

        Public ReadOnly Property CurrentItem As Object
    End Class

    Public Class [NameSpace]
        Private ReadOnly m_app As Application

        Friend Sub New(ByVal app As Application)
            m_app = app
        End Sub

        Public ReadOnly Property Application() As Application
            Get
                Return m_app
            End Get
        End Property

        ''' <summary>The session handle other libraries share: the mailbox itself.</summary>
        Public Property MAPIOBJECT() As Object
            Get
                ' Gives the mailbox folder's path string here, where Outlook hands out its MAPI
                ' session object.
                Return Mailbox.Root
            End Get
            Set(ByVal value As Object)
            End Set
        End Property

        Public Function GetDefaultFolder(ByVal folderType As OlDefaultFolders) As MAPIFolder
            Dim dir As String = Mailbox.DefaultFolderDir(Mailbox.DefaultStoreDir(), folderType)
            If dir = "" Then Throw New Global.System.Runtime.InteropServices.COMException("The default folder does not exist.")
            Return New MAPIFolder(dir)
        End Function

        Public Function GetFolderFromID(ByVal entryIDFolder As String, Optional ByVal entryIDStore As Object = Nothing) As MAPIFolder
            Dim dir As String = Mailbox.Find(entryIDFolder, entryIDStore)
            If dir = "" OrElse Not IO.Directory.Exists(dir) Then Throw New Global.System.Runtime.InteropServices.COMException("The folder was not found.")
            Return New MAPIFolder(dir)
        End Function

        Public Function GetItemFromID(ByVal entryIDItem As String, Optional ByVal entryIDStore As Object = Nothing) As Object
            Dim file As String = Mailbox.Find(entryIDItem, entryIDStore)
            If file = "" OrElse Not IO.File.Exists(file) Then Throw New Global.System.Runtime.InteropServices.COMException("The item was not found.")
            Return MailItem.Load(file)
        End Function

        ''' <summary>The stores, as folders.</summary>
        Public ReadOnly Property Folders() As Folders
            Get
                Return New Folders(Mailbox.Root)
            End Get
        End Property

        ''' <summary>Asks for a folder in a small tree dialog; Nothing on Cancel.</summary>
        Public Function PickFolder() As MAPIFolder
            Dim dir As String = FolderPickerDialog.Pick()
            Return If(dir = "", Nothing, New MAPIFolder(dir))
        End Function
    End Class
End Namespace
