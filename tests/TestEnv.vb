' A fresh world for each test: its own settings, app data folder and mailbox in a temporary
' folder, never the user's.
Imports System.Reflection
Imports ElnetoShared

Public Class TestEnv
    Implements IDisposable

    Public ReadOnly Folder As String
    Public ReadOnly MailboxRoot As String

    Shared Sub New()
        ' Mono keeps CurrentUser settings under $HOME; point its store at a temporary folder.
        Dim registry As String = IO.Path.Combine(IO.Path.GetTempPath(), "so-tests-registry-" & Process.GetCurrentProcess().Id)
        Dim handler As Type = GetType(Microsoft.Win32.Registry).Assembly.GetType("Microsoft.Win32.KeyHandler")
        handler.GetField("user_store", BindingFlags.Static Or BindingFlags.NonPublic).SetValue(Nothing, registry)
        handler.GetField("machine_store", BindingFlags.Static Or BindingFlags.NonPublic).SetValue(Nothing, registry)
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", registry)
    End Sub

    Public Sub New()
        Folder = IO.Path.Combine(IO.Path.GetTempPath(), "so-test-" & Guid.NewGuid().ToString("N"))
        MailboxRoot = IO.Path.Combine(Folder, "mailbox")
        IO.Directory.CreateDirectory(MailboxRoot)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", IO.Path.Combine(Folder, "config"))
        Environment.SetEnvironmentVariable("OUTLOOK_MAILBOX", MailboxRoot)
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\VB and VBA Program Settings", False)
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\Microsoft\Office", False)
        SaveSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", ElnetoInterfaceEngine.Host.ProfileName)
    End Sub

    Public ReadOnly Property AppData As String
        Get
            Return CYSUtil.YSUtil_GetAppDataFolder()
        End Get
    End Property

    ''' <summary>Makes a store with the given folders (paths below the store, "\" between levels).</summary>
    Public Function AddStore(ByVal name As String, ByVal owner As String, ByVal isDefault As Boolean, ParamArray folders As String()) As String
        Dim dir As String = IO.Path.Combine(MailboxRoot, name)
        IO.Directory.CreateDirectory(dir)
        IO.File.WriteAllText(IO.Path.Combine(dir, "store.txt"), "Owner: " & owner & vbLf & If(isDefault, "Default: yes" & vbLf, ""))
        For Each f As String In folders
            IO.Directory.CreateDirectory(IO.Path.Combine(dir, f.Replace("\"c, IO.Path.DirectorySeparatorChar)))
        Next
        Return dir
    End Function

    ''' <summary>Writes an item file (header lines, a blank line, the body) into a mailbox folder.</summary>
    Public Function AddItem(ByVal folder As String, ByVal body As String, ParamArray headers As String()) As String
        Dim file As String = IO.Path.Combine(MailboxRoot, folder.Replace("\"c, IO.Path.DirectorySeparatorChar), Guid.NewGuid().ToString("N") & ".txt")
        IO.File.WriteAllText(file, String.Join(vbLf, headers) & vbLf & vbLf & body)
        Return file
    End Function

    Public Function ItemsIn(ByVal folder As String) As String()
        Return IO.Directory.GetFiles(IO.Path.Combine(MailboxRoot, folder.Replace("\"c, IO.Path.DirectorySeparatorChar)))
    End Function

    ''' <summary>The subjects of the items in a mailbox folder, sorted.</summary>
    Public Function Subjects(ByVal folder As String) As String()
        Return ItemsIn(folder).Select(Function(f) Microsoft.Office.Interop.Outlook.MailItem.Load(f).Subject).OrderBy(Function(s) s).ToArray()
    End Function

    ''' <summary>The entry id of a mailbox folder ("Store\Folder").</summary>
    Public Function FolderId(ByVal folder As String) As String
        Return Microsoft.Office.Interop.Outlook.Mailbox.IdOf(IO.Path.Combine(MailboxRoot, folder.Replace("\"c, IO.Path.DirectorySeparatorChar)))
    End Function

    ''' <summary>The store id of the store a mailbox folder ("Store\Folder") is in.</summary>
    Public Function StoreId(ByVal folder As String) As String
        Return FolderId(folder.Split("\"c)(0))
    End Function

    Public Sub SetSetting(ByVal key As String, ByVal value As String)
        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "SentOrganizer", key, value)
    End Sub

    Public Function Setting(ByVal key As String) As String
        Return GetSetting(CYSUtil.YSUtil_GetAppTitle(), "SentOrganizer", key, "")
    End Function

    ''' <summary>Puts the index template where the add-in's first run puts it.</summary>
    Public Sub CopyIndexTemplate()
        IO.File.Copy(IO.Path.Combine(My.Application.Info.DirectoryPath, "FolderList.xml"), AppData & "FolderList.xml", True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            IO.Directory.Delete(Folder, True)
        Catch
        End Try
    End Sub
End Class

''' <summary>
''' Watches the forms that open while a test runs the program's own message loop: message boxes
''' are answered with OK and their titles kept, and each form that shows goes to OnForm.
''' </summary>
Public Class DialogWatcher
    Implements IDisposable

    Private WithEvents m_timer As New Timer With {.Interval = 50, .Enabled = True}
    Private ReadOnly m_seen As New HashSet(Of Form)
    Public ReadOnly Messages As New List(Of String)
    Public OnForm As Action(Of Form)

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_timer.Tick
        Dim open As List(Of Form) = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToList()
        m_seen.RemoveWhere(Function(f) Not open.Contains(f))
        For Each f As Form In open
            If Not m_seen.Add(f) Then Continue For
            AddHandler f.VisibleChanged, Sub() If Not f.Visible Then m_seen.Remove(f)
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(f.Text)
                f.DialogResult = DialogResult.OK
                f.Close()
            ElseIf OnForm IsNot Nothing Then
                ' Outside the tick, so that the timer goes on while a dialog opened here is shown.
                Dim handler As Action(Of Form) = OnForm
                f.BeginInvoke(New Action(Sub() handler(f)))
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_timer.Dispose()
    End Sub
End Class

''' <summary>
''' Mono's forms live on the one thread that first used them: every test that shows a form runs
''' its body there, one at a time.
''' </summary>
Public Module Ui
    Private ReadOnly m_work As New Concurrent.BlockingCollection(Of Action)
    Private ReadOnly m_thread As Threading.Thread = StartThread()

    Private Function StartThread() As Threading.Thread
        Dim t As New Threading.Thread(Sub()
                                          For Each work As Action In m_work.GetConsumingEnumerable()
                                              work()
                                          Next
                                      End Sub)
        t.IsBackground = True
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        Return t
    End Function

    ''' <summary>Runs a test body on the UI thread with its own TestEnv and DialogWatcher.</summary>
    Public Sub RunInEnv(ByVal body As Action(Of TestEnv, DialogWatcher))
        RunOnUi(Sub()
                    Using env As New TestEnv, watcher As New DialogWatcher
                        body(env, watcher)
                    End Using
                End Sub)
    End Sub

    Public Sub RunOnUi(ByVal body As Action)
        Dim failure As Exception = Nothing
        Using done As New Threading.ManualResetEventSlim()
            m_work.Add(Sub()
                           Try
                               body()
                           Catch ex As Exception
                               failure = ex
                           Finally
                               done.Set()
                           End Try
                       End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub
End Module
