' Stand-in for the mail client's own folder dialog (NameSpace.PickFolder): a small modal tree of
' the mailbox's stores and folders with OK and Cancel.
Namespace Microsoft.Office.Interop.Outlook
    Public Class FolderPickerDialog
        Inherits Form

        Public ReadOnly Tree As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}
        Public ReadOnly OkButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
        Public ReadOnly CancelButtonControl As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}

        Public Sub New()
            Text = "Select Folder"
            Size = New Size(360, 420)
            Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
            buttons.Controls.Add(OkButton)
            buttons.Controls.Add(CancelButtonControl)
            Controls.Add(Tree)
            Controls.Add(buttons)
            AcceptButton = OkButton
            CancelButton = CancelButtonControl
            For Each store As String In Mailbox.StoreDirs()
                Tree.Nodes.Add(AddNode(store))
            Next
        End Sub

        Private Shared Function AddNode(ByVal dir As String) As TreeNode
            Dim node As New TreeNode(IO.Path.GetFileName(dir)) With {.Tag = dir}
            For Each child As String In Mailbox.SubDirs(dir)
                node.Nodes.Add(AddNode(child))
            Next
            Return node
        End Function

        ''' <summary>The chosen folder's directory, or "" on Cancel.</summary>
        Public Shared Function Pick() As String
            ' Unlike the mail client's PickFolder, which gives a Folder object or Nothing on
            ' Cancel, this stub gives the chosen folder's directory path, or "" on Cancel or when
            ' nothing is selected.
            Dim chosen As String = ""
            Using dialog As New FolderPickerDialog
                AddHandler dialog.FormClosing, Sub()
                                                   If dialog.DialogResult = DialogResult.OK AndAlso dialog.Tree.SelectedNode IsNot Nothing Then chosen = CStr(dialog.Tree.SelectedNode.Tag)
                                               End Sub
                dialog.ShowDialog()
            End Using
            Return chosen
        End Function
    End Class
End Namespace
