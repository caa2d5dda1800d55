' Stand-in for the maker's shared library: CFolder, one chosen mail folder as the pickers and the
' options forms pass it around (its name or path, and the two ids that open it again).
Public Class CFolder
    Public Property Name As String = ""
    Public Property EntryId As String = ""
    Public Property StoreId As String = ""
End Class
