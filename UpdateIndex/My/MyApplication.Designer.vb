Option Strict On
Option Explicit On


Namespace My
    
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.UpdateIndex.frmMain
            ' Mono's message loop misses the main form closing inside DoEvents (Cancel during a
            ' rebuild) and would keep the process alive, so it ends once no window is left.
            AddHandler Me.MainForm.FormClosed, Sub() AddHandler (New System.Windows.Forms.Timer With {.Interval = 200, .Enabled = True}).Tick, Sub() If System.Windows.Forms.Application.OpenForms.Count = 0 Then End
        End Sub
    End Class
End Namespace
