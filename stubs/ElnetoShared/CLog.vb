' Stand-in for the maker's shared library: CLog appends one line a message to <section>.log in
' the app data folder.
Public Class CLog
    Public Sub SaveMessage(ByVal section As String, ByVal functionName As String, ByVal msg As String, ByVal showIt As Boolean)
        Dim line As String = Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & functionName & vbTab & msg & Environment.NewLine
        IO.File.AppendAllText(CYSUtil.YSUtil_GetAppDataFolder() & section & ".log", line)
        If showIt Then MsgBox(msg, MsgBoxStyle.OkOnly, functionName)
    End Sub
End Class
