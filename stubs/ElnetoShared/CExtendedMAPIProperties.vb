' Stand-in for the maker's shared library: CExtendedMAPIProperties.SafeCreateObject, which makes
' the safe (no security prompt) wrapper of a mail item: the safe mail item object, created with
' CreateObject by its ProgId, holding the item.
Public Class CExtendedMAPIProperties
    Public Function SafeCreateObject(ByVal item As Object) As Object
        Dim safeItem As Object = CreateObject("SSOutlook.SSSafeMailItem")
        safeItem.Item = item
        Return safeItem
    End Function
End Class
