Imports UpdateIndex

''' <summary>
''' Each test builds a mailbox, runs the index form on the UI thread until it closes, and then
''' checks the index file, the status lines and the settings.
''' </summary>
Public Class UpdateIndexTests
    Private Shared Function MakeMailbox(ByVal env As TestEnv) As String
        ' The "&" and the apostrophe in this folder name test escaping: the rows expect "&amp;"
        ' and "Chr$(39)".
        env.AddStore("Mailbox - Jane Doe", "Jane Doe <jane@example.com>", True, "Inbox\Projects\R&D's Plans", "Sent Items", "Deleted Items")
        env.AddStore("Sales Archive", "Sales Team <sales@example.com>", False, "Customers")
        ' The rebuild starts from the template the add-in's first run would have copied.
        env.CopyIndexTemplate()
        ' With this at 0, the scan stops and says Cancelled, as a later test shows.
        env.SetSetting("KeepGoingWanted", "1")
        env.SetSetting("UpdateIndexVisible", "1")
        ' Path of the index file the rebuild writes.
        Return env.AppData & "MyFolderList.xml"
    End Function

    ''' <summary>Runs the main form as the program does, calling during once the rebuild has started.</summary>
    Friend Shared Function RunMainForm(ByVal watcher As DialogWatcher, Optional ByVal during As Action(Of frmMain) = Nothing) As List(Of String)
        ' Collects the status label texts and visibility changes in the order they happen.
        Dim seen As New List(Of String)
        Dim form As New frmMain
        AddHandler form.lblStoreCount.TextChanged, Sub() seen.Add(form.lblStoreCount.Text)
        AddHandler form.lblFolderCount.TextChanged, Sub() seen.Add(form.lblFolderCount.Text)
        AddHandler form.lblWorkingOn.TextChanged, Sub() seen.Add(form.lblWorkingOn.Text)
        AddHandler form.VisibleChanged, Sub() seen.Add("Visible=" & form.Visible)
        ' During runs on each change of the store label to "Store: 1 of 2", which is while the
        ' first store is scanned.
        If during IsNot Nothing Then AddHandler form.lblStoreCount.TextChanged, Sub()
                                                                                If form.lblStoreCount.Text = "Store: 1 of 2" Then during(form)
                                                                            End Sub
        Dim closed As Boolean
        AddHandler form.FormClosed, Sub() closed = True
        form.Show()
        ' Pumps messages until the form closes itself. This also lets the watcher's timer answer
        ' message boxes on this thread.
        Do Until closed
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
        Return seen
    End Function

    <Fact>
    Public Sub RebuildWritesOneRowPerFolderThenSaysDoneAndCloses()
        RunInEnv(Sub(env, watcher)
            Dim index As String = MakeMailbox(env)
            Dim seen As List(Of String) = RunMainForm(watcher)

            ' Only the row lines are compared: folders in each store sorted by name, depth first,
            ' Jane's store before Sales Archive.
            Dim rows As String() = IO.File.ReadAllLines(index).Where(Function(l) l.Contains("<z:row")).ToArray()
            Assert.Equal({
                vbTab & "<z:row FullName='Deleted Items' FolderPath='\\Mailbox - Jane Doe\Deleted Items' rs:forcenull='InternetCodepage'/>",
                vbTab & "<z:row FullName='Inbox' FolderPath='\\Mailbox - Jane Doe\Inbox' rs:forcenull='InternetCodepage'/>",
                vbTab & "<z:row FullName='Projects' FolderPath='\\Mailbox - Jane Doe\Inbox\Projects' rs:forcenull='InternetCodepage'/>",
                vbTab & "<z:row FullName='R&amp;DChr$(39)s Plans' FolderPath='\\Mailbox - Jane Doe\Inbox\Projects\R&amp;DChr$(39)s Plans' rs:forcenull='InternetCodepage'/>",
                vbTab & "<z:row FullName='Sent Items' FolderPath='\\Mailbox - Jane Doe\Sent Items' rs:forcenull='InternetCodepage'/>",
                vbTab & "<z:row FullName='Customers' FolderPath='\\Sales Archive\Customers' rs:forcenull='InternetCodepage'/>"}, rows)
            ' The finished index no longer holds the template's marker text.
            Assert.DoesNotContain("*** My Folder List ***", IO.File.ReadAllText(index))
            Assert.Contains("Store: 2 of 2", seen)
            ' This count matches the three top-level folders of Jane's store, while the rows also
            ' list subfolders.
            Assert.Contains("Folder: 3 of 3", seen)
            ' The last Done or Cancelled status decides the outcome.
            Assert.Equal("Done.  The index was rebuilt successfully.", seen.Last(Function(s) s.StartsWith("Done") OrElse s.StartsWith("Cancelled")))
            Assert.Equal("1", env.Setting("LoadRefreshWanted"))
            Assert.Equal("0", env.Setting("RebuildingIndexStatus"))
            ' The process priority goes to Windows calls that are not to be had here: reported, and the run goes on.
            Assert.Contains("SentOrganizer.ProcessPrioritySet", watcher.Messages)
        End Sub)
    End Sub

    <Fact>
    Public Sub PublicFoldersAreSkippedUnlessWanted()
        RunInEnv(Sub(env, watcher)
            Dim index As String = MakeMailbox(env)
            env.AddStore("Public Folders", "Public Folders <public@example.com>", False, "All Public Folders\Announcements")
            RunMainForm(watcher)
            ' MakeMailbox leaves IndexPublicFoldersWanted unset, so the Public Folders store is
            ' skipped.
            Assert.DoesNotContain("Announcements", IO.File.ReadAllText(index))

            ' Set again before the second run, so whatever the first run left cannot stop it.
            env.SetSetting("KeepGoingWanted", "1")
            env.SetSetting("IndexPublicFoldersWanted", "1")
            RunMainForm(watcher)
            Assert.Contains("FullName='Announcements' FolderPath='\\Public Folders\All Public Folders\Announcements'", IO.File.ReadAllText(index))
        End Sub)
    End Sub

    <Fact>
    Public Sub CancelDuringARunLeavesTheIndexUnwritten()
        RunInEnv(Sub(env, watcher)
            Dim index As String = MakeMailbox(env)
            ' Cancelled while Inbox, which has subfolders, is worked on.
            RunMainForm(watcher, Sub(form) AddHandler form.lblWorkingOn.TextChanged, Sub()
                                                                                      ' The click is queued with BeginInvoke, so it runs
                                                                                      ' after this handler returns, while Inbox's
                                                                                      ' subfolders are still to come.
                                                                                      If form.lblWorkingOn.Text.EndsWith("\Inbox") Then form.BeginInvoke(New Action(Sub() form.cmdCancel.PerformClick()))
                                                                                  End Sub)
            ' A cancelled rebuild writes no index file at all.
            Assert.False(IO.File.Exists(index))
            ' The priority report is the only message box, so cancelling shows none.
            Assert.Equal({"SentOrganizer.ProcessPrioritySet"}, watcher.Messages)
        End Sub)
    End Sub

    <Fact>
    Public Sub KeepGoingWantedOffStopsTheScanAndSaysCancelled()
        RunInEnv(Sub(env, watcher)
            Dim index As String = MakeMailbox(env)
            ' With this at 0, the scan stops before the index is written.
            env.SetSetting("KeepGoingWanted", "0")
            Dim seen As List(Of String) = RunMainForm(watcher)
            Assert.False(IO.File.Exists(index))
            Assert.Equal("Cancelled.  The index was not updated.", seen.Last(Function(s) s.StartsWith("Done") OrElse s.StartsWith("Cancelled")))
        End Sub)
    End Sub

    <Fact>
    Public Sub HideKeepsTheWindowHiddenWhileTheRebuildGoesOn()
        RunInEnv(Sub(env, watcher)
            Dim index As String = MakeMailbox(env)
            ' Hide is clicked once the first store is being scanned.
            Dim seen As List(Of String) = RunMainForm(watcher, Sub(form) form.BeginInvoke(New Action(Sub() form.cmdHide.PerformClick())))
            Assert.Equal("Visible=False", seen.Last(Function(s) s.StartsWith("Visible")))
            ' After the first hide, the window never shows again.
            Assert.DoesNotContain("Visible=True", seen.SkipWhile(Function(s) s <> "Visible=False"))
            Assert.Equal("0", env.Setting("UpdateIndexVisible"))
            ' Hidden or not, the rebuild still writes all six rows.
            Assert.Equal(6, IO.File.ReadAllLines(index).Count(Function(l) l.Contains("<z:row")))
        End Sub)
    End Sub
End Class
