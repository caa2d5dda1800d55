' Shows a folder-picking dialog over the Outlook stores and returns the chosen folders in
' folderList as CFolder entries holding name, entry ID and store ID. A caller sets Application
' first, then SingleFolderOnly and the email fields, calls ShowIt, and reads folderList afterward.
' ShowIt loads the tree through a Redemption session and pumps messages until OK, Cancel, Delete,
' a double-click or an MRU box ends the wait. Each tree node keeps the folder name in Text, the
' entry ID in Name and the store ID in Tag, and subfolders load one level at a time behind a
' placeholder child. Fifteen MRU slots, each a path, entry ID and store ID, live in the settings
' store.
Option Strict Off
Option Explicit On
Imports ElnetoShared
Imports ElnetoShared.CYSUtil
Namespace SentItemsOrganizerShared
Public Class frmChooseOutlookFolders3
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Settings section for this dialog's own values: the fifteen MRU slots, each stored as
    ''' MRUFolderN, MRUEntryIdN and MRUStoreIdN, and ShowRightsWanted. WriteToLog also logs under
    ''' this section.
    ''' </summary>
    Const m_section As String = "SentOrganizer"
    ''' <summary>
    ''' Shared settings section holding UseNativeOutlookPickFolders and the one-shot
    ''' FlushOutlookFolderCacheSIO flag.
    ''' </summary>
    Const m_engineSection As String = "ElnetoSoftware"
    ''' <summary>
    ''' Text of the placeholder child that marks a folder whose subfolders are not loaded yet.
    ''' AfterExpand, FetchNode and GetFolderNames recognise the placeholder only by this text, so
    ''' all of them must keep using this constant.
    ''' </summary>
    Const m_expandingSubfoldersText As String = "Expanding Subfolders..."

    'Outlook-Related...
    Private m_nameSpace As Microsoft.Office.Interop.Outlook.NameSpace
    ''' <summary>
    ''' Folder node that New Folder creates under. It is set by a selection or double-click in the
    ''' tree, or by ShowIt when it falls back to the default inbox.
    ''' </summary>
    Private m_node As TreeNode
    Private m_parent As TreeNode
    ''' <summary>
    ''' Tree node of the default inbox, cached across calls. GetFolderNames fills it while loading,
    ''' or ShowIt finds it by path, and a cache flush clears it.
    ''' </summary>
    Private m_defaultInboxNode As TreeNode
    ''' <summary>
    ''' Entry ID, store ID and folder path of the default inbox, read from the session while no
    ''' inbox node is cached.
    ''' </summary>
    Private m_defaultInboxEntryId As String
    Private m_defaultInboxStoreId As String
    Private m_defaultInboxFullPath As String
    Private m_folderIndex As Integer
    ''' <summary>
    ''' Backing field of folderList. Each way of choosing a folder replaces it with a new Collection
    ''' of CFolder.
    ''' </summary>
    Private m_folderList As Collection
    Private m_singleFolderOnly As Boolean
    Private m_emailTo As String
    Private m_emailSubject As String
    ''' <summary>
    ''' Outcome flags set by the buttons and MRU boxes and read by ShowIt after its wait loop.
    ''' ShowIt resets all of them at the start of each call.
    ''' </summary>
    Private m_cancelled As Boolean
    Private m_deleted As Boolean
    Private m_pickedMRU As Boolean
    Private m_errorOccurred As Boolean
    ''' <summary>
    ''' Short Outlook version set by Application: "9", or else the first two characters of the full
    ''' version.
    ''' </summary>
    Private m_olVersion As String
    Private m_imageListLoaded As Boolean
    ''' <summary>
    ''' Path of the first folder chosen in the last OK from the tree, kept for the life of the
    ''' instance. ShowIt reveals that node on the next call.
    ''' </summary>
    Private m_lastFolderChosen As String
    ''' <summary>
    ''' True while ShowIt waits in its message loop. The OK, Cancel, Delete, tree double-click and
    ''' MRU handlers set it False to end the wait.
    ''' </summary>
    Private m_keepGoing As Boolean
    ''' <summary>
    ''' Redemption session made by the first ShowIt and kept until Terminate. Tree loading,
    ''' expansion and the lookups by ID or path all go through it.
    ''' </summary>
    Private m_myRDOSession As Redemption.RDOSession

    ''' <summary>
    ''' Win32 Sleep, called between DoEvents calls in ShowIt's wait loop.
    ''' </summary>
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)

    Public WriteOnly Property Application() As Microsoft.Office.Interop.Outlook.Application
        Set(ByVal value As Microsoft.Office.Interop.Outlook.Application)
            m_olVersion = value.Version
            If Strings.Left(m_olVersion, 1) = "9" Then
                m_olVersion = "9"
            Else
                m_olVersion = Strings.Left(m_olVersion, 2)
            End If
            m_nameSpace = Nothing
            m_nameSpace = value.GetNamespace("MAPI")
        End Set
    End Property
    ''' <summary>
    ''' True only after ShowIt found that Me.Show raised an error. ShowIt clears it at the start of
    ''' each call, so it describes the latest call only.
    ''' </summary>
    Public ReadOnly Property ErrorOccurred() As Boolean
        Get
            ErrorOccurred = m_errorOccurred
        End Get
    End Property
    ''' <summary>
    ''' Result of the dialog as a Collection of CFolder. OK, Delete, an MRU pick or a native pick
    ''' replaces it with a new Collection. Cancel, or dismissing the native picker, leaves it
    ''' untouched, so it then still holds the earlier result or whatever the caller set.
    ''' </summary>
    Public Property folderList() As Collection
        Get
            folderList = m_folderList
        End Get
        Set(ByVal value As Collection)
            m_folderList = value
        End Set
    End Property
    ''' <summary>
    ''' Copied into txtEmailTo and its tooltip when ShowIt prepares the form, so a change made later
    ''' in the same call does not show.
    ''' </summary>
    Public Property emailTo() As String
        Get
            emailTo = m_emailTo
        End Get
        Set(ByVal value As String)
            m_emailTo = value
        End Set
    End Property
    ''' <summary>
    ''' Copied into txtSubject and its tooltip by ShowIt, in the same way as emailTo.
    ''' </summary>
    Public Property emailSubject() As String
        Get
            emailSubject = m_emailSubject
        End Get
        Set(ByVal value As String)
            m_emailSubject = value
        End Set
    End Property
    ''' <summary>
    ''' The setter reconfigures TreeView1 at once, so the form's controls must already exist. In
    ''' single mode there are no checkboxes and ShowIt takes the selected node. Otherwise checkboxes
    ''' appear, the caption becomes "Choose Folder(s)", and every checked keyed node is returned.
    ''' Sorted is turned off here, but ShowIt turns it back on before showing the form.
    ''' </summary>
    Public Property SingleFolderOnly() As Boolean
        Get
            SingleFolderOnly = m_singleFolderOnly
        End Get
        Set(ByVal value As Boolean)
            m_singleFolderOnly = value
            If m_singleFolderOnly Then
                ' At 96 DPI, 350 twips is 350 * 96 / 1440 = 23.33, stored as 23 pixels of indent
                ' per level.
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
    ''' Hides instead of closing, so the instance, its loaded tree and its session stay available
    ''' for the next ShowIt.
    ''' </summary>
    Public Sub HideIt()
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Drops the COM and tree references held by the form without disposing it. A later ShowIt
    ''' creates a new session, and unless the version starts with 9 that needs m_nameSpace, so
    ''' Application must be set again first.
    ''' </summary>
    Public Sub Terminate()
        m_defaultInboxNode = Nothing
        m_myRDOSession = Nothing
        m_nameSpace = Nothing
        m_node = Nothing
        m_parent = Nothing
        m_folderList = Nothing
    End Sub


    ''' <summary>
    ''' Converts using 1440 twips per inch and the horizontal DPI of a Graphics made for this form.
    ''' For 350 twips at 96 DPI that is 350 * 96 / 1440 = 23.33, which becomes 23 when stored in the
    ''' Integer. If the Graphics cannot be made, both message boxes appear and the function returns
    ''' 0.
    ''' </summary>
    Private Function TwipsToPixelsX(ByVal Twips As Integer) As Integer
        'This function converts Twips to pixels from the X axis. 
        On Error GoTo ErrHandler
        Dim Pixels As Integer = 0      'Do not replace the 0 - it is here so we can change value in debugger to see alternative value
        Dim g As System.Drawing.Graphics = CreateGraphics()
        Pixels = CSng(Twips * g.DpiX / 1440)
        g.Dispose()
        Return Pixels
ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.TwipsToPixelsX")
        Call YSUtil_MsgBox("Twips: " & CStr(Twips), MsgBoxResult.Ok, "SentOrganizer.TwipsToPixelsX")
    End Function

    ''' <summary>
    ''' Every close request, whatever its reason, is cancelled and handled as a Cancel click. The
    ''' form only hides, and ShowIt's wait loop ends with m_cancelled set.
    ''' </summary>
    Private Sub frmChooseOutlookFolders3_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        Cancel = True
        cmdCancel_Click(cmdCancel, New System.EventArgs())
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' The check box chooses which end of the long MRU paths is in view. Its CheckState is saved as
    ''' a number under ShowRightsWanted, and ShowIt reads it back on the next call.
    ''' </summary>
    Private Sub chkShowRights_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkShowRights.CheckStateChanged
        If chkShowRights.CheckState <> System.Windows.Forms.CheckState.Unchecked Then
            Call ShowRights()
        Else
            Call ShowLefts()
        End If
        Call SaveSetting(YSUtil_GetAppTitle(), m_section, "ShowRightsWanted", CStr(chkShowRights.CheckState))
    End Sub
    Private Sub cmdGo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGo.Click
    End Sub

    ''' <summary>
    ''' Clearing m_keepGoing ends the wait loop in ShowIt. With m_cancelled False and no delete or
    ''' MRU flag set, ShowIt then builds folderList from the tree.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        m_cancelled = False
        m_keepGoing = False
        Call HideIt()
    End Sub

    ''' <summary>
    ''' ShowIt then returns False and leaves folderList as it was.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        m_cancelled = True
        m_keepGoing = False
        Call HideIt()
    End Sub

    ''' <summary>
    ''' ShowIt tests m_deleted before any other flag, so this yields the session's default Deleted
    ''' Items folder as the only entry, whatever is checked or selected.
    ''' </summary>
    Private Sub cmdDeleteTheEmail_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDeleteTheEmail.Click
        m_deleted = True
        m_cancelled = False
        m_keepGoing = False
        Call HideIt()

    End Sub

    ''' <summary>
    ''' Creates a subfolder under the folder of m_node, using its own Redemption session rather than
    ''' m_myRDOSession. m_node has to be set, either by a tree selection or by ShowIt's inbox
    ''' fallback. If it is Nothing, the first line raises and the handler reports stage 2. The new
    ''' node gets the new entry ID as its key and the store ID as its tag, like the nodes
    ''' GetFolderNames adds.
    ''' </summary>
    Private Sub cmdNewFolder_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewFolder.Click
        On Error GoTo ErrHandler
        ' lineNumber is only a breadcrumb: each stage raises it so the error message tells roughly
        ' how far the method got.
        Dim lineNumber As Integer = 2
        Dim myNode As TreeNode
        Dim imageKey As String
        Dim myNewFolderForm As frmNewOutlookFolder2
        Dim myNewFolder As Redemption.RDOFolder
        Dim myParentFolder As Redemption.RDOFolder
        Dim myBaseFolder As New CFolder        'Holds old folder here

        ' The three node fields map onto the CFolder: Text is the name, Name is the entry ID and
        ' Tag is the store ID.
        myBaseFolder.Name = m_node.Text
        myBaseFolder.EntryId = m_node.Name
        myBaseFolder.StoreId = CStr(m_node.Tag)
        lineNumber = 4
        ' A separate session is created for this one action and released at the end of the method.
        Dim mySession As Redemption.RDOSession = CreateObject("SSOutlook.SSRDOSession", "")
        ' For version 9 the session logs on by itself. For later versions it takes the MAPI object
        ' of Outlook's namespace and so shares the session Outlook already has open.
        If Strings.Left(m_olVersion, 1) = "9" Then
            mySession.Logon()
        Else
            mySession.MAPIOBJECT = m_nameSpace.MAPIOBJECT
        End If
        myParentFolder = Globals.GetRDOFolder(mySession, myBaseFolder.EntryId, myBaseFolder.StoreId)

        ' When no folder comes back for the IDs, nothing is created and no message is shown.
        If Not myParentFolder Is Nothing Then     'Folder found
            myNewFolderForm = New frmNewOutlookFolder2
            ' The label tells the user which item type the new folder will hold, based on the
            ' parent's default item type. Any type not listed shows Mail Items.
            If myParentFolder.DefaultItemType = Microsoft.Office.Interop.Outlook.OlItemType.olAppointmentItem Then
                myNewFolderForm.lblNewOutlookFolderHolds.Text = "Appointment Items"
            ElseIf myParentFolder.DefaultItemType = Microsoft.Office.Interop.Outlook.OlItemType.olContactItem Then
                myNewFolderForm.lblNewOutlookFolderHolds.Text = "Contact Items"
            ElseIf myParentFolder.DefaultItemType = Microsoft.Office.Interop.Outlook.OlItemType.olJournalItem Then
                myNewFolderForm.lblNewOutlookFolderHolds.Text = "Journal Items"
            ElseIf myParentFolder.DefaultItemType = Microsoft.Office.Interop.Outlook.OlItemType.olMailItem Then
                myNewFolderForm.lblNewOutlookFolderHolds.Text = "Mail Items"
            ElseIf myParentFolder.DefaultItemType = Microsoft.Office.Interop.Outlook.OlItemType.olNoteItem Then
                myNewFolderForm.lblNewOutlookFolderHolds.Text = "Note Items"
            ElseIf myParentFolder.DefaultItemType = Microsoft.Office.Interop.Outlook.OlItemType.olPostItem Then
                myNewFolderForm.lblNewOutlookFolderHolds.Text = "Post Items"
            ElseIf myParentFolder.DefaultItemType = Microsoft.Office.Interop.Outlook.OlItemType.olTaskItem Then
                myNewFolderForm.lblNewOutlookFolderHolds.Text = "Task Items"
            Else
                myNewFolderForm.lblNewOutlookFolderHolds.Text = "Mail Items"
            End If
            myNewFolderForm.lblNewOutlookFolderParent.Text = myParentFolder.Name
            ' The name dialog's ShowIt returns the typed name; an empty string creates nothing.
            Dim newFolderName As String = myNewFolderForm.ShowIt()

            If newFolderName <> "" Then
                lineNumber = 6
                ' The folder is created in the store before any node is added. If creation raises,
                ' the handler runs and the tree stays unchanged.
                myNewFolder = myParentFolder.Folders.Add(newFolderName)
                Dim newEntryId As String = myNewFolder.EntryID
                lineNumber = 8

                imageKey = GetFolderImage(myNewFolder)
                ' Nodes.Find with searchAllChildren True looks through the whole tree for the
                ' parent's entry ID as key, and the first hit receives the new node.
                myNode = TreeView1.Nodes.Find(m_node.Name, True)(0).Nodes.Add(newEntryId, myNewFolder.Name, imageKey)
                myNode.Tag = myNewFolder.StoreID
                lineNumber = 10
                ' Selecting the node fires AfterSelect, which moves m_node to the new folder, so a
                ' second New Folder click nests under it.
                TreeView1.SelectedNode = myNode
                myNode.EnsureVisible()
                TreeView1.Focus()
                TreeView1.Refresh()


                myNode = Nothing
                myNewFolder = Nothing
            End If
        End If
        myParentFolder = Nothing
        myBaseFolder = Nothing
        mySession = Nothing
        Exit Sub
ErrHandler:
        Call YSUtil_MsgBox("Error occurred at line " & CStr(lineNumber) & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.NewFolder")
    End Sub

    ''' <summary>
    ''' Records the node the user selected so New Folder and OK know the target.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TreeView1.AfterSelect
        m_node = Nothing
        m_node = TreeView1.SelectedNode
    End Sub

    ''' <summary>
    ''' Double-click selects and confirms in one step: m_node is updated and the OK path runs. In
    ''' single-folder mode the double-clicked, selected node becomes the result.
    ''' </summary>
    Private Sub TreeView1_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TreeView1.DoubleClick
        m_node = Nothing
        m_node = TreeView1.SelectedNode
        Call cmdOk_Click(cmdOk, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Uses Outlook's own folder picker instead of the tree. Choosing a folder replaces
    ''' m_folderList with a one-entry Collection and returns True. Dismissing the picker leaves
    ''' m_folderList unchanged and returns False, as does an error after its message box. The MRU
    ''' slots and m_lastFolderChosen are not touched on this path.
    ''' </summary>
    Private Function NativePickFolder() As Boolean
        On Error GoTo ErrHandler

        Dim x As Microsoft.Office.Interop.Outlook.MAPIFolder        'Holds found folder
        Dim f As CFolder

        x = m_nameSpace.PickFolder()
        If Not x Is Nothing Then
            m_folderList = Nothing
            m_folderList = New Collection
            f = New CFolder
            f.Name = x.Name
            f.EntryId = x.EntryID
            f.StoreId = x.StoreID
            m_folderList.Add(f)
            f = Nothing
            Return (True)
        End If

        Exit Function
ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.NativePickFolder")
    End Function

    ''' <summary>
    ''' Shows the dialog without making it modal, then pumps messages until a button or MRU box
    ''' clears m_keepGoing. The result is in folderList. Returns False on Cancel, on an error or
    ''' when the form cannot be shown, and True otherwise.
    ''' </summary>
    Public Function ShowIt() As Boolean
        On Error GoTo ErrHandler
        Dim lineNumber As Integer = 2
        Dim bFlushCache As Boolean
        Dim useNot As Integer
        Dim folderEntryId As String
        Dim folderStoreId As String
        Dim folderName As String
        Dim i As Integer
        Dim j As Integer
        Dim thisNode As TreeNode = Nothing
        Dim folderPath As String = ""
        Dim myFolder As Redemption.RDOFolder
        Dim defaultInbox As Redemption.RDOFolder2
        Dim f As CFolder
        Dim myStores As Redemption.RDOStores
        Dim myStore As Redemption.RDOStore
        Dim myRootFolder As Redemption.RDOFolder
        Dim rc As Integer
        Dim mostRecentPath As String
        Dim singleFolderChecked As Boolean
        Dim checkedNodeQueryAnswer As String
        Dim checkedNode As TreeNode
        ' The result starts as True; the cancel, show-failure and error paths each set it to
        ' False.
        ShowIt = True
        ' All outcome flags are reset so that values from the previous call cannot carry into this
        ' one.
        m_cancelled = False
        m_deleted = False
        m_pickedMRU = False
        m_errorOccurred = False
        thisNode = Nothing
        lineNumber = 10
        ' The session is made once per instance and reused by every later call, by AfterExpand and
        ' by the tree helpers. Terminate is what drops it.
        If m_myRDOSession Is Nothing Then
            m_myRDOSession = CreateObject("SSOutlook.SSRDOSession", "")
            If Strings.Left(m_olVersion, 1) = "9" Then
                m_myRDOSession.Logon()
            Else
                m_myRDOSession.MAPIOBJECT = m_nameSpace.MAPIOBJECT      'Use this instead of Logon
            End If
        End If
        ' useNot is a number read from a string setting. Any nonzero value hands the whole job to
        ' NativePickFolder and skips the tree, the MRU boxes and the MRU update. The variable is
        ' reused below for the MRU comparison, where the 0 it holds from here still matters.
        useNot = GetSetting(YSUtil_GetAppTitle, m_engineSection, "UseNativeOutlookPickFolders", CStr(0))
        If useNot <> 0 Then
            ShowIt = NativePickFolder()
            Exit Function
        End If
        Dim appTitle As String = YSUtil_GetAppTitle()
        ' Each of the fifteen MRU boxes shows the path saved in its slot, or nothing when the slot
        ' is empty. The tooltips set next carry the same path, so a path longer than its box can
        ' still be read in full.
        Me.txtMRUFolder1.Text = GetSetting(appTitle, m_section, "MRUFolder1", "")
        Me.txtMRUFolder2.Text = GetSetting(appTitle, m_section, "MRUFolder2", "")
        Me.txtMRUFolder3.Text = GetSetting(appTitle, m_section, "MRUFolder3", "")
        Me.txtMRUFolder4.Text = GetSetting(appTitle, m_section, "MRUFolder4", "")
        Me.txtMRUFolder5.Text = GetSetting(appTitle, m_section, "MRUFolder5", "")
        Me.txtMRUFolder6.Text = GetSetting(appTitle, m_section, "MRUFolder6", "")
        Me.txtMRUFolder7.Text = GetSetting(appTitle, m_section, "MRUFolder7", "")
        Me.txtMRUFolder8.Text = GetSetting(appTitle, m_section, "MRUFolder8", "")
        Me.txtMRUFolder9.Text = GetSetting(appTitle, m_section, "MRUFolder9", "")
        Me.txtMRUFolder10.Text = GetSetting(appTitle, m_section, "MRUFolder10", "")
        Me.txtMRUFolder11.Text = GetSetting(appTitle, m_section, "MRUFolder11", "")
        Me.txtMRUFolder12.Text = GetSetting(appTitle, m_section, "MRUFolder12", "")
        Me.txtMRUFolder13.Text = GetSetting(appTitle, m_section, "MRUFolder13", "")
        Me.txtMRUFolder14.Text = GetSetting(appTitle, m_section, "MRUFolder14", "")
        Me.txtMRUFolder15.Text = GetSetting(appTitle, m_section, "MRUFolder15", "")

        'Show tool tips

        Me.ToolTip1.SetToolTip(Me.txtMRUFolder1, GetSetting(appTitle, m_section, "MRUFolder1", ""))
        Me.ToolTip1.SetToolTip(Me.txtMRUFolder2, GetSetting(appTitle, m_section, "MRUFolder2", ""))
        Me.ToolTip1.SetToolTip(Me.txtMRUFolder3, GetSetting(appTitle, m_section, "MRUFolder3", ""))
        Me.ToolTip1.SetToolTip(Me.txtMRUFolder4, GetSetting(appTitle, m_section, "MRUFolder4", ""))
        Me.ToolTip1.SetToolTip(Me.txtMRUFolder5, GetSetting(appTitle, m_section, "MRUFolder5", ""))
        Me.ToolTip1.SetToolTip(Me.txtMRUFolder6, GetSetting(appTitle, m_section, "MRUFolder6", ""))
        Me.ToolTip1.SetToolTip(Me.txtMRUFolder7, GetSetting(appTitle, m_section, "MRUFolder7", ""))
        Me.ToolTip1.SetToolTip(Me.txtMRUFolder8, GetSetting(appTitle, m_section, "MRUFolder8", ""))
        Me.ToolTip1.SetToolTip(Me.txtMRUFolder9, GetSetting(appTitle, m_section, "MRUFolder9", ""))
        Me.ToolTip1.SetToolTip(Me.txtMRUFolder10, GetSetting(appTitle, m_section, "MRUFolder10", ""))
        Me.ToolTip1.SetToolTip(Me.txtMRUFolder11, GetSetting(appTitle, m_section, "MRUFolder11", ""))
        Me.ToolTip1.SetToolTip(Me.txtMRUFolder12, GetSetting(appTitle, m_section, "MRUFolder12", ""))
        Me.ToolTip1.SetToolTip(Me.txtMRUFolder13, GetSetting(appTitle, m_section, "MRUFolder13", ""))
        Me.ToolTip1.SetToolTip(Me.txtMRUFolder14, GetSetting(appTitle, m_section, "MRUFolder14", ""))
        Me.ToolTip1.SetToolTip(Me.txtMRUFolder15, GetSetting(appTitle, m_section, "MRUFolder15", ""))

        ' rc holds the saved CheckState of the rights box, 0 when unset. Setting CheckState also
        ' raises CheckStateChanged when the value changes, which scrolls the boxes and saves the
        ' value again.
        rc = GetSetting(appTitle, m_section, "ShowRightsWanted", CStr(0))

        Me.chkShowRights.CheckState = rc
        If rc <> 0 Then
            Call ShowRights()
        Else
            Call ShowLefts()
        End If
        lineNumber = 8
        ' Images are loaded once per instance. A failure inside LoadImageList reaches this
        ' method's handler and leaves the flag False.
        If Not m_imageListLoaded Then
            Call LoadImageList()
        End If
        lineNumber = 12
        ' The inbox IDs and path are read only while no inbox node is cached. GetFolderNames
        ' compares each row it loads against these IDs to find the inbox node.
        If m_defaultInboxNode Is Nothing Then
            defaultInbox = m_myRDOSession.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderInbox)
            m_defaultInboxEntryId = defaultInbox.EntryID
            m_defaultInboxStoreId = defaultInbox.Store.EntryID
            m_defaultInboxFullPath = defaultInbox.FolderPath
            defaultInbox = Nothing
        End If
        lineNumber = 14

        If Not m_nameSpace Is Nothing Then
            If Not m_nameSpace.Folders Is Nothing Then
                ' The flush flag is one-shot: it is read and immediately saved back as False, so a
                ' request made elsewhere clears the tree on the next call only. Clearing the nodes
                ' makes the Count test below rebuild the tree and forces the inbox node to be
                ' found again.
                bFlushCache = GetSetting(YSUtil_GetAppTitle(), m_engineSection, "FlushOutlookFolderCacheSIO", CStr(False))
                Call SaveSetting(YSUtil_GetAppTitle(), m_engineSection, "FlushOutlookFolderCacheSIO", CStr(False))
                If bFlushCache Then
                    TreeView1.Nodes.Clear()
                    m_defaultInboxNode = Nothing
                End If
                ' ImageList1 is attached on first use; the node image keys refer to the keys
                ' LoadImageList added.
                If TreeView1.ImageList Is Nothing Then
                    TreeView1.ImageList = ImageList1
                End If
                ' The tree is built only when it is empty. Otherwise the nodes from the previous
                ' call are reused as they are, including expanded subfolders, check marks and the
                ' selection, and folders changed in Outlook since then do not appear.
                If TreeView1.Nodes.Count = 0 Then
                    WriteToLog("Loading folder list...", MsgBoxStyle.OkCancel, "ShowIt")

                    ' Each store gets one root node, named after the store, with its first level
                    ' of folders below it. Deeper levels wait behind placeholder nodes.
                    myStores = m_myRDOSession.Stores()
                    For i = 1 To myStores.Count
                        myStore = myStores.Item(i)
                        myRootFolder = myStore.IPMRootFolder

                        GetFolderNames(myRootFolder, myStore.Name)
                        myRootFolder = Nothing
                        myStore = Nothing
                    Next
                    WriteToLog("...Done loading folder list", MsgBoxStyle.OkCancel, "ShowIt")
                    myStores = Nothing
                End If

                ' m_lastFolderChosen is the path of the first folder chosen in an earlier call.
                ' FindNodeAtPath may load subfolders along the way to reach it.
                If m_lastFolderChosen <> "" Then
                    WriteToLog("Last folder chosen: " & m_lastFolderChosen, MsgBoxStyle.OkCancel, "ShowIt")
                    thisNode = FindNodeAtPath(m_lastFolderChosen)
                    If Not thisNode Is Nothing Then
                        thisNode.EnsureVisible()
                    Else
                        WriteToLog("Warning: node not found", MsgBoxStyle.OkOnly, "ShowIt")
                    End If
                End If

                lineNumber = 20
                ' With no earlier choice, or one that is no longer found, the default inbox is
                ' shown and bolded. m_node is set to it so that New Folder has a target before the
                ' user clicks anything. If the inbox node cannot be found, m_node becomes Nothing.
                If thisNode Is Nothing Then
                    If m_defaultInboxNode Is Nothing Then
                        m_defaultInboxNode = FindNodeAtPath(m_defaultInboxFullPath)
                    End If
                    If Not m_defaultInboxNode Is Nothing Then
                        m_defaultInboxNode.EnsureVisible()
                        ' NodeFont is Nothing when the node uses the tree's font, so the If picks
                        ' TreeView1.Font as the base for the bold font.
                        m_defaultInboxNode.NodeFont = New Font(If(m_defaultInboxNode.NodeFont, TreeView1.Font), FontStyle.Bold)
                    End If
                    m_node = m_defaultInboxNode
                End If
                thisNode = Nothing

                lineNumber = 22
                txtEmailTo.Text = m_emailTo
                ToolTip1.SetToolTip(txtEmailTo, m_emailTo)
                txtSubject.Text = m_emailSubject
                ToolTip1.SetToolTip(txtSubject, m_emailSubject)
                m_folderIndex = 0
                ' Sorting is switched on after loading so the nodes appear in alphabetical order;
                ' SingleFolderOnly had turned it off.
                TreeView1.Sorted = True
                Err.Clear()
                ' Resume Next covers only Me.Show, so a failure to show is detected through
                ' Err.Number below instead of jumping to the handler.
                On Error Resume Next
                m_keepGoing = True
                Me.Show()
                'This occurs if we get twice in succession (Problems wth RAPISE)
                If Err.Number <> 0 Then
                    Call WriteToLog("Warning: Choose Outlook Folder dialog could not be displayed.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SentOrganizer.ShowIt")
                    Err.Clear()
                    ' ErrorOccurred lets the caller tell this case apart from a Cancel, since both
                    ' return False.
                    m_errorOccurred = True
                    Me.Hide()
                    ShowIt = False
                Else
                    ' Past this point, errors go to the handler again.
                    On Error GoTo ErrHandler
                    lineNumber = 30
                    ' Waits here while the form is up. DoEvents runs the form's events, and
                    ' Sleep(250) keeps the loop from spinning, so a click is noticed within about
                    ' a quarter second. Only handlers that clear m_keepGoing end the wait: OK,
                    ' Cancel, Delete, a tree double-click, an MRU double-click and closing the
                    ' window. The MRU handlers do not hide the form.
                    While m_keepGoing
                        System.Windows.Forms.Application.DoEvents()
                        Sleep(250)
                    End While

                    ' The flags are tested in a fixed order: delete first, then MRU, then OK. Only
                    ' when none of them holds is the call treated as a Cancel.
                    If m_deleted Then
                        lineNumber = 32
                        m_folderList = Nothing

                        m_folderList = New Collection
                        ' For delete, the only entry is the session's default Deleted Items
                        ' folder.
                        myFolder = m_myRDOSession.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderDeletedItems)
                        f = New CFolder
                        f.Name = myFolder.Name
                        f.EntryId = myFolder.EntryID
                        f.StoreId = myFolder.StoreID

                        m_folderList.Add(f)
                        f = Nothing
                        myFolder = Nothing
                    ElseIf m_pickedMRU Then
                        ' The MRU handler has already put its slot's folder into folderList.
                        ' Nothing is rebuilt, the MRU order is left as it is, and
                        ' m_lastFolderChosen keeps its old value.
                        lineNumber = 34
                    ElseIf Not m_cancelled Then
                        'If just one single folder is checked...we need to deal with it in one way
                        'If multiple are checked...we need to deal with it in another way
                        lineNumber = 36
                        ' The list is rebuilt from the selected node, or in multi-folder mode the
                        ' checked keyed nodes. folderPath keeps the first one's FullPath for the MRU.
                        m_folderList = Nothing
                        m_folderList = New Collection
                        ' AllNodes walks the whole tree. In multi-folder mode the key test drops
                        ' placeholder nodes, which have an empty key and get checked when
                        ' AfterCheck cascades to children. A checked store root is kept, since its
                        ' key is the entry ID of the store's root folder. In single mode only the
                        ' selected node qualifies, so with no selection the list stays empty.
                        For Each thisNode In AllNodes(TreeView1.Nodes)
                            If If(m_singleFolderOnly, thisNode.IsSelected, thisNode.Checked And thisNode.Name <> "") Then
                                f = New CFolder
                                f.Name = thisNode.Text

                                ' FullPath joins node texts with the tree's backslash separator,
                                ' starting at the store name. That is the same form FindNodeAtPath
                                ' splits on the next call.
                                If folderPath = "" Then folderPath = thisNode.FullPath
                                f.EntryId = thisNode.Name
                                f.StoreId = CStr(thisNode.Tag)
                                m_folderList.Add(f)

                                If Not m_singleFolderOnly Then

                                    ' A checked node whose loaded subtree is fully checked may
                                    ' pull in store subfolders below it. This first test needs
                                    ' every node under it in the tree to be checked, placeholders
                                    ' included.
                                    singleFolderChecked = AllChildrenChecked(thisNode)
                                    If singleFolderChecked Then
                                        'Determine if a single folder is checked
                                        checkedNodeQueryAnswer = "Unknown"
                                        ' The walk up the ancestors keeps singleFolderChecked True
                                        ' unless a checked ancestor sits above an unchecked one.
                                        ' Example: A checked, Root unchecked above it: A gives On,
                                        ' Root gives Off, so the result is True. A unchecked, Root
                                        ' checked above it: A gives Off, then Root is checked
                                        ' after Off, so the result is False and the loop stops.
                                        checkedNode = thisNode.Parent
                                        While Not checkedNode Is Nothing And singleFolderChecked
                                            If checkedNode.Checked Then
                                                If checkedNodeQueryAnswer = "Off" Then
                                                    singleFolderChecked = False
                                                End If
                                                checkedNodeQueryAnswer = "On"
                                            Else
                                                checkedNodeQueryAnswer = "Off"
                                            End If
                                            checkedNode = checkedNode.Parent
                                        End While
                                    End If
                                Else
                                    singleFolderChecked = False
                                End If
                                'Check to see if a single node is checked
                                If singleFolderChecked Then

                                    ' Only a node with no child nodes at all in the tree gets its
                                    ' direct store subfolders appended. A node whose children were
                                    ' never loaded still has its placeholder, so its count is not
                                    ' zero.
                                    myFolder = m_myRDOSession.GetFolderFromID(f.EntryId, f.StoreId)
                                    If Not myFolder Is Nothing Then
                                        If thisNode.GetNodeCount(False) = 0 Then
                                            EnumerateAllChildrenIntoList(myFolder)
                                        End If
                                    End If
                                    myFolder = Nothing
                                End If

                                f = Nothing
                            End If
                            thisNode = Nothing
                        Next

                        ' MRU update: the first chosen path is searched for in slots 1 to 15,
                        ' stopping at the first empty slot. A nonzero result from YSUtil_Compare
                        ' counts as a match and leaves the order as it is. If slot 1 is empty, the
                        ' loop ends before any comparison, and useNot still holds the 0 read from
                        ' UseNativeOutlookPickFolders, which is what makes the path get added.
                        appTitle = YSUtil_GetAppTitle()
                        For j = 1 To 15
                            mostRecentPath = GetSetting(appTitle, m_section, "MRUFolder" & CStr(j), "")
                            ' An empty slot ends the search, so slots after a gap are never
                            ' compared.
                            If mostRecentPath = "" Then Exit For
                            WriteToLog("Comparing " & folderPath & " and " & mostRecentPath, MsgBoxStyle.OkOnly, "ChooseOutlookFolder")
                            useNot = YSUtil_Compare(folderPath, mostRecentPath)
                            If useNot <> 0 Then
                                WriteToLog("Found it in the list", MsgBoxStyle.OkOnly, "ChooseOutlookFolder")
                                Exit For
                            End If
                        Next j
                        ' On no match, every slot moves down one and the path goes into slot 1.
                        ' This branch reads folderList.Item(1), so if the list is empty at that
                        ' point the read raises, and the handler reports it and returns False.
                        If useNot = 0 Then
                            'Not found in the list...bump everything down the list once
                            WriteToLog("Did not find it in the list...adding it", MsgBoxStyle.OkOnly, "ChooseOutlookFolder")
                            ' Copying runs from slot 14 down to slot 1 so each slot is read before
                            ' it is overwritten, and slot 15's old entry is lost. Example: A, B, C
                            ' in slots 1 to 3 become A, A, B, C, and slot 1 is then set to the new
                            ' path.
                            For j = 14 To 1 Step -1
                                folderName = GetSetting(appTitle, m_section, "MRUFolder" & CStr(j), "")
                                folderEntryId = GetSetting(appTitle, m_section, "MRUEntryId" & CStr(j), "")
                                folderStoreId = GetSetting(appTitle, m_section, "MRUStoreId" & CStr(j), "")

                                Call SaveSetting(appTitle, m_section, "MRUFolder" & CStr(j + 1), folderName)
                                Call SaveSetting(appTitle, m_section, "MRUEntryId" & CStr(j + 1), folderEntryId)
                                Call SaveSetting(appTitle, m_section, "MRUStoreId" & CStr(j + 1), folderStoreId)
                            Next j
                            ' Slot 1 takes its path from folderPath and its IDs from the first
                            ' list entry, both the first chosen node. All three values for a
                            ' slot must always be written together.
                            f = m_folderList.Item(1)
                            Call SaveSetting(appTitle, m_section, "MRUFolder1", folderPath)
                            Call SaveSetting(appTitle, m_section, "MRUEntryId1", f.EntryId)
                            Call SaveSetting(appTitle, m_section, "MRUStoreId1", f.StoreId)
                            f = Nothing
                        End If
                        ' Saved even when the path was already in the MRU list, so the next call
                        ' opens at this folder.
                        m_lastFolderChosen = folderPath
                    Else
                        'Cancelled
                        ShowIt = False
                    End If
                End If
            End If
        End If
        Exit Function
ErrHandler:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Call YSUtil_MsgBox("Error occurred at line " & CStr(lineNumber) & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "frmChooseOutlookFolders3.ChooseOutlookFolders")
        ' Any error after Show reports the stage number and returns False. folderList may already
        ' have been replaced, or only partly filled, by then.
        ShowIt = False

    End Function
    ''' <summary>
    ''' Adds one level of subfolders of a store folder to the tree. Without parent, it adds a new
    ''' root node for the folder, named storeName when one is given, and puts the children under it.
    ''' With parent, it puts the children under that node and then removes its placeholder. Each
    ''' child that has subfolders gets a placeholder of its own, which is how AfterExpand and
    ''' FetchNode load deeper levels on demand. A wait cursor shows during the load.
    ''' </summary>
    Private Sub GetFolderNames(ByRef myBaseRDOParentFolder As Redemption.RDOFolder, Optional ByRef storeName As String = "", Optional ByRef parent As TreeNode = Nothing)
        On Error GoTo ErrHandler
        Dim i As Integer
        Dim folderEntryId As String
        Dim folderStoreId As String
        Dim folderName As String
        Dim imageKey As String
        Dim rc As Integer
        Dim previousEntryId As String = ""
        Dim myFolder As Redemption.RDOFolder
        Dim node As TreeNode = Nothing
        Dim lineNumber As Integer
        Dim objFolder As Object
        Dim myExpandingNode As System.Windows.Forms.TreeNode = Nothing
        Dim dummyNode As TreeNode
        lineNumber = 2
        Dim siblingNode As TreeNode = Nothing
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' Assigned without a cast, which Option Strict Off allows; an object that is not an
        ' RDOFolder2 raises here, and the handler reports it.
        Dim baseFolder2 As Redemption.RDOFolder2 = myBaseRDOParentFolder
        'First call???
        If parent Is Nothing Then
            lineNumber = 4
            folderEntryId = baseFolder2.EntryID
            If storeName <> "" Then
                folderName = storeName
            Else
                folderName = baseFolder2.Name
            End If

            imageKey = "PersonalFolders"
            lineNumber = 6
            ' The root node's key is the entry ID of the store's root folder and its tag is the
            ' store ID, the same convention every folder node follows.
            node = TreeView1.Nodes.Add(folderEntryId, folderName, imageKey)
            node.Tag = baseFolder2.StoreID
        Else
            'There were child nodes under the parent...need to remove the dummy one
            dummyNode = parent.FirstNode
            ' A placeholder is recognised only by its text. It is removed after the loop, so if an
            ' error stops the loop, the placeholder stays next to whatever children were already
            ' added.
            If dummyNode IsNot Nothing AndAlso dummyNode.Text = m_expandingSubfoldersText Then
                myExpandingNode = dummyNode
            End If
            dummyNode = Nothing
        End If
        lineNumber = 10
        Dim baseFolders As Redemption.RDOFolders = baseFolder2.Folders
        Dim folderTable As Redemption.MAPITable = baseFolders.MAPITable
        lineNumber = 12

        ' One table query returns every direct subfolder's name, entry ID and store ID, which are
        ' read below through the aliases FullName, EntryID and StoreId.
        objFolder = folderTable.ExecSQL("SELECT FullName, EntryID, ""http://schemas.microsoft.com/mapi/proptag/0x0FFB0102"" As StoreId, ""http://schemas.microsoft.com/mapi/proptag/0x66380003"" As ChildCount FROM Folders")
        lineNumber = 14
        ' The recordset is read by position: RecordCount passes, with MoveNext at the end of each
        ' one.
        For rc = 1 To objFolder.RecordCount
            lineNumber = 16
            ' Concatenating with an empty string turns a null field into an empty string.
            folderName = objFolder.Fields("FullName").Value & ""
            folderEntryId = objFolder.Fields("EntryID").Value & ""
            folderStoreId = objFolder.Fields("StoreId").Value & ""
            lineNumber = 18
            ' GetFolder hides its own errors and can return Nothing. GetFolderImage then raises,
            ' and the handler reports it and ends the load of the remaining rows.
            myFolder = GetFolder(folderEntryId, folderStoreId)

            imageKey = GetFolderImage(myFolder)

            ' The subfolder count decides whether a placeholder goes under the new node.
            i = myFolder.Folders.Count
            myFolder = Nothing
            ' node is set only on the root call, so this branch puts children under the new store
            ' node and the other branch under the given parent. Both look the parent up again by
            ' key across the whole tree.
            If Not node Is Nothing Then
                WriteToLog("Now Adding " & folderName & " to " & baseFolder2.Name, MsgBoxStyle.OkOnly, "GetFolderNames")
                ' previousEntryId holds the previous row's EntryID here, so only back-to-back
                ' duplicates are logged.
                If folderEntryId = previousEntryId Then
                    WriteToLog("ENTRYIds ARE NOT UNIQUE", MsgBoxStyle.OkOnly, "GetFolderNames")
                End If
                previousEntryId = folderEntryId
                ' Nodes.Find returns the first node anywhere in the tree with that key, so the
                ' children go under the first node keyed with that entry ID.
                siblingNode = TreeView1.Nodes.Find(node.Name, True)(0).Nodes.Add(folderEntryId, folderName, imageKey)
                lineNumber = 22
                siblingNode.Tag = folderStoreId
            Else
                lineNumber = 24
                WriteToLog("Adding " & folderName & " to " & baseFolder2.Name, MsgBoxStyle.OkOnly, "GetFolderNames")
                If folderEntryId = previousEntryId Then
                    WriteToLog("ENTRYIDS ARE NOT UNIQUE", MsgBoxStyle.OkOnly, "GetFolderNames")
                End If
                previousEntryId = folderEntryId
                siblingNode = TreeView1.Nodes.Find(parent.Name, True)(0).Nodes.Add(folderEntryId, folderName, imageKey)
                siblingNode.Tag = folderStoreId
            End If
            lineNumber = 18
            ' The placeholder has an empty key, so ShowIt's key test does not return it as a
            ' folder, and its text marks it for AfterExpand and FetchNode.
            If i > 0 Then
                dummyNode = TreeView1.Nodes.Find(siblingNode.Name, True)(0).Nodes.Add("", m_expandingSubfoldersText, "TopLevelFolders")
            End If
            ' The first node whose store ID and entry ID both match the default inbox becomes the
            ' cached inbox node.
            If m_defaultInboxNode Is Nothing Then
                If folderStoreId = m_defaultInboxStoreId And folderEntryId = m_defaultInboxEntryId Then
                    m_defaultInboxNode = siblingNode
                End If
            End If
            lineNumber = 20
            objFolder.MoveNext()
            siblingNode = Nothing
            dummyNode = Nothing
        Next
        ' Once the placeholder is removed, the parent holds only real children, so AfterExpand
        ' will not load it again.
        If Not myExpandingNode Is Nothing Then
            myExpandingNode.Remove()
        End If
        myExpandingNode = Nothing
        baseFolder2 = Nothing
        objFolder = Nothing
        node = Nothing
        folderTable = Nothing
        baseFolders = Nothing
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
ErrHandler:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Call YSUtil_MsgBox("Error occurred at line " & CStr(lineNumber) & ".  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ChooseOutlookFolders.GetFolderNames")
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Returns a folder's path without leading backslashes. For versions starting with 1, it trims
    ''' FolderPath, so "\\Mailbox\Inbox" gives "Mailbox\Inbox". For version 9, it joins names up
    ''' through parents that are folders, calling itself for each one. An object whose Class is not
    ''' a folder returns just its name.
    ''' </summary>
    Private Function folderPath(ByRef olFolderItem As Redemption.RDOFolder) As String
        On Error GoTo ErrHandler
        Dim localPath As String
        folderPath = olFolderItem.Name
        If olFolderItem.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olFolder Then
            If Strings.Left(m_olVersion, 1) = "1" Then
                localPath = olFolderItem.FolderPath
                ' Strips every leading backslash, one per pass.
                While Strings.Left(localPath, 1) = "\"
                    localPath = Strings.Right(localPath, Len(localPath) - 1)
                End While
            ElseIf olFolderItem.Parent.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olFolder Then
                localPath = folderPath(olFolderItem.Parent) & "\" & olFolderItem.Name
            Else
                localPath = olFolderItem.Name
            End If
            folderPath = localPath
            Exit Function
        End If
        Exit Function
ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.FolderPath")
        Call YSUtil_MsgBox("Type: " & OutlookTypeName(olFolderItem), MsgBoxResult.Ok, "SentOrganizer.FolderPath")
        Call Err.Clear()
    End Function

    ''' <summary>
    ''' Searches the whole tree for a node keyed with the given entry ID. An empty ID returns True
    ''' without searching; otherwise nodes are visited until one matches.
    ''' </summary>
    Private Function NodeExists(ByRef folderEntryId As String) As Boolean
        On Error GoTo ErrHandler
        Dim node As TreeNode
        Dim ans As Boolean
        Dim i As Integer

        If folderEntryId = "" Then
            NodeExists = True
            Exit Function
        End If

        ans = False
        For Each node In AllNodes(TreeView1.Nodes)
            If node.Name = folderEntryId Then
                ans = True
                node = Nothing
                Exit For
            End If
            node = Nothing
        Next
        NodeExists = ans
        Exit Function
ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, 0, "ChooseOutlookFolders.NodeExists")
    End Function
    ''' <summary>
    ''' Loads subfolders the first time a node is expanded. A node qualifies only when its single
    ''' child is the placeholder, so a node that is already loaded is left alone. The folder is
    ''' found by "\\" plus the node's FullPath, so node texts, with the store name at the root, must
    ''' match the folder names, and the tree separator must stay a backslash.
    ''' </summary>
    Private Sub TreeView1_AfterExpand(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterExpand

        Dim NewNode As System.Windows.Forms.TreeNode = eventArgs.Node
        On Error GoTo ErrHandler
        Dim gotOne As Boolean
        Dim myFolder As Redemption.RDOFolder
        gotOne = False
        WriteToLog("Checking " & NewNode.Text & " with " & CStr(NewNode.GetNodeCount(False)) & " child subfolder(s)", MsgBoxStyle.OkOnly, "ChooseOutlookFolders.Expand")
        If NewNode.GetNodeCount(False) = 1 Then
            If NewNode.FirstNode.Text = m_expandingSubfoldersText Then
                gotOne = True
            End If
        End If

        If gotOne Then
            WriteToLog("Full folder text: \\" & NewNode.FullPath, MsgBoxStyle.OkOnly, "ChooseOutlookFolders.Expand")
            myFolder = m_myRDOSession.GetFolderFromPath("\\" & NewNode.FullPath)
            If myFolder Is Nothing Then
                WriteToLog("Error occurred: Could not find folder", MsgBoxStyle.OkOnly, "ChooseOutlookFolders.Expand")
            Else
                WriteToLog("Expanding " & myFolder.Name, MsgBoxStyle.OkOnly, "ChooseOutlookFolders.Expand")
            End If
            ' GetFolderNames gets the node as parent, so it adds the children under it and removes
            ' the placeholder. The whole tree is then re-sorted because the new nodes were
            ' appended.
            GetFolderNames(myFolder, , NewNode)
            TreeView1.Sort()
            myFolder = Nothing
        End If
        Exit Sub
ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ChooseOutlookFolders.Expand")
        Call Err.Clear()
    End Sub

    ''' <summary>
    ''' Checking a node checks every child already in the tree, placeholders included, and goes down
    ''' through each child by calling itself. Unchecking does not cascade, and nothing happens in
    ''' single-folder mode, where checkboxes are off. Subfolders not loaded yet are not in the tree,
    ''' so they are not checked.
    ''' </summary>
    Private Sub TreeView1_AfterCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterCheck
        Dim NewNode As System.Windows.Forms.TreeNode = eventArgs.Node
        On Error GoTo ErrHandler

        Dim secondNode As TreeNode
        Dim j As Integer
        If m_singleFolderOnly Then Exit Sub

        If NewNode.Checked Then
            If NewNode.GetNodeCount(False) > 0 Then
                secondNode = NewNode.FirstNode
                For j = 1 To NewNode.GetNodeCount(False)
                    secondNode.Checked = True
                    Call TreeView1_AfterCheck(TreeView1, New System.Windows.Forms.TreeViewEventArgs(secondNode))
                    secondNode = secondNode.NextNode
                Next
            End If
        End If
        Exit Sub
ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ChooseOutlookFolders.NodeCheck")
        Call Err.Clear()
    End Sub
    ''' <summary>
    ''' Returns True when every node below rootNode in the tree, placeholders included, is checked,
    ''' and also True for a node with no children. It stops at the first unchecked node found
    ''' depth-first. Example: A with a checked leaf B and an unchecked C: B returns True, then C is
    ''' unchecked, so the result is False.
    ''' </summary>
    Private Function AllChildrenChecked(ByRef rootNode As TreeNode) As Boolean
        On Error GoTo ErrHandler
        'Recursive function that tells whether all subfolders of the given one are checked
        Dim firstChildNode As TreeNode
        firstChildNode = rootNode.FirstNode
        Dim childrenChecked As Boolean
        childrenChecked = True
        While Not firstChildNode Is Nothing
            If firstChildNode.Checked = False Then
                AllChildrenChecked = False
                firstChildNode = Nothing
                Exit Function
            Else
                childrenChecked = AllChildrenChecked(firstChildNode)
                If childrenChecked Then
                    firstChildNode = firstChildNode.NextNode
                Else
                    firstChildNode = Nothing
                End If
            End If
        End While
        AllChildrenChecked = childrenChecked
        Exit Function
ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ChooseOutlookFolders.AllChildrenChecked")
    End Function
    ''' <summary>
    ''' Appends one CFolder for each direct subfolder of rootFolder to m_folderList, one level only.
    ''' The handler label is empty, so an error ends the loop without a message and keeps the
    ''' entries added so far.
    ''' </summary>
    Private Sub EnumerateAllChildrenIntoList(ByRef rootFolder As Redemption.RDOFolder)
        On Error GoTo ErrHandler
        Dim tn As Integer
        Dim thisFolder As Redemption.RDOFolder
        Dim f As CFolder

        For tn = 1 To rootFolder.Folders.Count()
            thisFolder = rootFolder.Folders.Item(tn)
            f = New CFolder
            f.Name = thisFolder.Name
            f.EntryId = thisFolder.EntryID
            f.StoreId = thisFolder.StoreID
            m_folderList.Add(f)

            f = Nothing
            thisFolder = Nothing
        Next tn

ErrHandler:
    End Sub
    ''' <summary>
    ''' Opens a folder by entry ID alone, then retries with the store ID when that gives nothing.
    ''' Resume Next hides errors from both calls, so the result is Nothing when neither works, and
    ''' the caller sees only Nothing.
    ''' </summary>
    Private Function GetFolder(ByRef EntryId As String, ByRef StoreId As String) As Redemption.RDOFolder
        On Error Resume Next

        Dim folder As Redemption.RDOFolder
        folder = m_myRDOSession.GetFolderFromID(EntryId)
        If folder Is Nothing Then
            folder = m_myRDOSession.GetFolderFromID(EntryId, StoreId)
        End If
        Err.Clear()
        GetFolder = folder
        folder = Nothing
    End Function

    ''' <summary>
    ''' Same two-step lookup as GetFolder, but through the Outlook namespace instead of the
    ''' Redemption session, returning an Outlook MAPIFolder or Nothing.
    ''' </summary>
    Private Function GetOutlookFolder(ByRef EntryId As String, ByRef StoreId As String) As Microsoft.Office.Interop.Outlook.MAPIFolder
        On Error Resume Next

        Dim folder As Microsoft.Office.Interop.Outlook.MAPIFolder
        folder = m_nameSpace.GetFolderFromID(EntryId)
        If folder Is Nothing Then
            folder = m_nameSpace.GetFolderFromID(EntryId, StoreId)
        End If
        Err.Clear()
        GetOutlookFolder = folder
        folder = Nothing
    End Function

    ''' <summary>
    ''' Finds the node for a backslash path whose first part is a root node's text. Roots are
    ''' compared ignoring case, and deeper parts are compared exactly through FetchNode, which may
    ''' load subfolders on the way. Example: "Mailbox\Inbox\Projects" matches a root named
    ''' "mailbox", then FetchNode looks for Inbox under it at index 1 and Projects at index 2. Each
    ''' root with a matching name is tried in turn, and Nothing comes back when none of them leads
    ''' to the node.
    ''' </summary>
    Private Function FindNodeAtPath(ByRef givenPath As String) As TreeNode
        On Error GoTo ErrHandler
        Dim item As TreeNode = Nothing
        Dim foundNode As TreeNode
        Dim thisNode As TreeNode
        Dim folderNamesArray() As String        'Contains the individual folder names
        Dim i As Integer
        folderNamesArray = Split(givenPath, "\")
        For i = 0 To TreeView1.Nodes.Count - 1
            thisNode = TreeView1.Nodes.Item(i)
            WriteToLog("Looking for: " & folderNamesArray(LBound(folderNamesArray)) & vbTab & "Comparing: " & thisNode.Text, MsgBoxStyle.OkCancel, "FindNodeAtPath")
            If thisNode.Text.Equals(folderNamesArray(LBound(folderNamesArray)), StringComparison.CurrentCultureIgnoreCase) Then
                ' A one-part path is the root itself.
                If LBound(folderNamesArray) = UBound(folderNamesArray) Then
                    'There's only one possibility...
                    item = thisNode
                    Exit For
                End If
                ' The search below this root starts at the second part of the path.
                foundNode = Me.FetchNode(folderNamesArray, LBound(folderNamesArray) + 1, thisNode)
                If Not foundNode Is Nothing Then
                    WriteToLog("Found it: " & foundNode.Text, MsgBoxStyle.OkCancel, "FindNodeAtPath")
                    item = foundNode
                    foundNode = Nothing
                    Exit For
                End If
            End If

            thisNode = Nothing
        Next
        ' Returning here keeps the normal path out of the error handler.
        Return item
ErrHandler:
        Call YSUtil_MsgBox("Error occurred searching for '" & givenPath & "' .  Reason: " & Err.Description, MsgBoxResult.Ok, "FindNodeAtPath")
        Return item
    End Function

    ''' <summary>
    ''' Finds the child of startingFromNode whose text exactly equals the name at the given index,
    ''' recursing with the next index until the last name. Children are matched case-sensitively,
    ''' unlike the root in FindNodeAtPath. If a matching child leads nowhere, the search goes on
    ''' with its later siblings, so siblings with the same text are each tried. Nothing comes back
    ''' when no path matches.
    ''' </summary>
    Private Function FetchNode(ByRef lookForFolderNames() As String, ByRef lookForFolderNamesIndex As Integer, ByRef startingFromNode As TreeNode) As TreeNode
        On Error GoTo ErrHandler
        Dim foundThisOne As Boolean = False
        Dim childNode As TreeNode
        Dim item As TreeNode = Nothing


        Dim observedParentFolder As Redemption.RDOFolder        'Actual Folder we want to look at


        If startingFromNode Is Nothing Then
            FetchNode = Nothing
            Exit Function
        End If
        childNode = startingFromNode.FirstNode
        WriteToLog("Looking for childNode " & lookForFolderNames(lookForFolderNamesIndex), MsgBoxStyle.OkOnly, "FetchNode")
        While Not childNode Is Nothing
            WriteToLog("Checking childNode " & childNode.Text, MsgBoxStyle.OkOnly, "FetchNode")
            If childNode.Text = lookForFolderNames(lookForFolderNamesIndex) Then
                If UBound(lookForFolderNames) = lookForFolderNamesIndex Then
                    foundThisOne = True
                    item = childNode
                Else
                    ' Subfolders are read from the store only when the node has no child nodes or
                    ' only the placeholder.
                    If childNode.GetNodeCount(False) = 0 OrElse childNode.FirstNode.Text = m_expandingSubfoldersText Then
                        ' Loading through GetFolderNames replaces the placeholder with real
                        ' children, but the tree is not re-sorted here. A folder with no
                        ' subfolders is not loaded, and the recursion below then finds nothing.
                        observedParentFolder = GetFolder(childNode.Name, CStr(childNode.Tag))
                        If Not observedParentFolder Is Nothing Then
                            If observedParentFolder.Folders.Count > 0 Then
                                Call GetFolderNames(observedParentFolder, , childNode)
                            End If
                        End If
                        observedParentFolder = Nothing
                    End If
                    item = Me.FetchNode(lookForFolderNames, lookForFolderNamesIndex + 1, childNode)
                End If
            End If
            If item Is Nothing Then
                childNode = childNode.NextNode
            Else
                ' A found node stops the loop, so later siblings are not searched.
                childNode = Nothing
            End If
        End While

        childNode = Nothing
        Return item
ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.FetchNode")
        Return item
    End Function

    ''' <summary>
    ''' Fills ImageList1 with 18 by 18 images, once per instance. The files sit under
    ''' images\Toolbars beside the application and carry a version prefix: "9" uses OL2000, "10"
    ''' uses OL2002, and any other version uses OL2003. There is no handler here, so a missing file
    ''' raises into ShowIt's handler and m_imageListLoaded stays False. The keys added are the ones
    ''' GetFolderImage and GetFolderNames use.
    ''' </summary>
    Private Sub LoadImageList()
        Dim theDir As String
        Dim theOtherDir As String
        ' Width and height are set in two assignments, each keeping the other dimension.
        ImageList1.ImageSize = New System.Drawing.Size(18, ImageList1.ImageSize.Height)
        ImageList1.ImageSize = New System.Drawing.Size(ImageList1.ImageSize.Width, 18)

        If m_olVersion = "9" Then
            theOtherDir = "OL2000"
        ElseIf m_olVersion = "10" Then
            theOtherDir = "OL2002"
        Else
            theOtherDir = "OL2003"
        End If
        ' The suffix is appended to the combined directory, so the prefix becomes part of the file
        ' name, as in images\Toolbars\OL2003-Inbox.bmp, rather than a folder of its own.
        theDir = IO.Path.Combine(My.Application.Info.DirectoryPath, "images", "Toolbars", theOtherDir)

        ImageList1.Images.Add("MailItems", System.Drawing.Image.FromFile(theDir & "-Inbox.bmp"))
        ImageList1.Images.Add("PostItems", System.Drawing.Image.FromFile(theDir & "-Subfolders.bmp"))
        ImageList1.Images.Add("CalendarItems", System.Drawing.Image.FromFile(theDir & "-Calendar.bmp"))
        ImageList1.Images.Add("ContactItems", System.Drawing.Image.FromFile(theDir & "-Contacts.bmp"))
        ImageList1.Images.Add("DeletedItems", System.Drawing.Image.FromFile(theDir & "-DeletedItems.bmp"))
        ImageList1.Images.Add("Inbox", System.Drawing.Image.FromFile(theDir & "-Inbox.bmp"))
        ImageList1.Images.Add("Drafts", System.Drawing.Image.FromFile(theDir & "-Drafts.bmp"))
        ImageList1.Images.Add("JournalItems", System.Drawing.Image.FromFile(theDir & "-Journal.bmp"))
        ImageList1.Images.Add("JunkEmail", System.Drawing.Image.FromFile(theDir & "-JunkEmail.bmp"))
        ImageList1.Images.Add("NoteItems", System.Drawing.Image.FromFile(theDir & "-Notes.bmp"))
        ImageList1.Images.Add("Outbox", System.Drawing.Image.FromFile(theDir & "-Outbox.bmp"))
        ImageList1.Images.Add("PersonalFolders", System.Drawing.Image.FromFile(theDir & "-PersonalFolders.bmp"))
        ImageList1.Images.Add("SentItems", System.Drawing.Image.FromFile(theDir & "-SentItems.bmp"))
        ImageList1.Images.Add("Subfolders", System.Drawing.Image.FromFile(theDir & "-SubFolders.bmp"))
        ImageList1.Images.Add("TaskItems", System.Drawing.Image.FromFile(theDir & "-Tasks.bmp"))
        ImageList1.Images.Add("TopLevelFolders", System.Drawing.Image.FromFile(theDir & "-TopLevelFolders.bmp"))

        m_imageListLoaded = True

    End Sub

    ''' <summary>
    ''' Picks an image key. A few folder names, compared exactly and in English, get their own
    ''' image. Every other folder is chosen by its default item type: mail, post and unknown types
    ''' all share Subfolders, and distribution lists share ContactItems. A folder with another name
    ''' falls through to the type check.
    ''' </summary>
    Private Function GetFolderImage(ByRef olFolder As Redemption.RDOFolder) As String
        Dim thisImage As String
        'Select Image...
        If olFolder.Name = "Deleted Items" Then
            thisImage = "DeletedItems"
        ElseIf olFolder.Name = "Inbox" Then
            thisImage = "Inbox"
        ElseIf olFolder.Name = "Drafts" Then
            thisImage = "Drafts"
        ElseIf olFolder.Name = "Junk E-mail" Then
            thisImage = "JunkEmail"
        ElseIf olFolder.Name = "Outbox" Then
            thisImage = "Outbox"
        ElseIf olFolder.Name = "Sent Items" Then
            thisImage = "SentItems"
        Else
            If olFolder.DefaultItemType = Microsoft.Office.Interop.Outlook.OlItemType.olAppointmentItem Then
                thisImage = "CalendarItems"
            ElseIf olFolder.DefaultItemType = Microsoft.Office.Interop.Outlook.OlItemType.olContactItem Then
                thisImage = "ContactItems"
            ElseIf olFolder.DefaultItemType = Microsoft.Office.Interop.Outlook.OlItemType.olDistributionListItem Then
                thisImage = "ContactItems"
            ElseIf olFolder.DefaultItemType = Microsoft.Office.Interop.Outlook.OlItemType.olJournalItem Then
                thisImage = "JournalItems"
            ElseIf olFolder.DefaultItemType = Microsoft.Office.Interop.Outlook.OlItemType.olMailItem Then
                thisImage = "Subfolders"
            ElseIf olFolder.DefaultItemType = Microsoft.Office.Interop.Outlook.OlItemType.olNoteItem Then
                thisImage = "NoteItems"
            ElseIf olFolder.DefaultItemType = Microsoft.Office.Interop.Outlook.OlItemType.olPostItem Then
                thisImage = "Subfolders"
            ElseIf olFolder.DefaultItemType = Microsoft.Office.Interop.Outlook.OlItemType.olTaskItem Then
                thisImage = "TaskItems"
            Else
                thisImage = "Subfolders"
            End If
        End If
        GetFolderImage = thisImage
    End Function

    ''' <summary>
    ''' Writes one line to the log under m_section, with the calling method's name; a new CLog
    ''' object is created for every message.
    ''' </summary>
    Private Sub WriteToLog(ByRef msg As String, ByRef btns As MsgBoxStyle, ByRef functionName As String)
        Dim LogFile As CLog
        LogFile = New CLog
        LogFile.SaveMessage(m_section, functionName, msg, False)
        LogFile = Nothing
    End Sub

    ''' <summary>
    ''' Double-clicking an MRU box picks that slot directly. folderList becomes a one-entry
    ''' Collection built from the slot's saved path, entry ID and store ID, and ShowIt's loop ends
    ''' with m_pickedMRU set. An empty slot yields a CFolder with empty fields. The form is not
    ''' hidden here, and the MRU order does not change.
    ''' </summary>
    Private Sub txtMRUFolder1_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder1.DoubleClick

        Dim folder As CFolder
        If Not m_folderList Is Nothing Then
            m_folderList = Nothing
        End If
        m_folderList = New Collection
        folder = New CFolder
        folder.Name = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUFolder1", "")
        folder.EntryId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUEntryId1", "")
        folder.StoreId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUStoreId1", "")
        m_folderList.Add(folder)
        Me.txtMRUFolder1.SelectionLength = 0
        ' Bold marks the picked box until its Validating handler restores the regular font.
        Me.txtMRUFolder1.Font = New Font(Me.txtMRUFolder1.Font, FontStyle.Bold)
        folder = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        ' Moving focus to OK makes the box's Validating handler run, which sets its font back to
        ' regular.
        Me.cmdOk.Focus()
    End Sub

    ''' <summary>
    ''' Same as slot 1, using the MRUFolder2, MRUEntryId2 and MRUStoreId2 keys.
    ''' </summary>
    Private Sub txtMRUFolder2_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder2.DoubleClick

        Dim folder As CFolder
        If Not m_folderList Is Nothing Then
            m_folderList = Nothing
        End If
        m_folderList = New Collection
        folder = New CFolder
        folder.Name = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUFolder2", "")
        folder.EntryId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUEntryId2", "")
        folder.StoreId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUStoreId2", "")
        m_folderList.Add(folder)
        Me.txtMRUFolder2.SelectionLength = 0
        Me.txtMRUFolder2.Font = New Font(Me.txtMRUFolder2.Font, FontStyle.Bold)
        folder = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    ''' <summary>
    ''' Same as slot 1, using the MRUFolder3, MRUEntryId3 and MRUStoreId3 keys.
    ''' </summary>
    Private Sub txtMRUFolder3_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder3.DoubleClick

        Dim folder As CFolder
        If Not m_folderList Is Nothing Then
            m_folderList = Nothing
        End If
        m_folderList = New Collection
        folder = New CFolder
        folder.Name = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUFolder3", "")
        folder.EntryId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUEntryId3", "")
        folder.StoreId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUStoreId3", "")
        m_folderList.Add(folder)
        Me.txtMRUFolder3.SelectionLength = 0
        Me.txtMRUFolder3.Font = New Font(Me.txtMRUFolder3.Font, FontStyle.Bold)
        folder = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    ''' <summary>
    ''' Same as slot 1, using the MRUFolder4, MRUEntryId4 and MRUStoreId4 keys.
    ''' </summary>
    Private Sub txtMRUFolder4_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder4.DoubleClick

        Dim folder As CFolder
        If Not m_folderList Is Nothing Then
            m_folderList = Nothing
        End If
        m_folderList = New Collection
        folder = New CFolder
        folder.Name = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUFolder4", "")
        folder.EntryId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUEntryId4", "")
        folder.StoreId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUStoreId4", "")
        m_folderList.Add(folder)
        Me.txtMRUFolder4.SelectionLength = 0
        Me.txtMRUFolder4.Font = New Font(Me.txtMRUFolder4.Font, FontStyle.Bold)
        folder = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    ''' <summary>
    ''' Same as slot 1, using the MRUFolder5, MRUEntryId5 and MRUStoreId5 keys.
    ''' </summary>
    Private Sub txtMRUFolder5_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder5.DoubleClick

        Dim folder As CFolder
        If Not m_folderList Is Nothing Then
            m_folderList = Nothing
        End If
        m_folderList = New Collection
        folder = New CFolder
        folder.Name = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUFolder5", "")
        folder.EntryId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUEntryId5", "")
        folder.StoreId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUStoreId5", "")
        m_folderList.Add(folder)
        Me.txtMRUFolder5.SelectionLength = 0
        Me.txtMRUFolder5.Font = New Font(Me.txtMRUFolder5.Font, FontStyle.Bold)
        folder = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    ''' <summary>
    ''' Same as slot 1, using the MRUFolder6, MRUEntryId6 and MRUStoreId6 keys.
    ''' </summary>
    Private Sub txtMRUFolder6_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder6.DoubleClick

        Dim folder As CFolder
        If Not m_folderList Is Nothing Then
            m_folderList = Nothing
        End If
        m_folderList = New Collection
        folder = New CFolder
        folder.Name = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUFolder6", "")
        folder.EntryId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUEntryId6", "")
        folder.StoreId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUStoreId6", "")
        m_folderList.Add(folder)
        Me.txtMRUFolder6.SelectionLength = 0
        Me.txtMRUFolder6.Font = New Font(Me.txtMRUFolder6.Font, FontStyle.Bold)
        folder = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    ''' <summary>
    ''' Same as slot 1, using the MRUFolder7, MRUEntryId7 and MRUStoreId7 keys.
    ''' </summary>
    Private Sub txtMRUFolder7_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder7.DoubleClick

        Dim folder As CFolder
        If Not m_folderList Is Nothing Then
            m_folderList = Nothing
        End If
        m_folderList = New Collection
        folder = New CFolder
        folder.Name = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUFolder7", "")
        folder.EntryId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUEntryId7", "")
        folder.StoreId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUStoreId7", "")
        m_folderList.Add(folder)
        Me.txtMRUFolder7.SelectionLength = 0
        Me.txtMRUFolder7.Font = New Font(Me.txtMRUFolder7.Font, FontStyle.Bold)
        folder = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    ''' <summary>
    ''' Same as slot 1, using the MRUFolder8, MRUEntryId8 and MRUStoreId8 keys.
    ''' </summary>
    Private Sub txtMRUFolder8_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder8.DoubleClick

        Dim folder As CFolder
        If Not m_folderList Is Nothing Then
            m_folderList = Nothing
        End If
        m_folderList = New Collection
        folder = New CFolder
        folder.Name = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUFolder8", "")
        folder.EntryId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUEntryId8", "")
        folder.StoreId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUStoreId8", "")
        m_folderList.Add(folder)
        Me.txtMRUFolder8.SelectionLength = 0
        Me.txtMRUFolder8.Font = New Font(Me.txtMRUFolder8.Font, FontStyle.Bold)
        folder = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    ''' <summary>
    ''' Same as slot 1, using the MRUFolder9, MRUEntryId9 and MRUStoreId9 keys.
    ''' </summary>
    Private Sub txtMRUFolder9_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder9.DoubleClick

        Dim folder As CFolder
        If Not m_folderList Is Nothing Then
            m_folderList = Nothing
        End If
        m_folderList = New Collection
        folder = New CFolder
        folder.Name = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUFolder9", "")
        folder.EntryId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUEntryId9", "")
        folder.StoreId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUStoreId9", "")
        m_folderList.Add(folder)
        Me.txtMRUFolder9.SelectionLength = 0
        Me.txtMRUFolder9.Font = New Font(Me.txtMRUFolder9.Font, FontStyle.Bold)
        folder = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    ''' <summary>
    ''' Same as slot 1, using the MRUFolder10, MRUEntryId10 and MRUStoreId10 keys.
    ''' </summary>
    Private Sub txtMRUFolder10_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder10.DoubleClick

        Dim folder As CFolder
        If Not m_folderList Is Nothing Then
            m_folderList = Nothing
        End If
        m_folderList = New Collection
        folder = New CFolder
        folder.Name = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUFolder10", "")
        folder.EntryId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUEntryId10", "")
        folder.StoreId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUStoreId10", "")
        m_folderList.Add(folder)
        Me.txtMRUFolder10.SelectionLength = 0
        Me.txtMRUFolder10.Font = New Font(Me.txtMRUFolder10.Font, FontStyle.Bold)
        folder = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    ''' <summary>
    ''' Same as slot 1, using the MRUFolder11, MRUEntryId11 and MRUStoreId11 keys.
    ''' </summary>
    Private Sub txtMRUFolder11_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder11.DoubleClick

        Dim folder As CFolder
        If Not m_folderList Is Nothing Then
            m_folderList = Nothing
        End If
        m_folderList = New Collection
        folder = New CFolder
        folder.Name = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUFolder11", "")
        folder.EntryId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUEntryId11", "")
        folder.StoreId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUStoreId11", "")
        m_folderList.Add(folder)
        Me.txtMRUFolder11.SelectionLength = 0
        Me.txtMRUFolder11.Font = New Font(Me.txtMRUFolder11.Font, FontStyle.Bold)
        folder = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    ''' <summary>
    ''' Same as slot 1, using the MRUFolder12, MRUEntryId12 and MRUStoreId12 keys.
    ''' </summary>
    Private Sub txtMRUFolder12_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder12.DoubleClick

        Dim folder As CFolder
        If Not m_folderList Is Nothing Then
            m_folderList = Nothing
        End If
        m_folderList = New Collection
        folder = New CFolder
        folder.Name = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUFolder12", "")
        folder.EntryId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUEntryId12", "")
        folder.StoreId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUStoreId12", "")
        m_folderList.Add(folder)
        Me.txtMRUFolder12.SelectionLength = 0
        Me.txtMRUFolder12.Font = New Font(Me.txtMRUFolder12.Font, FontStyle.Bold)
        folder = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    ''' <summary>
    ''' Same as slot 1, using the MRUFolder13, MRUEntryId13 and MRUStoreId13 keys.
    ''' </summary>
    Private Sub txtMRUFolder13_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder13.DoubleClick

        Dim folder As CFolder
        If Not m_folderList Is Nothing Then
            m_folderList = Nothing
        End If
        m_folderList = New Collection
        folder = New CFolder
        folder.Name = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUFolder13", "")
        folder.EntryId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUEntryId13", "")
        folder.StoreId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUStoreId13", "")
        m_folderList.Add(folder)
        Me.txtMRUFolder13.SelectionLength = 0
        Me.txtMRUFolder13.Font = New Font(Me.txtMRUFolder13.Font, FontStyle.Bold)
        folder = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    ''' <summary>
    ''' Same as slot 1, using the MRUFolder14, MRUEntryId14 and MRUStoreId14 keys.
    ''' </summary>
    Private Sub txtMRUFolder14_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder14.DoubleClick

        Dim folder As CFolder
        If Not m_folderList Is Nothing Then
            m_folderList = Nothing
        End If
        m_folderList = New Collection
        folder = New CFolder
        folder.Name = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUFolder14", "")
        folder.EntryId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUEntryId14", "")
        folder.StoreId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUStoreId14", "")
        m_folderList.Add(folder)
        Me.txtMRUFolder14.SelectionLength = 0
        Me.txtMRUFolder14.Font = New Font(Me.txtMRUFolder14.Font, FontStyle.Bold)
        folder = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    ''' <summary>
    ''' Same as slot 1, using the MRUFolder15, MRUEntryId15 and MRUStoreId15 keys.
    ''' </summary>
    Private Sub txtMRUFolder15_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMRUFolder15.DoubleClick

        Dim folder As CFolder
        If Not m_folderList Is Nothing Then
            m_folderList = Nothing
        End If
        m_folderList = New Collection
        folder = New CFolder
        folder.Name = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUFolder15", "")
        folder.EntryId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUEntryId15", "")
        folder.StoreId = GetSetting(YSUtil_GetAppTitle(), m_section, "MRUStoreId15", "")
        m_folderList.Add(folder)
        Me.txtMRUFolder15.SelectionLength = 0
        Me.txtMRUFolder15.Font = New Font(Me.txtMRUFolder15.Font, FontStyle.Bold)
        folder = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        Me.cmdOk.Focus()
    End Sub

    ''' <summary>
    ''' Runs when focus leaves the box, for example after an MRU double-click moves focus to OK, and
    ''' undoes the bold font. Cancel is always set to False, so focus is never held in the box.
    ''' </summary>
    Private Sub txtMRUFolder1_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder1.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder1.SelectionLength = 0
        Me.txtMRUFolder1.Font = New Font(Me.txtMRUFolder1.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Same font reset for slot 2.
    ''' </summary>
    Private Sub txtMRUFolder2_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder2.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder2.SelectionLength = 0
        Me.txtMRUFolder2.Font = New Font(Me.txtMRUFolder2.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Same font reset for slot 3.
    ''' </summary>
    Private Sub txtMRUFolder3_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder3.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder3.SelectionLength = 0
        Me.txtMRUFolder3.Font = New Font(Me.txtMRUFolder3.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Same font reset for slot 4.
    ''' </summary>
    Private Sub txtMRUFolder4_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder4.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder4.SelectionLength = 0
        Me.txtMRUFolder4.Font = New Font(Me.txtMRUFolder4.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Same font reset for slot 5.
    ''' </summary>
    Private Sub txtMRUFolder5_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder5.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder5.SelectionLength = 0
        Me.txtMRUFolder5.Font = New Font(Me.txtMRUFolder5.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Same font reset for slot 6.
    ''' </summary>
    Private Sub txtMRUFolder6_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder6.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder6.SelectionLength = 0
        Me.txtMRUFolder6.Font = New Font(Me.txtMRUFolder6.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Same font reset for slot 7.
    ''' </summary>
    Private Sub txtMRUFolder7_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder7.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder7.SelectionLength = 0
        Me.txtMRUFolder7.Font = New Font(Me.txtMRUFolder7.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Same font reset for slot 8.
    ''' </summary>
    Private Sub txtMRUFolder8_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder8.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder8.SelectionLength = 0
        Me.txtMRUFolder8.Font = New Font(Me.txtMRUFolder8.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Same font reset for slot 9.
    ''' </summary>
    Private Sub txtMRUFolder9_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder9.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder9.SelectionLength = 0
        Me.txtMRUFolder9.Font = New Font(Me.txtMRUFolder9.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Same font reset for slot 10.
    ''' </summary>
    Private Sub txtMRUFolder10_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder10.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder10.SelectionLength = 0
        Me.txtMRUFolder10.Font = New Font(Me.txtMRUFolder10.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Same font reset for slot 11.
    ''' </summary>
    Private Sub txtMRUFolder11_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder11.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder11.SelectionLength = 0
        Me.txtMRUFolder11.Font = New Font(Me.txtMRUFolder11.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Same font reset for slot 12.
    ''' </summary>
    Private Sub txtMRUFolder12_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder12.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder12.SelectionLength = 0
        Me.txtMRUFolder12.Font = New Font(Me.txtMRUFolder12.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Same font reset for slot 13.
    ''' </summary>
    Private Sub txtMRUFolder13_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder13.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder13.SelectionLength = 0
        Me.txtMRUFolder13.Font = New Font(Me.txtMRUFolder13.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Same font reset for slot 14.
    ''' </summary>
    Private Sub txtMRUFolder14_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder14.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder14.SelectionLength = 0
        Me.txtMRUFolder14.Font = New Font(Me.txtMRUFolder14.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Same font reset for slot 15.
    ''' </summary>
    Private Sub txtMRUFolder15_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder15.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        Me.txtMRUFolder15.SelectionLength = 0
        Me.txtMRUFolder15.Font = New Font(Me.txtMRUFolder15.Font, FontStyle.Regular)
        Cancel = False
        eventArgs.Cancel = Cancel
    End Sub


    ''' <summary>
    ''' Puts the caret at the end of every MRU box so that a path too long for its box shows its
    ''' last folders. Each box first gets a one-character selection at its end, DoEvents then runs
    ''' pending messages, and the selections are cleared, which leaves the caret where it was
    ''' placed.
    ''' </summary>
    Private Sub ShowRights()
        Me.txtMRUFolder1.SelectionLength = 1
        Me.txtMRUFolder1.SelectionStart = Len(Me.txtMRUFolder1.Text)
        Me.txtMRUFolder2.SelectionLength = 1
        Me.txtMRUFolder2.SelectionStart = Len(Me.txtMRUFolder2.Text)
        Me.txtMRUFolder3.SelectionLength = 1
        Me.txtMRUFolder3.SelectionStart = Len(Me.txtMRUFolder3.Text)
        Me.txtMRUFolder4.SelectionLength = 1
        Me.txtMRUFolder4.SelectionStart = Len(Me.txtMRUFolder4.Text)
        Me.txtMRUFolder5.SelectionLength = 1
        Me.txtMRUFolder5.SelectionStart = Len(Me.txtMRUFolder5.Text)
        Me.txtMRUFolder6.SelectionLength = 1
        Me.txtMRUFolder6.SelectionStart = Len(Me.txtMRUFolder6.Text)
        Me.txtMRUFolder7.SelectionLength = 1
        Me.txtMRUFolder7.SelectionStart = Len(Me.txtMRUFolder7.Text)
        Me.txtMRUFolder8.SelectionLength = 1
        Me.txtMRUFolder8.SelectionStart = Len(Me.txtMRUFolder8.Text)
        Me.txtMRUFolder9.SelectionLength = 1
        Me.txtMRUFolder9.SelectionStart = Len(Me.txtMRUFolder9.Text)
        Me.txtMRUFolder10.SelectionLength = 1
        Me.txtMRUFolder10.SelectionStart = Len(Me.txtMRUFolder10.Text)
        Me.txtMRUFolder11.SelectionLength = 1
        Me.txtMRUFolder11.SelectionStart = Len(Me.txtMRUFolder11.Text)
        Me.txtMRUFolder12.SelectionLength = 1
        Me.txtMRUFolder12.SelectionStart = Len(Me.txtMRUFolder12.Text)
        Me.txtMRUFolder13.SelectionLength = 1
        Me.txtMRUFolder13.SelectionStart = Len(Me.txtMRUFolder13.Text)
        Me.txtMRUFolder14.SelectionLength = 1
        Me.txtMRUFolder14.SelectionStart = Len(Me.txtMRUFolder14.Text)
        Me.txtMRUFolder15.SelectionLength = 1
        Me.txtMRUFolder15.SelectionStart = Len(Me.txtMRUFolder15.Text)
        ' Pending messages are processed while the new selections are still set, before they are
        ' cleared below.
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
    ''' Same as ShowRights but with the caret at the second character, which brings the start of
    ''' each path into view.
    ''' </summary>
    Private Sub ShowLefts()
        Me.txtMRUFolder1.SelectionLength = 1
        Me.txtMRUFolder1.SelectionStart = 1
        Me.txtMRUFolder2.SelectionLength = 1
        Me.txtMRUFolder2.SelectionStart = 1
        Me.txtMRUFolder3.SelectionLength = 1
        Me.txtMRUFolder3.SelectionStart = 1
        Me.txtMRUFolder4.SelectionLength = 1
        Me.txtMRUFolder4.SelectionStart = 1
        Me.txtMRUFolder5.SelectionLength = 1
        Me.txtMRUFolder5.SelectionStart = 1
        Me.txtMRUFolder6.SelectionLength = 1
        Me.txtMRUFolder6.SelectionStart = 1
        Me.txtMRUFolder7.SelectionLength = 1
        Me.txtMRUFolder7.SelectionStart = 1
        Me.txtMRUFolder8.SelectionLength = 1
        Me.txtMRUFolder8.SelectionStart = 1
        Me.txtMRUFolder9.SelectionLength = 1
        Me.txtMRUFolder9.SelectionStart = 1
        Me.txtMRUFolder10.SelectionLength = 1
        Me.txtMRUFolder10.SelectionStart = 1
        Me.txtMRUFolder11.SelectionLength = 1
        Me.txtMRUFolder11.SelectionStart = 1
        Me.txtMRUFolder12.SelectionLength = 1
        Me.txtMRUFolder12.SelectionStart = 1
        Me.txtMRUFolder13.SelectionLength = 1
        Me.txtMRUFolder13.SelectionStart = 1
        Me.txtMRUFolder14.SelectionLength = 1
        Me.txtMRUFolder14.SelectionStart = 1
        Me.txtMRUFolder15.SelectionLength = 1
        Me.txtMRUFolder15.SelectionStart = 1

        ' As in ShowRights, messages are processed between setting and clearing the selections.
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
