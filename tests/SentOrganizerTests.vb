Imports ElnetoInterfaceEngine

''' <summary>The add-in as the engine's host program loads it.</summary>
Public Class SentOrganizerTests
    ''' <summary>
    ''' Two stores: Jane's default one and a non-default Sales Archive. Other test classes reuse
    ''' this.
    ''' </summary>
    Friend Shared Sub MakeMailbox(ByVal env As TestEnv)
        env.AddStore("Mailbox - Jane Doe", "Jane Doe <jane@example.com>", True, "Inbox\Projects", "Sent Items", "Deleted Items")
        env.AddStore("Sales Archive", "Sales Team <sales@example.com>", False, "Sent Items", "Customers")
    End Sub

    ''' <summary>
    ''' The stores must exist before the add-in starts: its first run writes the default store's
    ''' Sent Items as MoveToFolderName.
    ''' </summary>
    Friend Shared Function StartHost(ByVal env As TestEnv) As Host
        MakeMailbox(env)
        Dim host As New Host
        host.StartAddIn()
        Return host
    End Function

    <Fact>
    Public Sub AddInLoadsAndStopsInTheHost()
        RunInEnv(Sub(env, watcher)
            Dim host As Host = StartHost(env)
            ' The same key is written to the AddInId setting, as checked below.
            Assert.Equal("39", host.AddIn.Key)
            Assert.Equal("SentOrganizer", host.AddIn.RegistryName)
            Assert.Equal("Sent Items Organizer", host.AddIn.FriendlyName)
            Assert.Equal(GetType(SentOrganizer.CSentOrganizer).Assembly.GetName().Version.ToString(), host.AddIn.Version)
            ' The add-in answers "noerror" to any message text.
            Assert.Equal("noerror", host.AddIn.YSSendMessage("anything"))
            Assert.Equal("39", env.Setting("AddInId"))
            ' Stopping writes KeepGoingWanted=0 and logs the stop.
            host.Quit()
            Assert.Equal("0", env.Setting("KeepGoingWanted"))
            Assert.Contains("SentOrganizer is stopping", IO.File.ReadAllText(host.Engine.LogFile))
        End Sub)
    End Sub

    <Fact>
    Public Sub FirstExplorerOpenWritesTheDefaultsAndSubscribesToSentItems()
        RunInEnv(Sub(env, watcher)
            Dim host As Host = StartHost(env)
            ' Each default is checked as "name=value", so a failure names the key whose value
            ' differs.
            For Each pair In {"Order1=1", "Order2=0", "Order3=0", "Order4=0", "SharedDefaults=1", "PromptOutlookFolder=False", "MoveWanted=1",
                              "OverrideSendButton=1", "IndexPublicFoldersWanted=1", "ProcessPriority=Idle", "DelayLength=100", "RunNow=Off",
                              "KeepGoingWanted=1", "MoveToFolderName=Mailbox - Jane Doe\Sent Items"}
                Assert.Equal(pair, pair.Split("="c)(0) & "=" & env.Setting(pair.Split("="c)(0)))
            Next
            Assert.Equal(env.FolderId("Mailbox - Jane Doe\Sent Items"), env.Setting("MoveToFolderEntryId"))
            ' The first run puts the index template into the app data folder.
            Assert.True(IO.File.Exists(env.AppData & "FolderList.xml"))

            ' A later explorer open resets RunNow but keeps what the user chose.
            env.SetSetting("RunNow", "On")
            env.SetSetting("Order1", "2")
            host.AddIn.YSExplorerOpen(host.App.ActiveExplorer())
            Assert.Equal("Off", env.Setting("RunNow"))
            Assert.Equal("2", env.Setting("Order1"))

            ' New items in Sent Items reach the add-in; UpdateIndex runs on what the first run wrote.
            env.AddItem("Mailbox - Jane Doe\Sent Items", "Hello", "Subject: Polled item", "From: Jane Doe <jane@example.com>", "To: Bob <bob@example.com>", "SentOn: 2026-12-01 10:00")
            host.Engine.Poll()
            Assert.Contains("Subject: Polled item", IO.File.ReadAllText(host.Engine.LogFile))
            ' Rebuilds the index from the template the first run wrote. The result must include
            ' the other store's folder.
            UpdateIndexTests.RunMainForm(watcher)
            Assert.Contains("FolderPath='\\Sales Archive\Customers'", IO.File.ReadAllText(env.AppData & "MyFolderList.xml"))
            host.Quit()
        End Sub)
    End Sub

    <Fact>
    Public Sub ComposeWindowGetsSendAndFileAndAPlainSendIsProcessed()
        RunInEnv(Sub(env, watcher)
            Dim host As Host = StartHost(env)
            Dim compose As ComposeForm = host.NewMail()
            ' A new compose window gets exactly one add-in button.
            Assert.Equal({"Send And File"}, compose.AddInButtons.Select(Function(b) b.Text))
            compose.Fields("To").Text = "Bob Smith <bob@example.com>"
            compose.Fields("Subject").Text = "Quarterly numbers"
            ' Sending stores the item in Jane's Sent Items, with From taken from her store's
            ' owner.
            compose.SendIt()
            Dim sent As String() = env.ItemsIn("Mailbox - Jane Doe\Sent Items")
            Assert.Single(sent)
            Assert.Contains("From: Jane Doe <jane@example.com>", IO.File.ReadAllText(sent(0)))
            host.Engine.Poll()
            Dim log As String = IO.File.ReadAllText(host.Engine.LogFile)
            Assert.Contains("Subject: Quarterly numbers", log)
            Assert.Contains("Processing one item", log)
            ' The default folder is Sent Items itself, so processing leaves the folder's files
            ' unchanged.
            Assert.Equal(sent, env.ItemsIn("Mailbox - Jane Doe\Sent Items"))
            ' A sent item gets no button: the add-in asks the item whether it was sent.
            Dim reopened As New Microsoft.Office.Interop.Outlook.Inspector(Microsoft.Office.Interop.Outlook.MailItem.Load(sent(0)))
            host.AddIn.YSInspectorOpen(reopened)
            Assert.False(host.Engine.Buttons.ContainsKey(reopened))
            host.Quit()
        End Sub)
    End Sub
End Class
