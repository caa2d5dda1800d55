' Stand-in for the Redemption library: a session over the mail client stand-in's mailbox (the
' folder in OUTLOOK_MAILBOX, see Microsoft.Office.Interop.Outlook.Mailbox). No Exchange server.
Imports Outlook = Microsoft.Office.Interop.Outlook

<System.Runtime.InteropServices.ProgId("SSOutlook.SSRDOSession")> Public Class RDOSession
    Private m_loggedOn As Boolean

    Public Sub Logon(Optional ByVal profileName As Object = Nothing, Optional ByVal password As Object = Nothing, Optional ByVal showDialog As Object = Nothing, Optional ByVal newSession As Object = Nothing, Optional ByVal parentWindowHandle As Object = Nothing, Optional ByVal noMail As Object = Nothing)
        If Not IO.Directory.Exists(Outlook.Mailbox.Root) Then Throw New IO.DirectoryNotFoundException("No mailbox at " & Outlook.Mailbox.Root)
        m_loggedOn = True
    End Sub

    Public ReadOnly Property LoggedOn() As Boolean
        Get
            Return m_loggedOn
        End Get
    End Property

    Public ReadOnly Property ExchangeConnectionMode() As rdoExchangeConnectionMode
        Get
            Return rdoExchangeConnectionMode.olNoExchange
        End Get
    End Property

    Public ReadOnly Property Stores() As RDOStores
        Get
            Return New RDOStores()
        End Get
    End Property

    Public Function GetDefaultFolder(ByVal folderType As Integer) As RDOFolder
        Dim dir As String = Outlook.Mailbox.DefaultFolderDir(Outlook.Mailbox.DefaultStoreDir(), folderType)
        If dir = "" Then Throw New Runtime.InteropServices.COMException("The default folder does not exist.")
        Return New RDOFolder2(dir)
    End Function

    Public Function GetFolderFromID(ByVal entryId As String, Optional ByVal storeId As Object = Nothing, Optional ByVal flags As Object = Nothing) As RDOFolder
        Dim dir As String = Outlook.Mailbox.PathOf(entryId)
        If dir = "" OrElse Not IO.Directory.Exists(dir) Then Throw New Runtime.InteropServices.COMException("The folder was not found.")
        Return New RDOFolder2(dir)
    End Function
End Class

Public Class RDOStores
    Private ReadOnly m_dirs As List(Of String) = Outlook.Mailbox.StoreDirs()

    Public ReadOnly Property Count() As Integer
        Get
            Return m_dirs.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Object) As RDOStore
        Get
            Return New RDOStore(m_dirs(CInt(index) - 1))
        End Get
    End Property

    Public ReadOnly Property DefaultStore() As RDOStore
        Get
            Return New RDOStore(Outlook.Mailbox.DefaultStoreDir())
        End Get
    End Property
End Class

Public Class RDOStore
    Friend ReadOnly m_dir As String

    Friend Sub New(ByVal dir As String)
        m_dir = dir
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return IO.Path.GetFileName(m_dir)
        End Get
    End Property

    Public ReadOnly Property EntryID() As String
        Get
            Return Outlook.Mailbox.IdOf(m_dir)
        End Get
    End Property

    Public ReadOnly Property [Default]() As Boolean
        Get
            Return Outlook.Mailbox.IsDefaultStore(m_dir)
        End Get
    End Property

    Public ReadOnly Property IPMRootFolder() As RDOFolder
        Get
            Return New RDOFolder2(m_dir)
        End Get
    End Property

    Public Function GetDefaultFolder(ByVal folderType As Integer) As RDOFolder
        Dim dir As String = Outlook.Mailbox.DefaultFolderDir(m_dir, folderType)
        If dir = "" Then Throw New Runtime.InteropServices.COMException("The default folder does not exist.")
        Return New RDOFolder2(dir)
    End Function
End Class
