' Stand-in for the Redemption library: a folder of the mailbox (a directory below a store).
Imports Outlook = Microsoft.Office.Interop.Outlook

Public Class RDOFolder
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

    Public ReadOnly Property StoreID() As String
        Get
            Return Outlook.Mailbox.IdOf(Outlook.Mailbox.StoreDirOf(m_dir))
        End Get
    End Property

    Public ReadOnly Property FolderPath() As String
        Get
            Return Outlook.Mailbox.FolderPathOf(m_dir)
        End Get
    End Property

    ''' <summary>A store's top folder is its root; every folder below it is generic.</summary>
    Public ReadOnly Property FolderKind() As rdoFolderKind
        Get
            Return If(Outlook.Mailbox.StoreDirOf(m_dir) = m_dir, rdoFolderKind.fkRoot, rdoFolderKind.fkGeneric)
        End Get
    End Property

    Public ReadOnly Property Folders() As RDOFolders
        Get
            Return New RDOFolders(m_dir)
        End Get
    End Property

    Public ReadOnly Property Store() As RDOStore
        Get
            Return New RDOStore(Outlook.Mailbox.StoreDirOf(m_dir))
        End Get
    End Property
End Class

Public Class RDOFolder2
    Inherits RDOFolder

    Friend Sub New(ByVal dir As String)
        MyBase.New(dir)
    End Sub

    ''' <summary>The folders directly below this one; callers walk further down themselves.</summary>
    Public Function GetAllChildFolders() As RDOFolders
        Return New RDOFolders(m_dir)
    End Function
End Class

Public Class RDOFolders
    Private ReadOnly m_parent As String

    Friend Sub New(ByVal parentDir As String)
        m_parent = parentDir
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return Outlook.Mailbox.SubDirs(m_parent).Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Object) As RDOFolder
        Get
            If TypeOf index Is String Then Return New RDOFolder2(IO.Path.Combine(m_parent, CStr(index)))
            Return New RDOFolder2(Outlook.Mailbox.SubDirs(m_parent)(CInt(index) - 1))
        End Get
    End Property

    Public Function Add(ByVal name As String, Optional ByVal folderType As Object = Nothing) As RDOFolder
        Dim dir As String = IO.Path.Combine(m_parent, name)
        IO.Directory.CreateDirectory(dir)
        Return New RDOFolder2(dir)
    End Function
End Class
