' Stand-in for the maker's shared library: ElnetoConstant, the module of shared constants. The
' options page imports it but names none of its constants, so it holds none.
Public Module ElnetoConstant
End Module
