' Stand-in for the Redemption library: MAPIUtils (ProgId SSOutlook.SSMAPIUtils). AddressBook is a
' small modal dialog listing the mailbox's address book (addressbook.txt) with check boxes; OK
' returns the checked entries as SafeRecipients, Cancel returns Nothing.
Imports Outlook = Microsoft.Office.Interop.Outlook

<System.Runtime.InteropServices.ProgId("SSOutlook.SSMAPIUtils")> Public Class MAPIUtils

    ''' <summary>
    ''' Shows the address book. Title is the dialog's caption and ToLabel the OK button's text; with
    ''' OneAddress only one entry can be checked. The chosen entries come back as To recipients.
    ''' </summary>
    Public Function AddressBook(Optional ByVal Recipients As Object = Nothing, Optional ByVal Title As Object = Nothing,
                                Optional ByVal OneAddress As Object = Nothing, Optional ByVal ForceResolution As Object = Nothing,
                                Optional ByVal RecipLists As Object = Nothing, Optional ByVal ToLabel As Object = Nothing,
                                Optional ByVal CcLabel As Object = Nothing, Optional ByVal BccLabel As Object = Nothing,
                                Optional ByVal ParentWindow As Object = Nothing) As SafeRecipients
        Using dialog As New AddressBookDialog(Outlook.Mailbox.AddressBook(), ArgText(Title, "Address Book"), ArgText(ToLabel, "OK"),
                                              OneAddress IsNot Nothing AndAlso Not TypeOf OneAddress Is Reflection.Missing AndAlso CBool(OneAddress))
            If dialog.ShowDialog() <> DialogResult.OK Then Return Nothing
            Dim chosen As New SafeRecipients
            For Each entry As Object In dialog.Entries.CheckedItems
                chosen.Add(New SafeRecipient(CStr(entry), Outlook.OlMailRecipientType.olTo))
            Next
            Return chosen
        End Using
    End Function

    ''' <summary>Nothing is held open here, so there is nothing to release.</summary>
    Public Sub Cleanup()
    End Sub

    Private Shared Function ArgText(ByVal value As Object, ByVal fallback As String) As String
        If value Is Nothing OrElse TypeOf value Is Reflection.Missing OrElse CStr(value) = "" Then Return fallback
        Return CStr(value)
    End Function
End Class

''' <summary>The address book dialog: one check box per "Name &lt;address&gt;" entry, OK and Cancel.</summary>
Public Class AddressBookDialog
    Inherits Form

    Public ReadOnly Entries As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
    Public ReadOnly OkButton As New Button With {.DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
    Public ReadOnly CancelButtonControl As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}
    Private ReadOnly m_oneAddress As Boolean

    Public Sub New(ByVal book As List(Of String), ByVal title As String, ByVal okText As String, ByVal oneAddress As Boolean)
        Text = title
        Size = New Size(360, 360)
        OkButton.Text = okText
        m_oneAddress = oneAddress
        Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        buttons.Controls.Add(OkButton)
        buttons.Controls.Add(CancelButtonControl)
        Controls.Add(Entries)
        Controls.Add(buttons)
        AcceptButton = OkButton
        CancelButton = CancelButtonControl
        Entries.Items.AddRange(book.Cast(Of Object)().ToArray())
        AddHandler Entries.ItemCheck, AddressOf EntryChecked
    End Sub

    ' With one address only, checking an entry unchecks the others.
    Private Sub EntryChecked(ByVal sender As Object, ByVal e As ItemCheckEventArgs)
        If Not m_oneAddress OrElse e.NewValue <> CheckState.Checked Then Return
        For Each i As Integer In Entries.CheckedIndices.Cast(Of Integer)().ToList()
            If i <> e.Index Then Entries.SetItemChecked(i, False)
        Next
    End Sub
End Class
