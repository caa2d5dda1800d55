' Stand-in for the ComponentOne super-tooltip controls: a C1SuperLabel is a WinForms Label
' (the designers give it plain text, no HTML).
Namespace C1.Win.C1SuperTooltip
    Public Class C1SuperLabel
        Inherits System.Windows.Forms.Label
    End Class
End Namespace
