' Stand-in for the maker's shared library ElnetoShared: the utility calls the add-in and its
' programs make. Settings go through GetSetting/SaveSetting under the current profile.
' A module, as its callers need: frmOverrides names YSUtil_GetAppTitle with only Imports ElnetoShared.
Imports System.Text.RegularExpressions

Public Module CYSUtil
    Private m_appTitle As String = ""

    ''' <summary>The settings title: the profile that the engine wrote, or the one Reinitialize set.</summary>
    Public Function YSUtil_GetAppTitle() As String
        If m_appTitle <> "" Then Return m_appTitle
        Dim profile As String = GetSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", "")
        If profile = "" Then Return "ElnetoSoftware"
        Return profile
    End Function

    Public Sub YSUtil_Reinitialize(ByVal profileName As String, ByVal section As String)
        m_appTitle = profileName
    End Sub

    ''' <summary>The per-user data folder of the maker's programs, ending in a separator.</summary>
    Public Function YSUtil_GetAppDataFolder(Optional ByVal createIt As Boolean = True) As String
        Dim folder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ElnetoSoftware")
        IO.Directory.CreateDirectory(folder)
        Return folder & IO.Path.DirectorySeparatorChar
    End Function

    ''' <summary>Shows the message as MsgBox does, and logs it.</summary>
    Public Function YSUtil_MsgBox(ByVal prompt As String, Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal title As String = "") As MsgBoxResult
        Dim log As New CLog
        log.SaveMessage("Messages", title, prompt, False)
        Return MsgBox(prompt, buttons, title)
    End Function

    ''' <summary>Replaces each character that a file path cannot hold.</summary>
    Public Function YSUtil_NormalizePath(ByVal name As String, ByVal replacement As String) As String
        Dim result As String = name
        For Each c As Char In "\/:*?""<>|"
            result = result.Replace(c, replacement)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Wildcard match of the whole value against the pattern, ignoring case: "*" stands for any run
    ''' of characters, "?" for one character, everything else for itself. 1 on a match, else 0.
    ''' </summary>
    Public Function YSUtil_Compare(ByVal value As String, ByVal pattern As String) As Integer
        Dim expression As String = "^" & Regex.Escape(If(pattern, "")).Replace("\*", ".*").Replace("\?", ".") & "$"
        If Regex.IsMatch(If(value, ""), expression, RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.CultureInvariant) Then Return 1
        Return 0
    End Function

    ''' <summary>The class name of a mail client object, e.g. "MailItem" or "MeetingItem".</summary>
    Public Function OutlookTypeName(ByVal item As Object) As String
        Return TypeName(item)
    End Function

    ''' <summary>
    ''' Reads the language strings of a module from &lt;module&gt;.lang in the program folder (the folder
    ''' of this library): UTF-8 lines "index&lt;TAB&gt;text"; blank lines and lines starting with "#" are
    ''' skipped, "\n" in a text stands for a line break. The strings go into a new collection, each
    ''' keyed by its index; a later line with the same index replaces the earlier one.
    ''' </summary>
    Public Sub YSUtil_LoadLanguageStrings(ByRef strings As Collection, ByVal moduleName As String)
        strings = New Collection
        Dim folder As String = IO.Path.GetDirectoryName(GetType(CYSUtil).Assembly.Location)
        Dim path As String = IO.Path.Combine(folder, moduleName & ".lang")
        For Each line As String In IO.File.ReadAllLines(path, System.Text.Encoding.UTF8)
            If line.Trim() = "" OrElse line.TrimStart().StartsWith("#") Then Continue For
            Dim tab As Integer = line.IndexOf(vbTab)
            If tab < 0 Then Throw New IO.InvalidDataException(path & ": no tab in the line """ & line & """")
            Dim index As Integer = CInt(line.Substring(0, tab).Trim())
            Dim key As String = CStr(index)
            If strings.Contains(key) Then strings.Remove(key)
            strings.Add(line.Substring(tab + 1).Replace("\n", vbCrLf), key)
        Next
    End Sub

    ''' <summary>The help text at an index of the language strings; "" when there is none.</summary>
    Public Function YSUtil_GetHelpForControl(ByVal strings As Collection, ByVal index As Integer) As String
        Return YSUtil_GetHelpForControl(strings, CStr(index))
    End Function

    ''' <summary>The help text kept under a key (a control name); "" when there is none.</summary>
    Public Function YSUtil_GetHelpForControl(ByVal strings As Collection, ByVal key As String) As String
        If strings Is Nothing OrElse key Is Nothing OrElse Not strings.Contains(key) Then Return ""
        Return CStr(strings(key))
    End Function
End Module
