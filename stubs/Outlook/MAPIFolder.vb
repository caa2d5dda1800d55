' Stand-in for the mail client's object model: folders (directories of the mailbox) and their
' item and subfolder collections.
Namespace Microsoft.Office.Interop.Outlook
    Public Class MAPIFolder
        Friend ReadOnly m_dir As String

        Public Sub New(ByVal dir As String)
            m_dir = dir
        End Sub

        Public ReadOnly Property Directory As String
            Get
                Return m_dir
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return IO.Path.GetFileName(m_dir)
            End Get
        End Property

        Public ReadOnly Property EntryID() As String
            Get
                Return Mailbox.IdOf(m_dir)
            End Get
        End Property

        Public ReadOnly Property StoreID() As String
            Get
                Return Mailbox.IdOf(Mailbox.StoreDirOf(m_dir))
            End Get
        End Property

        Public ReadOnly Property FolderPath() As String
            Get
                Return Mailbox.FolderPathOf(m_dir)
            End Get
        End Property

        Public ReadOnly Property [Class]() As OlObjectClass
            Get
                Return OlObjectClass.olFolder
            End Get
        End Property

        ''' <summary>The folder above, or the namespace above a store's top.</summary>
        Public ReadOnly Property Parent() As Object
            Get
                ' Above a store's top this builds a new namespace of a new application, not the
                ' session's namespace as in Outlook.
                If Mailbox.StoreDirOf(m_dir) = m_dir Then Return New [NameSpace](New Application())
                Return New MAPIFolder(IO.Path.GetDirectoryName(m_dir))
            End Get
        End Property

        Public ReadOnly Property Items() As Items
            Get
                Return New Items(m_dir)
            End Get
        End Property

        Public ReadOnly Property Folders() As Folders
            Get
                Return New Folders(m_dir)
            End Get
        End Property

        Public ReadOnly Property UnReadItemCount() As Integer
            Get
                ' Always 0 here; Outlook counts the folder's unread items.
                Return 0
            End Get
        End Property

        Public ReadOnly Property DefaultItemType() As OlItemType
            Get
                ' Always mail here; Outlook gives the folder's own item type.
                Return OlItemType.olMailItem
            End Get
        End Property
    End Class

    Public Class Folders
        Implements IEnumerable
        Private ReadOnly m_parent As String

        Friend Sub New(ByVal parentDir As String)
            m_parent = parentDir
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return Mailbox.SubDirs(m_parent).Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Object) As MAPIFolder
            Get
                If TypeOf index Is String Then
                    Dim dir As String = IO.Path.Combine(m_parent, CStr(index))
                    If Not IO.Directory.Exists(dir) Then Throw New Global.System.Runtime.InteropServices.COMException("The folder was not found.")
                    Return New MAPIFolder(dir)
                End If
                Return New MAPIFolder(Mailbox.SubDirs(m_parent)(CInt(index) - 1))
            End Get
        End Property

        Public Function Add(ByVal name As String, Optional ByVal type As Object = Nothing) As MAPIFolder
            Dim dir As String = IO.Path.Combine(m_parent, name)
            ' Returns an existing folder of that name and ignores the type; Outlook raises an
            ' error when the name is taken.
            IO.Directory.CreateDirectory(dir)
            Return New MAPIFolder(dir)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Mailbox.SubDirs(m_parent).Select(Function(d) New MAPIFolder(d)).GetEnumerator()
        End Function
    End Class

    Public Class Items
        Implements IEnumerable
        Private ReadOnly m_dir As String

        Friend Sub New(ByVal dir As String)
            m_dir = dir
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return Mailbox.ItemFiles(m_dir).Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Object) As Object
            Get
                Return MailItem.Load(Mailbox.ItemFiles(m_dir)(CInt(index) - 1))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Mailbox.ItemFiles(m_dir).Select(Function(f) MailItem.Load(f)).GetEnumerator()
        End Function

        ''' <summary>The first item whose header matches a "[Name] = 'value'" filter, or Nothing.</summary>
        Public Function Find(ByVal filter As String) As Object
            ' Only the form [Name] = 'value' is understood here; Outlook's Find takes full filter
            ' expressions.
            Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(filter, "^\s*\[(\w+)\]\s*=\s*'(.*)'\s*$")
            If Not m.Success Then Throw New ArgumentException("Unsupported filter: " & filter)
            For Each f As String In Mailbox.ItemFiles(m_dir)
                Dim value As String = Nothing
                If Mailbox.ReadHeaders(f).TryGetValue(m.Groups(1).Value, value) AndAlso value = m.Groups(2).Value Then Return MailItem.Load(f)
            Next
            Return Nothing
        End Function
    End Class
End Namespace
