' Shows a folder picker over the Outlook MAPI folder tree. The user can pick one folder, check
' several, reuse a 15-slot recently used list kept in registry settings, search a saved folder
' list, create a subfolder, or send the email to Deleted Items. ShowIt resets the per-run flags,
' prunes the recently used list and fills the controls. It then builds the tree lazily, one node
' per store, through a Redemption session attached to the namespace's MAPI object, and shows the
' form modally. OK, Cancel and delete each call PrepareFolderlist, which turns the flags and tree
' state into m_folderList, then raise FoldersChosen and hide the form. Application must be set
' before ShowIt, and a nonzero UseNativeOutlookPickFolders setting replaces the whole form with
' Outlook's own PickFolder dialog.
Imports Microsoft.Office.Interop.Outlook
Imports ADODB
Imports ElnetoShared
Imports ElnetoShared.CYSUtil

Namespace SentItemsOrganizerShared
Public Class frmChooseOutlookFolders4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Settings section, under the application title key, that holds engine-wide switches. ShowIt
    ''' reads UseNativeOutlookPickFolders and FlushOutlookFolderCacheSIO from it.
    ''' </summary>
    Private Const m_engineSection As String = "ElnetoSoftware"
    ''' <summary>
    ''' Text of the placeholder child added under every folder that reports subfolders but has not
    ''' been loaded yet. AfterExpand treats a lone child with this text as "not loaded yet", and
    ''' PrepareFolderlist skips checked nodes that carry it.
    ''' </summary>
    Private Const m_expandingSubfoldersText As String = "Expanding Subfolders..."

    ''' <summary>
    ''' Filled by the Application setter. Every Redemption session in this form copies its
    ''' MAPIOBJECT from here, so Application must be set before ShowIt or any button handler runs.
    ''' </summary>
    Private m_nameSpace As Microsoft.Office.Interop.Outlook.NameSpace
    ''' <summary>
    ''' Parent node used by New Folder. ShowIt sets it to the default inbox node when the last
    ''' chosen folder is not found, and AfterExpand sets it to the node whose placeholder was just
    ''' replaced.
    ''' </summary>
    Private m_node As TreeNode
    Private m_parent As TreeNode
    ''' <summary>
    ''' Once found, this node is kept across ShowIt calls, so the inbox ids and path are looked up
    ''' only while it is still Nothing. GetFolderNames sets it when a loaded row matches both inbox
    ''' ids, and ShowIt falls back to a path search.
    ''' </summary>
    Private m_defaultInboxNode As TreeNode
    ''' <summary>
    ''' Entry id, store id and folder path of the default inbox, read in ShowIt. GetFolderNames
    ''' compares the two ids against each row it adds, and FindNodeAtPath uses the path.
    ''' </summary>
    Private m_defaultInboxEntryId As String
    Private m_defaultInboxStoreId As String
    Private m_defaultInboxFullPath As String
    Private m_folderIndex As Integer
    ''' <summary>
    ''' Result handed to FoldersChosen: a 1-based Collection of CFolder objects, each with Name,
    ''' EntryId and StoreId. Each pick path replaces it with a new Collection, and failure paths set
    ''' it to Nothing.
    ''' </summary>
    Private m_folderList As Collection
    ''' <summary>
    ''' When True the tree has no checkboxes and only the selected node becomes the result. When
    ''' False the checked nodes are collected and checking a node cascades to its loaded children.
    ''' </summary>
    Private m_singleFolderOnly As Boolean
    Private m_emailTo As String
    Private m_emailSubject As String
    ''' <summary>
    ''' m_deleted, m_pickedMRU, m_pickedSelectedFolder and m_cancelled record how the dialog ended.
    ''' PrepareFolderlist tests them in the order deleted, recently used, search pick, cancelled,
    ''' and ShowIt resets all four before each showing.
    ''' </summary>
    Private m_cancelled As Boolean
    Private m_deleted As Boolean
    Private m_pickedMRU As Boolean
    Private m_pickedSelectedFolder As Boolean
    ''' <summary>
    ''' Set when ShowIt fails or ShowDialog throws, and exposed through ErrorOccurred.
    ''' </summary>
    Private m_errorOccurred As Boolean
    Private m_olVersion As String
    Private m_imageListLoaded As Boolean
    ''' <summary>
    ''' Path, with a leading "\\", of the folder last accepted through OK. The next ShowIt uses it
    ''' to scroll the tree back to that node.
    ''' </summary>
    Private m_lastFolderChosen As String
    Private m_keepGoing As Boolean
    ''' <summary>
    ''' ADODB recordset, held as Object and late bound, opened from MyFolderList.xml by
    ''' LoadFolderList. It feeds the search list and is re-filtered as the user types, and stays
    ''' Nothing until the file is found.
    ''' </summary>
    Private m_recordset As Object
    ''' <summary>
    ''' Raised on every way out of the dialog: OK, Cancel, delete, the native picker, and failures.
    ''' Failures pass Nothing, while Cancel normally passes an empty collection.
    ''' </summary>
    Public Event FoldersChosen(ByRef foldersSelected As Collection)
    ''' <summary>
    ''' Write-only. The Application object itself is not kept: only its version prefix and its MAPI
    ''' namespace are stored.
    ''' </summary>
    Public WriteOnly Property Application() As Microsoft.Office.Interop.Outlook.Application
        Set(ByVal Value As Microsoft.Office.Interop.Outlook.Application)
            m_olVersion = Value.Version
            ' Only the first two characters of the version string are kept in m_olVersion.
            m_olVersion = Strings.Left(m_olVersion, 2)
            m_nameSpace = Nothing
            m_nameSpace = Value.GetNamespace("MAPI")
        End Set
    End Property

    ''' <summary>
    ''' ShowIt returns False both on failure and when the native picker is cancelled. This flag
    ''' tells the two apart, since only failures set it.
    ''' </summary>
    Public ReadOnly Property ErrorOccurred() As Boolean
        Get
            ErrorOccurred = m_errorOccurred
        End Get
    End Property

    ''' <summary>
    ''' Exposes the same Collection that PrepareFolderlist builds and FoldersChosen passes. A value
    ''' set here is replaced by the next pick.
    ''' </summary>
    Public Property folderList() As Collection
        Get
            folderList = m_folderList
        End Get
        Set(ByVal Value As Collection)
            m_folderList = Value
        End Set
    End Property
    ''' <summary>
    ''' Shown in txtEmailTo, with the full text as a tooltip, by ShowIt and by the form's Load
    ''' handler.
    ''' </summary>
    Public Property emailTo() As String
        Get
            emailTo = m_emailTo
        End Get
        Set(ByVal Value As String)
            m_emailTo = Value
        End Set
    End Property
    ''' <summary>
    ''' Shown in txtSubject, with a matching tooltip, by ShowIt and by the form's Load handler.
    ''' </summary>
    Public Property emailSubject() As String
        Get
            emailSubject = m_emailSubject
        End Get
        Set(ByVal Value As String)
            m_emailSubject = Value
        End Set
    End Property
    ''' <summary>
    ''' Must be set before ShowIt, which configures the tree's checkboxes from it. PrepareFolderlist
    ''' and AfterCheck read it later.
    ''' </summary>
    Public Property SingleFolderOnly() As Boolean
        Get
            SingleFolderOnly = m_singleFolderOnly
        End Get
        Set(ByVal Value As Boolean)
            m_singleFolderOnly = Value
        End Set
    End Property
    ''' <summary>
    ''' Hiding instead of closing ends the modal ShowDialog call in ShowIt while keeping the form
    ''' alive, so its tree nodes, images and recordset are reused by the next ShowIt.
    ''' </summary>
    Public Sub HideIt()
        Hide()
    End Sub

    ''' <summary>
    ''' Drops the form's references to the namespace, tree nodes, folder list and recordset.
    ''' Application must be set again before another ShowIt, because every session is built from
    ''' m_nameSpace.
    ''' </summary>
    Public Sub Terminate()
        m_recordset = Nothing

        m_defaultInboxNode = Nothing
        m_nameSpace = Nothing
        m_node = Nothing
        m_parent = Nothing
        m_folderList = Nothing
    End Sub
    ''' <summary>
    ''' Multiplies the form's horizontal DPI by inches (twips / 1440). For example, 350 twips at 96
    ''' DPI gives 96 * 350 / 1440 = 23.33, which becomes 23 when stored in the Integer. On error it
    ''' shows two messages and returns 0.
    ''' </summary>
    Private Function TwipsToPixelsX(ByVal Twips As Integer) As Integer
        '   Purpose:    converts twips to pixels
        '   Inputs:     Twips - integer, The number of twips
        On Error GoTo ErrHandler
        Dim retval As Integer = 0
        ' A Graphics object from the form supplies DpiX. It is disposed straight away because it
        ' is only needed for that one value.
        Dim g As System.Drawing.Graphics = Me.CreateGraphics()
        retval = g.DpiX * (Twips / 1440)
        g.Dispose()
        TwipsToPixelsX = retval
        Exit Function

ErrHandler:
        Dim msg As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(msg, MsgBoxResult.Ok, "SentOrganizer.TwipsToPixelsX")
        msg = "Twips: " & CStr(Twips)
        YSUtil_MsgBox(msg, MsgBoxResult.Ok, "SentOrganizer.TwipsToPixelsX")
    End Function
    ''' <summary>
    ''' Runs on OK when the Search tab is active. A recently used pick is checked to still open. A
    ''' search result becomes the single chosen folder and is pushed onto the recently used list.
    ''' Returns False when the picked folder cannot be opened.
    ''' </summary>
    Private Function SimulateSelectedFolderOKClick() As Boolean
        On Error GoTo ErrHandler

        ' True is the default, so a delete, a cancel or an empty search selection lets cmdOk_Click
        ' carry on.
        SimulateSelectedFolderOKClick = True

        Dim errMsg As String
        Dim myMruKey As String
        Dim thisStoreId As String
        Dim thisEntryId As String
        Dim i As Integer
        Dim item As String
        Dim f As CFolder
        Dim folder As Redemption.RDOFolder2
        Dim myRDOSession As Redemption.RDOSession
        Dim fullFolderPath As String
        Dim savedStoreId As String
        Dim savedFolderPath As String
        Dim savedEntryId As String
        Dim compResult As Integer

        ' With delete chosen, PrepareFolderlist will return Deleted Items, so there is nothing to
        ' check here.
        If m_deleted Then
            Exit Function
        End If

        If m_pickedMRU Then
            'The user picked a recently used folder; make sure it can still be opened.
            f = m_folderList(1)
            myRDOSession = CreateObject("SSOutlook.SSRDOSession")
            ' Attaching Outlook's MAPI object makes the Redemption session use the logon Outlook
            ' already has.
            myRDOSession.MAPIOBJECT = m_nameSpace.MAPIOBJECT

            thisEntryId = f.EntryId
            thisStoreId = f.StoreId
            ' Globals.GetRDOFolder returning Nothing takes the branch below, which returns False
            ' so that cmdOk_Click leaves the dialog open for another pick.
            folder = Globals.GetRDOFolder(myRDOSession, thisEntryId, thisStoreId)
            If folder Is Nothing Then
                MsgBox("Folder permission not granted or folder not found.  Please select another folder or choose Cancel and manually file this email.", MsgBoxStyle.OkOnly, "Sent Items Organizer")
                errMsg = "Error occurred.  Could not retrieve folder from MRU List: '" & f.Name & "'"
                YSUtil_MsgBox(errMsg, MsgBoxResult.Ok, "SentOrganizer.cmdSelectedFolderOK")
                folder = Nothing
                myRDOSession = Nothing
                f = Nothing
                SimulateSelectedFolderOKClick = False
                Exit Function
            End If

            folder = Nothing

            myRDOSession = Nothing
        Else
            'The user picked a folder from the search results.
            If m_cancelled Then
                Exit Function
            End If

            ' The selected line is a full folder path as shown in the list, already decoded from
            ' the stored Chr$(39) and &amp; forms.
            item = lstSearchResults.SelectedItem
            ' With nothing selected, item compares equal to "", so the function returns True with
            ' m_pickedSelectedFolder still False. PrepareFolderlist then builds the result from
            ' the tree.
            If Not item = "" Then
                myRDOSession = CreateObject("SSOutlook.SSRDOSession")
                myRDOSession.MAPIOBJECT = m_nameSpace.MAPIOBJECT

                folder = myRDOSession.GetFolderFromPath(item)
                If Not folder Is Nothing Then
                    m_folderList = Nothing
                    m_folderList = New Collection
                    f = New CFolder
                    f.Name = folder.Name

                    ' The path gets a leading "\\" so it matches the form stored in the recently
                    ' used slots and the form FindNodeAtPath expects, since that function strips
                    ' two characters.
                    fullFolderPath = folder.FolderPath
                    WriteToLog("myRDOFolder.FolderPath: " & fullFolderPath, MsgBoxStyle.OkOnly, "cmdSelectedFolder_Click")
                    If Strings.Left(folder.FolderPath, 2) <> "\\" Then
                        fullFolderPath = "\\" & folder.FolderPath
                    End If
                    f.EntryId = folder.EntryID
                    f.StoreId = folder.StoreID
                    m_folderList.Add(f)
                    f = Nothing
                    m_pickedMRU = False
                    m_keepGoing = False
                    ' Tells PrepareFolderlist to keep this one-folder list instead of rebuilding
                    ' it from the tree.
                    m_pickedSelectedFolder = True
                Else
                    MsgBox("Folder not found or permission not granted.  Please select another folder or choose Cancel and manually file this email.", MsgBoxStyle.OkOnly, "Sent Items Organizer")
                    errMsg = "Error occurred.  Could not retrieve folder from path '" & item & "'"
                    YSUtil_MsgBox(errMsg, MsgBoxResult.Ok, "SentOrganizer.cmdSelectedFolderOK")
                    folder = Nothing
                    myRDOSession = Nothing
                    SimulateSelectedFolderOKClick = False
                    Exit Function
                End If

                folder = Nothing

                myRDOSession = Nothing

                'If the picked folder is not in the recently used list yet, it goes to the top
                'and everyone else is shuffled down to make room.
                If m_pickedSelectedFolder Then
                    ' Each recently used slot N, from 1 to 15, is three settings in the
                    ' SentOrganizer section under the application title: MRUFolderN for the path,
                    ' MRUEntryIdN and MRUStoreIdN.
                    myMruKey = YSUtil_GetAppTitle()

                    ' The scan stops at the first blank slot, and a nonzero YSUtil_Compare result
                    ' is taken as "already in the list".
                    For i = 1 To 15
                        savedFolderPath = GetSetting(myMruKey, "SentOrganizer", "MRUFolder" & CStr(i), "")
                        If savedFolderPath = "" Then
                            Exit For
                        Else
                            WriteToLog("Comparing " & fullFolderPath & " and " & savedFolderPath, MsgBoxStyle.OkOnly, "ChooseOutlookFolder")
                            compResult = YSUtil_Compare(fullFolderPath, savedFolderPath)
                            If Not compResult = 0 Then
                                WriteToLog("Found it in the list", MsgBoxStyle.OkOnly, "ChooseOutlookFolder")
                                Exit For
                            End If
                        End If
                    Next i
                    ' compResult starts at 0, so an empty list (slot 1 blank) counts as not found and
                    ' the folder is added at the top.
                    If compResult = 0 Then
                        WriteToLog("Did not find it in the list...adding it", MsgBoxStyle.OkOnly, "ChooseOutlookFolder")
                        ' Entries are copied from 14 down to 1 so each slot is read before it is
                        ' overwritten. The old slot 15 is lost.
                        For i = 14 To 1 Step -1
                            savedFolderPath = GetSetting(myMruKey, "SentOrganizer", "MRUFolder" & CStr(i), "")
                            savedEntryId = GetSetting(myMruKey, "SentOrganizer", "MRUEntryId" & CStr(i), "")
                            savedStoreId = GetSetting(myMruKey, "SentOrganizer", "MRUStoreId" & CStr(i), "")
                            SaveSetting(myMruKey, "SentOrganizer", "MRUFolder" & CStr(i + 1), savedFolderPath)
                            SaveSetting(myMruKey, "SentOrganizer", "MRUEntryId" & CStr(i + 1), savedEntryId)
                            SaveSetting(myMruKey, "SentOrganizer", "MRUStoreId" & CStr(i + 1), savedStoreId)
                        Next i
                        ' Worked example: with slots 1 to 3 holding A, B and C and X picked, the
                        ' loop copies blanks downward until i = 3. It then writes slot 4 = C, slot
                        ' 3 = B and slot 2 = A, and these lines set slot 1 = X, giving X, A, B, C.
                        f = m_folderList(1)
                        SaveSetting(myMruKey, "SentOrganizer", "MRUFolder1", fullFolderPath)
                        SaveSetting(myMruKey, "SentOrganizer", "MRUEntryId1", f.EntryId)
                        SaveSetting(myMruKey, "SentOrganizer", "MRUStoreId1", f.StoreId)
                        f = Nothing
                    End If
                    ' Updated whether or not the folder was already in the list, so the next
                    ' ShowIt scrolls to it.
                    m_lastFolderChosen = fullFolderPath
                End If
            End If
        End If
        Exit Function

ErrHandler:
        errMsg = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(errMsg, MsgBoxResult.Ok, "SentOrganizer.SimulateSelectedFolderOkClick")
        ' An unexpected error also returns False, so cmdOk_Click keeps the dialog open.
        SimulateSelectedFolderOKClick = False

    End Function
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles cmdOK.Click
        '   Purpose:    Handles the OK button clicking in this form.

        ' A recently used or search pick that cannot be opened keeps the dialog open.
        If vsIndexTab1.SelectedIndex = 1 Then
            ' A recently used or search pick that cannot be opened returns False here, and the
            ' handler exits before any flag, setting or event changes.
            If Not SimulateSelectedFolderOKClick() Then Exit Sub
        End If

        ' Clearing m_cancelled and m_keepGoing before PrepareFolderlist makes it build a real
        ' selection.
        m_cancelled = False
        m_keepGoing = False
        'Save in the registry which tab was open on exit...
        SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", "LastFolderTabShown", vsIndexTab1.SelectedIndex)
        ' Must run before RaiseEvent so subscribers receive the built list. For tree picks it also
        ' records the choice in the recently used list.
        PrepareFolderlist()
        RaiseEvent FoldersChosen(m_folderList)
        ' Ends the modal ShowDialog in ShowIt but keeps the form for reuse.
        HideIt()

    End Sub
    ''' <summary>
    ''' With only m_cancelled set, PrepareFolderlist hands back a new empty Collection rather than
    ''' Nothing.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles cmdCancel.Click
        '   Purpose:    Cancels the dialog box.

        m_cancelled = True
        m_keepGoing = False
        ' Runs PrepareFolderlist so that m_folderList reflects the cancel before the event fires.
        PrepareFolderlist()
        RaiseEvent FoldersChosen(m_folderList)
        HideIt()

    End Sub
    ''' <summary>
    ''' m_deleted is the first flag PrepareFolderlist tests, so the result is the default Deleted
    ''' Items folder whatever else is selected or checked.
    ''' </summary>
    Private Sub cmdDeleteTheEmail_Click(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles cmdDeleteTheEmail.Click
        m_deleted = True
        m_cancelled = False
        m_keepGoing = False
        PrepareFolderlist()
        RaiseEvent FoldersChosen(m_folderList)
        HideIt()
    End Sub
    ''' <summary>
    ''' Creates a subfolder under m_node with a name from frmNewOutlookFolder and adds it to the
    ''' tree. lineNumber marks how far it got, for the error message.
    ''' </summary>
    Private Sub cmdNewFolder_Click(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles cmdNewFolder.Click
        On Error GoTo ErrHandler

        Dim dr As DialogResult
        Dim errMsg As String
        Dim imageKey As String
        Dim lineNumber As Integer

        Dim f As CFolder
        Dim f2 As Redemption.RDOFolder
        Dim n As TreeNode
        Dim newFolder As frmNewOutlookFolder
        Dim newFolderName As String
        Dim newEntryId As String
        Dim folder As Redemption.RDOFolder
        Dim myRDOSession As Redemption.RDOSession

        lineNumber = 2

        ' m_node is only set by ShowIt, to the inbox, or by expanding a not-yet-loaded node, so a
        ' plain click selection does not count here.
        If m_node Is Nothing Then
            MsgBox("Select a parent folder first.", , "Missing Parent Folder")
            Exit Sub
        Else
            ' Expanding first replaces any placeholder with the real children. Otherwise the new
            ' node would sit beside the placeholder, and AfterExpand, which needs exactly one
            ' placeholder child, would never load the rest.
            m_node.Expand()
        End If

        ' Tree nodes keep the folder's EntryID as their Name (key) and its StoreID in Tag. The
        ' same rule holds for every node this form adds.
        f = New CFolder
        f.Name = m_node.Text
        f.EntryId = m_node.Name
        f.StoreId = m_node.Tag

        lineNumber = 4
        myRDOSession = CreateObject("SSOutlook.SSRDOSession")
        myRDOSession.MAPIOBJECT = m_nameSpace.MAPIOBJECT
        folder = Globals.GetRDOFolder(myRDOSession, f.EntryId, f.StoreId)
        ' A folder that cannot be opened ends the handler without any message.
        If folder Is Nothing Then
            Exit Sub
        End If

        newFolder = New frmNewOutlookFolder

        'We need to pass the folder type name, folder full path, and new default when exiting.
        Select Case folder.DefaultItemType
            Case OlItemType.olMailItem
                newFolder.FolderTypeName = "Mail Items"
            Case OlItemType.olContactItem
                newFolder.FolderTypeName = "Contact Items"
            Case OlItemType.olTaskItem
                newFolder.FolderTypeName = "Task Items"
            Case OlItemType.olAppointmentItem
                newFolder.FolderTypeName = "Appointment Items"
            Case OlItemType.olJournalItem
                newFolder.FolderTypeName = "Journal Items"
            Case OlItemType.olNoteItem
                newFolder.FolderTypeName = "Note Items"
            Case OlItemType.olPostItem
                newFolder.FolderTypeName = "Post Items"
            Case Else
                newFolder.FolderTypeName = "Mail Items"
        End Select

        newFolder.FolderParentName = folder.Name
        dr = newFolder.ShowDialog()
        If dr = System.Windows.Forms.DialogResult.OK Then
            newFolderName = newFolder.NewOutlookFolderName
            If Not newFolderName = "" Then
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                lineNumber = 6
                ' Folders.Add creates the folder in the store under the parent. Its EntryID
                ' becomes the new node's key.
                f2 = folder.Folders.Add(newFolderName)
                newEntryId = f2.EntryID
                lineNumber = 8
                imageKey = GetFolderImage(f2)
                ' Nodes.Add(key, text, imageKey) follows the tree's EntryID-as-key rule.
                ' GetFolderImage picks the icon from the folder's name or type.
                n = m_node.Nodes.Add(newEntryId, f2.Name, imageKey)
                n.Tag = f2.StoreID
                lineNumber = 10
                ' The new node is selected and brought into view only when the tree tab (index 0)
                ' is active.
                If vsIndexTab1.SelectedIndex = 0 Then
                    TreeView1.SelectedNode = n
                    n.EnsureVisible()
                    TreeView1.Focus()
                    TreeView1.Refresh()
                End If
                n = Nothing
                f2 = Nothing
                lineNumber = 12
                Me.Cursor = System.Windows.Forms.Cursors.Default
                WriteToLog("New folder created", MsgBoxStyle.OkOnly, "NewFolder")
            End If
        End If

        folder = Nothing
        f = Nothing
        myRDOSession = Nothing
        Exit Sub

ErrHandler:
        ' Restores the cursor, which may still be the wait cursor if the failure happened while
        ' the folder was being created.
        Me.Cursor = System.Windows.Forms.Cursors.Default
        errMsg = "Error occurred at line " & lineNumber & ".  Reason: " & Err.Description
        YSUtil_MsgBox(errMsg, MsgBoxResult.Ok, "SentOrganizer.NewFolder")

    End Sub
    Private Sub lstSearchResults_DoubleClick(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles lstSearchResults.DoubleClick
        ' Double-clicking a search result acts as OK. cmdOk_Click then opens the folder through
        ' SimulateSelectedFolderOKClick when the Search tab is active.
        cmdOk_Click(lstSearchResults, New System.EventArgs())
    End Sub

    Private Function NativePickFolder() As Boolean

        'If you use the regular pick folder then
        '  the MRU list will not get updated with whichever
        '  folder is picked by the user.
        On Error GoTo ErrHandler

        Dim rc As Boolean
        Dim myNativeOutlookMAPIFolder As MAPIFolder
        Dim f As CFolder

        ' Returns True only when the user picks a folder. On cancel or error it stays False and
        ' m_folderList is left as it was.
        NativePickFolder = False
        rc = False

        ' PickFolder opens Outlook's own modal folder dialog.
        myNativeOutlookMAPIFolder = m_nameSpace.PickFolder()

        'PickFolder returns nothing if the user selects Cancel.
        '   If they don't select cancel, PickFolder returns
        '   a MAPIFolder object, which corresponds to a single folder.
        If Not myNativeOutlookMAPIFolder Is Nothing Then
            ' On a pick, the result becomes a new one-entry list built from the chosen folder's
            ' name and ids, with no recently used update.
            m_folderList = Nothing
            m_folderList = New Collection
            f = New CFolder
            f.Name = myNativeOutlookMAPIFolder.Name
            f.EntryId = myNativeOutlookMAPIFolder.EntryID
            f.StoreId = myNativeOutlookMAPIFolder.StoreID
            m_folderList.Add(f)
            f = Nothing
            NativePickFolder = True
            rc = True
        End If


        Exit Function

ErrHandler:
        Dim msg As String = "Error occurred.  Reason: " & Err.Description
        ' After the message the function returns the default False.
        YSUtil_MsgBox(msg, MsgBoxResult.Ok, "SentOrganizer.NativePickFolder")

    End Function
    Public Function ShowIt() As Boolean
        '   Purpose:    Sets up the form, the recently used folders,
        '               the default path, and shows the ChooseOutlookFolders form.
        On Error GoTo ErrHandler

        ' ShowIt returns keepGoing. In the form path it stays True unless an error occurs, so a
        ' Cancel still returns True.
        Dim node As TreeNode = Nothing
        Dim myMrukey As String
        Dim dr As DialogResult
        Dim i As Integer
        Dim errMsg As String
        Dim iLineNumber As Integer
        Dim q As Redemption.RDOFolder
        Dim myRDOSession As Redemption.RDOSession
        Dim myRDOStores As Redemption.RDOStores
        Dim myRDOStore As Redemption.RDOStore
        Dim keepGoing As Boolean
        Dim flushTreeListWanted As Boolean
        Dim loadAndRefreshWanted As Integer

        iLineNumber = 2

        ' The form is reused between calls, so the flags from the last run must be cleared before
        ' PrepareFolderlist reads them again.
        m_pickedSelectedFolder = False

        m_cancelled = False
        m_deleted = False
        m_pickedMRU = False
        m_errorOccurred = False
        keepGoing = True

        ' This session serves the MRU check, the inbox lookup and the store enumeration below.
        myRDOSession = CreateObject("SSOutlook.SSRDOSession")
        myRDOSession.MAPIOBJECT = m_nameSpace.MAPIOBJECT

        'Determine whether to use Redemption or the native Outlook Folder dialog box
        loadAndRefreshWanted = CInt(GetSetting(YSUtil_GetAppTitle(), m_engineSection, "UseNativeOutlookPickFolders", CStr(0)))

        ' loadAndRefreshWanted here holds the UseNativeOutlookPickFolders value. Nonzero skips the
        ' whole form, and the event carries the new list on a pick or the previous m_folderList on
        ' cancel.
        If loadAndRefreshWanted <> 0 Then
            keepGoing = NativePickFolder()
            RaiseEvent FoldersChosen(m_folderList)

            ShowIt = keepGoing
            Exit Function
        End If

        ' Pruning runs before the slots are copied into the text boxes, so folders that are gone
        ' never appear.
        VerifyMRUList(myRDOSession)

        'Populate default controls...
        If m_singleFolderOnly Then
            ' Both modes use a 350-twip indent. Multi-folder mode also retitles the form and turns
            ' on checkboxes. Sorted stays off while nodes are added and is turned on just before
            ' the dialog is shown.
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

        'process of populating mru list
        myMrukey = YSUtil_GetAppTitle()
        ' Each of the 15 boxes shows one slot's path. The tooltips below repeat the full path for
        ' boxes too narrow to show it.
        txtMRUFolder1.Text = GetSetting(myMrukey, "SentOrganizer", "MRUFolder1", "")
        txtMRUFolder2.Text = GetSetting(myMrukey, "SentOrganizer", "MRUFolder2", "")
        txtMRUFolder3.Text = GetSetting(myMrukey, "SentOrganizer", "MRUFolder3", "")
        txtMRUFolder4.Text = GetSetting(myMrukey, "SentOrganizer", "MRUFolder4", "")
        txtMRUFolder5.Text = GetSetting(myMrukey, "SentOrganizer", "MRUFolder5", "")
        txtMRUFolder6.Text = GetSetting(myMrukey, "SentOrganizer", "MRUFolder6", "")
        txtMRUFolder7.Text = GetSetting(myMrukey, "SentOrganizer", "MRUFolder7", "")
        txtMRUFolder8.Text = GetSetting(myMrukey, "SentOrganizer", "MRUFolder8", "")
        txtMRUFolder9.Text = GetSetting(myMrukey, "SentOrganizer", "MRUFolder9", "")
        txtMRUFolder10.Text = GetSetting(myMrukey, "SentOrganizer", "MRUFolder10", "")
        txtMRUFolder11.Text = GetSetting(myMrukey, "SentOrganizer", "MRUFolder11", "")
        txtMRUFolder12.Text = GetSetting(myMrukey, "SentOrganizer", "MRUFolder12", "")
        txtMRUFolder13.Text = GetSetting(myMrukey, "SentOrganizer", "MRUFolder13", "")
        txtMRUFolder14.Text = GetSetting(myMrukey, "SentOrganizer", "MRUFolder14", "")
        txtMRUFolder15.Text = GetSetting(myMrukey, "SentOrganizer", "MRUFolder15", "")

        ToolTip1.SetToolTip(txtMRUFolder1, GetSetting(myMrukey, "SentOrganizer", "MRUFolder1", ""))
        ToolTip1.SetToolTip(txtMRUFolder2, GetSetting(myMrukey, "SentOrganizer", "MRUFolder2", ""))
        ToolTip1.SetToolTip(txtMRUFolder3, GetSetting(myMrukey, "SentOrganizer", "MRUFolder3", ""))
        ToolTip1.SetToolTip(txtMRUFolder4, GetSetting(myMrukey, "SentOrganizer", "MRUFolder4", ""))
        ToolTip1.SetToolTip(txtMRUFolder5, GetSetting(myMrukey, "SentOrganizer", "MRUFolder5", ""))
        ToolTip1.SetToolTip(txtMRUFolder6, GetSetting(myMrukey, "SentOrganizer", "MRUFolder6", ""))
        ToolTip1.SetToolTip(txtMRUFolder7, GetSetting(myMrukey, "SentOrganizer", "MRUFolder7", ""))
        ToolTip1.SetToolTip(txtMRUFolder8, GetSetting(myMrukey, "SentOrganizer", "MRUFolder8", ""))
        ToolTip1.SetToolTip(txtMRUFolder9, GetSetting(myMrukey, "SentOrganizer", "MRUFolder9", ""))
        ToolTip1.SetToolTip(txtMRUFolder10, GetSetting(myMrukey, "SentOrganizer", "MRUFolder10", ""))
        ToolTip1.SetToolTip(txtMRUFolder11, GetSetting(myMrukey, "SentOrganizer", "MRUFolder11", ""))
        ToolTip1.SetToolTip(txtMRUFolder12, GetSetting(myMrukey, "SentOrganizer", "MRUFolder12", ""))
        ToolTip1.SetToolTip(txtMRUFolder13, GetSetting(myMrukey, "SentOrganizer", "MRUFolder13", ""))
        ToolTip1.SetToolTip(txtMRUFolder14, GetSetting(myMrukey, "SentOrganizer", "MRUFolder14", ""))
        ToolTip1.SetToolTip(txtMRUFolder15, GetSetting(myMrukey, "SentOrganizer", "MRUFolder15", ""))

        ' ShowRightsWanted is saved by chkShowRights_CheckedChanged. Nonzero scrolls each box to
        ' the end of its path, zero to the start.
        i = CInt(GetSetting(myMrukey, "SentOrganizer", "ShowRightsWanted", CStr(0)))
        ' 0 maps to Unchecked and 1 to Checked. If this changes the state, CheckedChanged also
        ' fires and runs the same show-and-save logic.
        chkShowRights.CheckState = i
        If i Then
            ShowRights()
        Else
            ShowLefts()
        End If

        ' LoadRefreshWanted is a one-shot request: the folder list file is reloaded and the
        ' setting is reset to "0".
        loadAndRefreshWanted = CInt(GetSetting(myMrukey, "SentOrganizer", "LoadRefreshWanted", CStr(0)))

        ' The file is loaded on first use, when no recordset exists yet, or when a reload was
        ' requested.
        If (m_recordset Is Nothing) Or (Not loadAndRefreshWanted = 0) Then
            LoadFolderList()
            SaveSetting(myMrukey, "SentOrganizer", "LoadRefreshWanted", "0")
        End If

        iLineNumber = 8
        ' Images are added once per form, since adding the same keys again would create
        ' duplicates.
        If Not m_imageListLoaded Then
            LoadImageList()
        End If

        iLineNumber = 12

        'Get the name of the default inbox folder, which by default gets selected first.
        If m_defaultInboxNode Is Nothing Then
            ' Ids are read only while the inbox node is unknown. The store id comes from
            ' q.Store.EntryID, to compare with the StoreId column GetFolderNames reads.
            q = myRDOSession.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderInbox)
            m_defaultInboxEntryId = q.EntryID
            m_defaultInboxStoreId = q.Store.EntryID
            m_defaultInboxFullPath = q.FolderPath
            q = Nothing
        End If

        iLineNumber = 14

        If Not m_nameSpace Is Nothing Then
            If Not m_nameSpace.Folders Is Nothing Then
                iLineNumber = 16

                'Flush out the cache of folders from the prior session...
                flushTreeListWanted = CBool(GetSetting(YSUtil_GetAppTitle(), m_engineSection, "FlushOutlookFolderCacheSIO", CStr(False)))
                SaveSetting(YSUtil_GetAppTitle(), m_engineSection, "FlushOutlookFolderCacheSIO", CStr(False))
                If flushTreeListWanted Then
                    ' With the nodes cleared, the count check below is 0 and the tree is rebuilt
                    ' from the stores.
                    TreeView1.Nodes.Clear()
                End If

                'load image list with the images for the folder...
                If TreeView1.ImageList Is Nothing Then
                    TreeView1.ImageList = ImageList1
                End If
                ' Redraw is held off while nodes are added, and turned back on at EndUpdate
                ' further down.
                TreeView1.BeginUpdate()
                ' The tree is built only when it is empty. Because the form is hidden, not closed,
                ' the nodes and anything expanded survive between calls.
                If TreeView1.Nodes.Count = 0 Then
                    WriteToLog("Loading folder list...", MsgBoxStyle.OkOnly, "ShowIt")
                    'Get list of stores and enumerate each one...
                    myRDOStores = myRDOSession.Stores
                    ' Each store adds one top-level node through LoadFolderNames. Stores returning
                    ' Nothing are skipped.
                    For i = 1 To myRDOStores.Count
                        iLineNumber = 146
                        myRDOStore = myRDOStores.Item(i)
                        If Not myRDOStore Is Nothing Then
                            iLineNumber = 148
                            LoadFolderNames(myRDOStore)
                        End If
                        myRDOStore = Nothing
                    Next i
                    WriteToLog("...Done loading folder list", MsgBoxStyle.OkOnly, "ShowIt")
                    myRDOStores = Nothing
                End If

                ' FindNodeAtPath only searches nodes already loaded, so a last folder inside a
                ' subtree that has not been expanded is not found. That case is logged and the
                ' inbox is used instead.
                If Not m_lastFolderChosen = "" Then
                    WriteToLog("Last folder chosen: " & m_lastFolderChosen, MsgBoxStyle.OkCancel, "ShowIt")
                    node = FindNodeAtPath(m_lastFolderChosen)
                    If Not node Is Nothing Then
                        node.EnsureVisible()
                    Else
                        WriteToLog("Warning: node not found", MsgBoxStyle.OkOnly, "ShowIt")
                    End If
                End If

                'Select the default inbox folder and expand it.
                iLineNumber = 20

                ' The inbox becomes the starting node only when the last chosen folder was not
                ' found. m_node then follows it, even when it is Nothing.
                If node Is Nothing Then
                    If m_defaultInboxNode Is Nothing Then
                        iLineNumber = 210
                        m_defaultInboxNode = Me.FindNodeAtPath(m_defaultInboxFullPath)
                    End If

                    If Not m_defaultInboxNode Is Nothing Then
                        iLineNumber = 220
                        m_defaultInboxNode.EnsureVisible()

                        iLineNumber = 230
                        ' Bold text marks the default inbox.
                        m_defaultInboxNode.NodeFont = New System.Drawing.Font(TreeView1.Font, System.Drawing.FontStyle.Bold)
                    End If
                    m_node = m_defaultInboxNode
                End If
                TreeView1.EndUpdate()

                node = Nothing

                'Populate the email to and subject fields...
                iLineNumber = 22

                txtEmailTo.Text = m_emailTo
                ToolTip1.SetToolTip(txtEmailTo, m_emailTo)
                txtSubject.Text = m_emailSubject
                ToolTip1.SetToolTip(txtSubject, m_emailSubject)

                m_folderIndex = 0
                ' Sorting is turned on only after loading, so nodes added later, by expansion or
                ' New Folder, are placed in order.
                TreeView1.Sorted = True

                ' Restores the tab that cmdOk_Click saved. The default is the tree tab, index 0.
                vsIndexTab1.SelectedIndex = CShort(GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "LastFolderTabShown", CStr(0)))

                Err.Clear()
                ' Resume Next lets a ShowDialog failure be handled inline below instead of by
                ' ErrHandler.
                On Error Resume Next

                m_keepGoing = True
                ' Blocks until an OK, Cancel or delete handler calls HideIt.
                dr = ShowDialog()
                ' If the dialog could not be shown, subscribers still get FoldersChosen, with
                ' Nothing, and ShowIt returns False.
                If Not Err.Number = 0 Then
                    WriteToLog("Error occurred. Choose Outlook Folder dialog could not be displayed.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SentOrganizer.ShowIt")
                    Err.Clear()
                    m_errorOccurred = True
                    keepGoing = False
                    m_folderList = Nothing
                    RaiseEvent FoldersChosen(m_folderList)
                End If
            End If
        End If

        ' Reached after the dialog closes, or without showing it when m_nameSpace or its Folders
        ' is Nothing, in which case no event is raised.
        ShowIt = keepGoing

        Exit Function

ErrHandler:
        ' Resets the cursor in case the failure happened during a load that set the wait cursor.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        errMsg = "Error occurred at line " & iLineNumber & ".  Reason: " & Err.Description
        YSUtil_MsgBox(errMsg, MsgBoxResult.Ok, "frmChooseOutlookFolders4.ChooseOutlookFolders")

        ' The dialog was not shown: subscribers receive Nothing, as when ShowDialog fails.
        m_errorOccurred = True
        keepGoing = False
        m_folderList = Nothing
        RaiseEvent FoldersChosen(m_folderList)
        ShowIt = keepGoing

    End Function

    ''' <summary>
    ''' Adds one store to the tree through its IPM root folder. The default store is expanded at
    ''' once (expandIt True), while other stores get a placeholder and load on expand. Returns True
    ''' unless an error occurs.
    ''' </summary>
    Private Function LoadFolderNames(ByVal myRDOStore As Redemption.RDOStore) As Boolean
        On Error GoTo ErrHandler

        Dim myBaseRDOParentFolder As Redemption.RDOFolder
        Dim useDefault As Boolean
        Dim errMsg As String
        Dim iLineNumber As Integer

        LoadFolderNames = False
        iLineNumber = 2

        WriteToLog("Store: " & myRDOStore.Name, MsgBoxStyle.OkCancel, "LoadFolderNames")

        iLineNumber = 4
        ' Stores without an IPM root folder add no node but still return True.
        myBaseRDOParentFolder = myRDOStore.IPMRootFolder

        If Not myBaseRDOParentFolder Is Nothing Then
            iLineNumber = 6
            useDefault = myRDOStore.Default

            iLineNumber = 8
            ' The store name becomes the top node's text, and Default decides whether its first
            ' level of folders is loaded now.
            GetFolderNames(myBaseRDOParentFolder, myRDOStore.Name, , useDefault)
            iLineNumber = 10

            myBaseRDOParentFolder = Nothing
        End If

        myRDOStore = Nothing

        LoadFolderNames = True


        Exit Function

ErrHandler:
        errMsg = "Error occurred at line " & iLineNumber & ".  Reason: " & Err.Description
        ' Failures are reported, and the function returns its default False.
        YSUtil_MsgBox(errMsg, MsgBoxResult.Ok, "SentOrganizer.LoadFolderNames")

    End Function
    ''' <summary>
    ''' Builds m_folderList from how the dialog ended, testing the flags in a fixed order. Only the
    ''' plain tree path, with no flag set, also records the choice in the recently used list.
    ''' Returns True on success and False after an error message.
    ''' </summary>
    Private Function PrepareFolderlist() As Boolean

        Dim node As TreeNode = Nothing
        Dim f As CFolder
        Dim folder As Redemption.RDOFolder
        Dim myRDOSession As Redemption.RDOSession
        Dim pathInfo As String = ""
        Dim childrenChecked As Boolean
        Dim myMrukey As String
        Dim thisStoreId As String
        Dim i As Integer
        Dim iLineNumber As Integer
        Dim parent As TreeNode
        Dim savedFolderPath As String
        Dim savedEntryId As String
        Dim errMsg As String
        Dim parentIsOn As String
        Dim compResult As Integer
        Dim index As Integer

        On Error GoTo ErrHandler

        iLineNumber = 30
        ' The session is used for the Deleted Items lookup and for reading the subfolders of fully
        ' checked nodes.
        myRDOSession = CreateObject("SSOutlook.SSRDOSession")
        myRDOSession.MAPIOBJECT = m_nameSpace.MAPIOBJECT

        If m_deleted Then
            iLineNumber = 32
            m_folderList = Nothing
            m_folderList = New Collection
            ' Delete replaces any selection with the store's default Deleted Items folder as the
            ' only entry.
            folder = myRDOSession.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderDeletedItems)
            f = New CFolder
            f.Name = folder.Name
            f.EntryId = folder.EntryID
            f.StoreId = folder.StoreID
            m_folderList.Add(f)
            f = Nothing
            folder = Nothing
        Else
            ' The list already holds the recently used slot that was double-clicked. Nothing is
            ' rebuilt, and the recently used order does not change.
            If m_pickedMRU Then
                iLineNumber = 34
            Else
                ' SimulateSelectedFolderOKClick already built the list and updated the recently
                ' used slots for a search pick.
                If m_pickedSelectedFolder Then
                    iLineNumber = 35
                Else
                    ' Cancel produces an empty, non-Nothing Collection.
                    If m_cancelled Then
                        iLineNumber = 36
                        m_folderList = Nothing
                        m_folderList = New Collection
                    Else
                        iLineNumber = 38
                        m_folderList = Nothing
                        m_folderList = New Collection

                        If m_singleFolderOnly Then
                            ' The selected node's FullPath joins node texts with the tree's path
                            ' separator, starting with the store node. For example
                            ' "Store\Inbox\Projects" becomes "\\Store\Inbox\Projects".
                            node = TreeView1.SelectedNode
                            f = New CFolder
                            f.Name = node.Text
                            pathInfo = node.FullPath
                            If Strings.Left(pathInfo, 2) <> "\\" Then
                                pathInfo = "\\" & pathInfo
                            End If
                            f.EntryId = node.Name
                            f.StoreId = node.Tag
                            m_folderList.Add(f)

                        Else
                            ' Every checked folder of the tree, not its placeholders.
                            For Each node In AllNodes(TreeView1.Nodes)
                                If node.Checked And node.Text <> m_expandingSubfoldersText Then
                                    f = New CFolder
                                    f.Name = node.Text
                                    pathInfo = node.FullPath
                                    If Strings.Left(pathInfo, 2) <> "\\" Then
                                        pathInfo = "\\" & pathInfo
                                    End If
                                    f.EntryId = node.Name
                                    f.StoreId = node.Tag
                                    m_folderList.Add(f)
                                    If Not m_singleFolderOnly Then
                                        ' True when every loaded descendant is checked. A node
                                        ' with no children counts as fully checked.
                                        childrenChecked = Me.AllChildrenChecked(node)
                                        If childrenChecked Then
                                            ' Walks up the ancestors, remembering whether the
                                            ' previous one was checked. Example: node N checked,
                                            ' parent P unchecked, grandparent G checked: P sets
                                            ' "Off", then G, being checked after an "Off", clears
                                            ' childrenChecked. With P checked and G unchecked the
                                            ' flag stays True.
                                            parentIsOn = "Unknown"
                                            parent = node.Parent
                                            Do While (Not parent Is Nothing) And childrenChecked
                                                If parent.Checked Then
                                                    If parentIsOn = "Off" Then
                                                        childrenChecked = False
                                                    End If
                                                    parentIsOn = "On"
                                                Else
                                                    parentIsOn = "Off"
                                                End If
                                                parent = parent.Parent
                                            Loop
                                        End If
                                    Else
                                        childrenChecked = False
                                    End If
                                    ' Subfolders are read from the store only for a node with no
                                    ' child nodes at all, placeholder included, that passed both
                                    ' checks. EnumerateAllChildrenIntoList adds its direct
                                    ' subfolders.
                                    If childrenChecked Then
                                        folder = myRDOSession.GetFolderFromID(f.EntryId, f.StoreId)
                                        If Not folder Is Nothing Then
                                            If node.GetNodeCount(False) = 0 Then
                                                Call EnumerateAllChildrenIntoList(folder)
                                            End If
                                        End If
                                        folder = Nothing
                                    End If
                                    f = Nothing
                                End If
                                node = Nothing
                            Next
                        End If

                        iLineNumber = 40

                        ' pathInfo now holds the path of the last checked node visited, or of the
                        ' selected node in single mode. Only that one path is checked against the
                        ' recently used list.
                        compResult = 0
                        myMrukey = YSUtil_GetAppTitle()
                        For index = 1 To 15
                            savedFolderPath = GetSetting(myMrukey, "SentOrganizer", "MRUFolder" & CStr(index), "")
                            If savedFolderPath = "" Then
                                Exit For
                            Else
                                WriteToLog("Comparing " & pathInfo & " and " & savedFolderPath, MsgBoxStyle.OkOnly, "ChooseOutlookFolder")
                                compResult = YSUtil_Compare(pathInfo, savedFolderPath)
                                If Not compResult = 0 Then
                                    WriteToLog("Found it in the list", MsgBoxStyle.OkOnly, "ChooseOutlookFolder")
                                    Exit For
                                End If
                            End If
                        Next index
                        If compResult = 0 Then
                            WriteToLog("Did not find it in the list...adding it", MsgBoxStyle.OkOnly, "ChooseOutlookFolder")
                            ' Same shift as in SimulateSelectedFolderOKClick: slots 1 to 14 move
                            ' down one and slot 15's old entry is lost. Slot 1 then gets pathInfo
                            ' and the ids of m_folderList(1).
                            For index = 14 To 1 Step -1
                                savedFolderPath = GetSetting(myMrukey, "SentOrganizer", "MRUFolder" & CStr(index), "")
                                savedEntryId = GetSetting(myMrukey, "SentOrganizer", "MRUEntryId" & CStr(index), "")
                                thisStoreId = GetSetting(myMrukey, "SentOrganizer", "MRUStoreId" & CStr(index), "")
                                SaveSetting(myMrukey, "SentOrganizer", "MRUFolder" & CStr(index + 1), savedFolderPath)
                                SaveSetting(myMrukey, "SentOrganizer", "MRUEntryId" & CStr(index + 1), savedEntryId)
                                SaveSetting(myMrukey, "SentOrganizer", "MRUStoreId" & CStr(index + 1), thisStoreId)
                            Next index
                            f = m_folderList(1)
                            SaveSetting(myMrukey, "SentOrganizer", "MRUFolder1", pathInfo)
                            SaveSetting(myMrukey, "SentOrganizer", "MRUEntryId1", f.EntryId)
                            SaveSetting(myMrukey, "SentOrganizer", "MRUStoreId1", f.StoreId)
                            f = Nothing
                        End If
                        ' Remembered so the next ShowIt can scroll the tree to this folder.
                        m_lastFolderChosen = pathInfo

                    End If

                End If
            End If
        End If

        myRDOSession = Nothing

        PrepareFolderlist = True

        Exit Function

ErrHandler:
        errMsg = "Error occurred.  Reason: " & Err.Description
        ' After an error the function returns False and m_folderList keeps whatever was added
        ' before the failure.
        YSUtil_MsgBox(errMsg, MsgBoxResult.Ok, "SentOrganizer.PrepareFolderList")

    End Function
    Private Sub GetFolderNames(ByRef myBaseRDOParentFolder As Redemption.RDOFolder, Optional ByRef storeName As String = "", Optional ByRef parent As TreeNode = Nothing, Optional ByVal expandIt As Boolean = False)
        '   Purpose:    Loads the treeview with the subfolders of the given parent folder.
        '               Subfolders that have children get a dummy child node and are
        '               filled in when their node is expanded.
        '   Inputs:     myBaseRDOParentFolder - the parent folder
        '               storeName - String, the name of the store to be used for a toplevel folder
        '               parent - TreeNode, the node which gets the subfolders added to it
        '               expandIt - Boolean, load the subfolders of a toplevel folder right away
        On Error GoTo ErrHandler

        Dim itemIndex As Integer
        Dim folderEntryId As String
        Dim folderStoreId As String
        Dim folderFullname As String
        Dim folderDefaultItemType As String
        Dim folderHasSubFolders As String
        Dim myOverallRDOFolders As Redemption.RDOFolders
        Dim myBaseRDOFolder As Redemption.RDOFolder
        Dim myBaseRDOFolder2 As Redemption.RDOFolder2
        Dim n As TreeNode
        Dim d As TreeNode
        Dim topNode As TreeNode = Nothing
        Dim myTable1 As Redemption.MAPITable
        Dim conditionalFolder As Boolean
        Dim imageKey As String
        Dim saveFullname As String
        Dim lineNumber As Integer
        Dim saveEntryId As String = ""
        Dim dummyNode As TreeNode = Nothing
        Dim recordset As Object

        lineNumber = 2
        ' The rest of the routine works through this RDOFolder2 reference to the parent folder.
        myBaseRDOFolder2 = myBaseRDOParentFolder

        'If first time thru for this procedure for a particular store,
        '   then create the outer level node.
        If parent Is Nothing Then
            lineNumber = 4
            'The following code occasionally fails with an "Entry not found." error when
            'a store can't be opened.  If it fails, silently bail.
            On Error Resume Next
            folderEntryId = myBaseRDOFolder2.EntryID
            ' An empty EntryID, including one left blank by an error skipped under Resume Next,
            ' logs a warning and adds nothing for this store.
            If folderEntryId = "" Then
                WriteToLog("Warning: Couldn't get the folder", MsgBoxStyle.OkOnly, "GetFolderNames(RDO)")
                Exit Sub
            Else
                On Error GoTo ErrHandler
                lineNumber = 5
                If Not storeName = "" Then
                    folderFullname = storeName
                Else
                    folderFullname = myBaseRDOFolder2.Name
                End If
                imageKey = "PersonalFolders"

                ' The top node's key is the root folder's EntryID, its Tag the StoreID, and its
                ' icon PersonalFolders.
                topNode = TreeView1.Nodes.Add(folderEntryId, folderFullname, imageKey)
                topNode.Tag = myBaseRDOFolder2.StoreID
                ' Without expandIt the store gets only a placeholder, and its subfolders are read
                ' when the user expands it.
                If Not expandIt Then
                    d = topNode.Nodes.Add("", m_expandingSubfoldersText, "TopLevelFolders")
                    Exit Sub
                End If
            End If
        Else
            d = parent.FirstNode
            lineNumber = 8
            d = Nothing
        End If

        lineNumber = 10
        ' All direct subfolders are read in a single MAPI table query. The columns are aliased
        ' StoreId, HasSubfolders and DefaultItemType, and rows are sorted by FullName, so equal
        ' names come out next to each other.
        myOverallRDOFolders = myBaseRDOFolder2.Folders
        myTable1 = myOverallRDOFolders.MAPITable
        lineNumber = 12
        WriteToLog("Fetching folders from MAPI", MsgBoxStyle.OkOnly, "GetFolderNames")
        recordset = myTable1.ExecSQL("SELECT FullName, EntryID, ""http://schemas.microsoft.com/mapi/proptag/0x0FFB0102"" As StoreId, ""http://schemas.microsoft.com/mapi/proptag/0x360A000B"" As HasSubfolders, ""http://schemas.microsoft.com/mapi/proptag/0x3613001E"" As DefaultItemType FROM Folders ORDER BY FullName")

        lineNumber = 14
        WriteToLog("Adding " & recordset.RecordCount & " folders to the treeview", MsgBoxStyle.OkOnly, "GetFolderNames")
        saveFullname = ""
        ' Rows are read in order, moving to the next record at the end of each pass.
        For itemIndex = 1 To recordset.RecordCount
            lineNumber = 16
            ' Appending "" turns a Null field into an empty string before CStr, so missing values
            ' read as "".
            folderFullname = CStr(recordset.Fields("FullName").Value & "")
            folderEntryId = CStr(recordset.Fields("EntryID").Value & "")
            folderStoreId = CStr(recordset.Fields("StoreId").Value & "")
            folderDefaultItemType = CStr(recordset.Fields("DefaultItemType").Value & "")
            ' The icon key comes from the display name and the DefaultItemType text, which is a
            ' message class such as IPF.Note.
            imageKey = GetContainerFolderImage(folderFullname, folderDefaultItemType)
            folderHasSubFolders = CStr(recordset.Fields("HasSubfolders").Value & "")
            conditionalFolder = False
            ' The HasSubfolders value arrives as text, so only the exact string "True" marks a
            ' folder as having children.
            If folderHasSubFolders = "True" Then
                conditionalFolder = True
            End If
            lineNumber = 18
            ' Because rows are sorted, a row whose FullName equals the previous row's adds no
            ' node. Two sibling folders both named "Archive" therefore give one node.
            If folderFullname = saveFullname Then
                saveFullname = folderFullname
            Else
                myBaseRDOFolder = Nothing
                ' topNode is set only in the store-root call made with expandIt. There the first
                ' level goes straight under the new store node; in every other call it goes under
                ' parent.
                If Not topNode Is Nothing Then
                    WriteToLog("Now Adding " & folderFullname & " to " & myBaseRDOFolder2.FolderPath, MsgBoxStyle.OkOnly, "GetFolderNames")
                    ' Consecutive rows with the same EntryID are only logged, not skipped.
                    If folderEntryId = saveEntryId Then
                        WriteToLog("ENTRYIds ARE NOT UNIQUE", MsgBoxStyle.OkOnly, "GetFolderNames")
                    End If
                    saveEntryId = folderEntryId
                    n = topNode.Nodes.Add(folderEntryId, folderFullname, imageKey)
                    lineNumber = 22
                    n.Tag = folderStoreId
                Else
                    lineNumber = 24
                    WriteToLog("Adding " & folderFullname & " to " & myBaseRDOFolder2.FolderPath, MsgBoxStyle.OkOnly, "GetFolderNames")
                    If folderEntryId = saveEntryId Then
                        WriteToLog("ENTRYIDS ARE NOT UNIQUE", MsgBoxStyle.OkOnly, "GetFolderNames")
                    End If
                    saveEntryId = folderEntryId
                    n = parent.Nodes.Add(folderEntryId, folderFullname, imageKey)
                    n.Tag = folderStoreId
                End If
                lineNumber = 18
                If conditionalFolder Then
                    d = n.Nodes.Add("", m_expandingSubfoldersText, "TopLevelFolders")
                End If
                ' The inbox node is remembered as soon as a row matches both the inbox store id
                ' and the inbox entry id, so ShowIt needs no path search for it.
                If m_defaultInboxNode Is Nothing Then
                    If (folderStoreId = m_defaultInboxStoreId) And (folderEntryId = m_defaultInboxEntryId) Then
                        m_defaultInboxNode = n
                    End If
                End If
            End If
            saveFullname = folderFullname
            lineNumber = 20
            recordset.MoveNext()
            n = Nothing
            d = Nothing
        Next
        WriteToLog("Finished adding " & recordset.RecordCount & " folders to the treeview", MsgBoxStyle.OkOnly, "GetFolderNames")
        If Not dummyNode Is Nothing Then
            TreeView1.Nodes.RemoveAt(dummyNode.Index)
        End If
        dummyNode = Nothing
        myBaseRDOFolder2 = Nothing
        recordset = Nothing
        topNode = Nothing
        myTable1 = Nothing
        myOverallRDOFolders = Nothing
        Exit Sub

ErrHandler:
        ' The error is reported and cleared, so the caller carries on with whatever nodes were
        ' added.
        YSUtil_MsgBox("Error occurred at line " & lineNumber & ".  Reason: " & Err.Description, , "ChooseOutlookFolders.GetFolderNames(RDO)")
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Loads a node's real subfolders the first time it is expanded, and expands everything below
    ''' when Ctrl is held. A node that was already loaded only gets the Ctrl check.
    ''' </summary>
    Private Sub TreeView1_AfterExpand(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterExpand

        On Error GoTo ErrHandler

        Dim folder As Redemption.RDOFolder
        Dim node As TreeNode
        Dim myRDOSession As Redemption.RDOSession
        Dim expanding As Boolean
        Dim msg As String

        node = e.Node

        expanding = False

        WriteToLog("Checking " & node.FullPath & " with " & CStr(node.GetNodeCount(False)) & " child subfolder(s)", MsgBoxStyle.OkOnly, "ChooseOutlookFolders.Expand")
        ' Exactly one child carrying the placeholder text marks a node whose subfolders have not
        ' been loaded yet.
        If node.GetNodeCount(False) = 1 Then
            If node.FirstNode.Text = m_expandingSubfoldersText Then
                expanding = True
            End If
        End If
        If expanding Then
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            ' Redraw stays off while the placeholder is swapped for real nodes. The error path
            ' also calls EndUpdate.
            TreeView1.BeginUpdate()

            'Remove the dummy node first, then load the real subfolders.
            node.FirstNode.Remove()
            WriteToLog("Full folder text: \\" & node.FullPath, MsgBoxStyle.OkOnly, "ChooseOutlookFolders.Expand")
            myRDOSession = CreateObject("SSOutlook.SSRDOSession")
            myRDOSession.MAPIOBJECT = m_nameSpace.MAPIOBJECT
            ' The folder is looked up by path: "\\" followed by the node's FullPath, which starts
            ' with the store node's text.
            folder = myRDOSession.GetFolderFromPath("\\" & node.FullPath)
            If folder Is Nothing Then
                WriteToLog("Error occurred: Could not find folder", MsgBoxStyle.OkOnly, "ChooseOutlookFolders.Expand")
            Else
                WriteToLog("Expanding " & folder.Name, MsgBoxStyle.OkOnly, "ChooseOutlookFolders.Expand")
            End If

            ' Passing the node as parent makes GetFolderNames add the subfolders under it, giving
            ' each one that reports children its own placeholder.
            GetFolderNames(folder, , node)
            folder = Nothing
            myRDOSession = Nothing

            WriteToLog("Modifiers: " & System.Windows.Forms.Control.ModifierKeys.ToString & "; (Control = " & Keys.Control & ")", MsgBoxStyle.OkOnly, "ChooseOutlookFolders.Expand")
            ' Ctrl must be the only modifier held. ExpandAll raises AfterExpand for each child in
            ' turn, so every level below gets loaded.
            If System.Windows.Forms.Control.ModifierKeys = System.Windows.Forms.Keys.Control Then
                node.ExpandAll()
            End If
            m_node = Nothing
            ' The freshly loaded node becomes the parent for New Folder.
            m_node = node

            TreeView1.EndUpdate()

            Me.Cursor = System.Windows.Forms.Cursors.Default
        Else
            WriteToLog("Modifiers: " & System.Windows.Forms.Control.ModifierKeys.ToString & "; (Control = " & Keys.Control & ")", MsgBoxStyle.OkOnly, "ChooseOutlookFolders.Expand")
            If System.Windows.Forms.Control.ModifierKeys = System.Windows.Forms.Keys.Control Then
                node.ExpandAll()
            End If
        End If

        Exit Sub

ErrHandler:
        ' Resets the cursor and ends the update whichever step failed, since both were started
        ' before most of the calls that can fail.
        Me.Cursor = System.Windows.Forms.Cursors.Default
        TreeView1.EndUpdate()

        msg = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(msg, , "ChooseOutlookFolders.Expand")
        Err.Clear()
    End Sub

  
    ''' <summary>
    ''' In multi-folder mode, checking a node checks every loaded child, placeholders included, and
    ''' recurses into each one. Unchecking a node changes nothing below it.
    ''' </summary>
    Private Sub TreeView1_AfterCheck(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterCheck
        Dim node As TreeNode
        Dim child As TreeNode
        Dim index As Integer

        node = e.Node

        On Error GoTo ErrHandler

        If Not m_singleFolderOnly Then
            If node.Checked Then
                If node.GetNodeCount(False) > 0 Then
                    child = node.FirstNode
                    ' Children are walked by count through NextNode, starting from FirstNode.
                    For index = 1 To node.GetNodeCount(False)
                        child.Checked = True
                        TreeView1_AfterCheck(TreeView1, New System.Windows.Forms.TreeViewEventArgs(child))
                        child = child.NextNode
                    Next index
                End If
            End If
        End If

        Exit Sub
ErrHandler:
        Dim msg As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(msg, , "ChooseOutlookFolders.NodeCheck")

        Err.Clear()

    End Sub
    ''' <summary>
    ''' Recursively tests that every loaded descendant is checked. A node with no children returns
    ''' True. Example: A with child B checked and B's child C unchecked gives False at C, which
    ''' stops the walk.
    ''' </summary>
    Private Function AllChildrenChecked(ByRef rootNode As TreeNode) As Boolean
        On Error GoTo ErrHandler

        Dim child As TreeNode
        Dim childrenChecked As Boolean
        AllChildrenChecked = False
        child = rootNode.FirstNode
        childrenChecked = True

        Do While Not child Is Nothing
            If Not child.Checked Then
                AllChildrenChecked = False
                child = Nothing
                Exit Function
            End If
            ' A checked child must also have all its own descendants checked. The first failure
            ' ends the loop with False.
            childrenChecked = AllChildrenChecked(child)
            If childrenChecked Then
                child = child.NextNode
            Else
                child = Nothing
            End If
        Loop
        AllChildrenChecked = childrenChecked

        Exit Function
ErrHandler:
        Dim msg As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(msg, , "ChooseOutlookFolders.AllChildrenChecked")
    End Function
    ''' <summary>
    ''' Adds the direct subfolders of rootFolder, one level only, to m_folderList. An error ends the
    ''' sub quietly after whatever entries were already added.
    ''' </summary>
    Private Sub EnumerateAllChildrenIntoList(ByRef rootFolder As Redemption.RDOFolder)

        On Error GoTo ErrHandler

        Dim numFolders As Integer
        Dim index As Integer
        Dim olFolder As Redemption.RDOFolder
        Dim f As CFolder

        numFolders = rootFolder.Folders.Count
        For index = 1 To numFolders
            olFolder = rootFolder.Folders.Item(index)
            f = New CFolder
            f.Name = olFolder.Name
            f.EntryId = olFolder.EntryID
            f.StoreId = olFolder.StoreID
            m_folderList.Add(f)
            f = Nothing
            olFolder = Nothing
        Next index

ErrHandler:
        Exit Sub
    End Sub
    ''' <summary>
    ''' Compares givenPath with the FullPath of each loaded node below theNode, at any depth.
    ''' </summary>
    Private Function FindRecursive(ByVal givenPath As String, ByVal theNode As TreeNode) As TreeNode
        Dim node As TreeNode
        Dim retVal As TreeNode = Nothing

        ' The loop does not stop on a match, so when two nodes share the same FullPath the last
        ' one visited is returned.
        For Each node In AllNodes(theNode.Nodes)
            If node.FullPath = givenPath Then
                retVal = node
            End If
        Next

        FindRecursive = retVal
    End Function
    ' ********************************************************************************************************
    '   Function:   FindNodeAtPath(ByVal givenPath As String) As TreeNode
    '   Purpose:    Finds the node in the tree whose path exactly matches the
    '               given path, and returns it.
    '   Inputs:     givenPath - String
    ' ********************************************************************************************************
    Private Function FindNodeAtPath(ByVal givenPath As String) As TreeNode

        On Error GoTo ErrHandler
        Dim theNode As TreeNode = Nothing
        Dim newNode As TreeNode
        Dim restOfPath As String
        Dim nodeCollection As TreeNodeCollection
        Dim msg As String

        FindNodeAtPath = Nothing

        'remove the front two backslashes
        restOfPath = givenPath.Substring(2)
        nodeCollection = TreeView1.Nodes

        For Each newNode In nodeCollection
            theNode = FindRecursive(restOfPath, newNode)
            If Not theNode Is Nothing Then Exit For
        Next

        FindNodeAtPath = theNode

        Exit Function

ErrHandler:
        msg = "Error occurred searching for '" & givenPath & "' .  Reason: " & Err.Description
        ' A path shorter than two characters throws at Substring, and the function returns Nothing
        ' after this message.
        YSUtil_MsgBox(msg, MsgBoxResult.Ok, "FindNodeAtPath")

    End Function
    ''' <summary>
    ''' Sets 18x18 icons and adds each bitmap under the key that GetFolderNames,
    ''' GetContainerFolderImage and GetFolderImage use. A missing file throws here, and the error is
    ''' reported by ShowIt's handler.
    ''' </summary>
    Private Sub LoadImageList()

        Dim fullImagePath As String
        Dim olName As String

        ImageList1.ImageSize = New System.Drawing.Size(18, ImageList1.ImageSize.Height)
        ImageList1.ImageSize = New System.Drawing.Size(ImageList1.ImageSize.Width, 18)
        olName = "OL2003"

        ' Bitmaps come from images\Toolbars under the application folder, each name built from
        ' this prefix and a suffix.
        fullImagePath = IO.Path.Combine(My.Application.Info.DirectoryPath, "images", "Toolbars", olName)

        ' "MailItems" and "Inbox" load the same bitmap.
        ImageList1.Images.Add("MailItems", System.Drawing.Image.FromFile(fullImagePath + "-Inbox.bmp"))
        ImageList1.Images.Add("PostItems", System.Drawing.Image.FromFile(fullImagePath + "-Subfolders.bmp"))
        ImageList1.Images.Add("CalendarItems", System.Drawing.Image.FromFile(fullImagePath + "-Calendar.bmp"))
        ImageList1.Images.Add("ContactItems", System.Drawing.Image.FromFile(fullImagePath + "-Contacts.bmp"))
        ImageList1.Images.Add("DeletedItems", System.Drawing.Image.FromFile(fullImagePath + "-DeletedItems.bmp"))
        ImageList1.Images.Add("Inbox", System.Drawing.Image.FromFile(fullImagePath + "-Inbox.bmp"))
        ImageList1.Images.Add("Drafts", System.Drawing.Image.FromFile(fullImagePath + "-Drafts.bmp"))
        ImageList1.Images.Add("JournalItems", System.Drawing.Image.FromFile(fullImagePath + "-Journal.bmp"))
        ImageList1.Images.Add("JunkEmail", System.Drawing.Image.FromFile(fullImagePath + "-JunkEmail.bmp"))
        ImageList1.Images.Add("NoteItems", System.Drawing.Image.FromFile(fullImagePath + "-Notes.bmp"))
        ImageList1.Images.Add("Outbox", System.Drawing.Image.FromFile(fullImagePath + "-Outbox.bmp"))
        ImageList1.Images.Add("PersonalFolders", System.Drawing.Image.FromFile(fullImagePath + "-PersonalFolders.bmp"))
        ImageList1.Images.Add("SentItems", System.Drawing.Image.FromFile(fullImagePath + "-SentItems.bmp"))
        ImageList1.Images.Add("Subfolders", System.Drawing.Image.FromFile(fullImagePath + "-SubFolders.bmp"))
        ImageList1.Images.Add("TaskItems", System.Drawing.Image.FromFile(fullImagePath + "-Tasks.bmp"))
        ImageList1.Images.Add("TopLevelFolders", System.Drawing.Image.FromFile(fullImagePath + "-TopLevelFolders.bmp"))
        m_imageListLoaded = True

    End Sub
    ''' <summary>
    ''' Picks an icon key for a row read by GetFolderNames. Exact English display names of the
    ''' special folders are tested first, then the message class prefix. "IPF.Note" and any unknown
    ''' or empty class get "Subfolders".
    ''' </summary>
    Private Function GetContainerFolderImage(ByRef folderFullname As String, ByRef folderDefaultItemType As String) As String
        '   Purpose:    Returns the proper folder image name for the folder type given.
        '   Inputs:     folderFullname - string
        '               folderDefaultItemType - string
        Dim retVal As String

        If folderFullname = "Deleted Items" Then
            retVal = "DeletedItems"
        Else
            If folderFullname = "Inbox" Then
                retVal = "Inbox"
            Else
                If folderFullname = "Drafts" Then
                    retVal = "Drafts"
                Else
                    If folderFullname = "Junk E-mail" Then
                        retVal = "JunkEmail"
                    Else
                        If folderFullname = "Outbox" Then
                            retVal = "Outbox"
                        Else
                            If folderFullname = "Sent Items" Then
                                retVal = "SentItems"
                            Else

                                If folderDefaultItemType.StartsWith("IPF.Appointment") Then
                                    retVal = "CalendarItems"
                                Else
                                    If (folderDefaultItemType).StartsWith("IPF.Contact") Then
                                        retVal = "ContactItems"
                                    Else
                                        If (folderDefaultItemType).StartsWith("IPF.Note") Then
                                            retVal = "Subfolders"
                                        Else
                                            If (folderDefaultItemType).StartsWith("IPF.Journal") Then
                                                retVal = "JournalItems"
                                            Else
                                                If (folderDefaultItemType).StartsWith("IPF.StickyNote") Then
                                                    retVal = "NoteItems"
                                                Else
                                                    If (folderDefaultItemType).StartsWith("IPF.Task") Then
                                                        retVal = "TaskItems"
                                                    Else
                                                        retVal = "Subfolders"
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        GetContainerFolderImage = retVal
    End Function
    ''' <summary>
    ''' Icon key for a live folder object, used for a newly created folder. Name checks come first,
    ''' then the DefaultItemType enum, and distribution lists share the contacts icon.
    ''' </summary>
    Private Function GetFolderImage(ByRef olFolder As Redemption.RDOFolder) As String
        '   Purpose:    Gets the image name for a particular folder which is passed in.
        '   Inputs:     olFolder - folder
        Dim retVal As String


        If olFolder.Name = "Deleted Items" Then
            retVal = "DeletedItems"
        Else
            If olFolder.Name = "Inbox" Then
                retVal = "Inbox"
            Else
                If olFolder.Name = "Drafts" Then
                    retVal = "Drafts"
                Else
                    If olFolder.Name = "Junk E-mail" Then
                        retVal = "JunkEmail"
                    Else
                        If olFolder.Name = "Outbox" Then
                            retVal = "Outbox"
                        Else
                            If olFolder.Name = "Sent Items" Then
                                retVal = "SentItems"
                            Else
                                If olFolder.DefaultItemType = OlItemType.olAppointmentItem Then
                                    retVal = "CalendarItems"
                                Else
                                    If olFolder.DefaultItemType = OlItemType.olContactItem Then
                                        retVal = "ContactItems"
                                    Else
                                        If olFolder.DefaultItemType = OlItemType.olDistributionListItem Then
                                            retVal = "ContactItems"
                                        Else
                                            If olFolder.DefaultItemType = OlItemType.olJournalItem Then
                                                retVal = "JournalItems"
                                            Else
                                                If olFolder.DefaultItemType = OlItemType.olMailItem Then
                                                    retVal = "Subfolders"
                                                Else
                                                    If olFolder.DefaultItemType = OlItemType.olNoteItem Then
                                                        retVal = "NoteItems"
                                                    Else
                                                        If olFolder.DefaultItemType = OlItemType.olPostItem Then
                                                            retVal = "Subfolders"
                                                        Else
                                                            If olFolder.DefaultItemType = OlItemType.olTaskItem Then
                                                                retVal = "TaskItems"
                                                            Else
                                                                retVal = "Subfolders"
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        GetFolderImage = retVal
    End Function
    ' ********************************************************************************************************
    '   Function:   VerifyMRUList
    '   Purpose:    Removes the folders which can no longer be found from the MRU list
    '               and moves the following entries up.
    ' ********************************************************************************************************
    Private Sub VerifyMRUList(ByRef myRDOSession As Redemption.RDOSession)
        ' Any failing call is skipped under Resume Next.
        On Error Resume Next
        Dim item As String
        Dim thisFolder As Redemption.RDOFolder
        Dim thisStoreId As String
        Dim thisEntryId As String
        Dim i As Integer
        Dim j As Integer
        Dim myMruKey As String
        Dim errMsg As String

        myMruKey = YSUtil_GetAppTitle()
        ' Walking from 15 down to 1 means a removal only shifts the slots above i, which have
        ' already been checked.
        For i = 15 To 1 Step -1
            item = GetSetting(myMruKey, "SentOrganizer", "MRUFolder" & CStr(i), "")
            ' Only the stored path is checked. The entry and store ids are not.
            thisFolder = myRDOSession.GetFolderFromPath(item)
            If thisFolder Is Nothing Then
                ' Copies slot j+1 into slot j up to j = 15. Slot 16 is never written, so slot 15
                ' ends blank. Example: A, B, C where B can no longer be opened becomes A, C, with
                ' the remaining slots blank.
                For j = i To 15
                    item = GetSetting(myMruKey, "SentOrganizer", "MRUFolder" & CStr(j + 1), "")
                    thisEntryId = GetSetting(myMruKey, "SentOrganizer", "MRUEntryId" & CStr(j + 1), "")
                    thisStoreId = GetSetting(myMruKey, "SentOrganizer", "MRUStoreId" & CStr(j + 1), "")
                    SaveSetting(myMruKey, "SentOrganizer", "MRUFolder" & CStr(j), item)
                    SaveSetting(myMruKey, "SentOrganizer", "MRUEntryId" & CStr(j), thisEntryId)
                    SaveSetting(myMruKey, "SentOrganizer", "MRUStoreId" & CStr(j), thisStoreId)
                Next j
            End If
            thisFolder = Nothing
        Next i

        Exit Sub

ErrHandler:
        errMsg = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(errMsg, MsgBoxResult.Ok, "SentOrganizer.VerifyMRUList")

    End Sub
    ''' <summary>
    ''' Turns recently used slot 1 into a one-folder result and runs OK. Name holds the stored full
    ''' path, not just the folder's display name. SimulateSelectedFolderOKClick checks that the
    ''' folder still opens only when the Search tab is active.
    ''' </summary>
    Private Sub txtMRUFolder1_DoubleClick(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles txtMRUFolder1.DoubleClick
        m_folderList = Nothing
        m_folderList = New Collection
        Dim f As CFolder
        f = New CFolder
        f.Name = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUFolder1", "")
        f.EntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUEntryId1", "")
        f.StoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUStoreId1", "")
        m_folderList.Add(f)
        ' Clears the word selection the double-click left in the box.
        txtMRUFolder1.SelectionLength = 0
        f = Nothing
        ' Makes PrepareFolderlist keep this list as it is, so the recently used order does not
        ' change.
        m_pickedMRU = True
        m_keepGoing = False
        cmdOk_Click(cmdOK, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Same as the slot 1 handler, for recently used slot 2.
    ''' </summary>
    Private Sub txtMRUFolder2_DoubleClick(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles txtMRUFolder2.DoubleClick
        m_folderList = Nothing
        m_folderList = New Collection
        Dim f As CFolder
        f = New CFolder
        f.Name = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUFolder2", "")
        f.EntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUEntryId2", "")
        f.StoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUStoreId2", "")
        m_folderList.Add(f)
        txtMRUFolder2.SelectionLength = 0
        f = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        cmdOk_Click(cmdOK, New System.EventArgs())

    End Sub
    ''' <summary>
    ''' Same as the slot 1 handler, for recently used slot 3.
    ''' </summary>
    Private Sub txtMRUFolder3_DoubleClick(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles txtMRUFolder3.DoubleClick
        m_folderList = Nothing
        m_folderList = New Collection
        Dim f As CFolder
        f = New CFolder
        f.Name = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUFolder3", "")
        f.EntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUEntryId3", "")
        f.StoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUStoreId3", "")
        m_folderList.Add(f)
        txtMRUFolder3.SelectionLength = 0
        f = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        cmdOk_Click(cmdOK, New System.EventArgs())

    End Sub
    ''' <summary>
    ''' Same as the slot 1 handler, for recently used slot 4.
    ''' </summary>
    Private Sub txtMRUFolder4_DoubleClick(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles txtMRUFolder4.DoubleClick
        m_folderList = Nothing
        m_folderList = New Collection
        Dim f As CFolder
        f = New CFolder
        f.Name = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUFolder4", "")
        f.EntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUEntryId4", "")
        f.StoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUStoreId4", "")
        m_folderList.Add(f)
        txtMRUFolder4.SelectionLength = 0
        f = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        cmdOk_Click(cmdOK, New System.EventArgs())

    End Sub
    ''' <summary>
    ''' Same as the slot 1 handler, for recently used slot 5.
    ''' </summary>
    Private Sub txtMRUFolder5_DoubleClick(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles txtMRUFolder5.DoubleClick
        m_folderList = Nothing
        m_folderList = New Collection
        Dim f As CFolder
        f = New CFolder
        f.Name = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUFolder5", "")
        f.EntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUEntryId5", "")
        f.StoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUStoreId5", "")
        m_folderList.Add(f)
        txtMRUFolder5.SelectionLength = 0
        f = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        cmdOk_Click(cmdOK, New System.EventArgs())

    End Sub
    ''' <summary>
    ''' Same as the slot 1 handler, for recently used slot 6.
    ''' </summary>
    Private Sub txtMRUFolder6_DoubleClick(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles txtMRUFolder6.DoubleClick
        m_folderList = Nothing
        m_folderList = New Collection
        Dim f As CFolder
        f = New CFolder
        f.Name = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUFolder6", "")
        f.EntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUEntryId6", "")
        f.StoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUStoreId6", "")
        m_folderList.Add(f)
        txtMRUFolder6.SelectionLength = 0
        f = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        cmdOk_Click(cmdOK, New System.EventArgs())

    End Sub
    ''' <summary>
    ''' Same as the slot 1 handler, for recently used slot 7.
    ''' </summary>
    Private Sub txtMRUFolder7_DoubleClick(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles txtMRUFolder7.DoubleClick
        m_folderList = Nothing
        m_folderList = New Collection
        Dim f As CFolder
        f = New CFolder
        f.Name = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUFolder7", "")
        f.EntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUEntryId7", "")
        f.StoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUStoreId7", "")
        m_folderList.Add(f)
        txtMRUFolder7.SelectionLength = 0
        f = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        cmdOk_Click(cmdOK, New System.EventArgs())

    End Sub
    ''' <summary>
    ''' Same as the slot 1 handler, for recently used slot 8.
    ''' </summary>
    Private Sub txtMRUFolder8_DoubleClick(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles txtMRUFolder8.DoubleClick
        m_folderList = Nothing
        m_folderList = New Collection
        Dim f As CFolder
        f = New CFolder
        f.Name = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUFolder8", "")
        f.EntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUEntryId8", "")
        f.StoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUStoreId8", "")
        m_folderList.Add(f)
        txtMRUFolder8.SelectionLength = 0
        f = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        cmdOk_Click(cmdOK, New System.EventArgs())

    End Sub
    ''' <summary>
    ''' Same as the slot 1 handler, for recently used slot 9.
    ''' </summary>
    Private Sub txtMRUFolder9_DoubleClick(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles txtMRUFolder9.DoubleClick
        m_folderList = Nothing
        m_folderList = New Collection
        Dim f As CFolder
        f = New CFolder
        f.Name = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUFolder9", "")
        f.EntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUEntryId9", "")
        f.StoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUStoreId9", "")
        m_folderList.Add(f)
        txtMRUFolder9.SelectionLength = 0
        f = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        cmdOk_Click(cmdOK, New System.EventArgs())

    End Sub
    ''' <summary>
    ''' Same as the slot 1 handler, for recently used slot 10.
    ''' </summary>
    Private Sub txtMRUFolder10_DoubleClick(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles txtMRUFolder10.DoubleClick
        m_folderList = Nothing
        m_folderList = New Collection
        Dim f As CFolder
        f = New CFolder
        f.Name = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUFolder10", "")
        f.EntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUEntryId10", "")
        f.StoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUStoreId10", "")
        m_folderList.Add(f)
        txtMRUFolder10.SelectionLength = 0
        f = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        cmdOk_Click(cmdOK, New System.EventArgs())

    End Sub
    ''' <summary>
    ''' Same as the slot 1 handler, for recently used slot 11.
    ''' </summary>
    Private Sub txtMRUFolder11_DoubleClick(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles txtMRUFolder11.DoubleClick
        m_folderList = Nothing
        m_folderList = New Collection
        Dim f As CFolder
        f = New CFolder
        f.Name = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUFolder11", "")
        f.EntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUEntryId11", "")
        f.StoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUStoreId11", "")
        m_folderList.Add(f)
        txtMRUFolder11.SelectionLength = 0
        f = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        cmdOk_Click(cmdOK, New System.EventArgs())

    End Sub
    ''' <summary>
    ''' Same as the slot 1 handler, for recently used slot 12.
    ''' </summary>
    Private Sub txtMRUFolder12_DoubleClick(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles txtMRUFolder12.DoubleClick
        m_folderList = Nothing
        m_folderList = New Collection
        Dim f As CFolder
        f = New CFolder
        f.Name = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUFolder12", "")
        f.EntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUEntryId12", "")
        f.StoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUStoreId12", "")
        m_folderList.Add(f)
        txtMRUFolder12.SelectionLength = 0
        f = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        cmdOk_Click(cmdOK, New System.EventArgs())

    End Sub
    ''' <summary>
    ''' Same as the slot 1 handler, for recently used slot 13.
    ''' </summary>
    Private Sub txtMRUFolder13_DoubleClick(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles txtMRUFolder13.DoubleClick
        m_folderList = Nothing
        m_folderList = New Collection
        Dim f As CFolder
        f = New CFolder
        f.Name = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUFolder13", "")
        f.EntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUEntryId13", "")
        f.StoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUStoreId13", "")
        m_folderList.Add(f)
        txtMRUFolder13.SelectionLength = 0
        f = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        cmdOk_Click(cmdOK, New System.EventArgs())

    End Sub
    ''' <summary>
    ''' Same as the slot 1 handler, for recently used slot 14.
    ''' </summary>
    Private Sub txtMRUFolder14_DoubleClick(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles txtMRUFolder14.DoubleClick
        m_folderList = Nothing
        m_folderList = New Collection
        Dim f As CFolder
        f = New CFolder
        f.Name = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUFolder14", "")
        f.EntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUEntryId14", "")
        f.StoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUStoreId14", "")
        m_folderList.Add(f)
        txtMRUFolder14.SelectionLength = 0
        f = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        cmdOk_Click(cmdOK, New System.EventArgs())

    End Sub
    ''' <summary>
    ''' Same as the slot 1 handler, for recently used slot 15.
    ''' </summary>
    Private Sub txtMRUFolder15_DoubleClick(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles txtMRUFolder15.DoubleClick
        m_folderList = Nothing
        m_folderList = New Collection
        Dim f As CFolder
        f = New CFolder
        f.Name = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUFolder15", "")
        f.EntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUEntryId15", "")
        f.StoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MRUStoreId15", "")
        m_folderList.Add(f)
        txtMRUFolder15.SelectionLength = 0
        f = Nothing
        m_pickedMRU = True
        m_keepGoing = False
        cmdOk_Click(cmdOK, New System.EventArgs())

    End Sub

    ''' <summary>
    ''' These fifteen handlers are empty, so leaving a recently used box never cancels the focus
    ''' change.
    ''' </summary>
    Private Sub txtMRUFolder1_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder1.Validating
    End Sub
    Private Sub txtMRUFolder2_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder2.Validating
    End Sub
    Private Sub txtMRUFolder3_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder3.Validating
    End Sub
    Private Sub txtMRUFolder4_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder4.Validating
    End Sub
    Private Sub txtMRUFolder5_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder5.Validating
    End Sub
    Private Sub txtMRUFolder6_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder6.Validating
    End Sub
    Private Sub txtMRUFolder7_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder7.Validating
    End Sub
    Private Sub txtMRUFolder8_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder8.Validating
    End Sub
    Private Sub txtMRUFolder9_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder9.Validating
    End Sub
    Private Sub txtMRUFolder10_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder10.Validating
    End Sub
    Private Sub txtMRUFolder11_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder11.Validating
    End Sub
    Private Sub txtMRUFolder12_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder12.Validating
    End Sub
    Private Sub txtMRUFolder13_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder13.Validating
    End Sub
    Private Sub txtMRUFolder14_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder14.Validating
    End Sub
    Private Sub txtMRUFolder15_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMRUFolder15.Validating
    End Sub
    ''' <summary>
    ''' Puts a one-character selection at the end of each recently used box and lets the message
    ''' loop run (DoEvents), so each box scrolls to show the right-hand end of a long path. The
    ''' selections are then cleared.
    ''' </summary>
    Private Sub ShowRights()
        Dim q As Long
        q = Len(txtMRUFolder1.Text)
        txtMRUFolder1.SelectionLength = 1
        txtMRUFolder1.SelectionStart = q
        q = Len(txtMRUFolder2.Text)
        txtMRUFolder2.SelectionLength = 1
        txtMRUFolder2.SelectionStart = q

        q = Len(txtMRUFolder3.Text)
        txtMRUFolder3.SelectionLength = 1
        txtMRUFolder3.SelectionStart = q
        q = Len(txtMRUFolder4.Text)
        txtMRUFolder4.SelectionLength = 1
        txtMRUFolder4.SelectionStart = q
        q = Len(txtMRUFolder5.Text)
        txtMRUFolder5.SelectionLength = 1
        txtMRUFolder5.SelectionStart = q
        q = Len(txtMRUFolder6.Text)
        txtMRUFolder6.SelectionLength = 1
        txtMRUFolder6.SelectionStart = q
        q = Len(txtMRUFolder7.Text)
        txtMRUFolder7.SelectionLength = 1
        txtMRUFolder7.SelectionStart = q
        q = Len(txtMRUFolder8.Text)

        txtMRUFolder8.SelectionLength = 1
        txtMRUFolder8.SelectionStart = q
        q = Len(txtMRUFolder9.Text)
        txtMRUFolder9.SelectionLength = 1
        txtMRUFolder9.SelectionStart = q
        q = Len(txtMRUFolder10.Text)
        txtMRUFolder10.SelectionLength = 1
        txtMRUFolder10.SelectionStart = q
        q = Len(txtMRUFolder11.Text)
        txtMRUFolder11.SelectionLength = 1
        txtMRUFolder11.SelectionStart = q
        q = Len(txtMRUFolder12.Text)
        txtMRUFolder12.SelectionLength = 1
        txtMRUFolder12.SelectionStart = q
        q = Len(txtMRUFolder13.Text)
        txtMRUFolder13.SelectionLength = 1
        txtMRUFolder13.SelectionStart = q
        q = Len(txtMRUFolder14.Text)
        txtMRUFolder14.SelectionLength = 1
        txtMRUFolder14.SelectionStart = q
        q = Len(txtMRUFolder15.Text)
        txtMRUFolder15.SelectionLength = 1
        txtMRUFolder15.SelectionStart = q
        System.Windows.Forms.Application.DoEvents()
        txtMRUFolder1.SelectionLength = 0
        txtMRUFolder2.SelectionLength = 0
        txtMRUFolder3.SelectionLength = 0
        txtMRUFolder4.SelectionLength = 0
        txtMRUFolder5.SelectionLength = 0
        txtMRUFolder6.SelectionLength = 0
        txtMRUFolder7.SelectionLength = 0

        txtMRUFolder8.SelectionLength = 0
        txtMRUFolder9.SelectionLength = 0
        txtMRUFolder10.SelectionLength = 0
        txtMRUFolder11.SelectionLength = 0
        txtMRUFolder12.SelectionLength = 0
        txtMRUFolder13.SelectionLength = 0
        txtMRUFolder14.SelectionLength = 0
        txtMRUFolder15.SelectionLength = 0


    End Sub
    ''' <summary>
    ''' Mirror of ShowRights: the selection goes to position 1 so each box shows the start of its
    ''' path, and is then cleared.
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
        ' The boxes must process the new selection before it is cleared, or they would not scroll.
        System.Windows.Forms.Application.DoEvents()
        txtMRUFolder1.SelectionLength = 0
        txtMRUFolder2.SelectionLength = 0
        txtMRUFolder3.SelectionLength = 0
        txtMRUFolder4.SelectionLength = 0
        txtMRUFolder5.SelectionLength = 0
        txtMRUFolder6.SelectionLength = 0
        txtMRUFolder7.SelectionLength = 0

        txtMRUFolder8.SelectionLength = 0
        txtMRUFolder9.SelectionLength = 0
        txtMRUFolder10.SelectionLength = 0
        txtMRUFolder11.SelectionLength = 0
        txtMRUFolder12.SelectionLength = 0
        txtMRUFolder13.SelectionLength = 0
        txtMRUFolder14.SelectionLength = 0
        txtMRUFolder15.SelectionLength = 0


    End Sub
    ''' <summary>
    ''' Public way to force a reload of the folder list file. It also clears any pending
    ''' LoadRefreshWanted request and returns LoadFolderList's result.
    ''' </summary>
    Public Function ReloadFolderList() As Boolean
        Dim kept As Boolean
        kept = LoadFolderList()
        SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", "LoadRefreshWanted", "0")
        ReloadFolderList = kept
    End Function
    ''' <summary>
    ''' Reopens MyFolderList.xml from the application data folder as a read-only static recordset
    ''' and refills the search list with its FolderPath values. With no file, m_recordset stays
    ''' Nothing and the list is left as it was. Returns True unless an error occurs.
    ''' </summary>
    Private Function LoadFolderList() As Boolean

        On Error GoTo ErrHandler
        Dim searchTarget As String
        Dim folderIndex As Integer
        Dim iLineNumber As Integer
        Dim msg As String

        iLineNumber = 2

        If Not m_recordset Is Nothing Then
            ' A recordset from an earlier load is closed before being replaced.
            m_recordset.Close()
        End If
        m_recordset = Nothing
        iLineNumber = 4

        If My.Computer.FileSystem.FileExists(YSUtil_GetAppDataFolder(False) & "\MyFolderList.xml") Then
            m_recordset = New ADODB.Recordset
            ' The MSPersist provider reads a recordset that was saved to XML.
            m_recordset.Open(YSUtil_GetAppDataFolder(False) & "\MyFolderList.xml", "Provider=MSPersist;", CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)

            iLineNumber = 6
            ' Moving to the end and back makes RecordCount reliable for the loop below.
            m_recordset.MoveLast()
            m_recordset.MoveFirst()

            iLineNumber = 8
            lstSearchResults.Items.Clear()
            For folderIndex = 1 To m_recordset.RecordCount
                iLineNumber = 10
                searchTarget = m_recordset.Fields("FolderPath").Value
                ' Stored paths hold the text "Chr$(39)" for an apostrophe and "&amp;" for an
                ' ampersand. These lines undo both for display.
                searchTarget = Replace(searchTarget, "Chr$(39)", "'", 1, , CompareMethod.Binary)
                searchTarget = Replace(searchTarget, "&amp;", "&", 1, , CompareMethod.Binary)
                iLineNumber = 12
                lstSearchResults.Items.Add(searchTarget)
                iLineNumber = 14
                m_recordset.MoveNext()
            Next folderIndex

        End If
        ' True is returned even when no file was found.
        LoadFolderList = True
        Me.Cursor = System.Windows.Forms.Cursors.Default

        Exit Function

ErrHandler:
        msg = "Error occurred at line " & iLineNumber & ".  Reason: " & Err.Description
        YSUtil_MsgBox(msg, MsgBoxResult.Ok, "SentOrganizer.LoadFolderList")

    End Function
    ''' <summary>
    ''' Filters the saved folder list as the user types and lists the FolderPath of each match. The
    ''' typed text is encoded the way the file stores names. Example: "Bob's" becomes the filter
    ''' FullName LIKE '*BobChr$(39)s*'. Empty text removes the filter.
    ''' </summary>
    Private Sub txtSearchFor_TextChanged(ByVal eventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles txtSearchFor.TextChanged
        Dim searchTarget As String
        Dim folderIndex As Integer

        On Error GoTo ErrHandler

        With m_recordset
            If Not txtSearchFor.Text = "" Then
                searchTarget = txtSearchFor.Text
                searchTarget = Replace(searchTarget, "'", "Chr$(39)", 1, , CompareMethod.Binary)
                searchTarget = Replace(searchTarget, "&", "&amp;", 1, , CompareMethod.Binary)
                ' Setting Filter moves the recordset to the first matching record, so the loop can
                ' start without MoveFirst.
                .Filter = ("FullName LIKE '*" & (searchTarget & "*'"))
            Else
                .Filter = ("")
            End If
            lstSearchResults.Items.Clear()
            ' RecordCount counts only the records that pass the current filter.
            For folderIndex = 1 To .RecordCount
                searchTarget = .Fields("FolderPath").Value
                searchTarget = Replace(searchTarget, "Chr$(39)", "'", 1, , CompareMethod.Binary)
                searchTarget = Replace(searchTarget, "&amp;", "&", 1, , CompareMethod.Binary)
                lstSearchResults.Items.Add(searchTarget)
                .MoveNext()
            Next folderIndex
        End With
        Exit Sub

ErrHandler:
        Dim errMsg As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(errMsg, MsgBoxResult.Ok, "SentOrganizer.txtSearchFor_Change")
    End Sub
    ''' <summary>
    ''' Each log line goes through a new CLog, tagged "SentOrganizer" plus the caller's name, with
    ''' False as the last argument.
    ''' </summary>
    Private Sub WriteToLog(ByRef msg As String, ByRef btns As MsgBoxStyle, ByRef functionName As String)
        Dim myLogClass As CLog
        myLogClass = New CLog
        myLogClass.SaveMessage("SentOrganizer", functionName, msg, False)
        myLogClass = Nothing

    End Sub
    ''' <summary>
    ''' Runs when the form loads. It fills the email fields, hides C1DockingTabPage2 and selects tab
    ''' 0.
    ''' </summary>
    Private Sub frmChooseOutlookFolders4_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        txtEmailTo.Text = m_emailTo
        txtSubject.Text = m_emailSubject

        C1DockingTabPage2.TabVisible = False
        vsIndexTab1.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Scrolls the recently used boxes to match the new state and saves it as ShowRightsWanted,
    ''' which ShowIt reads next time.
    ''' </summary>
    Private Sub chkShowRights_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowRights.CheckedChanged
        Dim q As Integer

        If chkShowRights.CheckState Then
            ShowRights()
        Else
            ShowLefts()
        End If

        q = chkShowRights.CheckState

        SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", "ShowRightsWanted", CStr(q))

    End Sub
End Class
End Namespace
