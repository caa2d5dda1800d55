''' <summary>
''' Declares a class, visible only inside its assembly, with no members.
''' </summary>
Friend Class frmNewOutlookFolder
End Class
