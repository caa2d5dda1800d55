' Stand-in for the maker's shared library: CRegistry reads values from one open key of the real
' registry (Microsoft.Win32.Registry; Mono keeps it in files).
Imports Microsoft.Win32

Public Class CRegistry
    Private m_key As RegistryKey

    ''' <summary>Opens the key below the hive: 0 when it opened, 2 (not found) when it does not exist.</summary>
    Public Function OpenKey(ByVal keyPath As String, ByVal hive As RegistryHive, ByVal permission As RegistryKeyPermissionCheck) As Integer
        CloseKey()
        Dim baseKey As RegistryKey = RegistryKey.OpenBaseKey(hive, RegistryView.Default)
        m_key = baseKey.OpenSubKey(keyPath, permission)
        If m_key Is Nothing Then Return 2
        Return 0
    End Function

    ''' <summary>A number value of the open key, or defaultValue when the value (or the key) is missing.</summary>
    Public Function GetLong(ByVal valueName As String, ByVal defaultValue As Integer) As Integer
        If m_key Is Nothing Then Return defaultValue
        Dim value As Object = m_key.GetValue(valueName)
        If value Is Nothing Then Return defaultValue
        Return CInt(value)
    End Function

    Public Sub CloseKey()
        If m_key IsNot Nothing Then m_key.Close()
        m_key = Nothing
    End Sub
End Class
