Imports ElnetoInterfaceEngine
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>Sent mail organized as it lands in Sent Items: the passes of CProcessOneSentItem (J8).</summary>
Public Class ProcessingTests
    Private Const Jane As String = "Mailbox - Jane Doe"

    Private Shared Function FolderId(ByVal env As TestEnv, ByVal folder As String) As String
        Return Outlook.Mailbox.IdOf(IO.Path.Combine(env.MailboxRoot, folder.Replace("\"c, IO.Path.DirectorySeparatorChar)))
    End Function

    Private Shared Function StoreId(ByVal env As TestEnv, ByVal folder As String) As String
        Return Outlook.Mailbox.IdOf(IO.Path.Combine(env.MailboxRoot, folder.Split("\"c)(0)))
    End Function

    ''' <summary>Saves a folder under the names the options page uses: prefix + Name/EntryId/StoreId + suffix.</summary>
    Private Shared Sub SetFolder(ByVal env As TestEnv, ByVal prefix As String, ByVal suffix As String, ByVal folder As String)
        env.SetSetting(prefix & "Name" & suffix, folder)
        env.SetSetting(prefix & "EntryId" & suffix, FolderId(env, folder))
        env.SetSetting(prefix & "StoreId" & suffix, StoreId(env, folder))
    End Sub

    ''' <summary>Sends a mail from the host as the compose window does, then lets the host poll.</summary>
    Private Shared Sub Send(ByVal host As Host, ByVal subject As String, Optional ByVal body As String = "", Optional ByVal [to] As String = "Bob Smith <bob@example.com>",
                            Optional ByVal from As String = "", Optional ByVal cc As String = "", Optional ByVal onBehalfOf As String = "", Optional ByVal messageClass As String = "")
        Dim item As Object = host.App.CreateItem(Outlook.OlItemType.olMailItem)
        item.Subject = subject : item.Body = body : item.To = [to] : item.From = from : item.CC = cc : item.SentOnBehalfOfName = onBehalfOf
        If messageClass <> "" Then item.MessageClass = messageClass
        item.Send()
        host.Engine.Poll()
    End Sub

    ''' <summary>The subjects of the items in a folder.</summary>
    Private Shared Function Subjects(ByVal env As TestEnv, ByVal folder As String) As String()
        Return env.ItemsIn(folder).Select(Function(f) Outlook.MailItem.Load(f).Subject).OrderBy(Function(s) s).ToArray()
    End Function

    Private Shared Sub Run(ByVal body As Action(Of TestEnv, Host, DialogWatcher))
        RunOnUi(Sub()
                    Using env As New TestEnv, watcher As New DialogWatcher
                        env.AddStore(Jane, "Jane Doe <jane@example.com>", True, "Inbox\Projects", "Inbox\Budget", "Sent Items", "Deleted Items")
                        env.AddStore("Sales Archive", "Sales Team <sales@example.com>", False, "Sent Items", "Customers")
                        Dim host As New Host
                        host.StartAddIn()
                        body(env, host, watcher)
                        host.Quit()
                    End Using
                End Sub)
    End Sub

    <Fact>
    Public Sub ConfirmationWithoutPromptFilesByOverrideThenAccountThenDefaultFolder()
        Run(Sub(env, host, watcher)
                env.SetSetting("FromAccount1", "nobody@example.com; *@partner.example.com")
                SetFolder(env, "FromOutlookFolder", "1", "Sales Archive\Customers")
                env.SetSetting("FromAccount2", "Jane D*")
                SetFolder(env, "FromOutlookFolder", "2", Jane & "\Inbox\Budget")
                Send(host, "override by address", from:="Rep <rep@partner.example.com>")
                Send(host, "account sent items", from:="Sales Team <sales@example.com>")
                Assert.Equal({"override by address"}, Subjects(env, "Sales Archive\Customers"))
                Assert.Equal({"account sent items"}, Subjects(env, "Sales Archive\Sent Items"))

                Send(host, "override by name")
                Assert.Equal({"override by name"}, Subjects(env, Jane & "\Inbox\Budget"))

                ' With no override and no other account, the default folder takes it unless it is Sent Items.
                env.SetSetting("FromAccount2", "")
                Send(host, "stays in sent items")
                Assert.Equal({"stays in sent items"}, Subjects(env, Jane & "\Sent Items"))
                SetFolder(env, "MoveToFolder", "", Jane & "\Inbox\Projects")
                env.SetSetting("SharedDefaults", "0")
                Send(host, "default folder", from:="Sales Team <sales@example.com>")
                Assert.Equal({"default folder"}, Subjects(env, Jane & "\Inbox\Projects"))
                Assert.Empty(watcher.Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub OverridesCompareOnBehalfNameAndStopAtTheFirstMatch()
        Run(Sub(env, host, watcher)
                env.SetSetting("FromAccount3", "Sales Team")
                SetFolder(env, "FromOutlookFolder", "3", "Sales Archive\Customers")
                env.SetSetting("FromAccount4", "*")
                SetFolder(env, "FromOutlookFolder", "4", Jane & "\Inbox\Budget")
                Send(host, "on behalf", onBehalfOf:="Sales Team <sales@example.com>")
                Assert.Equal({"on behalf"}, Subjects(env, "Sales Archive\Customers"))
                Assert.Empty(Subjects(env, Jane & "\Inbox\Budget"))
            End Sub)
    End Sub

    <Fact>
    Public Sub KeywordRulesMatchSubjectOrBodyAndFallBackOnABadPattern()
        Run(Sub(env, host, watcher)
                env.SetSetting("Order1", "2")
                env.SetSetting("BudKeywords", "budg[e]t, forecast")
                env.SetSetting("BudKeywordFolderCount", "1")
                SetFolder(env, "BudKeywordFolder", "1", Jane & "\Inbox\Budget")
                Send(host, "The BUDGET for 2027")
                Send(host, "No subject match", body:="see the forecast attached")
                Send(host, "unrelated")
                Assert.Equal({"No subject match", "The BUDGET for 2027"}, Subjects(env, Jane & "\Inbox\Budget"))
                Assert.Equal({"unrelated"}, Subjects(env, Jane & "\Sent Items"))
                Assert.Empty(watcher.Messages)

                env.SetSetting("ProjKeywords", "(open")
                env.SetSetting("ProjKeywordFolderCount", "1")
                SetFolder(env, "ProjKeywordFolder", "1", Jane & "\Inbox\Projects")
                Send(host, "an (open question")
                Assert.Equal({"an (open question"}, Subjects(env, Jane & "\Inbox\Projects"))
                Assert.NotEmpty(watcher.Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub ContactRulesMatchNameQuotedNameAndAddressIntoAnotherStore()
        Run(Sub(env, host, watcher)
                env.SetSetting("Order1", "3")
                env.SetSetting("K1AssocContactName1", "Bob Smith")
                env.SetSetting("K1AssocFolderCount", "1")
                SetFolder(env, "K1AssocFolder", "1", "Sales Archive\Customers")
                env.SetSetting("K2AssocContactTag1", "*@partner.example.com")
                env.SetSetting("K2AssocFolderCount", "1")
                SetFolder(env, "K2AssocFolder", "1", Jane & "\Inbox\Projects")
                Send(host, "by name")
                Send(host, "by quoted name", [to]:="'Bob Smith' <bob@elsewhere.example.com>")
                Send(host, "by address", [to]:="Someone <someone@partner.example.com>")
                Send(host, "cc counts", [to]:="Nobody <nobody@example.com>", cc:="Bob Smith <bob@example.com>")
                env.SetSetting("IgnoreCC", "1")
                Send(host, "cc ignored", [to]:="Nobody <nobody@example.com>", cc:="Bob Smith <bob@example.com>")
                Assert.Equal({"by name", "by quoted name", "cc counts"}, Subjects(env, "Sales Archive\Customers"))
                Assert.Equal({"by address"}, Subjects(env, Jane & "\Inbox\Projects"))
                Assert.Equal({"cc ignored"}, Subjects(env, Jane & "\Sent Items"))
                Assert.Empty(watcher.Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub PassesRunInOrderAndSkipsWhatIsNotForThem()
        Run(Sub(env, host, watcher)
                env.SetSetting("Order1", "0")
                env.SetSetting("Order2", "3")
                env.SetSetting("Order3", "2")
                env.SetSetting("K1AssocContactName1", "Bob Smith")
                env.SetSetting("K1AssocFolderCount", "1")
                SetFolder(env, "K1AssocFolder", "1", Jane & "\Inbox\Projects")
                env.SetSetting("BudKeywords", "budget")
                env.SetSetting("BudKeywordFolderCount", "1")
                SetFolder(env, "BudKeywordFolder", "1", Jane & "\Inbox\Budget")
                Send(host, "budget for Bob")
                Send(host, "budget for Carol", [to]:="Carol <carol@example.com>")
                Send(host, "budget meeting", messageClass:="IPM.Schedule.Meeting.Request")
                env.SetSetting("RunNow", "On")
                Send(host, "budget while running now")
                Assert.Equal({"budget for Bob"}, Subjects(env, Jane & "\Inbox\Projects"))
                Assert.Equal({"budget for Carol"}, Subjects(env, Jane & "\Inbox\Budget"))
                Assert.Equal({"budget meeting", "budget while running now"}, Subjects(env, Jane & "\Sent Items"))
                Dim log As String = IO.File.ReadAllText(host.Engine.LogFile)
                Assert.Contains("Reasoning: 1", log)
                Assert.Contains("Reasoning: 3", log)
            End Sub)
    End Sub

    <Fact>
    Public Sub MoveWantedOffCopiesAndAnOwnSaveFolderIsLeftAlone()
        Run(Sub(env, host, watcher)
                SetFolder(env, "MoveToFolder", "", Jane & "\Inbox\Projects")
                env.SetSetting("MoveWanted", "0")
                Send(host, "copied")
                Assert.Equal({"copied"}, Subjects(env, Jane & "\Inbox\Projects"))
                Assert.Equal({"copied"}, Subjects(env, Jane & "\Sent Items"))

                env.SetSetting("MoveWanted", "1")
                Dim item As Object = host.App.CreateItem(Outlook.OlItemType.olMailItem)
                item.Subject = "own folder"
                item.SaveSentMessageFolder = host.App.Session.GetFolderFromID(FolderId(env, Jane & "\Inbox\Budget"))
                item.Send()
                host.AddIn.YSItemEvent(EventSelectors.EventSelectorType.ePollingCreation, item, False, FolderId(env, Jane & "\Sent Items"), StoreId(env, Jane))
                Assert.Equal({"own folder"}, Subjects(env, Jane & "\Inbox\Budget"))
                Assert.Contains("Reasoning: 2", IO.File.ReadAllText(host.Engine.LogFile))
            End Sub)
    End Sub
End Class
