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
            ' Never gives fkSearch in this stub, unlike Redemption, which reports search folders
            ' as fkSearch; every folder here is either a store's top directory or a plain
            ' subdirectory.
            Return If(Outlook.Mailbox.StoreDirOf(m_dir) = m_dir, rdoFolderKind.fkRoot, rdoFolderKind.fkGeneric)
        End Get
    End Property

    Public ReadOnly Property Folders() As RDOFolders
        Get
            Return New RDOFolders(m_dir)
        End Get
    End Property

    Public ReadOnly Property [Class]() As Outlook.OlObjectClass
        Get
            Return Outlook.OlObjectClass.olFolder
        End Get
    End Property

    Public ReadOnly Property DefaultItemType() As Integer
        Get
            ' Always mail items in this stub, whatever the folder holds; Redemption gives the
            ' folder's own default item type, for instance contact items for a contacts folder.
            Return Outlook.OlItemType.olMailItem
        End Get
    End Property

    Public ReadOnly Property Parent() As RDOFolder
        Get
            If Outlook.Mailbox.StoreDirOf(m_dir) = m_dir Then Return Nothing
            Return New RDOFolder2(IO.Path.GetDirectoryName(m_dir))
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

    Public ReadOnly Property MAPITable() As MAPITable
        Get
            Return New MAPITable(m_parent)
        End Get
    End Property

    Public Function Add(ByVal name As String, Optional ByVal folderType As Object = Nothing) As RDOFolder
        Dim dir As String = IO.Path.Combine(m_parent, name)
        ' The folderType argument is ignored in this stub, so every new folder is a plain
        ' directory; Redemption uses it to set the type of the folder it creates.
        IO.Directory.CreateDirectory(dir)
        Return New RDOFolder2(dir)
    End Function
End Class

''' <summary>The folders' table: runs a SELECT of named columns and property tags (with aliases)
''' FROM Folders, optionally ORDER BY one column, over the direct subfolders.</summary>
Public Class MAPITable
    Private ReadOnly m_parent As String

    Friend Sub New(ByVal parentDir As String)
        m_parent = parentDir
    End Sub

    Public Function ExecSQL(ByVal sql As String) As ADODB.Recordset
        Dim query As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(sql, "^\s*SELECT\s+(.+?)\s+FROM\s+Folders(?:\s+ORDER\s+BY\s+(\w+))?\s*$", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If Not query.Success Then Throw New Runtime.InteropServices.COMException("Unsupported query: " & sql)
        Dim names As New List(Of String), properties As New List(Of String)
        For Each column As String In query.Groups(1).Value.Split(","c)
            Dim parts As String() = Text.RegularExpressions.Regex.Split(column.Trim(), "\s+As\s+", Text.RegularExpressions.RegexOptions.IgnoreCase)
            properties.Add(parts(0).Trim(""""c))
            names.Add(parts(parts.Length - 1).Trim(""""c))
        Next
        Dim dirs As List(Of String) = Outlook.Mailbox.SubDirs(m_parent)
        Dim rows As New List(Of Object())
        For Each dir As String In dirs
            rows.Add(properties.Select(Function(p) ValueOf(dir, p)).ToArray())
        Next
        If query.Groups(2).Success Then
            Dim key As Integer = names.FindIndex(Function(n) n.Equals(query.Groups(2).Value, StringComparison.OrdinalIgnoreCase))
            rows = rows.OrderBy(Function(r) CStr(r(key)), StringComparer.OrdinalIgnoreCase).ToList()
        End If
        Return ADODB.Recordset.FromRows(names.ToArray(), rows)
    End Function

    Private Shared Function ValueOf(ByVal dir As String, ByVal [property] As String) As Object
        Select Case [property].ToLower().Replace("http://schemas.microsoft.com/mapi/proptag/", "")
            Case "fullname" : Return IO.Path.GetFileName(dir)
            Case "entryid" : Return Outlook.Mailbox.IdOf(dir)
            Case "0x0ffb0102" : Return Outlook.Mailbox.IdOf(Outlook.Mailbox.StoreDirOf(dir))
            Case "0x360a000b" : Return Outlook.Mailbox.SubDirs(dir).Count > 0
            Case "0x66380003" : Return Outlook.Mailbox.SubDirs(dir).Count
            Case "0x3613001e" : Return "IPF.Note"
            Case Else : Return Nothing
        End Select
    End Function
End Class
