Imports System.Reflection
Imports ElnetoInterfaceEngine
Imports SentOrganizerProp
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>The options page (UC1) in the host's options dialog, driven as a user drives it.</summary>
Public Class OptionsPageTests
    ''' <summary>
    ''' Folder paths here are a store's name, then folder names joined by backslashes; Pick walks
    ''' them one part at a time, and SaveRule takes the first part as the store.
    ''' </summary>
    Private Const Jane As String = "Mailbox - Jane Doe"
    Private Const Projects As String = Jane & "\Inbox\Projects"
    Private Const Customers As String = "Sales Archive\Customers"

    Private Shared Sub Run(ByVal body As Action(Of TestEnv, Host, DialogWatcher))
        RunInEnv(Sub(env, watcher)
            ' Two stores, each with an owner and folders: the first holds Projects, Archive and
            ' the sent and deleted folders, Sales Archive holds Customers, the other folder most
            ' rules file to.
            env.AddStore(Jane, "Jane Doe <jane@example.com>", True, "Inbox\Projects", "Archive", "Sent Items", "Deleted Items")
            env.AddStore("Sales Archive", "Sales Team <sales@example.com>", False, "Sent Items", "Customers")
            ' These are the entries the address book dialog lists. Carol King is not among them,
            ' so she can only be named by typing.
            IO.File.WriteAllLines(IO.Path.Combine(env.MailboxRoot, "addressbook.txt"), {"Bob Smith <bob@example.com>", "Sales Team <sales@example.com>"})
            Dim host As New Host
            host.StartAddIn()
            Try
                ' The Finally closes every open form, copied to a list first because closing one
                ' removes it from OpenForms, then quits the host, so a failed assertion leaves no
                ' dialog or running add-in behind.
                body(env, host, watcher)
            Finally
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    f.Close()
                Next
                host.Quit()
            End Try
        End Sub)
    End Sub

    ''' <summary>Opens the host's options dialog on a tab of the page.</summary>
    Private Shared Function Options(ByVal host As Host, Optional ByVal tab As Integer = 0) As OptionsDialog
        Dim dialog As OptionsDialog = host.OpenOptions()
        ' The tab decides which controls can be used: tab 0 holds Run Now, tab 1 the save folder
        ' controls, tab 2 the keyword grid, tab 3 the contact grid and the CC box, as the hot help
        ' map below lists them.
        Ctl(Of TabControl)(dialog, "vsFlexGridTab").SelectedIndex = tab
        Return dialog
    End Function

    Private Shared Function Ctl(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        ' Searches every descendant, so controls inside tab pages and panels are found; Single
        ' fails the test when a name is missing or used twice.
        Return DirectCast(parent.Controls.Find(name, True).Single(), T)
    End Function

    Private Shared Sub Click(ByVal parent As Control, ByVal name As String)
        ' PerformClick does nothing unless the button can be selected, that is, it and all its
        ' parents are visible and enabled, which is why callers first select the tab holding the
        ' button.
        Ctl(Of Button)(parent, name).PerformClick()
    End Sub

    Private Shared Function Grid(ByVal dialog As Form, ByVal name As String) As DataGridView
        Return Ctl(Of DataGridView)(dialog, name)
    End Function

    ''' <summary>The grid's cells as "key|text|folder" rows.</summary>
    Private Shared Function GridRows(ByVal g As DataGridView) As String()
        ' Convert.ToString turns an empty cell into an empty string. A keyword rule with key 11
        ' comes out as "11|invoice|Mailbox - Jane Doe\Inbox\Projects".
        Return g.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) Convert.ToString(c.Value)))).ToArray()
    End Function

    ''' <summary>Right-clicks the grid (on a data row when row > 0) and chooses a command of its context menu.</summary>
    Private Shared Sub Menu(ByVal g As DataGridView, ByVal command As String, Optional ByVal row As Integer = 0)
        ' Row is one-based and 0 means no particular row: the point then stays at (5, 5) near the
        ' grid's top-left corner; otherwise it lies two pixels inside that row's cell in column 1.
        Dim at As New Point(5, 5)
        If row > 0 Then
            Dim cell As Rectangle = g.GetCellDisplayRectangle(1, row - 1, False)
            at = New Point(cell.X + 2, cell.Y + 2)
        End If
        ' A right-button mouse down at that point goes through the grid's own OnMouseDown, so
        ' whatever the grid does on a right-click happens before the menu opens.
        Raise(g, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, at.X, at.Y, 0))
        Dim strip As ContextMenuStrip = g.ContextMenuStrip
        ' The strip carries a C1ContextMenu in its Tag and is shown through it, then closed before
        ' the item is clicked, so the command runs with no menu open.
        DirectCast(strip.Tag, C1.Win.C1Command.C1ContextMenu).ShowContextMenu(g, at)
        ' The text must match exactly and only once, mnemonic ampersand included, as in "&Delete".
        Dim item As ToolStripItem = strip.Items.Cast(Of ToolStripItem)().Single(Function(i) i.Text = command)
        strip.Close()
        item.PerformClick()
    End Sub

    ''' <summary>Raises a control's event through its On... method, as the window system does.</summary>
    Private Shared Sub Raise(ByVal c As Control, ByVal method As String, ByVal e As EventArgs)
        ' The On... methods are protected, hence the non-public lookup on Control; Invoke still
        ' dispatches to the control's override, so a DataGridView or TextBox runs its own handling
        ' and raises its event.
        GetType(Control).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {e})
    End Sub

    ''' <summary>Answers the folder picker with the folder at a path below the mailbox.</summary>
    Private Shared Sub Pick(ByVal f As Form, ByVal path As String)
        Dim picker As Outlook.FolderPickerDialog = DirectCast(f, Outlook.FolderPickerDialog)
        Dim nodes As TreeNodeCollection = picker.Tree.Nodes
        ' One tree level per path part: "Sales Archive\Customers" selects the top node Sales
        ' Archive, then its child Customers; Single fails if a level has no node with that text,
        ' or several. OK then returns the node selected last.
        For Each part As String In path.Split("\"c)
            picker.Tree.SelectedNode = nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = part)
            nodes = picker.Tree.SelectedNode.Nodes
        Next
        picker.OkButton.PerformClick()
    End Sub

    ''' <summary>Drives a modal dialog of the page once it is shown: the steps run after the dialog's own start.</summary>
    Private Shared Sub OnDialog(ByVal watcher As DialogWatcher, ByVal name As String, ByVal steps As Action(Of Form), Optional ByVal pickPath As String = "")
        ' Each call replaces the watcher's one handler, so a later OnDialog or OnForm assignment
        ' drops this one; it must be set before the command that opens the dialog, since that
        ' command blocks until the dialog closes.
        watcher.OnForm = Sub(f)
                             If f.Name = name Then
                                 f.BeginInvoke(New Action(Sub() steps(f)))
                             ElseIf TypeOf f Is Outlook.FolderPickerDialog Then
                                 ' Folder pickers opened by the steps are answered with pickPath;
                                 ' an address book is cancelled, which makes AddressBook return
                                 ' Nothing to the dialog that asked for it.
                                 Pick(f, pickPath)
                             ElseIf TypeOf f Is Redemption.AddressBookDialog Then
                                 DirectCast(f, Redemption.AddressBookDialog).CancelButtonControl.PerformClick()
                             End If
                         End Sub
    End Sub

    ''' <summary>Sends a mail from the host and lets the host poll Sent Items, so the add-in files it.</summary>
    Private Shared Sub Send(ByVal host As Host, ByVal subject As String, ByVal [to] As String)
        ' Held as Object, so the property sets and Send below are late-bound calls.
        Dim item As Object = host.App.CreateItem(Outlook.OlItemType.olMailItem)
        item.Subject = subject : item.Body = "" : item.To = [to]
        item.Send()
        host.Engine.Poll()
    End Sub

    ''' <summary>Saves a keyword rule or a contact rule as the page's dialogs save it.</summary>
    Private Shared Sub SaveRule(ByVal env As TestEnv, ByVal key As String, ByVal kind As String, ByVal text As String, ByVal folder As String)
        ' In the order the dialogs write them on OK: the folder, then the text.
        env.SetSetting(key & kind & "FolderCount", "1")
        ' Every key starts with the rule's key and kind: key 11 with kind Keyword writes
        ' 11KeywordFolderCount, 11KeywordFolderName1 and 11KeywordFolderEntryId1, and each rule
        ' gets exactly one folder.
        env.SetSetting(key & kind & "FolderName1", folder)
        env.SetSetting(key & kind & "FolderEntryId1", env.FolderId(folder))
        ' The store id is the id of the path's first part; for Customers, that is the Sales
        ' Archive store.
        env.SetSetting(key & kind & "FolderStoreId1", env.FolderId(folder.Split("\"c)(0)))
        If kind = "Keyword" Then
            env.SetSetting(key & "Keywords", text)
        Else
            ' Names are split on semicolons without trimming, and each is saved as both name and
            ' tag: "Carol King;Sales Team" writes a count of 2, Name1 and Tag1 "Carol King", then
            ' Name2 and Tag2 "Sales Team".
            Dim names As String() = text.Split(";"c)
            env.SetSetting(key & "AssocContactCount", CStr(names.Length))
            For i As Integer = 1 To names.Length
                env.SetSetting(key & "AssocContactName" & i, names(i - 1))
                env.SetSetting(key & "AssocContactTag" & i, names(i - 1))
            Next
        End If
    End Sub

    <Fact>
    Public Sub PageLoadsTheSavedValuesMarksChangesAndApplySavesThem()
        Run(Sub(env, host, watcher)
                ' Order1 to Order4 are the combo boxes' selected indexes; PromptOutlookFolder set
                ' to False is expected to select Always save.
                For Each pair In {"Order1=2", "Order2=3", "Order3=1", "Order4=0", "PromptOutlookFolder=False", "MoveToFolderName=" & Projects, "IgnoreCC=1", "SharedDefaults=0"}
                    env.SetSetting(pair.Split("="c)(0), pair.Split("="c)(1))
                Next
                SaveRule(env, "11", "Keyword", "invoice", Projects)
                SaveRule(env, "22", "Assoc", "Bob Smith", Customers)
                Dim dialog As OptionsDialog = host.OpenOptions()
                Assert.Equal(0, Ctl(Of TabControl)(dialog, "vsFlexGridTab").SelectedIndex)
                Assert.Equal({2, 3, 1, 0}, {1, 2, 3, 4}.Select(Function(i) Ctl(Of ComboBox)(dialog, "cboOrder" & i).SelectedIndex))
                Assert.True(Ctl(Of RadioButton)(dialog, "optAlwaysSave").Checked)
                Assert.Equal(Projects, Ctl(Of TextBox)(dialog, "txtSaveToFolder").Text)
                Assert.True(Ctl(Of CheckBox)(dialog, "chkIgnoreCC").Checked)
                Assert.False(Ctl(Of CheckBox)(dialog, "chkSharedDefaults").Checked)
                Assert.Equal({"11|invoice|" & Projects}, GridRows(Grid(dialog, "grdKeywords")))
                Assert.Equal({"22|Bob Smith|" & Customers}, GridRows(Grid(dialog, "grdContacts")))
                ' Loading the saved values must not count as a change: the page starts clean and
                ' Apply stays disabled.
                Assert.False(dialog.Page.Dirty)
                Assert.False(dialog.ApplyButton.Enabled)

                Ctl(Of ComboBox)(dialog, "cboOrder4").SelectedIndex = 3
                Ctl(Of RadioButton)(dialog, "optAlwaysPrompt").Checked = True
                Ctl(Of CheckBox)(dialog, "chkSharedDefaults").CheckState = CheckState.Checked
                Assert.True(dialog.Page.Dirty)
                Assert.True(dialog.ApplyButton.Enabled)
                ' Apply saves and clears the dirty mark. The expected values include FolderChoice,
                ' which was never set beforehand, so Apply writes it together with
                ' PromptOutlookFolder.
                dialog.ApplyButton.PerformClick()
                Assert.False(dialog.Page.Dirty)
                For Each pair In {"Order1=2", "Order2=3", "Order3=1", "Order4=3", "PromptOutlookFolder=True", "FolderChoice=False", "MoveToFolderName=" & Projects, "IgnoreCC=1", "SharedDefaults=1"}
                    ' Comparing "name=value" strings makes a failure show which setting differs.
                    Assert.Equal(pair, pair.Split("="c)(0) & "=" & env.Setting(pair.Split("="c)(0)))
                Next
                ' No message was recorded during loading, editing or applying.
                Assert.Empty(watcher.Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub ChooseOutlookFolderShowsThePathAndApplySavesItsIds()
        Run(Sub(env, host, watcher)
                Dim dialog As OptionsDialog = Options(host, 1)
                Dim box As TextBox = Ctl(Of TextBox)(dialog, "txtSaveToFolder")
                ' The picker answers with Customers, a folder of the second store, so the saved
                ' store id is that of Sales Archive and not of the store the page started with.
                watcher.OnForm = Sub(f) If TypeOf f Is Outlook.FolderPickerDialog Then Pick(f, Customers)
                Click(dialog, "cmdChooseFolder")
                Assert.Equal(Customers, box.Text)
                Assert.True(dialog.ApplyButton.Enabled)
                ' OK saves as Apply does: the path, the folder's entry id and the id of the store
                ' the path starts with.
                dialog.OkButton.PerformClick()
                Assert.Equal(Customers, env.Setting("MoveToFolderName"))
                Assert.Equal(env.FolderId(Customers), env.Setting("MoveToFolderEntryId"))
                Assert.Equal(env.FolderId("Sales Archive"), env.Setting("MoveToFolderStoreId"))

                ' The box takes only backspace.
                Dim typed As New KeyPressEventArgs("x"c), backspace As New KeyPressEventArgs(ChrW(8))
                ' Raise calls OnKeyPress directly, so the box's KeyPress handling sets Handled on
                ' these same argument objects, which are read back below.
                Raise(box, "OnKeyPress", typed)
                Raise(box, "OnKeyPress", backspace)
                Assert.True(typed.Handled)
                Assert.False(backspace.Handled)
            End Sub)
    End Sub

    <Fact>
    Public Sub KeywordRulesAreAddedEditedAndDeletedAndFileSentMail()
        Run(Sub(env, host, watcher)
                Dim dialog As OptionsDialog = Options(host, 2)
                Dim keywords As DataGridView = Grid(dialog, "grdKeywords")
                OnDialog(watcher, "frmKeyword", Sub(f)
                                                    ' The first OK comes with no keywords and the second
                                                    ' with no folder; each is refused with a message,
                                                    ' which is why two messages are counted once the
                                                    ' dialog has closed.
                                                    Click(f, "cmdOk")
                                                    Ctl(Of TextBox)(f, "KeywordNames").Text = "invoice, receipt"
                                                    Click(f, "cmdOk")
                                                    Click(f, "ChooseFolderButton")
                                                    Click(f, "cmdOk")
                                                End Sub, Projects)
                ' Menu returns only when the modal frmKeyword has closed, so the grid and the
                ' settings can be checked right after.
                Menu(keywords, "&Add")
                Assert.Equal(2, watcher.Messages.Count)
                ' The page makes up the rule's key, so it is read from the grid's first column.
                Dim key As String = keywords.Rows(0).Cells(0).Value.ToString()
                Assert.Equal({key & "|invoice, receipt|" & Projects}, GridRows(keywords))
                Assert.Equal("invoice, receipt", env.Setting(key & "Keywords"))
                Assert.Equal(env.FolderId(Projects), env.Setting(key & "KeywordFolderEntryId1"))

                ' Cancel after picking another folder keeps the rule's folder.
                OnDialog(watcher, "frmKeyword", Sub(f)
                                                    Click(f, "ChooseFolderButton")
                                                    Click(f, "cmdCancel")
                                                End Sub, Customers)
                Menu(keywords, "&Edit", 1)
                ' Installed only now: the Menu call above blocked until its dialog closed, and a
                ' handler set before it would have replaced the one that cancelled.
                OnDialog(watcher, "frmKeyword", Sub(f)
                                                    Ctl(Of TextBox)(f, "KeywordNames").Text = "invoice, budget"
                                                    Click(f, "cmdOk")
                                                End Sub)
                Menu(keywords, "&Edit", 1)
                ' The second edit changed only the text; the folder is still Projects, so the
                ' cancelled edit did not keep Customers.
                Assert.Equal({key & "|invoice, budget|" & Projects}, GridRows(keywords))

                ' The add-in files a sent mail by the rule made here.
                Ctl(Of ComboBox)(dialog, "cboOrder1").SelectedIndex = 2
                ' Index 2 in the first order slot goes with keyword rules, here and in the Run Now
                ' test, and index 3 with contact rules below; OK saves it together with the rule.
                dialog.OkButton.PerformClick()
                Send(host, "Budget for March", "Bob Smith <bob@example.com>")
                ' "Budget for March" is filed by the edited keyword "budget" although the case
                ' differs; it does not contain the other keyword, "invoice".
                Assert.Equal({"Budget for March"}, env.Subjects(Projects))

                dialog = Options(host, 2)
                ' A new dialog is opened after OK, and the rule is deleted through row 1's context
                ' menu.
                Menu(Grid(dialog, "grdKeywords"), "&Delete", 1)
                Assert.Empty(GridRows(Grid(dialog, "grdKeywords")))
                ' Deleting clears the rule's stored text and folder settings, which now read as
                ' empty.
                Assert.Equal({"", "", "", ""}, {"Keywords", "KeywordFolderCount", "KeywordFolderName1", "KeywordFolderEntryId1"}.Select(Function(s) env.Setting(key & s)))
                ' Still the two messages from the first add: deleting showed none.
                Assert.Equal(2, watcher.Messages.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub ContactRulesFromTypedNamesOrTheAddressBookFileSentMail()
        Run(Sub(env, host, watcher)
                Dim dialog As OptionsDialog = Options(host, 3)
                Dim contacts As DataGridView = Grid(dialog, "grdContacts")
                OnDialog(watcher, "frmAssociateContact", Sub(f)
                                                             ' As with keywords, OK is refused once with no
                                                             ' contact and once with no folder. In between,
                                                             ' ContactButton opens the address book and OnDialog
                                                             ' cancels it, so the typed names stay as they are.
                                                             Click(f, "cmdOk")
                                                             Ctl(Of TextBox)(f, "ContactName").Text = "Bob Smith; Carol King"
                                                             Click(f, "ContactButton")
                                                             Click(f, "cmdOk")
                                                             Click(f, "ChooseFolderButton")
                                                             Click(f, "cmdOk")
                                                         End Sub, Customers)
                Menu(contacts, "&Add")
                Assert.Equal(2, watcher.Messages.Count)
                Dim typedKey As String = contacts.Rows(0).Cells(0).Value.ToString()
                ' The typed text is kept as typed, with the space after the semicolon.
                Assert.Equal({typedKey & "|Bob Smith; Carol King|" & Customers}, GridRows(contacts))

                ' Counts the address book's showings, so the first pick is Sales Team and the
                ' second Bob Smith; after each OK, the checked entry is added to the dialog's
                ' contacts.
                Dim picks As Integer = 0
                watcher.OnForm = Sub(f)
                                     If f.Name = "frmAssociateContact" Then
                                         f.BeginInvoke(New Action(Sub()
                                                                      Click(f, "ContactButton")
                                                                      Click(f, "ContactButton")
                                                                      Click(f, "ChooseFolderButton")
                                                                      Click(f, "cmdOk")
                                                                  End Sub))
                                     ElseIf TypeOf f Is Redemption.AddressBookDialog Then
                                         Dim book As Redemption.AddressBookDialog = DirectCast(f, Redemption.AddressBookDialog)
                                         picks += 1
                                         book.Entries.SetItemChecked(book.Entries.Items.IndexOf(If(picks = 1, "Sales Team <sales@example.com>", "Bob Smith <bob@example.com>")), True)
                                         book.OkButton.PerformClick()
                                     ElseIf TypeOf f Is Outlook.FolderPickerDialog Then
                                         Pick(f, Projects)
                                     End If
                                 End Sub
                Menu(contacts, "&Add")
                Dim bookKey As String = contacts.Rows(1).Cells(0).Value.ToString()
                ' The grid keeps the order of picking, "Sales Team; Bob Smith", while the settings
                ' below list Bob Smith first; entries from the address book are saved with their
                ' address as the tag.
                Assert.Equal(bookKey & "|Sales Team; Bob Smith|" & Projects, GridRows(contacts)(1))
                Assert.Equal({"2", "Bob Smith", "bob@example.com", "Sales Team", "sales@example.com"},
                             {"AssocContactCount", "AssocContactName1", "AssocContactTag1", "AssocContactName2", "AssocContactTag2"}.Select(Function(s) env.Setting(bookKey & s)))
                OnDialog(watcher, "frmAssociateContact", Sub(f)
                                                             Click(f, "ChooseFolderButton")
                                                             Click(f, "cmdCancel")
                                                         End Sub, Customers)
                ' Cancelling after picking Customers keeps this rule's folder, Projects, as the
                ' sales team mail below shows.
                Menu(contacts, "&Edit", 2)

                ' The add-in files sent mail by both rules.
                Ctl(Of ComboBox)(dialog, "cboOrder1").SelectedIndex = 3
                dialog.OkButton.PerformClick()
                Send(host, "To Carol", "Carol King <carol@example.com>")
                Send(host, "To the sales team", "Team <sales@example.com>")
                Assert.Equal({"To Carol"}, env.Subjects(Customers))
                Assert.Equal({"To the sales team"}, env.Subjects(Projects))
                ' Only the two refused OKs of the first add produced messages.
                Assert.Equal(2, watcher.Messages.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub ManageOverridesSavesFivePairsAndAnEmptyAccountClearsItsSlot()
        Run(Sub(env, host, watcher)
                ' Slot 2 starts out filled with an account, a folder path and its entry id, so it
                ' can be seen that clearing the account clears all of the slot's settings.
                env.SetSetting("FromAccount2", "old@example.com")
                env.SetSetting("FromOutlookFolderName2", Projects)
                env.SetSetting("FromOutlookFolderEntryId2", env.FolderId(Projects))
                Dim dialog As OptionsDialog = Options(host, 1)
                Click(dialog, "cmdManageOverrides")
                ' Found in OpenForms after Click has returned, so the overrides form is open
                ' without blocking the caller.
                Dim overridesForm As Form = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Name = "frmOverrides")
                Assert.Equal("old@example.com", Ctl(Of Control)(overridesForm, "txtFromAccount2").Text)
                Assert.Equal(Projects, Ctl(Of Control)(overridesForm, "txtFromOutlookFolder2").Text)
                watcher.OnForm = Sub(f) If TypeOf f Is Outlook.FolderPickerDialog Then Pick(f, Customers)
                Ctl(Of Control)(overridesForm, "txtFromAccount1").Text = "*@partner.example.com"
                Click(overridesForm, "cmdFromChooseOutlook1")
                Assert.Equal(Customers, Ctl(Of Control)(overridesForm, "txtFromOutlookFolder1").Text)
                ' Only the account is emptied and the folder box still shows Projects, yet on OK
                ' the whole slot is cleared, folder settings included.
                Ctl(Of Control)(overridesForm, "txtFromAccount2").Text = ""
                Click(overridesForm, "cmdOk")
                ' Slot 1 keeps the picked folder, its entry id and the id of its store, Sales
                ' Archive.
                Assert.Equal({"*@partner.example.com", Customers, env.FolderId(Customers), env.FolderId("Sales Archive")},
                             {"FromAccount1", "FromOutlookFolderName1", "FromOutlookFolderEntryId1", "FromOutlookFolderStoreId1"}.Select(Function(s) env.Setting(s)))
                Assert.Equal({"", "", "", ""}, {"FromAccount2", "FromOutlookFolderName2", "FromOutlookFolderEntryId2", "FromOutlookFolderStoreId2"}.Select(Function(s) env.Setting(s)))

                ' The add-in files by the override saved here.
                Dim item As Object = host.App.CreateItem(Outlook.OlItemType.olMailItem)
                ' From holds a name and an address, and the address matches *@partner.example.com,
                ' so the mail is filed in Customers.
                item.Subject = "From a partner" : item.To = "Bob Smith <bob@example.com>" : item.From = "Rep <rep@partner.example.com>"
                item.Send()
                host.Engine.Poll()
                Assert.Equal({"From a partner"}, env.Subjects(Customers))
                Assert.Empty(watcher.Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub AdvancedSettingsLoadAndSave()
        Run(Sub(env, host, watcher)
                ' The check boxes load from 0 and 1; the priority and the delay load as the text
                ' of their controls.
                For Each pair In {"OverrideSendButton=0", "MoveWanted=1", "IndexPublicFoldersWanted=1", "ProcessPriority=High", "DelayLength=500"}
                    env.SetSetting(pair.Split("="c)(0), pair.Split("="c)(1))
                Next
                Dim dialog As OptionsDialog = Options(host)
                Click(dialog, "cmdAdvancedSettings")
                ' Like the overrides form, the advanced form is still open after Click returns.
                Dim advanced As Form = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Name = "frmAdvancedOptions")
                Assert.Equal({False, True, True}, {"chkOverrideSendButton", "chkMoveWanted", "chkIndexPublicFoldersWanted"}.Select(Function(n) Ctl(Of CheckBox)(advanced, n).Checked))
                Assert.Equal("High", Ctl(Of ComboBox)(advanced, "cboPriority").Text)
                Assert.Equal("500", Ctl(Of Control)(advanced, "txtDelayLength").Text)
                Ctl(Of CheckBox)(advanced, "chkOverrideSendButton").Checked = True
                Ctl(Of CheckBox)(advanced, "chkMoveWanted").Checked = False
                Ctl(Of ComboBox)(advanced, "cboPriority").Text = "Low"
                Ctl(Of Control)(advanced, "txtDelayLength").Text = "250"
                Click(advanced, "cmdOk")
                ' OK writes each value back in the same form: 1 or 0 for the boxes, and the text
                ' of the combo and of the delay. IndexPublicFoldersWanted was not touched and
                ' keeps 1.
                For Each pair In {"OverrideSendButton=1", "MoveWanted=0", "IndexPublicFoldersWanted=1", "ProcessPriority=Low", "DelayLength=250"}
                    Assert.Equal(pair, pair.Split("="c)(0) & "=" & env.Setting(pair.Split("="c)(0)))
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub RunNowRefusesWhileDirtyThenOrganizesAFolderAndCanBeCancelled()
        Run(Sub(env, host, watcher)
                env.SetSetting("Order1", "2")
                SaveRule(env, "31", "Keyword", "invoice", Projects)
                ' These are three items in the first store's Inbox; only the two with "invoice" in
                ' the subject match rule 31.
                For Each subject In {"invoice 1", "invoice 2", "lunch"}
                    env.AddItem(Jane & "\Inbox", "", "Subject: " & subject, "To: Bob Smith <bob@example.com>")
                Next
                Dim dialog As OptionsDialog = Options(host)
                Dim status As Label = Ctl(Of Label)(dialog, "lblSubject")
                Dim pickerShown As Integer = 0
                ' The picker chooses the folder to organize: it is cancelled the first time, then
                ' answered with Archive once that folder holds items, otherwise with Inbox.
                watcher.OnForm = Sub(f)
                                     If TypeOf f Is Outlook.FolderPickerDialog Then
                                         pickerShown += 1
                                         ' The first time, Esc: the form's CancelButton.
                                         If pickerShown = 1 Then DirectCast(f, Outlook.FolderPickerDialog).CancelButtonControl.PerformClick() : Return
                                         Pick(f, If(env.Subjects(Jane & "\Archive").Length > 0, Jane & "\Archive", Jane & "\Inbox"))
                                     End If
                                 End Sub
                ' The change is not yet applied, so the page is dirty; Run Now then refuses with a
                ' message and never opens the picker.
                Ctl(Of CheckBox)(dialog, "chkIgnoreCC").CheckState = CheckState.Checked
                Click(dialog, "cmdRunNow")
                Assert.Equal({"Sent Items Organizer"}, watcher.Messages)
                Assert.Equal(0, pickerShown)

                ' After Apply the page is clean. This run ends at the cancelled picker and leaves
                ' the button's text and the cursor as they were.
                dialog.ApplyButton.PerformClick()
                Click(dialog, "cmdRunNow")
                Assert.Equal("Run Now", Ctl(Of Button)(dialog, "cmdRunNow").Text)
                Assert.Same(Cursors.Default, Cursor.Current)
                ' The second showing picks Inbox, since Archive is empty; both invoices move to
                ' Projects, lunch stays, and the status reports the count.
                Click(dialog, "cmdRunNow")
                Assert.Equal(2, pickerShown)
                Assert.Equal("Done.  Moved 2 items.", status.Text)
                Assert.Equal({"invoice 1", "invoice 2"}, env.Subjects(Projects))
                Assert.Equal({"lunch"}, env.Subjects(Jane & "\Inbox"))
                Assert.Equal("Run Now", Ctl(Of Button)(dialog, "cmdRunNow").Text)

                ' Cancel: clicked while the first item is being organized.
                For Each subject In {"invoice 3", "invoice 4", "invoice 5"}
                    env.AddItem(Jane & "\Archive", "", "Subject: " & subject, "To: Bob Smith <bob@example.com>")
                Next
                Dim cancelled As Boolean = False
                ' While an item is organized, the status shows its subject. On the first text
                ' starting with "invoice", a click on Run Now, which cancels a run in progress, is
                ' queued once.
                AddHandler status.TextChanged, Sub()
                                                   If Not cancelled AndAlso status.Text.StartsWith("invoice") Then
                                                       cancelled = True
                                                       ' BeginInvoke leaves the click to the message loop;
                                                       ' it is handled during the run, so the run must
                                                       ' process messages between items, as the single
                                                       ' moved item shows.
                                                       status.BeginInvoke(New Action(Sub() Click(dialog, "cmdRunNow")))
                                                   End If
                                               End Sub
                Click(dialog, "cmdRunNow")
                ' The item in progress when Cancel came is still moved: one of the three leaves
                ' Archive, and Projects now holds three.
                Assert.Equal("Cancelled.  Moved 1 items.", status.Text)
                Assert.Equal(2, env.Subjects(Jane & "\Archive").Length)
                Assert.Equal(3, env.Subjects(Projects).Length)
                ' After a cancel, the RunNow setting reads Off.
                Assert.Equal("Off", env.Setting("RunNow"))
                ' This is still only the message from the refused run while the page was dirty.
                Assert.Single(watcher.Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub HotHelpIsSentOnceUntilResetAndEnabledSwitchesThePage()
        Run(Sub(env, host, watcher)
                Dim dialog As OptionsDialog = Options(host)
                ' The tab of each control is selected before the mouse moves over it. texts
                ' follows the order of tabs.Keys, which the indexes below take to be the order
                ' written: texts(10) is the keyword grid's help and texts(12) the CC box's.
                Dim tabs As New Dictionary(Of String, Integer) From {{"Label8", 0}, {"Label9", 0}, {"Label10", 0}, {"Label11", 0}, {"cmdRunNow", 0}, {"OrganizeProgressBar", 0},
                    {"optAlwaysPrompt", 1}, {"optAlwaysSave", 1}, {"txtSaveToFolder", 1}, {"cmdChooseFolder", 1}, {"grdKeywords", 2}, {"grdContacts", 3}, {"chkIgnoreCC", 3}}
                Dim move As Action(Of String) = Sub(name)
                                                    Ctl(Of TabControl)(dialog, "vsFlexGridTab").SelectedIndex = tabs(name)
                                                    ' A mouse move at (2, 2) inside the control is what
                                                    ' sets the hot help text.
                                                    Raise(Ctl(Of Control)(dialog, name), "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 2, 2, 0))
                                                End Sub
                Dim texts As New List(Of String)
                For Each name In tabs.Keys
                    move(name)
                    texts.Add(dialog.HotHelp.Text)
                Next
                ' Thirteen controls give thirteen different non-empty texts, so each has its own
                ' help.
                Assert.Equal(13, texts.Where(Function(t) t <> "").Distinct().Count())
                Assert.Contains("keyword rules", texts(10))

                dialog.HotHelp.Text = ""
                ' The CC box's help was the last one sent, so moving over it again sends nothing
                ' and the cleared box stays empty until ResetHotHelp.
                move("chkIgnoreCC")
                Assert.Equal("", dialog.HotHelp.Text)
                dialog.Page.ResetHotHelp()
                move("chkIgnoreCC")
                Assert.Equal(texts(12), dialog.HotHelp.Text)
                dialog.HotHelp.Text = ""
                ' The property message ResetHelpText does the same reset and answers "ok".
                Assert.Equal("ok", dialog.Page.SendPropMessage("ResetHelpText", ""))
                move("chkIgnoreCC")
                Assert.Equal(texts(12), dialog.HotHelp.Text)

                ' Disabling the page disables its tab control, and enabling the page enables the
                ' tab control again.
                dialog.Page.Enabled = False
                Assert.False(Ctl(Of TabControl)(dialog, "vsFlexGridTab").Enabled)
                dialog.Page.Enabled = True
                Assert.True(Ctl(Of TabControl)(dialog, "vsFlexGridTab").Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub RowCollectionsLoadOneRowPerRuleFromSettings()
        Run(Sub(env, host, watcher)
                Dim archive As String = Jane & "\Archive", deleted As String = Jane & "\Deleted Items"
                Dim rules As String() = {"101|Keyword|invoice, receipt|" & Projects, "202|Keyword|budget|" & Customers, "303|Keyword|travel|" & archive,
                                         "404|Assoc|Bob Smith|" & Customers, "505|Assoc|Carol King;Sales Team|" & deleted, "606|Assoc|Dan Lee|" & Projects}
                For Each rule In rules
                    Dim part As String() = rule.Split("|"c)
                    SaveRule(env, part(0), part(1), part(2), part(3))
                Next
                Dim keywords As New CKeywordRowCollection
                Dim contacts As New CAssocRowCollection
                For pass As Integer = 1 To 2
                    ' Initialize again rebuilds the rows: one per key.
                    keywords.Initialize()
                    contacts.Initialize()
                    ' This runs twice: the second Initialize again gives three rows each, not six.
                    Assert.Equal({3, 3}, {keywords.count, contacts.count})
                    ' Find takes the numeric key and FolderNames is one-based; ContactNames joined
                    ' with ";" gives back "Carol King;Sales Team".
                    Assert.Equal(rules.Take(3), {101, 202, 303}.Select(Function(k) k & "|Keyword|" & keywords.Find(k).Keywords & "|" & CStr(keywords.Find(k).FolderNames(1))))
                    Assert.Equal(rules.Skip(3), {404, 505, 606}.Select(Function(k) k & "|Assoc|" & String.Join(";", contacts.Find(k).ContactNames.Cast(Of String)()) & "|" & CStr(contacts.Find(k).FolderNames(1))))
                Next
                ' ContactCount is the number of names saved for the rule; rule 505 has two.
                Assert.Equal({1, 2, 1}, {404, 505, 606}.Select(Function(k) contacts.Find(k).ContactCount))
                ' Before the first run has written any setting, the section is missing: no rows.
                DeleteSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "SentOrganizer")
                ' DeleteSetting removed the whole SentOrganizer section, not only these rules.
                keywords.Initialize()
                contacts.Initialize()
                Assert.Equal({0, 0}, {keywords.count, contacts.count})
                Assert.Empty(watcher.Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheSettingsOfEverySelectedRow()
        Run(Sub(env, host, watcher)
                SaveRule(env, "101", "Keyword", "invoice", Projects)
                SaveRule(env, "202", "Keyword", "budget", Customers)
                SaveRule(env, "303", "Keyword", "travel", Projects)
                SaveRule(env, "404", "Assoc", "Bob Smith;Carol King", Customers)
                SaveRule(env, "505", "Assoc", "Sales Team", Projects)
                Dim dialog As OptionsDialog = Options(host, 2)
                Dim keywords As DataGridView = Grid(dialog, "grdKeywords")
                ' Turns a key into the one-based row number that Menu expects; rows are looked up
                ' by key, so no order of the grid is assumed.
                Dim rowOf As Func(Of DataGridView, String, Integer) = Function(g, key) g.Rows.Cast(Of DataGridViewRow)().Single(Function(r) r.Cells(0).Value.ToString() = key).Index + 1
                Menu(keywords, "&Delete", rowOf(keywords, "101"))
                Assert.Equal(2, keywords.Rows.Count)
                keywords.Rows(rowOf(keywords, "202") - 1).Selected = True
                keywords.Rows(rowOf(keywords, "303") - 1).Selected = True
                ' Right-clicking one of two selected rows deletes both: Delete acts on every
                ' selected row, not only the one clicked.
                Menu(keywords, "&Delete", rowOf(keywords, "303"))
                Assert.Empty(GridRows(keywords))

                Ctl(Of TabControl)(dialog, "vsFlexGridTab").SelectedIndex = 3
                Dim contacts As DataGridView = Grid(dialog, "grdContacts")
                ' Every contact row is selected, and the menu opens at the default point, on no
                ' particular row.
                contacts.SelectAll()
                Menu(contacts, "&Delete")
                Assert.Empty(GridRows(contacts))
                ' GetAllSettings returns name and value pairs, flattened here into strings. The
                ' pattern matches anything that starts with 101, 202, 303, 404 or 505, so none of
                ' the deleted rules' settings may remain.
                Assert.DoesNotContain(Interaction.GetAllSettings(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "SentOrganizer").Cast(Of String)(), Function(s) s Like "[1-5]0[1-5]*")
                Assert.Empty(watcher.Messages)
            End Sub)
    End Sub
End Class
