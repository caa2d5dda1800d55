' Stand-in for the ComponentOne command controls: a C1DockingTab is a WinForms TabControl whose
' C1DockingTabPage pages can leave and rejoin the tab strip, and a C1ContextMenu is a
' ContextMenuStrip built from C1Command objects, attached to controls by a C1CommandHolder.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1Command
    Public Enum VisualStyle
        Custom = 0
        System = 1
        Office2007Blue = 2
        Office2007Silver = 3
        Office2007Black = 4
        Office2010Blue = 5
        Office2010Silver = 6
        Office2010Black = 7
    End Enum

    Public Enum TabStyleEnum
        [Default] = 0
        Office2007 = 1
    End Enum

#Region "Docking tab"
    Public Class C1DockingTab
        Inherits TabControl
        Implements ISupportInitialize

        ' Every page in the order it was added, including those whose tab is hidden.
        Private ReadOnly m_pages As New List(Of C1DockingTabPage)
        Private m_hiding As Boolean

        Public Property TabStyle As TabStyleEnum
        Public Property TabsSpacing As Integer
        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBase As VisualStyle

        Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            Dim page As C1DockingTabPage = TryCast(e.Control, C1DockingTabPage)
            If page IsNot Nothing AndAlso Not m_pages.Contains(page) Then
                m_pages.Add(page)
                page.Owner = Me
            End If
        End Sub

        Protected Overrides Sub OnControlRemoved(ByVal e As ControlEventArgs)
            MyBase.OnControlRemoved(e)
            Dim page As C1DockingTabPage = TryCast(e.Control, C1DockingTabPage)
            If page IsNot Nothing AndAlso Not m_hiding Then
                m_pages.Remove(page)
                page.Owner = Nothing
            End If
        End Sub

        ' Takes the page off the tab strip, or puts it back among the shown pages in its place. The
        ' selected page stays selected unless it is the one taken off.
        Friend Sub ShowPage(ByVal page As C1DockingTabPage, ByVal shown As Boolean)
            If shown = TabPages.Contains(page) Then Return
            Dim selected As TabPage = SelectedTab
            If shown Then
                Dim index As Integer = 0
                For Each other As C1DockingTabPage In m_pages
                    If other Is page Then Exit For
                    If TabPages.Contains(other) Then index += 1
                Next
                TabPages.Insert(index, page)
            Else
                m_hiding = True
                Try
                    TabPages.Remove(page)
                Finally
                    m_hiding = False
                End Try
            End If
            If selected IsNot Nothing AndAlso TabPages.Contains(selected) Then SelectedTab = selected
            ' Mono leaves the page it selects in place of a removed one hidden (and its TabPage.Visible
            ' setter does nothing, hence Control's).
            Dim current As TabPage = SelectedTab
            For Each shownPage As TabPage In TabPages
                DirectCast(shownPage, Control).Visible = shownPage Is current
            Next
        End Sub

        ' Nothing is deferred while the designer sets the properties.
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class C1DockingTabPage
        Inherits TabPage

        Private m_tabVisible As Boolean = True
        Friend Owner As C1DockingTab

        Public Property TabVisible As Boolean
            Get
                Return m_tabVisible
            End Get
            Set(ByVal value As Boolean)
                m_tabVisible = value
                If Owner IsNot Nothing Then Owner.ShowPage(Me, value)
            End Set
        End Property
    End Class
#End Region

#Region "Commands and context menus"
    Public Delegate Sub ClickEventHandler(ByVal sender As Object, ByVal e As ClickEventArgs)
    Public Delegate Sub CommandStateQueryEventHandler(ByVal sender As Object, ByVal e As CommandStateQueryEventArgs)

    ''' <summary>Where a command was invoked: the control its context menu opened on.</summary>
    Public Class ContextInfo
        Private ReadOnly m_source As Control

        Friend Sub New(ByVal source As Control)
            m_source = source
        End Sub

        Public ReadOnly Property Source As Control
            Get
                Return m_source
            End Get
        End Property
    End Class

    Public Class ClickEventArgs
        Inherits EventArgs

        Private ReadOnly m_contextInfo As ContextInfo

        Friend Sub New(ByVal contextInfo As ContextInfo)
            m_contextInfo = contextInfo
        End Sub

        Public ReadOnly Property ContextInfo As ContextInfo
            Get
                Return m_contextInfo
            End Get
        End Property
    End Class

    Public Class CommandStateQueryEventArgs
        Inherits EventArgs

        Public Property Enabled As Boolean = True
    End Class

    Public Class C1Command
        Inherits Component

        Public Property Text As String = ""
        Public Property Shortcut As Shortcut = Shortcut.None

        Public Event Click As ClickEventHandler
        Public Event CommandStateQuery As CommandStateQueryEventHandler

        ' Asks the handlers whether the command is enabled now.
        Friend Function QueryEnabled() As Boolean
            Dim e As New CommandStateQueryEventArgs
            RaiseEvent CommandStateQuery(Me, e)
            Return e.Enabled
        End Function

        Friend Sub Invoke(ByVal source As Control)
            RaiseEvent Click(Me, New ClickEventArgs(New ContextInfo(source)))
        End Sub
    End Class

    Public Class C1CommandLink
        Private ReadOnly m_command As C1Command

        Public Sub New(ByVal command As C1Command)
            m_command = command
        End Sub

        Public ReadOnly Property Command As C1Command
            Get
                Return m_command
            End Get
        End Property
    End Class

    Public Class C1CommandLinks
        Inherits System.Collections.ObjectModel.Collection(Of C1CommandLink)
    End Class

    ''' <summary>
    ''' A context menu of the linked commands. Attached to a control it becomes the control's
    ''' ContextMenuStrip, so a right-click opens it (ShowContextMenu opens it from code); before it
    ''' opens every command is asked whether it is enabled, and a chosen command's Click gets the
    ''' control the menu opened on. While the control has the focus, a command's Shortcut invokes
    ''' it the same way.
    ''' </summary>
    Public Class C1ContextMenu
        Inherits C1Command

        Private ReadOnly m_links As New C1CommandLinks
        Private ReadOnly m_strip As New ContextMenuStrip
        ' The control that ShowContextMenu is opening the menu on.
        Private m_showingOn As Control

        Public Sub New()
            m_strip.Tag = Me
            AddHandler m_strip.Opening, AddressOf StripOpening
        End Sub

        Public ReadOnly Property CommandLinks As C1CommandLinks
            Get
                Return m_links
            End Get
        End Property

        Friend Sub Attach(ByVal control As Control)
            Dim previous As C1ContextMenu = If(control.ContextMenuStrip Is Nothing, Nothing, TryCast(control.ContextMenuStrip.Tag, C1ContextMenu))
            If previous IsNot Nothing Then previous.Detach(control)
            control.ContextMenuStrip = m_strip
            AddHandler control.KeyDown, AddressOf ControlKeyDown
        End Sub

        Friend Sub Detach(ByVal control As Control)
            RemoveHandler control.KeyDown, AddressOf ControlKeyDown
            If control.ContextMenuStrip Is m_strip Then control.ContextMenuStrip = Nothing
        End Sub

        ' Opens the menu at a point of the control (client coordinates), as a right-click there does.
        Public Sub ShowContextMenu(ByVal control As Control, ByVal pos As Point)
            m_showingOn = control
            Try
                m_strip.Show(control, pos)
            Finally
                m_showingOn = Nothing
            End Try
        End Sub

        Private Sub ControlKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            For Each link As C1CommandLink In m_links
                Dim command As C1Command = link.Command
                If command.Shortcut <> Shortcut.None AndAlso CType(command.Shortcut, Keys) = e.KeyData Then
                    e.Handled = True
                    e.SuppressKeyPress = True
                    If command.QueryEnabled() Then command.Invoke(CType(sender, Control))
                    Return
                End If
            Next
        End Sub

        ' Rebuilds the items from the links each time, so they show the commands as they are now.
        Private Sub StripOpening(ByVal sender As Object, ByVal e As CancelEventArgs)
            ' A right-click sets SourceControl (Mono's Show from code does not, hence ShowContextMenu).
            Dim source As Control = If(m_showingOn, m_strip.SourceControl)
            Dim oldItems As New List(Of ToolStripItem)
            For Each item As ToolStripItem In m_strip.Items
                oldItems.Add(item)
            Next
            m_strip.Items.Clear()
            For Each item As ToolStripItem In oldItems
                item.Dispose()
            Next
            For Each link As C1CommandLink In m_links
                Dim command As C1Command = link.Command
                Dim item As New ToolStripMenuItem(command.Text)
                If command.Shortcut <> Shortcut.None Then
                    item.ShortcutKeyDisplayString = New KeysConverter().ConvertToString(CType(command.Shortcut, Keys))
                End If
                item.Enabled = command.QueryEnabled()
                AddHandler item.Click, Sub() command.Invoke(source)
                m_strip.Items.Add(item)
            Next
            e.Cancel = m_strip.Items.Count = 0
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then m_strip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>Makes the commands of a form or user control and attaches context menus to its controls.</summary>
    Public Class C1CommandHolder
        Inherits Component

        Private ReadOnly m_commands As New List(Of C1Command)

        Public Shared Function CreateCommandHolder(ByVal owner As Control) As C1CommandHolder
            Dim holder As New C1CommandHolder
            AddHandler owner.Disposed, Sub() holder.Dispose()
            Return holder
        End Function

        Public Function CreateCommand() As C1Command
            Return CreateCommand(GetType(C1Command))
        End Function

        Public Function CreateCommand(ByVal commandType As Type) As C1Command
            Dim command As C1Command = CType(Activator.CreateInstance(commandType), C1Command)
            m_commands.Add(command)
            Return command
        End Function

        Public Sub SetC1ContextMenu(ByVal control As Control, ByVal menu As C1ContextMenu)
            menu.Attach(control)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                For Each command As C1Command In m_commands
                    command.Dispose()
                Next
                m_commands.Clear()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class
#End Region
End Namespace
