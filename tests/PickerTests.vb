Imports ElnetoInterfaceEngine
Imports SentOrganizer.SentItemsOrganizerShared
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>Send And File and the folder picker, driven as a user drives the dialogs.</summary>
Public Class PickerTests
    ''' <summary>
    ''' Store display name, used both as the first node text in picker tree lookups and as the first
    ''' segment of the folder paths passed to env.
    ''' </summary>
    Private Const Jane As String = "Mailbox - Jane Doe"

    ''' <summary>
    ''' Builds a fixed two-store environment, starts the add-in, runs the main form once and then
    ''' hands everything to the test body, quitting the host afterwards; each test therefore starts
    ''' from the same folders and settings.
    ''' </summary>
    Private Shared Sub Run(ByVal body As Action(Of TestEnv, Host, DialogWatcher))
        RunInEnv(Sub(env, watcher)
            ' Backslashed names nest, so "Inbox\Projects" puts Projects under Inbox; only this
            ' store is passed True, and Sales Archive gets a single Customers branch.
            env.AddStore(Jane, "Jane Doe <jane@example.com>", True, "Archive", "Inbox\Projects", "Sent Items", "Deleted Items")
            env.AddStore("Sales Archive", "Sales Team <sales@example.com>", False, "Customers\Key Accounts")
            Dim host As New Host
            host.StartAddIn()
            UpdateIndexTests.RunMainForm(watcher)
            ' Every test ends with Assert.Empty(watcher.Messages), so messages raised while the
            ' main form ran at startup are cleared here and only the body's own messages count.
            watcher.Messages.Clear()
            body(env, host, watcher)
            host.Quit()
        End Sub)
    End Sub

    ''' <summary>Opens a compose window, clicks Send And File and hands the picker to drive.</summary>
    Private Shared Function SendAndFile(ByVal host As Host, ByVal watcher As DialogWatcher, ByVal subject As String, ByVal drive As Action(Of frmChooseOutlookFolders4)) As ComposeForm
        ' Creates a fresh compose window and fills in its recipient and subject, which the picker
        ' is expected to show back.
        Dim compose As ComposeForm = host.NewMail()
        compose.Fields("To").Text = "Bob Smith <bob@example.com>"
        compose.Fields("Subject").Text = subject
        ' The handler has to be set before the button click, because the picker appears during
        ' that click; forms of any other type are ignored, and whatever handler was set before is
        ' replaced.
        watcher.OnForm = Sub(f)
                             If TypeOf f Is frmChooseOutlookFolders4 Then drive(DirectCast(f, frmChooseOutlookFolders4))
                         End Sub
        ' Single throws unless exactly one add-in button carries this text.
        compose.AddInButtons.Single(Function(b) b.Text = "Send And File").PerformClick()
        Return compose
    End Function

    ''' <summary>
    ''' Walks a tree by node text, one path element per level, and expands each intermediate node
    ''' before searching its children, as a user opening the branch would. For example, Node(nodes,
    ''' Jane, "Archive") finds the Jane root, expands it, then recurses with {"Archive"} and returns
    ''' at length 1. A missing or repeated name makes Single throw, which fails the test; an empty
    ''' path throws on path(0).
    ''' </summary>
    Private Shared Function Node(ByVal nodes As TreeNodeCollection, ByVal ParamArray path As String()) As TreeNode
        Dim found As TreeNode = nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = path(0))
        If path.Length = 1 Then Return found
        found.Expand()
        Return Node(found.Nodes, path.Skip(1).ToArray())
    End Function

    <Fact>
    Public Sub SendAndFileSendsTheMailIntoTheChosenFolder()
        Run(Sub(env, host, watcher)
                Dim shown As String = ""
                SendAndFile(host, watcher, "Filed on send", Sub(picker)
                                                                ' Captured inside the picker so the assertion below
                                                                ' can check that it was prefilled from the compose
                                                                ' window's To and Subject.
                                                                shown = picker.txtEmailTo.Text & " | " & picker.txtSubject.Text
                                                                picker.TreeView1.SelectedNode = Node(picker.TreeView1.Nodes, Jane, "Archive")
                                                                picker.cmdOK.PerformClick()
                                                            End Sub)
                Assert.Equal("Bob Smith <bob@example.com> | Filed on send", shown)
                Assert.Equal({"Filed on send"}, env.Subjects(Jane & "\Archive"))
                ' Filing moves the mail rather than copying it, so nothing stays behind in Sent
                ' Items.
                Assert.Empty(env.ItemsIn(Jane & "\Sent Items"))
                ' Checks the SendItNow value stored under the ElnetoSoftwareWord section after the
                ' first send.
                Assert.Equal("1", GetSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftwareWord", "SendItNow", ""))

                ' Without Word as the editor the handler sends the mail itself, and only once.
                Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Microsoft\Office\16.0\Outlook\Options\Mail").SetValue("EditorPreference", 2)
                ' Second pass with EditorPreference set to 2 in the current user's Outlook mail
                ' options; Archive must then hold exactly two subjects, so the new mail was filed
                ' once and not twice.
                SendAndFile(host, watcher, "Sent by the handler", Sub(picker)
                                                                      picker.TreeView1.SelectedNode = Node(picker.TreeView1.Nodes, Jane, "Archive")
                                                                      picker.cmdOK.PerformClick()
                                                                  End Sub)
                Assert.Equal({"Filed on send", "Sent by the handler"}, env.Subjects(Jane & "\Archive"))
                Assert.Empty(watcher.Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub CopyModeCancelAndDeleteTheEmail()
        Run(Sub(env, host, watcher)
                ' MoveWanted "0" selects copy mode, in which filing is deferred instead of moving
                ' the sent item.
                env.SetSetting("MoveWanted", "0")
                SendAndFile(host, watcher, "Copied later", Sub(picker)
                                                               picker.TreeView1.SelectedNode = Node(picker.TreeView1.Nodes, "Sales Archive", "Customers")
                                                               picker.cmdOK.PerformClick()
                                                           End Sub)
                Dim sent As String = env.ItemsIn(Jane & "\Sent Items").Single()
                ' In copy mode the sent item stays in Sent Items, marked with a BillingInformation
                ' value of two colon-led hex groups until the engine processes it.
                Assert.Matches("^:[0-9A-F]+:[0-9A-F]+$", Outlook.MailItem.Load(sent).BillingInformation)
                ' Polling the engine performs the pending copy; afterwards the copy and the
                ' original both have the marker cleared to "".
                host.Engine.Poll()
                Dim copy As String = env.ItemsIn("Sales Archive\Customers").Single()
                Assert.Equal("", Outlook.MailItem.Load(copy).BillingInformation)
                Assert.Equal("", Outlook.MailItem.Load(sent).BillingInformation)

                ' Back to move mode for the cancel and delete cases.
                env.SetSetting("MoveWanted", "1")
                ' Cancel leaves the mail unsent in its compose window.
                Dim cancelled As ComposeForm = SendAndFile(host, watcher, "Cancelled", Sub(picker) picker.cmdCancel.PerformClick())
                ' Cancel must leave the compose window open; it is closed here so it does not
                ' carry over into the next send.
                Assert.True(cancelled.Visible)
                cancelled.Close()
                SendAndFile(host, watcher, "Deleted", Sub(picker) picker.cmdDeleteTheEmail.PerformClick())
                ' Neither the cancelled nor the deleted mail reaches Sent Items; only the
                ' copy-mode original is still there.
                Assert.Equal({"Copied later"}, env.Subjects(Jane & "\Sent Items"))
                Assert.Equal({"Deleted"}, env.Subjects(Jane & "\Deleted Items"))
                Assert.Empty(watcher.Messages)
            End Sub)
    End Sub
    <Fact>
    Public Sub ConfirmationWithPromptMovesTheSentItemWhereThePickerSays()
        Run(Sub(env, host, watcher)
                ' With PromptOutlookFolder on, an ordinary send raises the picker without Send And
                ' File being clicked.
                env.SetSetting("PromptOutlookFolder", "True")
                ' Three rounds: filing to Archive, picking Sent Items itself, and cancelling ("")
                ' so the mail stays where it was sent.
                For Each choice In {"Archive", "Sent Items", ""}
                    ' The handler is replaced on every iteration before the send, so each picker
                    ' sees that round's choice.
                    watcher.OnForm = Sub(f)
                                         Dim picker = TryCast(f, frmChooseOutlookFolders4)
                                         If picker Is Nothing Then Return
                                         If choice = "" Then picker.cmdCancel.PerformClick() : Return
                                         ' A mail sent while the picker is open leaves the picker's own mail to it.
                                         If choice = "Archive" Then
                                             ' A second mail is sent and polled while the picker
                                             ' is still open; it must end in Sent Items while the
                                             ' picker's own mail goes to Archive.
                                             Dim other As Object = host.App.CreateItem(Outlook.OlItemType.olMailItem)
                                             other.Subject = "sent meanwhile" : other.Send() : host.Engine.Poll()
                                         End If
                                         picker.TreeView1.SelectedNode = Node(picker.TreeView1.Nodes, Jane, choice)
                                         picker.cmdOK.PerformClick()
                                     End Sub
                    Dim compose As ComposeForm = host.NewMail()
                    compose.Fields("Subject").Text = "to " & If(choice = "", "nowhere", choice)
                    compose.SendIt()
                    ' Polling after SendIt lets the engine handle the new sent item, which is when
                    ' the picker appears.
                    host.Engine.Poll()
                Next
                Assert.Equal({"to Archive"}, env.Subjects(Jane & "\Archive"))
                Assert.Equal({"sent meanwhile", "to nowhere", "to Sent Items"}, env.Subjects(Jane & "\Sent Items"))
                Assert.Empty(watcher.Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub PickerListsStoresRecentFoldersAndTheIndexAndMakesNewFolders()
        Run(Sub(env, host, watcher)
                ' Slot 1 names a folder that was never created; slot 2 points at Inbox\Projects
                ' and also has its entry and store IDs.
                env.SetSetting("MRUFolder1", "\\Sales Archive\Gone")
                env.SetSetting("MRUFolder2", "\\" & Jane & "\Inbox\Projects")
                env.SetSetting("MRUEntryId2", env.FolderId(Jane & "\Inbox\Projects"))
                env.SetSetting("MRUStoreId2", env.StoreId(Jane))
                Dim seen As New List(Of String)
                SendAndFile(host, watcher, "new folder", Sub(picker)
                                                             Dim tree As TreeNodeCollection = picker.TreeView1.Nodes
                                                             ' Records the root store names, Jane's top-level
                                                             ' folders, the Sales Archive child count with
                                                             ' Inbox's bold state, the first recent-folder box
                                                             ' and the search list, all compared in one assertion
                                                             ' below.
                                                             seen.Add(String.Join(",", tree.Cast(Of TreeNode)().Select(Function(n) n.Text)))
                                                             seen.Add(String.Join(",", Node(tree, Jane).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text)))
                                                             seen.Add(Node(tree, "Sales Archive").Nodes.Count & " " & Node(tree, Jane, "Inbox").NodeFont.Bold)
                                                             ' Expected to show the Projects path, so the missing
                                                             ' Gone entry is not what slot 1 displays.
                                                             seen.Add(picker.txtMRUFolder1.Text)
                                                             seen.Add(picker.lstSearchResults.Items.Count & " " & picker.lstSearchResults.Items(0))
                                                             ' Swapped from inside the picker so that the New
                                                             ' Folder dialog opened next gets its name filled in
                                                             ' and confirmed; the picker's own handler is no
                                                             ' longer needed because the picker is already open.
                                                             watcher.OnForm = Sub(f)
                                                                                  Dim dialog = TryCast(f, frmNewOutlookFolder)
                                                                                  If dialog Is Nothing Then Return
                                                                                  dialog.txtNewOutlookFolderName.Text = "Receipts"
                                                                                  dialog.cmdOk.PerformClick()
                                                                              End Sub
                                                             ' New Folder makes the folder under the node last loaded: the default Inbox here.
                                                             picker.cmdNewFolder.PerformClick()
                                                             ' The new Receipts folder is selected straight away,
                                                             ' so the OK click below files the mail into it.
                                                             seen.Add(picker.TreeView1.SelectedNode.FullPath)
                                                             picker.cmdOK.PerformClick()
                                                         End Sub)
                Assert.Equal({Jane & ",Sales Archive", "Archive,Deleted Items,Inbox,Sent Items", "1 True", "\\" & Jane & "\Inbox\Projects",
                              "7 \\" & Jane & "\Archive", Jane & "\Inbox\Receipts"}, seen)
                Assert.Equal({"new folder"}, env.Subjects(Jane & "\Inbox\Receipts"))
                ' The folder just used goes into slot 1 and Projects stays in slot 2, while the
                ' unreachable Gone entry no longer appears.
                Assert.Equal("\\" & Jane & "\Inbox\Receipts", env.Setting("MRUFolder1"))
                Assert.Equal("\\" & Jane & "\Inbox\Projects", env.Setting("MRUFolder2"))

                ' A double-click on a recent folder picks it.
                SendAndFile(host, watcher, "recent", Sub(picker) GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(picker.txtMRUFolder2, {EventArgs.Empty}))
                Assert.Equal({"recent"}, env.Subjects(Jane & "\Inbox\Projects"))

                ' The mail client's own dialog instead, when wanted.
                SaveSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "UseNativeOutlookPickFolders", "1")
                ' With UseNativeOutlookPickFolders set to "1", the handler drives the mail
                ' client's FolderPickerDialog instead of the add-in's picker.
                watcher.OnForm = Sub(f)
                                     Dim dialog = TryCast(f, Outlook.FolderPickerDialog)
                                     If dialog Is Nothing Then Return
                                     dialog.Tree.SelectedNode = Node(dialog.Tree.Nodes, "Sales Archive", "Customers")
                                     dialog.OkButton.PerformClick()
                                 End Sub
                Dim compose As ComposeForm = host.NewMail()
                compose.Fields("Subject").Text = "native"
                ' The first add-in button is clicked directly; the mail must arrive in Sales
                ' Archive\Customers through the native dialog.
                compose.AddInButtons(0).PerformClick()
                Assert.Equal({"native"}, env.Subjects("Sales Archive\Customers"))
                Assert.Empty(watcher.Messages)
            End Sub)
    End Sub
End Class
