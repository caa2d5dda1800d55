' Stand-in for the Redemption library: a session over the mail client stand-in's mailbox (the
' folder in OUTLOOK_MAILBOX, see Microsoft.Office.Interop.Outlook.Mailbox). No Exchange server.
Imports Outlook = Microsoft.Office.Interop.Outlook

<System.Runtime.InteropServices.ProgId("SSOutlook.SSRDOSession")> Public Class RDOSession
    Private m_loggedOn As Boolean

    ''' <summary>Shares the mail client's session: its mailbox. Setting it logs on.</summary>
    Public Property MAPIOBJECT() As Object
        Get
            Return Outlook.Mailbox.Root
        End Get
        Set(ByVal value As Object)
            ' The value is ignored in this stub and no session is shared from it, and the getter
            ' returns the mailbox root; in Redemption, setting it makes the session use the given
            ' MAPI session, and getting it returns that MAPI session.
            m_loggedOn = True
        End Set
    End Property

    ''' <summary>No Exchange server here: the session stays logged off.</summary>
    Public Sub LogonExchangeMailbox(ByVal user As String, ByVal serverName As String)
        m_loggedOn = False
    End Sub

    Public ReadOnly Property ExchangeMailboxServerName() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>The owner of the default store.</summary>
    Public ReadOnly Property CurrentUser() As RDOAddressEntry
        Get
            Return New RDOAddressEntry(Outlook.Mailbox.StoreOwner(Outlook.Mailbox.DefaultStoreDir()))
        End Get
    End Property

    Public Function GetFolderFromPath(ByVal folderPath As String) As RDOFolder
        Dim dir As String = Outlook.Mailbox.DirOfFolderPath(folderPath)
        If dir = "" Then Throw New Runtime.InteropServices.COMException("The folder was not found: " & folderPath)
        Return New RDOFolder2(dir)
    End Function

    Public Function GetMessageFromID(ByVal entryId As String, Optional ByVal storeId As Object = Nothing, Optional ByVal flags As Object = Nothing) As RDOMail
        Dim file As String = Outlook.Mailbox.Find(entryId, storeId)
        If file = "" OrElse Not IO.File.Exists(file) Then Throw New Runtime.InteropServices.COMException("The message was not found.")
        Return New RDOMail(file)
    End Function

    ''' <summary>
    ''' The default folder of the store whose owner matches the name, the address or the address
    ''' entry given; Nothing when no store in the profile belongs to it.
    ''' </summary>
    Public Function GetSharedDefaultFolder(ByVal nameOrAddressOrObject As Object, ByVal folderType As rdoDefaultFolders) As RDOFolder
        Dim wanted As String() = If(TypeOf nameOrAddressOrObject Is AddressEntry,
            {CType(nameOrAddressOrObject, AddressEntry).Name, CType(nameOrAddressOrObject, AddressEntry).Address},
            {CStr(nameOrAddressOrObject)})
        For Each store As String In Outlook.Mailbox.StoreDirs()
            Dim owner As String = Outlook.Mailbox.StoreOwner(store)
            If owner = "" Then Continue For
            For Each w As String In wanted
                If w <> "" AndAlso (String.Equals(w, Outlook.Mailbox.NameOfEntry(owner), StringComparison.OrdinalIgnoreCase) OrElse
                                    String.Equals(w, Outlook.Mailbox.AddressOfEntry(owner), StringComparison.OrdinalIgnoreCase)) Then
                    Dim dir As String = Outlook.Mailbox.DefaultFolderDir(store, folderType)
                    If dir <> "" Then Return New RDOFolder2(dir)
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>Address entry ids are the entries' text in hexadecimal.</summary>
    Public Function GetAddressEntryFromID(ByVal id As String) As RDOAddressEntry
        Dim text As String = Outlook.Mailbox.PathOf(id)
        If text = "" Then Throw New Runtime.InteropServices.COMException("The address entry was not found.")
        Return New RDOAddressEntry(text.Substring(Outlook.Mailbox.Root.Length).Trim(IO.Path.DirectorySeparatorChar))
    End Function

    Public Function GetRDOObjectFromOutlookObject(ByVal outlookObject As Object) As Object
        If TypeOf outlookObject Is Outlook.MAPIFolder Then Return New RDOFolder2(CType(outlookObject, Outlook.MAPIFolder).Directory)
        ' Anything but a folder is cast to a mail item in this stub, so other Outlook objects fail
        ' the cast; Redemption also converts other objects, such as stores, address entries and
        ' other kinds of item.
        Return New RDOMail(CType(outlookObject, Outlook.MailItem).FilePath)
    End Function

    Public Sub Logon(Optional ByVal profileName As Object = Nothing, Optional ByVal password As Object = Nothing, Optional ByVal showDialog As Object = Nothing, Optional ByVal newSession As Object = Nothing, Optional ByVal parentWindowHandle As Object = Nothing, Optional ByVal noMail As Object = Nothing)
        ' Every argument is ignored in this stub: no profile is chosen and no logon dialog is
        ' shown; Redemption logs on to the profile named or asked for.
        If Not IO.Directory.Exists(Outlook.Mailbox.Root) Then Throw New IO.DirectoryNotFoundException("No mailbox at " & Outlook.Mailbox.Root)
        m_loggedOn = True
    End Sub

    Public Sub Logoff()
        m_loggedOn = False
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
        Dim dir As String = Outlook.Mailbox.Find(entryId, storeId)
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
End Class
