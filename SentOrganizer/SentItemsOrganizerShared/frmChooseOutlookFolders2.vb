' Lets the user choose one or several Outlook folders and returns them in folderList as CFolder
' entries holding name, EntryID and StoreID. The caller sets Application, folderList, emailTo,
' emailSubject and SingleFolderOnly, then calls ShowIt. ShowIt either opens Outlook's own picker
' or fills a lazily loaded tree of MAPI folders, then shows this form non-modally and waits until
' a button, a tree double-click or a recent-folder double-click clears m_keepGoing. ShowIt then
' builds the list from the selected or checked nodes and records the chosen path in fifteen
' registry-held recent slots. The tree survives between calls.
#Region "  Imports  " 


Imports System.ComponentModel
Imports SentOrganizer.SentItemsOrganizerShared
Imports ElnetoShared

Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports ADODB

#End Region    ' Imports

Namespace SentItemsOrganizerShared
''' <summary>
''' Every tree node uses its Outlook EntryID as its Name (the node key) and has a Tag of the form
''' level:StoreID. Stores at the root are level 1, and each child is one more than its parent.
''' ExtractLevel and ExtractStoreId split that Tag, and GetFolder and GetOutlookFolder resolve the
''' Outlook folder again from the Name and the StoreID in the Tag.
''' </summary>
Public Class frmChooseOutlookFolders2
    '
    '#################################################################################################################
    ' THINGS THAT HAVE BEEN CHANGED FROM THE ORIGINAL frmChooseOutlookFolders CODE
    '-----------------------------------------------------------------------------------------------------------------
    '1. Variable m_masterLevel added and some of the logic around the level control has been changed and removed.
    '   This was to fix some bug.
    '
    '  SECTION CONSTANT FOR SIO
    Const m_section As String = "SentOrganizer"
    '#################################################################################################################
    '
    Const m_engineSection As String = "ElnetoSoftware"
    ' Local variables to Form:
    Private m_nameSpace As Outlook.NameSpace
    ''' <summary>
    ''' The node last selected in the tree. New Folder creates the subfolder under it.
    ''' </summary>
    Private m_node As TreeNode
    Private m_parent As TreeNode
    Private m_folderIndex As Integer
    ''' <summary>
    ''' Serves as both input and result. When ShowIt has not yet had an OK on this instance, it
    ''' reads Count: an empty list lets the Inbox be checked, and in multi-folder mode matching
    ''' entries preselect checked nodes. So it must hold a Collection at that point. ShowIt,
    ''' NativePickFolder and the MRU handlers replace it with a new Collection of CFolder holding
    ''' the choice.
    ''' </summary>
    Private m_folderList As Collection
    ''' <summary>
    ''' Decides how ShowIt builds its result. True takes only the selected node. False takes every
    ''' checked node, plus all Outlook subfolders of qualifying checked nodes whose children were
    ''' never loaded. It also gates the child-check cascade in TreeView1_AfterCheck.
    ''' </summary>
    Private m_singleFolderOnly As Boolean
    Private m_emailTo As String
    Private m_emailSubject As String
    ''' <summary>
    ''' Set by Cancel; ShowIt then leaves m_folderList exactly as it came in and returns False.
    ''' </summary>
    Private m_cancelled As Boolean
    ''' <summary>
    ''' Set by the Delete button. ShowIt tests it before m_pickedMRU and m_cancelled, and returns
    ''' only the default Deleted Items folder.
    ''' </summary>
    Private m_deleted As Boolean
    ''' <summary>
    ''' Set by an MRU double-click, whose handler has already built m_folderList. ShowIt then
    ''' returns True without reading the tree or touching the MRU slots.
    ''' </summary>
    Private m_pickedMRU As Boolean
    ''' <summary>
    ''' True only when Me.Show failed inside ShowIt; cleared at the start of every ShowIt.
    ''' </summary>
    Private m_errorOccurred As Boolean
    Private m_level As Integer
    ''' <summary>
    ''' Deepest tree level that GetFolderNames may add. ShowIt starts it at 2 (stores plus one
    ''' level) when it builds a fresh tree. TreeView1_AfterExpand raises it to the expanded node's
    ''' level plus 2, and FetchNode lowers it only while it loads one level. Otherwise it keeps
    ''' whatever value was set last.
    ''' </summary>
    Private m_masterLevel As Integer
    ''' <summary>
    ''' Outlook major version as text, set by the Application setter. LoadImageList picks its bitmap
    ''' set from it.
    ''' </summary>
    Private m_olVersion As String
    ''' <summary>
    ''' Set only after every bitmap has loaded, so a failed load is tried again on the next ShowIt.
    ''' </summary>
    Private m_imageListLoaded As Boolean
    ''' <summary>
    ''' Backslash-separated FullPath of the first node taken on the last OK; empty until then. While
    ''' it is non-empty, ShowIt skips Inbox marking and list preselection and reopens this path in
    ''' the tree instead.
    ''' </summary>
    Private m_lastFolderChosen As String
    ''' <summary>
    ''' Flag for the wait loop in ShowIt. ShowIt sets it True just before showing the form. The OK,
    ''' Cancel, Delete, tree double-click and MRU double-click handlers clear it to give control
    ''' back to ShowIt.
    ''' </summary>
    Private m_keepGoing As Boolean
    ''' <summary>
    ''' Kernel sleep used between DoEvents calls in the wait loop of ShowIt, so the loop does not
    ''' spin the CPU. It blocks the UI thread for the whole interval.
    ''' </summary>
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)


    '
    '   Set Outlook Application object for Namespace access
    '
    Public WriteOnly Property Application() As Outlook.Application
        Set(ByVal Value As Outlook.Application)
            ' Version strings start with the major number, e.g. "9.0.0.1234" gives "9" and
            ' "11.0.0.8000" gives "11". Version 9 needs a one-character take because Left with 2
            ' would give "9.".
            m_olVersion = Value.Version
            If Strings.Left(m_olVersion, 1) = "9" Then
                m_olVersion = "9"
            Else
                m_olVersion = Strings.Left(m_olVersion, 2)
            End If

            m_nameSpace = Nothing
            ' Every folder lookup in this form goes through this MAPI namespace. Until this setter
            ' has run it is Nothing, and the custom-window path of ShowIt exits early.
            m_nameSpace = Value.GetNamespace("MAPI")
        End Set
    End Property

    Public ReadOnly Property ErrorOccurred() As Boolean
        Get
            ErrorOccurred = m_errorOccurred
        End Get
    End Property

    '
    '   Supply or retrieve back PST Folder list as a Collection
    '
    Public Property folderList() As Collection
        Get
            folderList = m_folderList
        End Get
        Set(ByVal Value As Collection)
            m_folderList = Value
        End Set
    End Property
    '
    '   Pass in original e-mail to:   fields for processing
    '
    Public Property emailTo() As String
        Get
            emailTo = m_emailTo
        End Get
        Set(ByVal Value As String)
            m_emailTo = Value
        End Set
    End Property
    '
    '   Pass in original subject: field of e-mail
    '
    Public Property emailSubject() As String
        Get
            emailSubject = m_emailSubject
        End Get
        Set(ByVal Value As String)
            m_emailSubject = Value
        End Set
    End Property
    '
    '   If true, only retrieve a single PST folder.
    '   If false, changes title bar to indicate single folder
    Public Property SingleFolderOnly() As Boolean
        Get
            SingleFolderOnly = m_singleFolderOnly
        End Get
        Set(ByVal Value As Boolean)
            m_singleFolderOnly = Value
            If m_singleFolderOnly Then
                ' 350 twips are converted with the form's horizontal DPI: at 96 DPI, 350*96/1440 =
                ' 23.3, which CInt makes 23 pixels. Both branches lay the tree out the same way;
                ' only multi-folder mode turns on checkboxes and changes the caption.
                TreeView1.Indent = TwipsToPixelsX(350)
                TreeView1.CheckBoxes = False
                TreeView1.Sorted = False
                TreeView1.ShowRootLines = True
            Else
                TreeView1.Indent = TwipsToPixelsX(350)
                Me.Text = "Choose Folder(s)"
                TreeView1.CheckBoxes = True
                TreeView1.Sorted = False
                TreeView1.ShowRootLines = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Hides rather than closes, so the form keeps the tree and its loaded folders for the next
    ''' ShowIt on the same instance.
    ''' </summary>
    Public Sub HideIt()
        Me.Hide()
    End Sub
    ''' <summary>
    ''' After this, the custom-window path of ShowIt exits early until Application is set again.
    ''' folderList must also be set again before a ShowIt that reads its Count.
    ''' </summary>
    Public Sub Terminate()
        m_nameSpace = Nothing
        m_node = Nothing
        m_parent = Nothing
        m_folderList = Nothing
    End Sub
    ''' <summary>
    ''' Twips are 1/1440 inch, so pixels = twips × DpiX / 1440. A Graphics is created from this form
    ''' only to read DpiX and is then disposed. On failure it shows the reason and the input value
    ''' in two message boxes and returns 0.
    ''' </summary>
    Private Function TwipsToPixelsX(ByVal Twips As Integer) As Integer
        On Error GoTo ErrHandler
        Dim g As Graphics
        TwipsToPixelsX = 0
        g = Me.CreateGraphics
        TwipsToPixelsX = CInt(Twips * g.DpiX / 1440)
        g.Dispose()
        Exit Function
ErrHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.TwipsToPixelsX")
        CYSUtil.YSUtil_MsgBox("Twips: " & Twips, MsgBoxResult.Ok, "SentOrganizer.TwipsToPixelsX")
    End Function
    '
    '   Choose left of folder names or right side of folder names...
    '
    Private Sub chkShowRights_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles chkShowRights.CheckStateChanged
        ' Any state other than Unchecked, Indeterminate included, scrolls the MRU boxes to their
        ' right ends.
        If chkShowRights.CheckState <> System.Windows.Forms.CheckState.Unchecked Then
            ShowRights()
        Else
            ShowLefts()
        End If
        ' Stored as the numeric CheckState (0 for Unchecked, 1 for Checked). ShowIt reads it back
        ' with CInt and casts it to CheckState.
        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "ShowRightsWanted", CStr(chkShowRights.CheckState))
    End Sub
    '
    '    Ok and Cancel buttons...
    '
    'UPGRADE_WARNING: Event cmdOk.Click may fire when form is initialized.
    Private Sub cmdOk_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        ' Clearing m_keepGoing ends the wait loop in ShowIt. ShowIt then reads the tree, which is
        ' still intact because the form is only hidden.
        m_cancelled = False
        m_keepGoing = False
        Call HideIt()
    End Sub
    'UPGRADE_WARNING: Event cmdCancel.Click may fire when form is initialized.
    Private Sub cmdCancel_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' ShowIt sees m_cancelled and returns False without rebuilding m_folderList.
        m_cancelled = True
        m_keepGoing = False
        Call HideIt()
    End Sub
    'UPGRADE_WARNING: Event cmdDeleteTheEmail.Click may fire when form is initialized.
    Private Sub cmdDeleteTheEmail_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdDeleteTheEmail.Click
        ' ShowIt tests m_deleted first and returns the default Deleted Items folder as the single
        ' result, whatever is checked in the tree.
        m_deleted = True
        m_cancelled = False
        m_keepGoing = False
        Call HideIt()
    End Sub
    '
    '  New Folder Button
    '
    'UPGRADE_WARNING: Event cmdNewFolder.Click may fire when form is initialized.
    Private Sub cmdNewFolder_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdNewFolder.Click
        ' Creates an Outlook subfolder under the last selected node (m_node) and inserts it into
        ' the tree without reloading. If nothing has been selected yet, m_node is Nothing, the
        ' first property read jumps to the handler, and the message shows step 2. iErrorNumber
        ' records the last step reached for that message.
        On Error GoTo ErrHandler
        Dim iErrorNumber As Integer = 2
        Dim iPstLevel As Integer
        Dim node As TreeNode
        Dim imageKey As String
        Dim newFolderFromForm As frmNewOutlookFolder2
        Dim folder As Outlook.MAPIFolder
        Dim parentFolder As Outlook.MAPIFolder
        Dim newFolderName As String
        Dim newFolderEntryId As String
        Dim cfTemp As New CFolder

        cfTemp.Name = m_node.Text
        cfTemp.EntryId = m_node.Name
        ' The Tag holds level:StoreID, so a Tag of "2:ABC" gives StoreID "ABC" here and level 2 on
        ' the next line.
        cfTemp.StoreId = ExtractStoreId(CStr(m_node.Tag))
        iPstLevel = CInt(ExtractLevel(CStr(m_node.Tag)))
        iErrorNumber = 4

        newFolderFromForm = New frmNewOutlookFolder2
        ' Returns Nothing if Outlook cannot resolve the IDs. In that case no dialog is shown and
        ' no folder is created.
        parentFolder = GetFolder(cfTemp.EntryId, cfTemp.StoreId)
        If parentFolder IsNot Nothing Then
            ' Set the PST folder holds type
            If parentFolder.DefaultItemType = Outlook.OlItemType.olAppointmentItem Then
                newFolderFromForm.lblNewOutlookFolderHolds.Text = "Appointment Items"
            ElseIf parentFolder.DefaultItemType = Outlook.OlItemType.olContactItem Then
                newFolderFromForm.lblNewOutlookFolderHolds.Text = "Contact Items"
            ElseIf parentFolder.DefaultItemType = Outlook.OlItemType.olJournalItem Then
                newFolderFromForm.lblNewOutlookFolderHolds.Text = "Journal Items"
            ElseIf parentFolder.DefaultItemType = Outlook.OlItemType.olMailItem Then
                newFolderFromForm.lblNewOutlookFolderHolds.Text = "Mail Items"
            ElseIf parentFolder.DefaultItemType = Outlook.OlItemType.olNoteItem Then
                newFolderFromForm.lblNewOutlookFolderHolds.Text = "Note Items"
            ElseIf parentFolder.DefaultItemType = Outlook.OlItemType.olPostItem Then
                newFolderFromForm.lblNewOutlookFolderHolds.Text = "Post Items"
            ElseIf parentFolder.DefaultItemType = Outlook.OlItemType.olTaskItem Then
                newFolderFromForm.lblNewOutlookFolderHolds.Text = "Task Items"
            Else
                newFolderFromForm.lblNewOutlookFolderHolds.Text = "Mail Items"
            End If
            newFolderFromForm.lblNewOutlookFolderParent.Text = parentFolder.Name
            ' An empty string from the dialog means no folder is created.
            newFolderName = newFolderFromForm.ShowIt
            If newFolderName <> "" Then
                iErrorNumber = 6
                ' Folders.Add creates the folder in Outlook at once. The tree node below only
                ' mirrors it and uses its EntryID as key.
                folder = parentFolder.Folders.Add(newFolderName)
                newFolderEntryId = folder.EntryID
                iErrorNumber = 8
                imageKey = GetFolderImage(folder)
                ' Find searches the whole tree by key (EntryID), and the first match becomes the
                ' parent. The new node gets the image key chosen by GetFolderImage.
                node = TreeView1.Nodes.Find(m_node.Name, True)(0).Nodes.Add(newFolderEntryId, folder.Name, imageKey)
                iPstLevel = iPstLevel + 1
                ' One level deeper than its parent, in the same format GetFolderNames writes: a
                ' parent at level 2 gives "3:" followed by the new folder's StoreID.
                node.Tag = CStr(iPstLevel) & ":" & folder.StoreID
                iErrorNumber = 10
                ' Selecting the new node fires AfterSelect, so m_node moves to it and a second New
                ' Folder nests under it.
                TreeView1.SelectedNode = node
                node.EnsureVisible()
                TreeView1.Focus()
                TreeView1.Refresh()
                node = Nothing
                folder = Nothing
            End If
        End If
        parentFolder = Nothing
        cfTemp = Nothing
        Exit Sub
ErrHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & CStr(iErrorNumber) & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.NewFolder")
    End Sub
    '
    '   Get Outlook folder
    '
    Private Function GetFolder(ByRef EntryId As String, ByRef StoreId As String) As Outlook.MAPIFolder
        ' Tries the EntryID alone first, then the EntryID together with the StoreID. Resume Next
        ' lets a failing first call fall through to the second one. Err.Clear keeps the error from
        ' reaching the caller. The result is Nothing if both calls fail.
        On Error Resume Next
        Dim folder As Outlook.MAPIFolder
        folder = m_nameSpace.GetFolderFromID(EntryId)
        If folder Is Nothing Then
            folder = m_nameSpace.GetFolderFromID(EntryId, StoreId)
        End If
        Err.Clear()
        GetFolder = folder
        folder = Nothing
    End Function

    ''' <summary>
    ''' Keeps m_node in step with the selection, for New Folder.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles TreeView1.AfterSelect
        m_node = Nothing
        m_node = TreeView1.SelectedNode
    End Sub
    'UPGRADE_WARNING: Event TreeView1.DoubleClick may fire when form is initialized.
    Private Sub TreeView1_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles TreeView1.DoubleClick
        ' A double-click takes the selected node and then acts exactly like the OK button.
        m_node = Nothing
        m_node = TreeView1.SelectedNode
        Call cmdOk_Click(cmdOk, New System.EventArgs())
    End Sub
    '
    '   Use Outlook native folder picker...
    '
    Private Function NativePickFolder() As Boolean
        ' Shows Outlook's own folder dialog. On a pick, m_folderList becomes a one-entry list and
        ' the result is True. If the dialog is dismissed, PickFolder returns Nothing, the list is
        ' left as it was, and the result is False. Errors are reported and also give False.
        On Error GoTo ErrHandler
        Dim folder As Outlook.MAPIFolder

        NativePickFolder = False
        folder = m_nameSpace.PickFolder
        If folder IsNot Nothing Then
            m_folderList = Nothing
            m_folderList = New Collection
            Dim cfTemp As New CFolder
            cfTemp.Name = folder.Name
            cfTemp.EntryId = folder.EntryID
            cfTemp.StoreId = folder.StoreID
            Call m_folderList.Add(cfTemp)
            cfTemp = Nothing
            NativePickFolder = True
        End If
        Exit Function
ErrHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.NativePickFolder")
    End Function

    ''' <summary>
    ''' Blocks the caller while the form is shown non-modally. It loops on DoEvents and Sleep until
    ''' a handler clears m_keepGoing, then reads the flags in this order: Deleted, MRU pick, Cancel,
    ''' OK. The MRU slots in the registry and the tree carry over between calls.
    ''' </summary>
    Public Function ShowIt() As Boolean
        Dim iInforceNumber As Integer
        On Error GoTo ErrHandler

        ' Per-call flags are reset here. The tree and m_lastFolderChosen are not reset, because
        ' the form instance is reused. ShowIt returns False on Cancel, on a failed Show, on an
        ' error, and when the native picker is dismissed. It returns True otherwise, including
        ' Delete and MRU picks.
        m_cancelled = False
        m_deleted = False
        m_pickedMRU = False
        m_errorOccurred = False
        ShowIt = True
        Dim Section As String
        Dim lastPieces As String()
        Dim compResult As Integer

        '
        '  Use standard Outlook window 
        '
        iInforceNumber = CInt(GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_engineSection, "UseNativeOutlookPickFolders", CStr(0)))
        ' A registry switch under the ElnetoSoftware section. Any nonzero value uses Outlook's own
        ' picker and skips this form, the MRU list and the tree entirely.
        If iInforceNumber <> 0 Then
            ShowIt = NativePickFolder()
            Exit Function
        End If
        '
        '   Use custom folder window
        '
        Dim iFromRegistry As Integer
        Dim cfTemp As CFolder
        Dim emailId As String
        Dim i As Integer
        Dim iFolder As Integer
        Dim folder As Outlook.MAPIFolder
        Dim parentNode As TreeNode
        Dim iRegistry As Integer
        Dim level As String = ""
        Dim level_used As String
        Dim tempNode As TreeNode
        Dim flushCache As Boolean

        Dim nodeFound As Boolean
        nodeFound = True

        Section = CYSUtil.YSUtil_GetAppTitle()

        ' Slots 1 to 15 each hold a folder path (MRUFolderN) with a matching MRUEntryIdN and
        ' MRUStoreIdN. A missing slot reads as empty text.
        txtMRUFolder1.Text = GetSetting(Section, m_section, "MRUFolder1")
        txtMRUFolder2.Text = GetSetting(Section, m_section, "MRUFolder2")
        txtMRUFolder3.Text = GetSetting(Section, m_section, "MRUFolder3")
        txtMRUFolder4.Text = GetSetting(Section, m_section, "MRUFolder4")
        txtMRUFolder5.Text = GetSetting(Section, m_section, "MRUFolder5")
        txtMRUFolder6.Text = GetSetting(Section, m_section, "MRUFolder6")
        txtMRUFolder7.Text = GetSetting(Section, m_section, "MRUFolder7")
        txtMRUFolder8.Text = GetSetting(Section, m_section, "MRUFolder8")
        txtMRUFolder9.Text = GetSetting(Section, m_section, "MRUFolder9")
        txtMRUFolder10.Text = GetSetting(Section, m_section, "MRUFolder10")
        txtMRUFolder11.Text = GetSetting(Section, m_section, "MRUFolder11")
        txtMRUFolder12.Text = GetSetting(Section, m_section, "MRUFolder12")
        txtMRUFolder13.Text = GetSetting(Section, m_section, "MRUFolder13")
        txtMRUFolder14.Text = GetSetting(Section, m_section, "MRUFolder14")
        txtMRUFolder15.Text = GetSetting(Section, m_section, "MRUFolder15")

        '
        '   Set tooltips
        '
        ToolTip1.SetToolTip(txtMRUFolder1, GetSetting(Section, m_section, "MRUFolder1"))
        ToolTip1.SetToolTip(txtMRUFolder2, GetSetting(Section, m_section, "MRUFolder2"))
        ToolTip1.SetToolTip(txtMRUFolder3, GetSetting(Section, m_section, "MRUFolder3"))
        ToolTip1.SetToolTip(txtMRUFolder4, GetSetting(Section, m_section, "MRUFolder4"))
        ToolTip1.SetToolTip(txtMRUFolder5, GetSetting(Section, m_section, "MRUFolder5"))
        ToolTip1.SetToolTip(txtMRUFolder6, GetSetting(Section, m_section, "MRUFolder6"))
        ToolTip1.SetToolTip(txtMRUFolder7, GetSetting(Section, m_section, "MRUFolder7"))
        ToolTip1.SetToolTip(txtMRUFolder8, GetSetting(Section, m_section, "MRUFolder8"))
        ToolTip1.SetToolTip(txtMRUFolder9, GetSetting(Section, m_section, "MRUFolder9"))
        ToolTip1.SetToolTip(txtMRUFolder10, GetSetting(Section, m_section, "MRUFolder10"))
        ToolTip1.SetToolTip(txtMRUFolder11, GetSetting(Section, m_section, "MRUFolder11"))
        ToolTip1.SetToolTip(txtMRUFolder12, GetSetting(Section, m_section, "MRUFolder12"))
        ToolTip1.SetToolTip(txtMRUFolder13, GetSetting(Section, m_section, "MRUFolder13"))
        ToolTip1.SetToolTip(txtMRUFolder14, GetSetting(Section, m_section, "MRUFolder14"))
        ToolTip1.SetToolTip(txtMRUFolder15, GetSetting(Section, m_section, "MRUFolder15"))

        '
        '   Show rights..
        '
        iFromRegistry = CInt(GetSetting(Section, m_section, "ShowRightsWanted", CStr(0)))
        ' The cast takes the stored number as a CheckState. If the state differs from the current
        ' one, this also fires chkShowRights_CheckStateChanged, which scrolls the boxes and writes
        ' the same value back.
        chkShowRights.CheckState = CType(iFromRegistry, CheckState)
        If iFromRegistry <> 0 Then
            ShowRights()
        Else
            ShowLefts()
        End If
        '
        '   Load up the image list
        '
        If Not m_imageListLoaded Then
            ' Loaded once per form instance. An Image.FromFile failure inside it lands in the
            ' error handler of ShowIt.
            LoadImageList()
        End If
        '
        '   Make sure there is an Outlook session
        '
        If m_nameSpace Is Nothing Then
            Exit Function
        End If

        If m_nameSpace.Folders Is Nothing Then
            Exit Function
        End If

        '
        '   Allow program to flush out the Outlook folder cache as requested
        '
        flushCache = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_engineSection, "FlushOutlookFolderCacheSIO", CStr(False)))
        ' The flag is reset to False as soon as it is read, so one flush request clears the tree
        ' only on this ShowIt.
        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), m_engineSection, "FlushOutlookFolderCacheSIO", CStr(False))
        If flushCache Then
            ' Emptying the nodes makes the Count test below rebuild the whole tree from Outlook.
            TreeView1.Nodes.Clear()
        End If

        '
        '   Transfer folder tree into treeView
        '
        If TreeView1.ImageList Is Nothing Then
            TreeView1.ImageList = ImageList1
        End If
        If TreeView1.Nodes.Count = 0 Then
            ' A fresh tree loads the stores (level 1) and their direct subfolders (level 2).
            ' Deeper levels are added when a node is expanded or when FetchNode walks a saved
            ' path.
            m_level = 0
            m_masterLevel = 2  'No highest sub level of folders
            GetFolderNames(m_nameSpace.Folders)
        End If
        ' Set current selection to Inbox
        ' and show simple dialog...
        '
        Dim Nodes As TreeNodeCollection
        Dim node As TreeNode
        Dim delinbox As Outlook.MAPIFolder
        Nodes = TreeView1.Nodes
        ' A node counts as the default Inbox only when both its EntryID key and the StoreID in its
        ' Tag match.
        delinbox = m_nameSpace.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
        ' This block runs only before any OK on this instance. The Inbox is made bold and visible,
        ' and it is checked when the caller passed an empty list. In multi-folder mode, every node
        ' matching an entry of m_folderList is also checked. Each check also fires AfterCheck,
        ' which checks that node's loaded descendants.
        If m_lastFolderChosen = "" Then
            ' Always Mark Inbox
            For Each node In AllNodes(Nodes)
                If node.Name = delinbox.EntryID And ExtractStoreId(CStr(node.Tag)) = delinbox.StoreID Then
                    If m_folderList.Count = 0 Then
                        node.Checked = True
                    End If
                    node.EnsureVisible()
                    node.NodeFont = New System.Drawing.Font(node.NodeFont, FontStyle.Bold)
                End If
                If Not m_singleFolderOnly Then
                    For iFolder = 1 To m_folderList.Count
                        ' Entries match on both EntryID and StoreID, and the first match ends the
                        ' inner loop.
                        If node.Name = m_folderList.Item(iFolder).EntryId And ExtractStoreId(CStr(node.Tag)) = m_folderList.Item(iFolder).StoreId Then
                            node.Checked = True
                            Exit For
                        End If
                    Next iFolder
                End If
                node = Nothing
            Next
        End If

        '   Check for last folder selected or created
        If m_lastFolderChosen <> "" Then
            ' Split
            lastPieces = Split(m_lastFolderChosen, "\")
            For i = 0 To TreeView1.Nodes.Count - 1
                tempNode = TreeView1.Nodes.Item(i)
                '   Split
                If tempNode.Text = lastPieces(LBound(lastPieces, 1)) Then
                    ' We found the root...
                    ' See if next level is desired..
                    '
                    If LBound(lastPieces, 1) = UBound(lastPieces, 1) Then
                        parentNode = tempNode
                    Else
                        parentNode = FetchNode(lastPieces, LBound(lastPieces, 1) + 1, tempNode)
                        If parentNode IsNot Nothing Then
                            ' This only scrolls the found node into view; it is neither selected
                            ' nor checked.
                            parentNode.EnsureVisible()
                            parentNode = Nothing
                            Exit For
                        End If
                    End If
                End If
                tempNode = Nothing
            Next i
        End If
        '   Save passed in email addresses (passed back field holds "picked up from previous")
        txtEmailTo.Text = m_emailTo
        Call ToolTip1.SetToolTip(txtEmailTo, m_emailTo)
        txtSubject.Text = m_emailSubject
        Call ToolTip1.SetToolTip(txtSubject, m_emailSubject)
        '
        m_folderIndex = 0
        ' From here on, the TreeView keeps nodes in sorted order, including nodes added later by
        ' expand or New Folder.
        TreeView1.Sorted = True

        Err.Clear()
        On Error Resume Next
        m_keepGoing = True
        ' Show is non-modal, so control comes back here at once. If Show fails, a warning is
        ' logged, ErrorOccurred is set, and ShowIt returns False.
        Me.Show()
        If Err.Number <> 0 Then
            WriteToLog("Warning: Choose Outlook Folder dialog could not " _
                       & "be displayed.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SentOrganizer.ShowIt")
            Err.Clear()
            m_errorOccurred = True
            Me.Hide()
            nodeFound = False
            ShowIt = nodeFound
            Exit Function
        End If

        On Error GoTo ErrHandler

        ' DoEvents lets the form handle clicks while the caller stays blocked here. Each 250 ms
        ' Sleep holds the UI thread, so the form can take up to a quarter second to react to
        ' input.
        While m_keepGoing
            System.Windows.Forms.Application.DoEvents()
            Sleep(250)
        End While
        If m_deleted Then
            '
            '  Return the Deleted Items folder
            m_folderList = Nothing
            m_folderList = New Collection
            ' The Delete result is always the default Deleted Items folder of the session's
            ' profile.
            folder = m_nameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderDeletedItems)
            cfTemp = New CFolder
            cfTemp.Name = folder.Name
            cfTemp.EntryId = folder.EntryID
            cfTemp.StoreId = folder.StoreID
            m_folderList.Add(cfTemp)
            cfTemp = Nothing
            folder = Nothing
        Else
            ' The MRU double-click handler already replaced m_folderList, so the function ends
            ' here with ShowIt still True.
            If m_pickedMRU Then
                '   Most Recently Used Folder Picked...
                Exit Function
            Else
                ' Retrieve the selected node, or in multi-folder mode every checked node
                If Not m_cancelled Then
                    ' The incoming list is thrown away and the result is rebuilt from the tree.
                    m_folderList = Nothing
                    m_folderList = New Collection
                    For Each node In AllNodes(TreeView1.Nodes)
                        ' Single mode takes the one selected node. Multi mode takes every checked
                        ' node, in the order AllNodes yields them.
                        If If(m_singleFolderOnly, node.IsSelected, node.Checked) Then
                            cfTemp = New CFolder
                            cfTemp.Name = node.Text
                            ' level keeps the FullPath of the first node taken. It becomes the new
                            ' MRU entry and m_lastFolderChosen.
                            If level = "" Then level = node.FullPath
                            cfTemp.EntryId = node.Name
                            cfTemp.StoreId = ExtractStoreId(CStr(node.Tag))
                            Call m_folderList.Add(cfTemp)

                            If Not m_singleFolderOnly Then
                                ' A checked node can have its unloaded subfolders added only if
                                ' all of its loaded descendants are checked too. A node with no
                                ' loaded children passes.
                                nodeFound = AllChildrenChecked(node)
                                '   Check to make sure if one is turned off if there
                                '    is none turned on on up the tree branch...
                                If nodeFound Then
                                    '
                                    '   Walk up the tree to see if there is at least one node turned on on up the branch...
                                    '
                                    level_used = "Unknown"
                                    ' Walks from the parent up to the root, remembering whether
                                    ' the previous ancestor was checked, and a checked ancestor
                                    ' above an unchecked one clears nodeFound. Example for A\B\C
                                    ' with C checked: B unchecked and A checked gives Off at B,
                                    ' then On at A, so nodeFound becomes False. B checked and A
                                    ' unchecked leaves it True.
                                    parentNode = node.Parent
                                    '   If we get all the way to the top of the branch and
                                    '   no parent node has been turned on...
                                    '   We have to return a node some where in the
                                    '     branch so go ahead end return the current node regardless if
                                    '    it's been turned on or off (last one checked)...
                                    '
                                    '   Note: childless nodes can be checked or unchecked
                                    '   because they used to only hold a single level...
                                    '    If they are turned off they won't be seen in the main code...
                                    '
                                    While Not parentNode Is Nothing And nodeFound
                                        If parentNode.Checked Then
                                            If level_used = "Off" Then
                                                '   Something on the up-tree has been turned off.
                                                nodeFound = False
                                            End If
                                            level_used = "On"
                                        Else
                                            level_used = "Off"
                                        End If
                                        parentNode = parentNode.Parent
                                    End While
                                End If
                            Else
                                '   If we're to post a single folder then there's no lowest level to turn on check....
                                nodeFound = False
                            End If

                            If nodeFound Then
                                '   Leaf was part of a branch (single or multiple folder branches allowed)
                                '
                                ' If any children under this branch are checked then
                                '       add them to the account folder list (additional folder paths on this account)
                                folder = m_nameSpace.GetFolderFromID(cfTemp.EntryId, cfTemp.StoreId)
                                If folder IsNot Nothing Then
                                    ' Only a node whose children were never loaded gets its
                                    ' Outlook subfolders appended. Checked loaded children are
                                    ' picked up by this same loop instead.
                                    If node.GetNodeCount(False) = 0 Then
                                        EnumerateAllChildrenIntoList(folder)
                                    End If
                                End If
                                folder = Nothing
                            End If
                            '   Leaf referred to single folder only (no branches)
                            cfTemp = Nothing
                        End If
                        node = Nothing
                    Next
                    '
                    '   Add the last selected folder into the MRU a second time (for the MRU list first position)...and raise the rest up in the list....
                    '
                    Section = CYSUtil.YSUtil_GetAppTitle()
                    ' Searches the saved slots from 1 upward for the chosen path, stopping at the
                    ' first empty slot or after slot 15. YSUtil_Compare decides the match. A
                    ' nonzero result counts as found and leaves every slot unchanged.
                    iRegistry = 1
                    Do
                        emailId = GetSetting(Section, m_section, "MRUFolder" & CStr(iRegistry), "")
                        If emailId = "" Then Exit Do
                        WriteToLog("Comparing " & level & " and " & emailId, MsgBoxStyle.OkOnly, "ChooseOutlookFolder")
                        compResult = CYSUtil.YSUtil_Compare(level, emailId)
                        If compResult <> 0 Then
                            WriteToLog("Found it in the list", MsgBoxStyle.OkOnly, "ChooseOutlookFolder")
                            Exit Do
                        End If
                        iRegistry = iRegistry + 1
                        If iRegistry > 15 Then Exit Do
                    Loop


                    ' compResult is still 0 when slot 1 was empty, when the search ran past an
                    ' empty or final slot, or when no comparison gave a nonzero result. In each of
                    ' these cases the path goes into slot 1.
                    If compResult = 0 Then
                        WriteToLog("Did not find it in the list...adding it", MsgBoxStyle.OkOnly, "ChooseOutlookFolder")
                        ' Shifts from the bottom up so each slot is read before it is overwritten:
                        ' 14 goes to 15, then 13 to 14, and so on, and the old slot 15 is lost.
                        ' Paths A, B, C in slots 1 to 3 end in slots 2 to 4.
                        For iRegistry = 14 To 1 Step -1
                            Dim mruFolder As String
                            Dim mruEntryId As String
                            Dim mruStoreId As String

                            mruFolder = GetSetting(Section, m_section, "MRUFolder" & CStr(iRegistry), "")
                            mruEntryId = GetSetting(Section, m_section, "MRUEntryId" & CStr(iRegistry), "")
                            mruStoreId = GetSetting(Section, m_section, "MRUStoreId" & CStr(iRegistry), "")
                            SaveSetting(Section, m_section, "MRUFolder" & CStr(iRegistry + 1), mruFolder)
                            SaveSetting(Section, m_section, "MRUEntryId" & CStr(iRegistry + 1), mruEntryId)
                            SaveSetting(Section, m_section, "MRUStoreId" & CStr(iRegistry + 1), mruStoreId)
                        Next iRegistry
                        ' Slot 1 gets the tree path in level together with the IDs of the first
                        ' entry in m_folderList. Both belong to the first chosen node, because
                        ' subfolders are always appended after it.
                        cfTemp = m_folderList.Item(1)
                        SaveSetting(Section, m_section, "MRUFolder1", level)
                        SaveSetting(Section, m_section, "MRUEntryId1", cfTemp.EntryId)
                        SaveSetting(Section, m_section, "MRUStoreId1", cfTemp.StoreId)
                        cfTemp = Nothing
                    End If
                    ' Remembered for the next ShowIt, which reopens this path instead of marking
                    ' the Inbox.
                    m_lastFolderChosen = level
                Else
                    '   Cancel button was chosen...
                    nodeFound = False
                    ShowIt = nodeFound
                End If
            End If
        End If
        Exit Function
ErrHandler:
        ' Resets the wait cursor that GetFolderNames may have left, reports the error and returns
        ' False.
        System.Windows.Forms.Cursor.Current = Cursors.Default
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SharedModules.ChooseOutlookFolders")
        ShowIt = False
        Exit Function

    End Function
    '
    '   Get Outlook folders
    '
    Private Sub GetFolderNames(ByRef olFolders As Outlook.Folders, Optional ByRef parent As TreeNode = Nothing)
        ' Adds olFolders under parent, or as root nodes when parent is Nothing. It
        ' recurses until m_masterLevel is reached. Root nodes are level 1.
        On Error GoTo ErrHandler

        ' Depth example with m_masterLevel 2. The call with no parent adds the stores at level 1,
        ' and each store's call adds its subfolders at level 2. Their calls compute 3, which is
        ' greater than 2, and return at once.
        Dim iErrorNumber As Integer
        Dim iWot As Integer
        iErrorNumber = 2
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        If parent Is Nothing Then
            iWot = 0
        Else
            ' The parent's level comes from its Tag, and the folders added in this call get that
            ' level plus one.
            iWot = CInt(ExtractLevel(CStr(parent.Tag)))
        End If
        iErrorNumber = 4
        iWot = iWot + 1
        If iWot > m_masterLevel Then
            iWot = iWot - 1
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Exit Sub
        End If
        Dim i As Integer
        Dim tempFolder As Outlook.MAPIFolder
        iErrorNumber = 6
        For i = 1 To olFolders.Count
            Dim imageKey As String
            Dim node As TreeNode
            iErrorNumber = 8
            tempFolder = olFolders.Item(i)
            If tempFolder IsNot Nothing Then
                ' See if at top of tree or not...
                If parent Is Nothing Then
                    iErrorNumber = 10
                    ' Root nodes get an image by name only: the exact name "Personal Folders" gets
                    ' its own image, and everything else gets the top-level image.
                    If tempFolder.Name = "Personal Folders" Then
                        imageKey = "PersonalFolders"
                    Else
                        imageKey = "TopLevelFolders"
                    End If
                    ' Roots are added without a NodeExists test. ShowIt only calls this with no
                    ' parent when the tree is empty.
                    node = TreeView1.Nodes.Add(tempFolder.EntryID, tempFolder.Name, imageKey)
                    iErrorNumber = 12
                    node.Tag = CStr(iWot) & ":" & tempFolder.StoreID
                    ' Show number of unread email messages in AL or AC number
                    If tempFolder.UnReadItemCount > 0 Then
                    End If
                    If tempFolder.Folders IsNot Nothing Then
                        iErrorNumber = 14
                        GetFolderNames(tempFolder.Folders, node)
                    End If
                Else
                    '   No...fetch only new folder items to add to what we've already got...
                    iErrorNumber = 15
                    ' Reading EntryID can fail for some folders. Resume Next then leaves entryId
                    ' empty, and NodeExists treats an empty key as present, so such folders are
                    ' skipped.
                    On Error Resume Next
                    Dim entryId As String
                    entryId = ""
                    entryId = tempFolder.EntryID
                    Err.Clear()
                    iErrorNumber = 16
                    On Error GoTo ErrHandler

                    ' Skipping folders already in the tree lets expand and FetchNode run this
                    ' again over a loaded branch and add only what is missing.
                    If Not NodeExists(entryId) Then
                        iErrorNumber = 18
                        imageKey = GetFolderImage(tempFolder)
                        ' The parent is looked up again by key across the whole tree, and the
                        ' first match is used.
                        node = TreeView1.Nodes.Find(parent.Name, True)(0).Nodes.Add(entryId, tempFolder.Name, imageKey)
                        iErrorNumber = 20
                        node.Tag = CStr(iWot) & ":" & tempFolder.StoreID
                        ' Show number of unread email messages in AL or AC number
                        If tempFolder.UnReadItemCount > 0 Then
                        End If
                        If tempFolder.Folders IsNot Nothing Then
                            iErrorNumber = 22
                            GetFolderNames(tempFolder.Folders, node)
                        End If
                    End If
                End If
            End If
            tempFolder = Nothing
        Next i
        tempFolder = Nothing
        iWot = iWot - 1
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Sub
' An error ends only this call: the remaining folders of this collection are skipped, and the
' caller's loop carries on with its next folder.
ErrHandler:
        iWot = iWot - 1
        System.Windows.Forms.Cursor.Current = Cursors.Default
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & CStr(iErrorNumber) & ".  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ChooseOutlookFolders.GetFolderNames")
        Err.Clear()
    End Sub
    ''' <summary>
    ''' A linear scan of every node AllNodes yields, comparing node keys with the EntryID. Empty
    ''' input returns True, so GetFolderNames never adds a node without a key.
    ''' </summary>
    Private Function NodeExists(ByRef folderEntryId As String) As Boolean
        On Error GoTo ErrHandler
        If folderEntryId = "" Then
            NodeExists = True
            Exit Function
        End If
        NodeExists = False
        Dim i As Integer
        Dim node As TreeNode
        For Each node In AllNodes(TreeView1.Nodes)
            If node.Name = folderEntryId Then
                NodeExists = True
                node = Nothing
                Exit Function
            End If
            node = Nothing
        Next
        Exit Function
ErrHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ChooseOutlookFolders.NodeExists")
    End Function
    'UPGRADE_WARNING: Event TreeView1.AfterExpand may fire when form is initialized.
    Private Sub TreeView1_AfterExpand(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterExpand
        Dim inNode As TreeNode
        Dim i As Integer
        inNode = eventArgs.Node
        On Error GoTo ErrHandler
        '
        'If there are children, set current node to their parents so they can be added on expand....
        '
        m_masterLevel = ExtractLevel(CStr(inNode.Tag)) + 2
        Dim cfTemp As Outlook.MAPIFolder
        cfTemp = GetOutlookFolder(inNode.Name, ExtractStoreId(CStr(inNode.Tag)))
        If (cfTemp.Folders.Count) > 0 Then
            Dim nodeTemp As TreeNode
            For i = 1 To cfTemp.Folders.Count
                ' Looking up a child by key returns Nothing when no child has that EntryID, so
                ' Outlook folders missing from the tree are skipped.
                nodeTemp = inNode.Nodes.Item(cfTemp.Folders(i).EntryID)
                If nodeTemp IsNot Nothing Then
                    GetFolderNames(cfTemp.Folders(i).Folders, nodeTemp)
                End If
            Next
        End If
        ' Sorts the whole tree again after the new nodes were added.
        TreeView1.Sort()
        cfTemp = Nothing
        Exit Sub
ErrHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ChooseOutlookFolders.Expand")
        Err.Clear()
    End Sub
    'UPGRADE_WARNING: Event TreeView1.AfterCheck may fire when form is initialized.
    Private Sub TreeView1_AfterCheck(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterCheck
        Dim inNode As TreeNode
        Dim child As TreeNode
        Dim i As Integer
        inNode = eventArgs.Node
        On Error GoTo ErrHandler
        '
        '   Follow the tree all the way down to check / uncheck
        '   the checkboxes underneath the box that was checked / unchecked...
        '
        If Not m_singleFolderOnly Then
            If inNode.Checked Then
                If inNode.GetNodeCount(False) > 0 Then
                    child = inNode.FirstNode
                    For i = 1 To inNode.GetNodeCount(False)
                        child.Checked = True
                        TreeView1_AfterCheck(TreeView1, New System.Windows.Forms.TreeViewEventArgs(child))
                        child = child.NextNode
                    Next
                End If
            End If
        End If
        Exit Sub
ErrHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ChooseOutlookFolders.NodeCheck")
        Err.Clear()
    End Sub
    ''' <summary>
    ''' Returns the text before the first colon of a Tag, so "3:ABC" gives "3". For a Tag with no
    ''' colon the length becomes -1 and Left raises an error.
    ''' </summary>
    Private Function ExtractLevel(ByRef tag As String) As String
        Dim iPos As Integer
        iPos = InStr(1, tag, ":")
        ExtractLevel = Strings.Left(tag, iPos - 1)
    End Function
    ''' <summary>
    ''' Returns everything after the first colon, so a StoreID that itself contains colons comes
    ''' back whole: "3:AB:C" gives "AB:C".
    ''' </summary>
    Private Function ExtractStoreId(ByRef tag As String) As String
        Dim iPos As Integer
        iPos = InStr(1, tag, ":")
        ExtractStoreId = Strings.Right(tag, Len(tag) - iPos)
    End Function
    '
    '   We want to make sure that all children at this level of the branch
    '       are checked
    Private Function AllChildrenChecked(ByRef rootNode As TreeNode) As Boolean
        '
        On Error GoTo ErrHandler
        '
        Dim nodeTemp As TreeNode
        Dim allChecked As Boolean
        '
        nodeTemp = rootNode.FirstNode
        allChecked = True
        While Not nodeTemp Is Nothing
            If Not nodeTemp.Checked Then
                AllChildrenChecked = False
                nodeTemp = Nothing
                Exit Function
            Else
                allChecked = AllChildrenChecked(nodeTemp)
                If allChecked Then
                    nodeTemp = nodeTemp.NextNode
                Else
                    nodeTemp = Nothing
                End If
            End If
        End While
        AllChildrenChecked = allChecked
        Exit Function
ErrHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ChooseOutlookFolders.AllChildrenChecked")
    End Function
    '
    '	Put in a list of all the children under the rootFolder
    '
    Private Sub EnumerateAllChildrenIntoList(ByRef rootFolder As Outlook.MAPIFolder)
        On Error GoTo ErrHandler
        Dim myFolder As Outlook.MAPIFolder
        Dim i As Integer
        For i = 1 To rootFolder.Folders.Count
            Dim cfTemp As CFolder
            myFolder = rootFolder.Folders(i)
            '
            '   Add account list to database....
            '
            cfTemp = New CFolder
            cfTemp.Name = myFolder.Name
            cfTemp.EntryId = myFolder.EntryID
            cfTemp.StoreId = myFolder.StoreID
            Call m_folderList.Add(cfTemp)
            '
            '   Look for children....
            '
            If Not myFolder.Folders Is Nothing Then
                If myFolder.Folders.Count > 0 Then
                    EnumerateAllChildrenIntoList(myFolder)
                End If
            End If
            cfTemp = Nothing
            myFolder = Nothing
        Next
        Exit Sub
ErrHandler:
    End Sub
    '
    '   Get Outlook folder
    '
    Private Function GetOutlookFolder(ByRef EntryId As String, ByRef StoreId As String) As Outlook.MAPIFolder
        On Error Resume Next
        Dim folder As Outlook.MAPIFolder
        folder = m_nameSpace.GetFolderFromID(EntryId)
        If folder Is Nothing Then
            folder = m_nameSpace.GetFolderFromID(EntryId, StoreId)
        End If
        Err.Clear()
        GetOutlookFolder = folder
        folder = Nothing
    End Function
    '
    '   Locate a node given a string array of folder names
    '   (The array is sequential in that the first entry in the array is the top level
    '   folder of the tree the second entry is the next level etc...)
    '
    Private Function FetchNode(ByRef lookForFolderNames() As String, ByRef lookForFolderNamesIndex As Integer, ByRef startingFromNode As TreeNode) As TreeNode
        Dim nodeTemp As TreeNode
        Dim fetchResult As TreeNode

        fetchResult = Nothing
        If Not startingFromNode Is Nothing Then
            nodeTemp = startingFromNode.FirstNode
            While Not nodeTemp Is Nothing
                If nodeTemp.Text = lookForFolderNames(lookForFolderNamesIndex) Then
                    If UBound(lookForFolderNames) = lookForFolderNamesIndex Then
                        fetchResult = nodeTemp
                    Else
                        '
                        '   If we hit a node with no children we have
                        '   to enumerate them in because the addins only populate first level
                        '   folders after the first run from the registry (as to not do a whole tree
                        '   run on every startup which could be long due to the size of some people's
                        '   Outlook pst trees.
                        If nodeTemp.GetNodeCount(False) = 0 Then
                            Dim folderTemp As Outlook.MAPIFolder
                            folderTemp = GetOutlookFolder(nodeTemp.Name, ExtractStoreId(CStr(nodeTemp.Tag)))
                            If folderTemp IsNot Nothing Then
                                If folderTemp.Folders.Count > 0 Then
                                    Dim savMasterLevel As Integer
                                    ' The limit is set to the node's level plus one, e.g. 3 for a
                                    ' level-2 node, so GetFolderNames adds exactly one level. It
                                    ' is then restored, so the tree's usual depth limit stays the
                                    ' same.
                                    savMasterLevel = m_masterLevel
                                    m_masterLevel = ExtractLevel(CStr(nodeTemp.Tag)) + 1
                                    GetFolderNames(folderTemp.Folders, nodeTemp)
                                    m_masterLevel = savMasterLevel
                                End If
                            End If
                            folderTemp = Nothing
                        End If
                        fetchResult = FetchNode(lookForFolderNames, lookForFolderNamesIndex + 1, nodeTemp)
                    End If
                End If
                '
                '   If nothing found, keep sifting...
                '
                If fetchResult Is Nothing Then
                    nodeTemp = nodeTemp.NextNode
                Else
                    nodeTemp = Nothing
                End If
            End While
            nodeTemp = Nothing
        End If

        FetchNode = fetchResult
    End Function
    '
    '   Load up the folder treeview image list
    '
    Private Sub LoadImageList()
        ' Each bitmap name is the version folder name followed by a suffix. For version "11" the
        ' Inbox image is images\Toolbars\OL2003-Inbox.bmp under the application folder, and any
        ' version other than 9 or 10 uses the OL2003 set. There is no handler here, so a missing
        ' file makes Image.FromFile raise into the error handler of ShowIt.
        Dim directoryPath As String
        Dim olName As String
        ' The 18 by 18 size is set before any image is added, so every bitmap is stored at that
        ' size.
        ImageList1.ImageSize = New System.Drawing.Size(18, ImageList1.ImageSize.Height)
        ImageList1.ImageSize = New System.Drawing.Size(ImageList1.ImageSize.Width, 18)

        If m_olVersion = "9" Then
            olName = "OL2000"
        ElseIf m_olVersion = "10" Then
            olName = "OL2002"
        Else
            olName = "OL2003"
        End If
        directoryPath = IO.Path.Combine(My.Application.Info.DirectoryPath, "images", "Toolbars", olName)
        '
        ' Load up the image list with the tab and command button bitmaps
        '
        ImageList1.Images.Add("MailItems", Image.FromFile(directoryPath & "-Inbox.bmp"))
        ImageList1.Images.Add("PostItems", Image.FromFile(directoryPath & "-Subfolders.bmp"))
        ImageList1.Images.Add("CalendarItems", Image.FromFile(directoryPath & "-Calendar.bmp"))
        ImageList1.Images.Add("ContactItems", Image.FromFile(directoryPath & "-Contacts.bmp"))
        ImageList1.Images.Add("DeletedItems", Image.FromFile(directoryPath & "-DeletedItems.bmp"))
        ImageList1.Images.Add("Inbox", Image.FromFile(directoryPath & "-Inbox.bmp"))
        ImageList1.Images.Add("Drafts", Image.FromFile(directoryPath & "-Drafts.bmp"))
        ImageList1.Images.Add("JournalItems", Image.FromFile(directoryPath & "-Journal.bmp"))
        ImageList1.Images.Add("JunkEmail", Image.FromFile(directoryPath & "-JunkEmail.bmp"))
        ImageList1.Images.Add("NoteItems", Image.FromFile(directoryPath & "-Notes.bmp"))
        ImageList1.Images.Add("Outbox", Image.FromFile(directoryPath & "-Outbox.bmp"))
        ImageList1.Images.Add("PersonalFolders", Image.FromFile(directoryPath & "-PersonalFolders.bmp"))
        ImageList1.Images.Add("SentItems", Image.FromFile(directoryPath & "-SentItems.bmp"))
        ImageList1.Images.Add("Subfolders", Image.FromFile(directoryPath & "-SubFolders.bmp"))
        ImageList1.Images.Add("TaskItems", Image.FromFile(directoryPath & "-Tasks.bmp"))
        ImageList1.Images.Add("TopLevelFolders", Image.FromFile(directoryPath & "-TopLevelFolders.bmp"))
        m_imageListLoaded = True
    End Sub
    ''' <summary>
    ''' Returns an image key. The English default names of special folders are tested first, then
    ''' the folder's default item type. Mail, post and unrecognised types share the Subfolders
    ''' image, and distribution lists share the contacts image. The name tests are exact, so a
    ''' special folder under any other name falls through to the item-type rules.
    ''' </summary>
    Private Function GetFolderImage(ByRef olFolder As Outlook.MAPIFolder) As String
        '
        ' Set the folder image list image
        '
        If olFolder.Name = "Deleted Items" Then
            GetFolderImage = "DeletedItems"
        ElseIf olFolder.Name = "Inbox" Then
            GetFolderImage = "Inbox"
        ElseIf olFolder.Name = "Drafts" Then
            GetFolderImage = "Drafts"
        ElseIf olFolder.Name = "Junk E-mail" Then
            GetFolderImage = "JunkEmail"
        ElseIf olFolder.Name = "Outbox" Then
            GetFolderImage = "Outbox"
        ElseIf olFolder.Name = "Sent Items" Then
            GetFolderImage = "SentItems"
        ElseIf olFolder.DefaultItemType = Outlook.OlItemType.olAppointmentItem Then
            GetFolderImage = "CalendarItems"
        ElseIf olFolder.DefaultItemType = Outlook.OlItemType.olContactItem Then
            GetFolderImage = "ContactItems"
        ElseIf olFolder.DefaultItemType = Outlook.OlItemType.olDistributionListItem Then
            GetFolderImage = "ContactItems"
        ElseIf olFolder.DefaultItemType = Outlook.OlItemType.olJournalItem Then
            GetFolderImage = "JournalItems"
        ElseIf olFolder.DefaultItemType = Outlook.OlItemType.olMailItem Then
            GetFolderImage = "Subfolders"
        ElseIf olFolder.DefaultItemType = Outlook.OlItemType.olNoteItem Then
            GetFolderImage = "NoteItems"
        ElseIf olFolder.DefaultItemType = Outlook.OlItemType.olPostItem Then
            GetFolderImage = "Subfolders"
        ElseIf olFolder.DefaultItemType = Outlook.OlItemType.olTaskItem Then
            GetFolderImage = "TaskItems"
        Else
            GetFolderImage = "Subfolders"
        End If

    End Function

    Private Sub WriteToLog(ByRef msg As String, ByRef btns As MsgBoxStyle, ByRef functionName As String)
        Dim clsLog As New CLog

        ' Every entry is written under the SentOrganizer section with the caller's function name,
        ' passing False as the last argument of SaveMessage.
        clsLog.SaveMessage(m_section, functionName, msg, False)
        clsLog = Nothing
    End Sub

    ''' <summary>
    ''' Each MRU double-click turns slot N's saved path, EntryID and StoreID into a one-entry
    ''' m_folderList, bolds its box, sets m_pickedMRU and clears m_keepGoing. The wait loop in
    ''' ShowIt then ends, and ShowIt returns True with this list. An empty slot gives an entry whose
    ''' name and IDs are all empty.
    ''' </summary>
    Private Sub txtMRUFolder1_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder1.DoubleClick
        Dim cfTemp As CFolder
        m_folderList = Nothing
        m_folderList = New Collection
        cfTemp = New CFolder
        cfTemp.Name = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUFolder1", "")
        cfTemp.EntryId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUEntryId1", "")
        cfTemp.StoreId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUStoreId1", "")
        Call m_folderList.Add(cfTemp)
        Me.txtMRUFolder1.SelectionLength = 0
        txtMRUFolder1.Font = New System.Drawing.Font(txtMRUFolder1.Font, FontStyle.Bold)
        cfTemp = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        ' Moving focus to OK raises, by default, this box's Validating event, which puts the
        ' regular font back.
        Me.cmdOk.Focus()
    End Sub

    ''' <summary>
    ''' Same as slot 1, but reading the values saved for slot 2.
    ''' </summary>
    Private Sub txtMRUFolder2_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder2.DoubleClick
        Dim cfTemp As CFolder
        m_folderList = Nothing
        m_folderList = New Collection
        cfTemp = New CFolder
        cfTemp.Name = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUFolder2", "")
        cfTemp.EntryId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUEntryId2", "")
        cfTemp.StoreId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUStoreId2", "")
        Call m_folderList.Add(cfTemp)
        Me.txtMRUFolder2.SelectionLength = 0
        Me.txtMRUFolder2.Font = New System.Drawing.Font(txtMRUFolder2.Font, FontStyle.Bold)
        cfTemp = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    Private Sub txtMRUFolder3_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder3.DoubleClick
        Dim cfTemp As CFolder
        m_folderList = Nothing
        m_folderList = New Collection
        cfTemp = New CFolder
        cfTemp.Name = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUFolder3", "")
        cfTemp.EntryId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUEntryId3", "")
        cfTemp.StoreId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUStoreId3", "")
        Call m_folderList.Add(cfTemp)
        Me.txtMRUFolder3.SelectionLength = 0
        Me.txtMRUFolder3.Font = New System.Drawing.Font(txtMRUFolder3.Font, FontStyle.Bold)
        cfTemp = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    Private Sub txtMRUFolder4_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder4.DoubleClick
        Dim cfTemp As CFolder
        m_folderList = Nothing
        m_folderList = New Collection
        cfTemp = New CFolder
        cfTemp.Name = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUFolder4", "")
        cfTemp.EntryId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUEntryId4", "")
        cfTemp.StoreId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUStoreId4", "")
        Call m_folderList.Add(cfTemp)
        Me.txtMRUFolder4.SelectionLength = 0
        Me.txtMRUFolder4.Font = New System.Drawing.Font(txtMRUFolder4.Font, FontStyle.Bold)
        cfTemp = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    Private Sub txtMRUFolder5_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder5.DoubleClick
        Dim cfTemp As CFolder
        m_folderList = Nothing
        m_folderList = New Collection
        cfTemp = New CFolder
        cfTemp.Name = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUFolder5", "")
        cfTemp.EntryId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUEntryId5", "")
        cfTemp.StoreId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUStoreId5", "")
        Call m_folderList.Add(cfTemp)
        Me.txtMRUFolder5.SelectionLength = 0
        Me.txtMRUFolder5.Font = New System.Drawing.Font(txtMRUFolder5.Font, FontStyle.Bold)
        cfTemp = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    Private Sub txtMRUFolder6_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder6.DoubleClick
        Dim cfTemp As CFolder
        m_folderList = Nothing
        m_folderList = New Collection
        cfTemp = New CFolder
        cfTemp.Name = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUFolder6", "")
        cfTemp.EntryId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUEntryId6", "")
        cfTemp.StoreId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUStoreId6", "")
        Call m_folderList.Add(cfTemp)
        Me.txtMRUFolder6.SelectionLength = 0
        Me.txtMRUFolder6.Font = New System.Drawing.Font(txtMRUFolder6.Font, FontStyle.Bold)
        cfTemp = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    Private Sub txtMRUFolder7_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder7.DoubleClick
        Dim cfTemp As CFolder
        m_folderList = Nothing
        m_folderList = New Collection
        cfTemp = New CFolder
        cfTemp.Name = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUFolder7", "")
        cfTemp.EntryId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUEntryId7", "")
        cfTemp.StoreId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUStoreId7", "")
        Call m_folderList.Add(cfTemp)
        Me.txtMRUFolder7.SelectionLength = 0
        Me.txtMRUFolder7.Font = New System.Drawing.Font(txtMRUFolder7.Font, FontStyle.Bold)
        cfTemp = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    Private Sub txtMRUFolder8_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder8.DoubleClick
        Dim cfTemp As CFolder
        m_folderList = Nothing
        m_folderList = New Collection
        cfTemp = New CFolder
        cfTemp.Name = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUFolder8", "")
        cfTemp.EntryId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUEntryId8", "")
        cfTemp.StoreId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUStoreId8", "")
        Call m_folderList.Add(cfTemp)
        Me.txtMRUFolder8.SelectionLength = 0
        Me.txtMRUFolder8.Font = New System.Drawing.Font(txtMRUFolder8.Font, FontStyle.Bold)
        cfTemp = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    Private Sub txtMRUFolder9_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder9.DoubleClick
        Dim cfTemp As CFolder
        m_folderList = Nothing
        m_folderList = New Collection
        cfTemp = New CFolder
        cfTemp.Name = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUFolder9", "")
        cfTemp.EntryId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUEntryId9", "")
        cfTemp.StoreId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUStoreId9", "")
        Call m_folderList.Add(cfTemp)
        Me.txtMRUFolder9.SelectionLength = 0
        Me.txtMRUFolder9.Font = New System.Drawing.Font(txtMRUFolder9.Font, FontStyle.Bold)
        cfTemp = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    Private Sub txtMRUFolder10_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder10.DoubleClick
        Dim cfTemp As CFolder
        m_folderList = Nothing
        m_folderList = New Collection
        cfTemp = New CFolder
        cfTemp.Name = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUFolder10", "")
        cfTemp.EntryId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUEntryId10", "")
        cfTemp.StoreId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUStoreId10", "")
        Call m_folderList.Add(cfTemp)
        Me.txtMRUFolder10.SelectionLength = 0
        Me.txtMRUFolder10.Font = New System.Drawing.Font(txtMRUFolder10.Font, FontStyle.Bold)
        cfTemp = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    Private Sub txtMRUFolder11_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder11.DoubleClick
        Dim cfTemp As CFolder
        m_folderList = Nothing
        m_folderList = New Collection
        cfTemp = New CFolder
        cfTemp.Name = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUFolder11", "")
        cfTemp.EntryId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUEntryId11", "")
        cfTemp.StoreId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUStoreId11", "")
        Call m_folderList.Add(cfTemp)
        Me.txtMRUFolder11.SelectionLength = 0
        Me.txtMRUFolder11.Font = New System.Drawing.Font(txtMRUFolder11.Font, FontStyle.Bold)
        cfTemp = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    Private Sub txtMRUFolder12_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder12.DoubleClick
        Dim cfTemp As CFolder
        m_folderList = Nothing
        m_folderList = New Collection
        cfTemp = New CFolder
        cfTemp.Name = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUFolder12", "")
        cfTemp.EntryId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUEntryId12", "")
        cfTemp.StoreId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUStoreId12", "")
        Call m_folderList.Add(cfTemp)
        Me.txtMRUFolder12.SelectionLength = 0
        Me.txtMRUFolder12.Font = New System.Drawing.Font(txtMRUFolder12.Font, FontStyle.Bold)
        cfTemp = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    Private Sub txtMRUFolder13_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder13.DoubleClick
        Dim cfTemp As CFolder
        m_folderList = Nothing
        m_folderList = New Collection
        cfTemp = New CFolder
        cfTemp.Name = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUFolder13", "")
        cfTemp.EntryId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUEntryId13", "")
        cfTemp.StoreId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUStoreId13", "")
        Call m_folderList.Add(cfTemp)
        Me.txtMRUFolder13.SelectionLength = 0
        Me.txtMRUFolder13.Font = New System.Drawing.Font(txtMRUFolder13.Font, FontStyle.Bold)
        cfTemp = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    Private Sub txtMRUFolder14_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder14.DoubleClick
        Dim cfTemp As CFolder
        m_folderList = Nothing
        m_folderList = New Collection
        cfTemp = New CFolder
        cfTemp.Name = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUFolder14", "")
        cfTemp.EntryId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUEntryId14", "")
        cfTemp.StoreId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUStoreId14", "")
        Call m_folderList.Add(cfTemp)
        Me.txtMRUFolder14.SelectionLength = 0
        Me.txtMRUFolder14.Font = New System.Drawing.Font(txtMRUFolder14.Font, FontStyle.Bold)
        cfTemp = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    ''' <summary>
    ''' Slot 15 holds the oldest path. The shift in ShowIt overwrites it whenever a new path is
    ''' added.
    ''' </summary>
    Private Sub txtMRUFolder15_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder15.DoubleClick
        Dim cfTemp As CFolder
        m_folderList = Nothing
        m_folderList = New Collection
        cfTemp = New CFolder
        cfTemp.Name = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUFolder15", "")
        cfTemp.EntryId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUEntryId15", "")
        cfTemp.StoreId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "MRUStoreId15", "")
        Call m_folderList.Add(cfTemp)
        Me.txtMRUFolder15.SelectionLength = 0
        Me.txtMRUFolder15.Font = New System.Drawing.Font(txtMRUFolder15.Font, FontStyle.Bold)
        cfTemp = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    ''' <summary>
    ''' Runs when focus leaves the box, for example after an MRU double-click moves focus to OK. It
    ''' clears the selection and drops the bold font. Cancel always ends False, so focus is never
    ''' held in the box.
    ''' </summary>
    Private Sub txtMRUFolder1_Validating(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder1.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder1.SelectionLength = 0
        txtMRUFolder1.Font = New System.Drawing.Font(txtMRUFolder1.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub txtMRUFolder2_Validating(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder2.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder2.SelectionLength = 0
        Me.txtMRUFolder2.Font = New System.Drawing.Font(txtMRUFolder2.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub txtMRUFolder3_Validating(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder3.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder3.SelectionLength = 0
        Me.txtMRUFolder3.Font = New System.Drawing.Font(txtMRUFolder3.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub txtMRUFolder4_Validating(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder4.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder4.SelectionLength = 0
        Me.txtMRUFolder4.Font = New System.Drawing.Font(txtMRUFolder4.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub txtMRUFolder5_Validating(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder5.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder5.SelectionLength = 0
        Me.txtMRUFolder5.Font = New System.Drawing.Font(txtMRUFolder5.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub txtMRUFolder6_Validating(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder6.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder6.SelectionLength = 0
        Me.txtMRUFolder6.Font = New System.Drawing.Font(txtMRUFolder6.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub txtMRUFolder7_Validating(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder7.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder7.SelectionLength = 0
        Me.txtMRUFolder7.Font = New System.Drawing.Font(txtMRUFolder7.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub txtMRUFolder8_Validating(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder8.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder8.SelectionLength = 0
        Me.txtMRUFolder8.Font = New System.Drawing.Font(txtMRUFolder8.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub txtMRUFolder9_Validating(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder9.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder9.SelectionLength = 0
        Me.txtMRUFolder9.Font = New System.Drawing.Font(txtMRUFolder9.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub txtMRUFolder10_Validating(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder10.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder10.SelectionLength = 0
        Me.txtMRUFolder10.Font = New System.Drawing.Font(txtMRUFolder10.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub txtMRUFolder11_Validating(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder11.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder11.SelectionLength = 0
        Me.txtMRUFolder11.Font = New System.Drawing.Font(txtMRUFolder11.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub txtMRUFolder12_Validating(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder12.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder12.SelectionLength = 0
        Me.txtMRUFolder12.Font = New System.Drawing.Font(txtMRUFolder12.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub txtMRUFolder13_Validating(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder13.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder13.SelectionLength = 0
        Me.txtMRUFolder13.Font = New System.Drawing.Font(txtMRUFolder13.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub txtMRUFolder14_Validating(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder14.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder14.SelectionLength = 0
        Me.txtMRUFolder14.Font = New System.Drawing.Font(txtMRUFolder14.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub txtMRUFolder15_Validating(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder15.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder15.SelectionLength = 0
        Me.txtMRUFolder15.Font = New System.Drawing.Font(txtMRUFolder15.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Scrolls each single-line MRU box to its right end by putting the caret after the last
    ''' character, so the end of a long path is visible. DoEvents lets the boxes repaint at that
    ''' position before the selections are cleared again.
    ''' </summary>
    Private Sub ShowRights()
        txtMRUFolder1.SelectionLength = 1
        txtMRUFolder1.SelectionStart = Len(txtMRUFolder1.Text)
        txtMRUFolder2.SelectionLength = 1
        txtMRUFolder2.SelectionStart = Len(txtMRUFolder2.Text)
        txtMRUFolder3.SelectionLength = 1
        txtMRUFolder3.SelectionStart = Len(txtMRUFolder3.Text)
        txtMRUFolder4.SelectionLength = 1
        txtMRUFolder4.SelectionStart = Len(txtMRUFolder4.Text)
        txtMRUFolder5.SelectionLength = 1
        txtMRUFolder5.SelectionStart = Len(txtMRUFolder5.Text)
        txtMRUFolder6.SelectionLength = 1
        txtMRUFolder6.SelectionStart = Len(txtMRUFolder6.Text)
        txtMRUFolder7.SelectionLength = 1
        txtMRUFolder7.SelectionStart = Len(txtMRUFolder7.Text)
        txtMRUFolder8.SelectionLength = 1
        txtMRUFolder8.SelectionStart = Len(txtMRUFolder8.Text)
        txtMRUFolder9.SelectionLength = 1
        txtMRUFolder9.SelectionStart = Len(txtMRUFolder9.Text)
        txtMRUFolder10.SelectionLength = 1
        txtMRUFolder10.SelectionStart = Len(txtMRUFolder10.Text)
        txtMRUFolder11.SelectionLength = 1
        txtMRUFolder11.SelectionStart = Len(txtMRUFolder11.Text)
        txtMRUFolder12.SelectionLength = 1
        txtMRUFolder12.SelectionStart = Len(txtMRUFolder12.Text)
        txtMRUFolder13.SelectionLength = 1
        txtMRUFolder13.SelectionStart = Len(txtMRUFolder13.Text)
        txtMRUFolder14.SelectionLength = 1
        txtMRUFolder14.SelectionStart = Len(txtMRUFolder14.Text)
        txtMRUFolder15.SelectionLength = 1
        txtMRUFolder15.SelectionStart = Len(txtMRUFolder15.Text)
        System.Windows.Forms.Application.DoEvents()
        Me.txtMRUFolder1.SelectionLength = 0
        Me.txtMRUFolder2.SelectionLength = 0
        Me.txtMRUFolder3.SelectionLength = 0
        Me.txtMRUFolder4.SelectionLength = 0
        Me.txtMRUFolder5.SelectionLength = 0
        Me.txtMRUFolder6.SelectionLength = 0
        Me.txtMRUFolder7.SelectionLength = 0
        Me.txtMRUFolder8.SelectionLength = 0
        Me.txtMRUFolder9.SelectionLength = 0
        Me.txtMRUFolder10.SelectionLength = 0
        Me.txtMRUFolder11.SelectionLength = 0
        Me.txtMRUFolder12.SelectionLength = 0
        Me.txtMRUFolder13.SelectionLength = 0
        Me.txtMRUFolder14.SelectionLength = 0
        Me.txtMRUFolder15.SelectionLength = 0
    End Sub

    ''' <summary>
    ''' Works like ShowRights but puts the caret at position 1, near the start, so the beginning of
    ''' each path shows.
    ''' </summary>
    Private Sub ShowLefts()
        txtMRUFolder1.SelectionLength = 1
        txtMRUFolder1.SelectionStart = 1
        txtMRUFolder2.SelectionLength = 1
        txtMRUFolder2.SelectionStart = 1
        txtMRUFolder3.SelectionLength = 1
        txtMRUFolder3.SelectionStart = 1
        txtMRUFolder4.SelectionLength = 1
        txtMRUFolder4.SelectionStart = 1
        txtMRUFolder5.SelectionLength = 1
        txtMRUFolder5.SelectionStart = 1
        txtMRUFolder6.SelectionLength = 1
        txtMRUFolder6.SelectionStart = 1
        txtMRUFolder7.SelectionLength = 1
        txtMRUFolder7.SelectionStart = 1
        txtMRUFolder8.SelectionLength = 1
        txtMRUFolder8.SelectionStart = 1
        txtMRUFolder9.SelectionLength = 1
        txtMRUFolder9.SelectionStart = 1
        txtMRUFolder10.SelectionLength = 1
        txtMRUFolder10.SelectionStart = 1
        txtMRUFolder11.SelectionLength = 1
        txtMRUFolder11.SelectionStart = 1
        txtMRUFolder12.SelectionLength = 1
        txtMRUFolder12.SelectionStart = 1
        txtMRUFolder13.SelectionLength = 1
        txtMRUFolder13.SelectionStart = 1
        txtMRUFolder14.SelectionLength = 1
        txtMRUFolder14.SelectionStart = 1
        txtMRUFolder15.SelectionLength = 1
        txtMRUFolder15.SelectionStart = 1
        System.Windows.Forms.Application.DoEvents()
        Me.txtMRUFolder1.SelectionLength = 0
        Me.txtMRUFolder2.SelectionLength = 0
        Me.txtMRUFolder3.SelectionLength = 0
        Me.txtMRUFolder4.SelectionLength = 0
        Me.txtMRUFolder5.SelectionLength = 0
        Me.txtMRUFolder6.SelectionLength = 0
        Me.txtMRUFolder7.SelectionLength = 0
        Me.txtMRUFolder8.SelectionLength = 0
        Me.txtMRUFolder9.SelectionLength = 0
        Me.txtMRUFolder10.SelectionLength = 0
        Me.txtMRUFolder11.SelectionLength = 0
        Me.txtMRUFolder12.SelectionLength = 0
        Me.txtMRUFolder13.SelectionLength = 0
        Me.txtMRUFolder14.SelectionLength = 0
        Me.txtMRUFolder15.SelectionLength = 0
    End Sub

End Class
End Namespace
