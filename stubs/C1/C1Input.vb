' Stand-in for the ComponentOne input controls: a C1Button is a WinForms Button, a C1TextBox a
' WinForms TextBox.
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

    Public Class C1TextBox
        Inherits System.Windows.Forms.TextBox
        Implements System.ComponentModel.ISupportInitialize

        Public Property VisualStyle As VisualStyle
        ' The real control keeps Text apart from a typed Value when this is True; the stand-in has
        ' no Value, so Text is always just the text.
        Public Property TextDetached As Boolean

        ' Nothing is deferred while the designer sets the properties.
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
