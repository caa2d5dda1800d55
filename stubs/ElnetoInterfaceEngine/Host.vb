' Stand-in for the maker's engine running inside the mail client: the start of both plug-ins. It
' opens the mail client stand-in on the mailbox in OUTLOOK_MAILBOX, writes CurrentProfile,
' creates the add-in by its ProgId, starts it, polls the folders it subscribes to, opens compose
' windows and the options dialog, and shuts the add-in down on exit.
Imports Outlook = Microsoft.Office.Interop.Outlook

Public Class Host
    Inherits Form

    Public Const ProfileName As String = "ElnetoSoftware - Outlook"
    Public ReadOnly App As New Outlook.Application
    Public ReadOnly Engine As New Engine(App)
    Public AddIn As IModuleAPI
    Private WithEvents m_poll As New Timer With {.Interval = 1000}
    Private WithEvents m_newMail As New Button With {.Text = "New Mail", .Dock = DockStyle.Top}
    Private WithEvents m_options As New Button With {.Text = "Options", .Dock = DockStyle.Top}
    Private WithEvents m_quit As New Button With {.Text = "Quit", .Dock = DockStyle.Top}

    <STAThread()> Public Shared Sub Main()
        Application.EnableVisualStyles()
        Dim host As New Host
        host.StartAddIn()
        AddHandler Application.Idle, Sub() EnableWindowsAfterDialogs()
        Application.Run(host)
    End Sub

    ''' <summary>
    ''' Mono leaves the other windows disabled when a modal dialog ends by hiding itself, as the
    ''' add-in's folder picker does; once no dialog is up, the host enables them again.
    ''' </summary>
    Public Shared Sub EnableWindowsAfterDialogs()
        Dim forms As List(Of Form) = Application.OpenForms.Cast(Of Form)().ToList()
        If forms.Any(Function(f) f.Visible AndAlso f.Modal) Then Return
        For Each f As Form In forms.Where(Function(w) Not w.Enabled)
            f.Enabled = True
        Next
    End Sub

    Public Sub New()
        Text = "Mail client (engine host)"
        Size = New Size(280, 150)
        Controls.AddRange({m_quit, m_options, m_newMail})
    End Sub

    ''' <summary>Loads the add-ins of the program folder and starts the add-in.</summary>
    Public Sub StartAddIn()
        SaveSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", ProfileName)
        Dim folder As String = IO.Path.GetDirectoryName(GetType(Host).Assembly.Location)
        For Each dll As String In {"SentOrganizer.dll", "SentOrganizerProp.dll"}
            If IO.File.Exists(IO.Path.Combine(folder, dll)) Then Reflection.Assembly.LoadFrom(IO.Path.Combine(folder, dll))
        Next
        AddIn = CType(CreateObject("CSentOrganizer_NET.CSentOrganizer"), IModuleAPI)
        AddIn.YSStartup(Engine)
        AddIn.YSExplorerOpen(App.ActiveExplorer())
        m_poll.Start()
    End Sub

    Private Sub Poll(ByVal sender As Object, ByVal e As EventArgs) Handles m_poll.Tick
        m_poll.Stop()
        Engine.Poll()
        m_poll.Start()
    End Sub

    ''' <summary>Opens a compose window on a new mail.</summary>
    Public Function NewMail() As ComposeForm
        Dim inspector As New Outlook.Inspector(App.CreateItem(Outlook.OlItemType.olMailItem))
        App.ActiveInspectorWindow = inspector
        AddIn.YSInspectorOpen(inspector)
        Dim compose As New ComposeForm(Me, inspector)
        compose.Show()
        Return compose
    End Function

    ''' <summary>Shows the options page (UC1) in the options dialog.</summary>
    Public Function OpenOptions() As OptionsDialog
        Dim dialog As New OptionsDialog(Me)
        dialog.Show()
        Return dialog
    End Function

    Public Sub Quit()
        m_poll.Stop()
        AddIn.YSShutdown()
    End Sub

    Private Sub NewMailClick(ByVal sender As Object, ByVal e As EventArgs) Handles m_newMail.Click
        NewMail()
    End Sub

    Private Sub OptionsClick(ByVal sender As Object, ByVal e As EventArgs) Handles m_options.Click
        OpenOptions()
    End Sub

    Private Sub QuitClick(ByVal sender As Object, ByVal e As EventArgs) Handles m_quit.Click
        Close()
    End Sub

    Private Sub HostClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Quit()
    End Sub
End Class

''' <summary>The compose window: From, To, CC, BCC, Subject, Body, Send and the add-in's buttons.</summary>
Public Class ComposeForm
    Inherits Form

    Public ReadOnly Inspector As Outlook.Inspector
    Private ReadOnly m_host As Host
    Public ReadOnly Fields As New Dictionary(Of String, TextBox)
    Public ReadOnly SendButton As New Button With {.Text = "Send"}
    Public ReadOnly AddInButtons As New List(Of Button)

    Public Sub New(ByVal host As Host, ByVal inspector As Outlook.Inspector)
        m_host = host
        Me.Inspector = inspector
        Text = "Untitled - Message"
        Size = New Size(520, 420)
        Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 32}
        bar.Controls.Add(SendButton)
        AddHandler SendButton.Click, Sub() SendIt()
        Dim added As List(Of Engine.InspectorButton) = Nothing
        If host.Engine.Buttons.TryGetValue(inspector, added) Then
            For Each b As Engine.InspectorButton In added
                Dim button As New Button With {.Text = b.Caption, .AutoSize = True}
                Dim info As Engine.InspectorButton = b
                AddHandler button.Click, Sub() ButtonAction(info)
                bar.Controls.Add(button)
                AddInButtons.Add(button)
            Next
        End If
        Dim grid As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2}
        grid.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 60))
        grid.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        For Each name As String In {"From", "To", "CC", "BCC", "Subject", "Body"}
            Dim box As New TextBox With {.Dock = DockStyle.Fill, .Multiline = (name = "Body")}
            If name = "Body" Then box.Height = 200
            Fields(name) = box
            grid.Controls.Add(New Label With {.Text = name, .AutoSize = True})
            grid.Controls.Add(box)
        Next
        Fields("From").Text = Outlook.Mailbox.StoreOwner(Outlook.Mailbox.DefaultStoreDir())
        Controls.Add(grid)
        Controls.Add(bar)
    End Sub

    ''' <summary>Puts what is typed into the item.</summary>
    Private Sub UpdateItem()
        Dim item As Object = Inspector.CurrentItem
        item.From = Fields("From").Text
        item.To = Fields("To").Text
        item.CC = Fields("CC").Text
        item.BCC = Fields("BCC").Text
        item.Subject = Fields("Subject").Text
        item.Body = Fields("Body").Text
    End Sub

    Public Sub SendIt()
        UpdateItem()
        Inspector.CurrentItem.Send()
        Close()
    End Sub

    Private Sub ButtonAction(ByVal button As Engine.InspectorButton)
        UpdateItem()
        m_host.App.ActiveInspectorWindow = Inspector
        Dim cancel As Boolean = False
        button.Module_.YSButtonAction(button.ButtonId, cancel)
        Host.EnableWindowsAfterDialogs()
        If Inspector.CurrentItem.Sent Then Close()
    End Sub
End Class

''' <summary>The options dialog that shows the options page with OK, Cancel and Apply.</summary>
Public Class OptionsDialog
    Inherits Form

    Public ReadOnly Page As IModulePropAPI
    Public ReadOnly HotHelp As New Label With {.Dock = DockStyle.Bottom, .Height = 40}
    Public ReadOnly OkButton As New Button With {.Text = "OK"}
    Public ReadOnly CancelButtonControl As New Button With {.Text = "Cancel"}
    Public ReadOnly ApplyButton As New Button With {.Text = "Apply", .Enabled = False}
    Private ReadOnly m_host As Host

    ''' <summary>What the page sees of its host (SetHost).</summary>
    Public Class PageHost
        Private ReadOnly m_dialog As OptionsDialog

        Friend Sub New(ByVal dialog As OptionsDialog)
            m_dialog = dialog
        End Sub

        Public ReadOnly Property OutlookApplication As Outlook.Application
            Get
                Return m_dialog.m_host.App
            End Get
        End Property

        Public Sub SetHotHelp(ByVal text As String, ByVal errorState As Object)
            m_dialog.HotHelp.Text = text
        End Sub

        Public Sub OnStatusChange()
            m_dialog.ApplyButton.Enabled = True
        End Sub
    End Class

    Public Sub New(ByVal host As Host)
        m_host = host
        Text = "Options"
        Page = CType(CreateObject("UC1_NET.UC1"), IModulePropAPI)
        Dim pageControl As Control = CType(Page, Control)
        ClientSize = New Size(pageControl.Width, pageControl.Height + 72)
        pageControl.Dock = DockStyle.Fill
        Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 32, .FlowDirection = FlowDirection.RightToLeft}
        bar.Controls.AddRange({ApplyButton, CancelButtonControl, OkButton})
        Controls.Add(pageControl)
        Controls.Add(HotHelp)
        Controls.Add(bar)
        Page.SetHost(New PageHost(Me))
        Page.LoadValues()
        AddHandler OkButton.Click, Sub()
                                       Page.Apply()
                                       Close()
                                   End Sub
        AddHandler CancelButtonControl.Click, Sub() Close()
        AddHandler ApplyButton.Click, Sub()
                                          Page.Apply()
                                          ApplyButton.Enabled = False
                                      End Sub
    End Sub
End Class
