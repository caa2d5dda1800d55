' Stand-in for the mail client's message stores: the mailbox is the folder named by the
' environment variable OUTLOOK_MAILBOX. Each folder directly inside it is a store, each folder
' below a store is a mail folder, and each file in a mail folder is an item. A store's file
' store.txt says whose mailbox it is ("Owner: Name <address>") and, with "Default: yes", that
' it is the default store. addressbook.txt at the top lists "Name <address>" lines.
Namespace Microsoft.Office.Interop.Outlook
    Public NotInheritable Class Mailbox
        Public Const StoreFile As String = "store.txt"
        Public Const AddressBookFile As String = "addressbook.txt"

        Public Shared ReadOnly Property Root() As String
            Get
                Return IO.Path.GetFullPath(Environment.GetEnvironmentVariable("OUTLOOK_MAILBOX"))
            End Get
        End Property

        ''' <summary>The store folders, the default store first, then by name.</summary>
        Public Shared Function StoreDirs() As List(Of String)
            Dim dirs As New List(Of String)(IO.Directory.GetDirectories(Root))
            dirs.Sort(StringComparer.OrdinalIgnoreCase)
            Dim defaults = dirs.Where(Function(d) IsDefaultStore(d)).ToList()
            Return defaults.Concat(dirs.Except(defaults)).ToList()
        End Function

        Public Shared Function DefaultStoreDir() As String
            Return StoreDirs()(0)
        End Function

        Public Shared Function ReadHeaders(ByVal file As String) As Dictionary(Of String, String)
            Dim headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            If Not IO.File.Exists(file) Then Return headers
            For Each line As String In IO.File.ReadAllLines(file)
                If line.Trim() = "" Then Exit For
                Dim colon As Integer = line.IndexOf(":"c)
                If colon > 0 Then headers(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
            Next
            Return headers
        End Function

        Public Shared Function IsDefaultStore(ByVal storeDir As String) As Boolean
            Dim value As String = Nothing
            Return ReadHeaders(IO.Path.Combine(storeDir, StoreFile)).TryGetValue("Default", value) AndAlso value.ToLower() = "yes"
        End Function

        ''' <summary>The store's owner as "Name &lt;address&gt;".</summary>
        Public Shared Function StoreOwner(ByVal storeDir As String) As String
            Dim value As String = ""
            ReadHeaders(IO.Path.Combine(storeDir, StoreFile)).TryGetValue("Owner", value)
            Return value
        End Function

        ''' <summary>An id for a path below the mailbox: its relative path in hexadecimal.</summary>
        Public Shared Function IdOf(ByVal fullPath As String) As String
            Dim relative As String = fullPath.Substring(Root.Length).Trim(IO.Path.DirectorySeparatorChar)
            Return BitConverter.ToString(Text.Encoding.UTF8.GetBytes(relative)).Replace("-", "")
        End Function

        ''' <summary>The full path an id stands for, or "" when the id is not one.</summary>
        Public Shared Function PathOf(ByVal id As String) As String
            If String.IsNullOrEmpty(id) OrElse id.Length Mod 2 <> 0 Then Return ""
            Dim bytes(id.Length \ 2 - 1) As Byte
            For i As Integer = 0 To bytes.Length - 1
                If Not Byte.TryParse(id.Substring(i * 2, 2), Globalization.NumberStyles.HexNumber, Nothing, bytes(i)) Then Return ""
            Next
            Return IO.Path.Combine(Root, Text.Encoding.UTF8.GetString(bytes))
        End Function

        ''' <summary>
        ''' The path an entry id stands for, if it exists: without a store id only in the default
        ''' store, with one only in that store. "" when not found.
        ''' </summary>
        Public Shared Function Find(ByVal entryId As String, ByVal storeId As Object) As String
            Dim path As String = PathOf(entryId)
            If path = "" OrElse Not (IO.Directory.Exists(path) OrElse IO.File.Exists(path)) Then Return ""
            Dim store As String = If(storeId Is Nothing OrElse TypeOf storeId Is Global.System.Reflection.Missing OrElse CStr(storeId) = "", DefaultStoreDir(), PathOf(CStr(storeId)))
            Return If(StoreDirOf(path) = store, path, "")
        End Function

        Public Shared Function StoreDirOf(ByVal fullPath As String) As String
            Dim relative As String = fullPath.Substring(Root.Length).Trim(IO.Path.DirectorySeparatorChar)
            Return IO.Path.Combine(Root, relative.Split(IO.Path.DirectorySeparatorChar)(0))
        End Function

        ''' <summary>The mail client's folder path: \\Store\Folder\Sub.</summary>
        Public Shared Function FolderPathOf(ByVal dir As String) As String
            Dim relative As String = dir.Substring(Root.Length).Trim(IO.Path.DirectorySeparatorChar)
            Return "\\" & relative.Replace(IO.Path.DirectorySeparatorChar, "\"c)
        End Function

        ''' <summary>The folder for a path \\Store\Folder\Sub, or "" when there is none.</summary>
        Public Shared Function DirOfFolderPath(ByVal folderPath As String) As String
            If folderPath.Trim("\"c) = "" Then Return ""
            Dim parts As String() = folderPath.TrimStart("\"c).Split("\"c)
            Dim dir As String = IO.Path.Combine(Root, IO.Path.Combine(parts))
            Return If(IO.Directory.Exists(dir), dir, "")
        End Function

        Public Shared Function SubDirs(ByVal dir As String) As List(Of String)
            Dim dirs As New List(Of String)(IO.Directory.GetDirectories(dir))
            dirs.Sort(StringComparer.OrdinalIgnoreCase)
            Return dirs
        End Function

        ''' <summary>The item files of a folder, oldest first.</summary>
        Public Shared Function ItemFiles(ByVal dir As String) As List(Of String)
            Return IO.Directory.GetFiles(dir).Where(Function(f) Not (IO.Path.GetFileName(f) = StoreFile AndAlso StoreDirOf(f) = dir)).OrderBy(Function(f) IO.Path.GetFileName(f), StringComparer.Ordinal).ToList()
        End Function

        ''' <summary>A new, unused item file name in a folder.</summary>
        Public Shared Function NewItemFile(ByVal dir As String) As String
            Return IO.Path.Combine(dir, Now.ToString("yyyyMMdd-HHmmss-fff-") & Guid.NewGuid().ToString("N").Substring(0, 8) & ".txt")
        End Function

        ''' <summary>The name part of "Name &lt;address&gt;" (the address when there is no name).</summary>
        Public Shared Function NameOfEntry(ByVal entry As String) As String
            Dim open As Integer = entry.IndexOf("<"c)
            Return If(open > 0, entry.Substring(0, open).Trim().Trim(""""c), If(open = 0, AddressOfEntry(entry), entry.Trim()))
        End Function

        ''' <summary>The address part of "Name &lt;address&gt;" (the whole entry when it has no brackets).</summary>
        Public Shared Function AddressOfEntry(ByVal entry As String) As String
            Dim open As Integer = entry.IndexOf("<"c)
            Dim close As Integer = entry.IndexOf(">"c, Math.Max(open, 0))
            Return If(open >= 0 AndAlso close > open, entry.Substring(open + 1, close - open - 1).Trim(), entry.Trim())
        End Function

        ''' <summary>The entries of a recipient list joined with ";".</summary>
        Public Shared Function SplitRecipients(ByVal list As String) As List(Of String)
            Return If(list, "").Split(";"c).Select(Function(r) r.Trim()).Where(Function(r) r <> "").ToList()
        End Function

        ''' <summary>The address book: "Name &lt;address&gt;" lines of addressbook.txt.</summary>
        Public Shared Function AddressBook() As List(Of String)
            Dim file As String = IO.Path.Combine(Root, AddressBookFile)
            If Not IO.File.Exists(file) Then Return New List(Of String)
            Return IO.File.ReadAllLines(file).Select(Function(l) l.Trim()).Where(Function(l) l <> "").ToList()
        End Function

        ''' <summary>The folder of a store's default folder kind, or "" when the store has none.</summary>
        Public Shared Function DefaultFolderDir(ByVal storeDir As String, ByVal folderType As Integer) As String
            Dim name As String
            Select Case folderType
                Case 3 : name = "Deleted Items"
                Case 4 : name = "Outbox"
                Case 5 : name = "Sent Items"
                Case 6 : name = "Inbox"
                Case 9 : name = "Calendar"
                Case 10 : name = "Contacts"
                Case 16 : name = "Drafts"
                Case 18
                    For Each store As String In StoreDirs()
                        If IO.Directory.Exists(IO.Path.Combine(store, "All Public Folders")) Then Return IO.Path.Combine(store, "All Public Folders")
                    Next
                    Return ""
                Case Else : name = ""
            End Select
            Dim dir As String = IO.Path.Combine(storeDir, name)
            Return If(name <> "" AndAlso IO.Directory.Exists(dir), dir, "")
        End Function
    End Class
End Namespace
