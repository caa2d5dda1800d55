' Stand-in for the ComponentOne input controls: a C1Button is a WinForms Button.
Namespace C1.Win.C1Input
    Public Enum VisualStyle
        Custom = 0
        System = 1
        Office2007Blue = 2
        Office2007Silver = 3
        Office2007Black = 4
        Office2010Blue = 5
        Office2010Silver = 6
        Office2010Black = 7
    End Enum

    Public Class C1Button
        Inherits System.Windows.Forms.Button

        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBaseStyle As VisualStyle
    End Class
End Namespace
