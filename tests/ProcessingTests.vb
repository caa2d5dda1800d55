Imports ElnetoInterfaceEngine
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>Sent mail organized as it lands in Sent Items: the passes of CProcessOneSentItem.</summary>
Public Class ProcessingTests
    ''' <summary>
    ''' Name of the default store that Run creates; every folder path in Jane's mailbox is built as
    ''' Jane &amp; "\folder".
    ''' </summary>
    Private Const Jane As String = "Mailbox - Jane Doe"

    ''' <summary>Saves a folder under the names the options page uses: prefix + Name/EntryId/StoreId + suffix.</summary>
    Private Shared Sub SetFolder(ByVal env As TestEnv, ByVal prefix As String, ByVal suffix As String, ByVal folder As String)
        ' Writes three settings, e.g. prefix "FromOutlookFolder" and suffix "1" give
        ' FromOutlookFolderName1, FromOutlookFolderEntryId1 and FromOutlookFolderStoreId1. The ids
        ' are read from the test mailbox, so the folder must already exist.
        env.SetSetting(prefix & "Name" & suffix, folder)
        env.SetSetting(prefix & "EntryId" & suffix, env.FolderId(folder))
        ' StoreId keeps only the part before the first "\", so "Sales Archive\Customers" yields
        ' the id of "Sales Archive".
        env.SetSetting(prefix & "StoreId" & suffix, env.StoreId(folder))
    End Sub

    ''' <summary>Sends a mail from the host as the compose window does, then lets the host poll.</summary>
    Private Shared Sub Send(ByVal host As Host, ByVal subject As String, Optional ByVal body As String = "", Optional ByVal [to] As String = "Bob Smith <bob@example.com>",
                            Optional ByVal from As String = "", Optional ByVal cc As String = "", Optional ByVal onBehalfOf As String = "", Optional ByVal messageClass As String = "")
        ' The item is held as Object, so the properties below are bound late, by name.
        Dim item As Object = host.App.CreateItem(Outlook.OlItemType.olMailItem)
        item.Subject = subject : item.Body = body : item.To = [to] : item.From = from : item.CC = cc
        ' Like the compose window, which has no on-behalf field: the header is left out, not empty.
        If onBehalfOf <> "" Then item.SentOnBehalfOfName = onBehalfOf
        ' Only set when given, so a normal mail keeps the class the item was created with.
        If messageClass <> "" Then item.MessageClass = messageClass
        item.Send()
        ' Polling right after sending lets the add-in file the item before the caller asserts
        ' anything about folders.
        host.Engine.Poll()
    End Sub

    ''' <summary>
    ''' Builds two stores: Jane's default one, with Inbox\Projects, Inbox\Budget, Sent Items and
    ''' Deleted Items, and a non-default "Sales Archive" owned by Sales Team.
    ''' </summary>
    Private Shared Sub Run(ByVal body As Action(Of TestEnv, Host, DialogWatcher))
        RunInEnv(Sub(env, watcher)
            env.AddStore(Jane, "Jane Doe <jane@example.com>", True, "Inbox\Projects", "Inbox\Budget", "Sent Items", "Deleted Items")
            env.AddStore("Sales Archive", "Sales Team <sales@example.com>", False, "Sent Items", "Customers")
            Dim host As New Host
            ' The add-in starts before the body, so the defaults its first run writes are in place
            ' and the body's SetSetting calls override them.
            host.StartAddIn()
            body(env, host, watcher)
            host.Quit()
        End Sub)
    End Sub

    <Fact>
    Public Sub ConfirmationWithoutPromptFilesByOverrideThenAccountThenDefaultFolder()
        Run(Sub(env, host, watcher)
                ' Several patterns split by ";" with a "*" wildcard: the partner address matches
                ' the second one.
                env.SetSetting("FromAccount1", "nobody@example.com; *@partner.example.com")
                SetFolder(env, "FromOutlookFolder", "1", "Sales Archive\Customers")
                ' Send leaves From empty, so the mail goes from Jane's account, and this pattern
                ' matches it by name.
                env.SetSetting("FromAccount2", "Jane D*")
                SetFolder(env, "FromOutlookFolder", "2", Jane & "\Inbox\Budget")
                Send(host, "override by address", from:="Rep <rep@partner.example.com>")
                ' No override matches Sales Team, so the mail goes to the Sent Items of the store
                ' that account owns.
                Send(host, "account sent items", from:="Sales Team <sales@example.com>")
                Assert.Equal({"override by address"}, env.Subjects("Sales Archive\Customers"))
                Assert.Equal({"account sent items"}, env.Subjects("Sales Archive\Sent Items"))

                Send(host, "override by name")
                Assert.Equal({"override by name"}, env.Subjects(Jane & "\Inbox\Budget"))

                ' With no override and no other account, the default folder takes it unless it is Sent Items.
                env.SetSetting("FromAccount2", "")
                Send(host, "stays in sent items")
                Assert.Equal({"stays in sent items"}, env.Subjects(Jane & "\Sent Items"))
                SetFolder(env, "MoveToFolder", "", Jane & "\Inbox\Projects")
                ' With SharedDefaults off, even the Sales Team mail, which the account filed
                ' before, goes to the default folder.
                env.SetSetting("SharedDefaults", "0")
                Send(host, "default folder", from:="Sales Team <sales@example.com>")
                Assert.Equal({"default folder"}, env.Subjects(Jane & "\Inbox\Projects"))
                ' PromptOutlookFolder stays at its default, so none of these filings opens a
                ' message box.
                Assert.Empty(watcher.Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub OverridesCompareOnBehalfNameAndStopAtTheFirstMatch()
        Run(Sub(env, host, watcher)
                ' Overrides 1 and 2 are unset, yet 3 and 4 are still read. From is empty, so the
                ' name compared is the on-behalf one.
                env.SetSetting("FromAccount3", "Sales Team")
                SetFolder(env, "FromOutlookFolder", "3", "Sales Archive\Customers")
                ' "*" matches any mail, so the empty Budget folder shows that the search stopped
                ' at override 3.
                env.SetSetting("FromAccount4", "*")
                SetFolder(env, "FromOutlookFolder", "4", Jane & "\Inbox\Budget")
                Send(host, "on behalf", onBehalfOf:="Sales Team <sales@example.com>")
                Assert.Equal({"on behalf"}, env.Subjects("Sales Archive\Customers"))
                Assert.Empty(env.Subjects(Jane & "\Inbox\Budget"))
            End Sub)
    End Sub

    <Fact>
    Public Sub KeywordRulesMatchSubjectOrBodyAndFallBackOnABadPattern()
        Run(Sub(env, host, watcher)
                ' Order1=2 makes the keyword rules below the first pass.
                env.SetSetting("Order1", "2")
                ' Comma-separated regular expressions. "budg[e]t" matches "BUDGET" in the subject
                ' regardless of case, and "forecast" matches only the body of the second mail.
                env.SetSetting("BudKeywords", "budg[e]t, forecast")
                env.SetSetting("BudKeywordFolderCount", "1")
                SetFolder(env, "BudKeywordFolder", "1", Jane & "\Inbox\Budget")
                Send(host, "The BUDGET for 2027")
                Send(host, "No subject match", body:="see the forecast attached")
                Send(host, "unrelated")
                Assert.Equal({"No subject match", "The BUDGET for 2027"}, env.Subjects(Jane & "\Inbox\Budget"))
                Assert.Equal({"unrelated"}, env.Subjects(Jane & "\Sent Items"))
                Assert.Empty(watcher.Messages)

                ' "(open" is not a valid pattern. The mail is still filed, because its subject
                ' contains that text, and a message box is reported.
                env.SetSetting("ProjKeywords", "(open")
                env.SetSetting("ProjKeywordFolderCount", "1")
                SetFolder(env, "ProjKeywordFolder", "1", Jane & "\Inbox\Projects")
                Send(host, "an (open question")
                Assert.Equal({"an (open question"}, env.Subjects(Jane & "\Inbox\Projects"))
                Assert.NotEmpty(watcher.Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub ContactRulesMatchNameQuotedNameAndAddressIntoAnotherStore()
        Run(Sub(env, host, watcher)
                ' Order1=3 makes the contact rules the first pass.
                env.SetSetting("Order1", "3")
                env.SetSetting("K1AssocContactName1", "Bob Smith")
                env.SetSetting("K1AssocFolderCount", "1")
                SetFolder(env, "K1AssocFolder", "1", "Sales Archive\Customers")
                ' This rule matches by address pattern, not by name.
                env.SetSetting("K2AssocContactTag1", "*@partner.example.com")
                env.SetSetting("K2AssocFolderCount", "1")
                SetFolder(env, "K2AssocFolder", "1", Jane & "\Inbox\Projects")
                Send(host, "by name")
                ' The name in quotes still matches, though the address differs.
                Send(host, "by quoted name", [to]:="'Bob Smith' <bob@elsewhere.example.com>")
                Send(host, "by address", [to]:="Someone <someone@partner.example.com>")
                Send(host, "cc counts", [to]:="Nobody <nobody@example.com>", cc:="Bob Smith <bob@example.com>")
                ' With IgnoreCC on, a recipient found only in CC no longer files the mail, so it
                ' stays in Sent Items.
                env.SetSetting("IgnoreCC", "1")
                Send(host, "cc ignored", [to]:="Nobody <nobody@example.com>", cc:="Bob Smith <bob@example.com>")
                ' The first recipient that files the mail ends the search (copies show a second filing).
                env.SetSetting("K3AssocContactName1", "Carol")
                env.SetSetting("K3AssocFolderCount", "1")
                SetFolder(env, "K3AssocFolder", "1", Jane & "\Inbox\Budget")
                ' Turning moves off makes each filing a copy. The mail therefore also stays in
                ' Sent Items and shows that Carol's rule never ran.
                env.SetSetting("MoveWanted", "0")
                Send(host, "first contact only", [to]:="Bob Smith <bob@example.com>; Carol <carol@example.com>")
                Assert.Equal({"by name", "by quoted name", "cc counts", "first contact only"}, env.Subjects("Sales Archive\Customers"))
                Assert.Equal({"by address"}, env.Subjects(Jane & "\Inbox\Projects"))
                Assert.Empty(env.Subjects(Jane & "\Inbox\Budget"))
                Assert.Equal({"cc ignored", "first contact only"}, env.Subjects(Jane & "\Sent Items"))
                Assert.Empty(watcher.Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub PassesRunInOrderAndSkipsWhatIsNotForThem()
        Run(Sub(env, host, watcher)
                ' Pass 1 is off, then contact rules run, then keyword rules.
                env.SetSetting("Order1", "0")
                env.SetSetting("Order2", "3")
                env.SetSetting("Order3", "2")
                env.SetSetting("K1AssocContactName1", "Bob Smith")
                env.SetSetting("K1AssocFolderCount", "1")
                SetFolder(env, "K1AssocFolder", "1", Jane & "\Inbox\Projects")
                env.SetSetting("BudKeywords", "budget")
                env.SetSetting("BudKeywordFolderCount", "1")
                SetFolder(env, "BudKeywordFolder", "1", Jane & "\Inbox\Budget")
                ' Both a contact and a keyword match. Contacts run first, so the mail goes to
                ' Projects and not Budget.
                Send(host, "budget for Bob")
                ' Carol has no contact rule, so the keyword pass files this one.
                Send(host, "budget for Carol", [to]:="Carol <carol@example.com>")
                ' A meeting request is left in Sent Items although its subject matches.
                Send(host, "budget meeting", messageClass:="IPM.Schedule.Meeting.Request")
                ' With RunNow on, new sent items are left where they are.
                env.SetSetting("RunNow", "On")
                Send(host, "budget while running now")
                Assert.Equal({"budget for Bob"}, env.Subjects(Jane & "\Inbox\Projects"))
                Assert.Equal({"budget for Carol"}, env.Subjects(Jane & "\Inbox\Budget"))
                Assert.Equal({"budget meeting", "budget while running now"}, env.Subjects(Jane & "\Sent Items"))
                Dim log As String = IO.File.ReadAllText(host.Engine.LogFile)
                Assert.Contains("Reasoning: 1", log)
                Assert.Contains("Reasoning: 3", log)
            End Sub)
    End Sub

    <Fact>
    Public Sub MoveWantedOffCopiesAndAnOwnSaveFolderIsLeftAlone()
        Run(Sub(env, host, watcher)
                ' The default folder is Projects, and moves are off, so the mail is copied and the
                ' original stays.
                SetFolder(env, "MoveToFolder", "", Jane & "\Inbox\Projects")
                env.SetSetting("MoveWanted", "0")
                Send(host, "copied")
                Assert.Equal({"copied"}, env.Subjects(Jane & "\Inbox\Projects"))
                Assert.Equal({"copied"}, env.Subjects(Jane & "\Sent Items"))

                ' Moves are on again, yet the item must stay in the folder it names itself.
                env.SetSetting("MoveWanted", "1")
                Dim item As Object = host.App.CreateItem(Outlook.OlItemType.olMailItem)
                item.Subject = "own folder"
                item.SaveSentMessageFolder = host.App.Session.GetFolderFromID(env.FolderId(Jane & "\Inbox\Budget"))
                item.Send()
                ' Calls the add-in directly with the Sent Items folder id and Jane's store id,
                ' instead of polling.
                host.AddIn.YSItemEvent(EventSelectors.EventSelectorType.ePollingCreation, item, False, env.FolderId(Jane & "\Sent Items"), env.StoreId(Jane))
                Assert.Equal({"own folder"}, env.Subjects(Jane & "\Inbox\Budget"))
                ' The log must record reasoning code 2 for this item.
                Assert.Contains("Reasoning: 2", IO.File.ReadAllText(host.Engine.LogFile))
            End Sub)
    End Sub
End Class
