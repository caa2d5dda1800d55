' Stand-in for Visual Basic's GetAllSettings. On Windows it returns a section's values in the
' order they were saved; Mono's registry keeps them in a hash table and returns them in hash
' order. The rule loaders of the options page and the add-in's filing passes need each rule's
' values one after another, so this returns the same two-column array with its rows ordered
' by name (ordinal), which keeps "<key>Keyword..." and "<key>Assoc..." values together.
' In the global namespace it wins over the imported Microsoft.VisualBasic in every project
' that references this assembly.
Namespace Global
    Public Module SettingsOrder
        Public Function GetAllSettings(ByVal appName As String, ByVal section As String) As Object
            Dim settings As Object = Microsoft.VisualBasic.Interaction.GetAllSettings(appName, section)
            If settings Is Nothing Then Return Nothing
            Dim names As String() = Enumerable.Range(0, UBound(settings) + 1).Select(Function(i) CStr(settings(i, 0))).ToArray()
            Dim order As Integer() = Enumerable.Range(0, names.Length).OrderBy(Function(i) names(i), StringComparer.Ordinal).ToArray()
            Dim sorted(names.Length - 1, 1) As String
            For row As Integer = 0 To order.Length - 1
                sorted(row, 0) = names(order(row))
                sorted(row, 1) = CStr(settings(order(row), 1))
            Next
            Return sorted
        End Function
    End Module
End Namespace
