' Stand-in for the maker's shared library ElnetoShared: the utility calls the add-in and its
' programs make. Settings go through GetSetting/SaveSetting under the current profile.
Public Class CYSUtil
    Private Shared m_appTitle As String = ""

    ''' <summary>The settings title: the profile that the engine wrote, or the one Reinitialize set.</summary>
    Public Shared Function YSUtil_GetAppTitle() As String
        If m_appTitle <> "" Then Return m_appTitle
        Dim profile As String = GetSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", "")
        If profile = "" Then Return "ElnetoSoftware"
        Return profile
    End Function

    Public Shared Sub YSUtil_Reinitialize(ByVal profileName As String, ByVal section As String)
        m_appTitle = profileName
    End Sub

    ''' <summary>The per-user data folder of the maker's programs, ending in a separator.</summary>
    Public Shared Function YSUtil_GetAppDataFolder(Optional ByVal createIt As Boolean = True) As String
        Dim folder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ElnetoSoftware")
        IO.Directory.CreateDirectory(folder)
        Return folder & IO.Path.DirectorySeparatorChar
    End Function

    ''' <summary>Shows the message as MsgBox does, and logs it.</summary>
    Public Shared Function YSUtil_MsgBox(ByVal prompt As String, Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal title As String = "") As MsgBoxResult
        Dim log As New CLog
        log.SaveMessage("Messages", title, prompt, False)
        Return MsgBox(prompt, buttons, title)
    End Function

    ''' <summary>Replaces each character that a file path cannot hold.</summary>
    Public Shared Function YSUtil_NormalizePath(ByVal name As String, ByVal replacement As String) As String
        Dim result As String = name
        For Each c As Char In "\/:*?""<>|"
            result = result.Replace(c, replacement)
        Next
        Return result
    End Function
End Class
