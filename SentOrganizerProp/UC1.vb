' Property page, hosted through IModulePropAPI, that loads and saves the sent-items organizer's
' options with GetSetting and SaveSetting under the "SentOrganizer" section, shows keyword rules
' and contact associations in two grids, and can run the organizer over an Outlook folder. The
' host arrives through SetHost; the Load event then fills the controls, loads language strings and
' builds hot help, and Apply writes everything back. Control events mark the page dirty, and a
' dirty page blocks Run Now. Edits and deletes rebuild the grids from freshly initialized row
' collections. Run Now walks the chosen folder from last item to first, using its button caption
' as the cancel switch.
Option Compare Text

Imports Microsoft.Office.Interop
Imports SentOrganizer.SentItemsOrganizerShared
Imports ElnetoShared
Imports ElnetoShared.CYSUtil

<System.Runtime.InteropServices.ProgId("UC1_NET.UC1")> _
Partial Public Class UC1
    Implements ElnetoInterfaceEngine.IModulePropAPI


#Region "Private Variables"
    ''' <summary>
    ''' Name of the control whose hot help was last sent to the host. HandleMouseMove compares
    ''' against it so that repeated mouse-move events over one control do not resend the same text;
    ''' ResetHotHelp or a "ResetHelpText" message clears it to force the next send.
    ''' </summary>
    Private m_lastHotHelp As String
    ''' <summary>
    ''' Passed unchanged as the second argument of every SetHotHelp call made from this control.
    ''' </summary>
    Private m_errorState As String
    ''' <summary>
    ''' Help strings keyed by control name, built by LoadHelpText and looked up by HandleMouseMove.
    ''' </summary>
    Private m_helpTexts As Collection
    ''' <summary>
    ''' Outlook EntryID and StoreID of the folder picked with cmdChooseFolder; together they
    ''' identify that folder, and Apply writes both next to the folder's display name.
    ''' </summary>
    Private m_entryId As String
    Private m_storeId As String

    ' Preference names and descriptions.
    Const m_prefTitle As String = "Title"
    Const m_prefTextToInsert As String = "TextToInsert"
    ' Control text.
    Private m_txtActiveHotkeys As String
    Private m_txtTextToInsert As String
    ' Constants used to refer to grids
    Const m_txtId As String = "Id"
    Const m_txtKeyword As String = "Keyword"
    Const m_txtContact As String = "Contact"
    Const m_txtFolder As String = "Folder"
    ''' <summary>
    ''' Column indexes shared by both grids. Column 0 holds the hidden row key, and in grdKeywords
    ''' the keyword text sits in column m_ContactCol, so index 1 means "keyword" there and "contact"
    ''' in grdContacts.
    ''' </summary>
    Const m_KeyCol As Integer = 0
    Const m_ContactCol As Integer = 1
    Const m_FolderCol As Integer = 2
    Private m_copiedMailCollection As Collection

    ''' <summary>
    ''' Cancel flag for Run Now: set True when a run starts, and set False when the button is
    ''' clicked again while its caption reads "Cancel"; the item loop tests it after each processed
    ''' item.
    ''' </summary>
    Private m_keepGoing As Boolean

    Const CdoDefaultFolderSentItems As Integer = 3
    Private Declare Function ShellExecute Lib "shell32.dll" _
        Alias "ShellExecuteA" ( _
            ByVal hwnd As Integer, _
            ByVal lpOperation As String, _
            ByVal lpFile As String, _
            ByVal lpParameters As String, _
            ByVal lpDirectory As String, _
            ByVal nShowCmd As Integer) _
        As Integer

#End Region

#Region "Wrapper Properties and Methods"
    ''' <summary>
    ''' Stores the host, which this control uses for hot help, Outlook access and the overrides
    ''' dialog, and immediately sends it an empty help text so that earlier hot help is cleared.
    ''' HandleMouseMove does nothing until this has run, and the folder-picking and Run Now handlers
    ''' read OutlookApplication from the host.
    ''' </summary>
    Public Sub SetHost(ByRef theHost As Object) Implements ElnetoInterfaceEngine.IModulePropAPI.SetHost
        m_host = theHost
        m_host.SetHotHelp("", m_errorState)
    End Sub
    Public ReadOnly Property Dirty() As Boolean Implements ElnetoInterfaceEngine.IModulePropAPI.Dirty
        Get
            Dirty = m_isDirty
        End Get
    End Property
    ''' <summary>
    ''' Sets Enabled on each top-level control in Me.Controls through late binding. Controls nested
    ''' inside frames are not visited directly; they follow their container's enabled state in
    ''' Windows Forms.
    ''' </summary>
    Public WriteOnly Property Enabled() As Boolean Implements ElnetoInterfaceEngine.IModulePropAPI.Enabled
        Set(ByVal Value As Boolean)
            Dim obj As Object
            For Each obj In Me.Controls
                obj.Enabled = Value
            Next
        End Set
    End Property
    Public Sub ResetHotHelp() Implements ElnetoInterfaceEngine.IModulePropAPI.ResetHotHelp
        m_lastHotHelp = ""
    End Sub
    ''' <summary>
    ''' Writes every option shown on this page under the app title and the "SentOrganizer" section.
    ''' Combo boxes are stored by SelectedIndex (0 to 3) and check boxes by their CheckState number
    ''' (0 unchecked, 1 checked), which LoadValues reads back directly into the same properties.
    ''' </summary>
    Public Sub Apply() Implements ElnetoInterfaceEngine.IModulePropAPI.Apply
        On Error GoTo CatchErr
        m_isDirty = False
        SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", "Order1", cboOrder1.SelectedIndex)
        SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", "Order2", cboOrder2.SelectedIndex)
        SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", "Order3", cboOrder3.SelectedIndex)
        SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", "Order4", cboOrder4.SelectedIndex)
        ' PromptOutlookFolder and FolderChoice are always written as opposites: with
        ' optAlwaysPrompt checked the pair is "True"/"False", otherwise "False"/"True".
        If optAlwaysPrompt.Checked = True Then
            SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", "PromptOutlookFolder", "True")
            SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", "FolderChoice", "False")
        Else
            SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", "PromptOutlookFolder", "False")
            SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", "FolderChoice", "True")
        End If
        SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MoveToFolderName", txtSaveToFolder.Text)
        SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MoveToFolderEntryId", m_entryId)
        SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MoveToFolderStoreId", m_storeId)
        SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", "IgnoreCC", chkIgnoreCC.CheckState)
        SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", "SharedDefaults", chkSharedDefaults.CheckState)
        Exit Sub
CatchErr:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, 0, "SentOrganizer.Apply")
    End Sub
    ''' <summary>
    ''' Fills the page from saved settings and leaves it clean. m_initializing stays True while
    ''' controls are populated, and m_isDirty is forced back to False at the end because clearing
    ''' items and setting SelectedIndex raise the change events that call SetDirty.
    ''' </summary>
    Public Sub LoadValues() Implements ElnetoInterfaceEngine.IModulePropAPI.LoadValues
        On Error GoTo CatchErr
        Dim iAlwaysPrompt As Boolean
        ' iStep holds the last checkpoint reached in this and the other routines; each error
        ' handler reports it so that a failure can be placed within the routine.
        Dim iStep As Integer
        Dim sOrder1 As String


        iStep = 2
        m_initializing = True

        ' An empty Order1 means the order settings have not been saved yet. If the read raised an
        ' error, it is reported and loading stops; otherwise an "Initialized" marker is written
        ' and loading continues with defaults.
        sOrder1 = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "Order1", "")
        If sOrder1 = "" Then
            If Err.Number <> 0 Then
                MsgBox("Error: Elneto Software experienced a problem accessing your registry settings." & vbCrLf & "Reason: " & Err.Description & vbCrLf & "Please contact technical support for help with this problem.", , "Problem Detected")
                Exit Sub
            End If
            SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", "Initialized", "True")
        End If

        iStep = 4

        ' Both grids are rebuilt from freshly initialized row collections before the combo boxes
        ' are filled.
        FillGridKeywords()
        FillGridContacts()

        iStep = 5

        ' Do load order of how to parse the emails.
        cboOrder1.Items.Clear()
        ' Each of the four order boxes gets the same four entries, so a saved index means the same
        ' action in every position: 0 leaves the email in Sent Items, and 1 to 3 select
        ' Confirmation, Keyword and Associate Contacts processing. A missing setting selects index
        ' 0.
        cboOrder1.Items.Add("Do nothing with the email, keeping it in Sent Items")
        cboOrder1.Items.Add("Process emails according to the Confirmation Mode settings")
        cboOrder1.Items.Add("Process emails according to the Keyword Mode settings")
        cboOrder1.Items.Add("Process emails according to the Associate Contacts Mode settings")
        cboOrder1.SelectedIndex = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "Order1", 0)

        cboOrder2.Items.Clear()
        cboOrder2.Items.Add("Do nothing with the email, keeping it in Sent Items")
        cboOrder2.Items.Add("Process emails according to the Confirmation Mode settings")
        cboOrder2.Items.Add("Process emails according to the Keyword Mode settings")
        cboOrder2.Items.Add("Process emails according to the Associate Contacts Mode settings")
        cboOrder2.SelectedIndex = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "Order2", 0)

        cboOrder3.Items.Clear()
        cboOrder3.Items.Add("Do nothing with the email, keeping it in Sent Items")
        cboOrder3.Items.Add("Process emails according to the Confirmation Mode settings")
        cboOrder3.Items.Add("Process emails according to the Keyword Mode settings")
        cboOrder3.Items.Add("Process emails according to the Associate Contacts Mode settings")
        cboOrder3.SelectedIndex = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "Order3", 0)

        cboOrder4.Items.Clear()
        cboOrder4.Items.Add("Do nothing with the email, keeping it in Sent Items")
        cboOrder4.Items.Add("Process emails according to the Confirmation Mode settings")
        cboOrder4.Items.Add("Process emails according to the Keyword Mode settings")
        cboOrder4.Items.Add("Process emails according to the Associate Contacts Mode settings")
        cboOrder4.SelectedIndex = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "Order4", 0)

        txtSaveToFolder.Text = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MoveToFolderName", "")
        ' The stored "True"/"False" text is converted to Boolean here; a missing value defaults to
        ' prompting.
        iAlwaysPrompt = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "PromptOutlookFolder", "True")
        If iAlwaysPrompt = True Then
            optAlwaysPrompt.Checked = True
            ' The handler is called directly because assigning Checked raises CheckedChanged only
            ' when the value actually changes. The direct call applies the disabled state of the
            ' folder controls even when the button was already checked.
            optAlwaysPrompt_CheckedChanged(optAlwaysPrompt, New System.EventArgs)
        Else
            optAlwaysSave.Checked = True
            ' The handler tests optAlwaysPrompt.Checked rather than its sender, so it only
            ' disables controls when that button is checked. Enabling the folder controls belongs
            ' to optAlwaysSave_CheckedChanged.
            optAlwaysPrompt_CheckedChanged(optAlwaysSave, New System.EventArgs)
        End If
        txtSaveToFolder.Text = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MoveToFolderName", "")
        ' The saved folder IDs are read only when a folder name is stored; with an empty name,
        ' m_entryId and m_storeId keep their current values.
        If txtSaveToFolder.Text <> "" Then
            m_entryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MoveToFolderEntryId", "")
            m_storeId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MoveToFolderStoreId", "")
        End If

        ' Check states come back as the numbers Apply wrote. When nothing has been saved, shared
        ' defaults start checked and IgnoreCC starts unchecked.
        chkSharedDefaults.CheckState = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "SharedDefaults", CheckState.Checked)
        chkIgnoreCC.CheckState = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "IgnoreCC", CheckState.Unchecked)

        InitializePopupMenus()
        cmdBuildIndex.Visible = False

        m_initializing = False
        m_isDirty = False
        Exit Sub
CatchErr:
        Cursor.Current = System.Windows.Forms.Cursors.Default
        YSUtil_MsgBox("Error occurred at line " & iStep & ".  Reason: " & Err.Description, 0, "SentOrganizer.LoadValues")
        Err.Clear()
    End Sub
    ''' <summary>
    ''' Always answers "ok". Only "ResetHelpText" has an effect, and it clears the remembered hot
    ''' help; Option Compare Text makes the message match without regard to case.
    ''' </summary>
    Public Function SendPropMessage(ByRef theMessage As String, ByRef theData As String) As String Implements ElnetoInterfaceEngine.IModulePropAPI.SendPropMessage
        SendPropMessage = "ok"
        If theMessage = "ResetHelpText" Then
            m_lastHotHelp = ""
        End If
    End Function
    ''' <summary>
    ''' Deletes one key and discards any error, such as the key not existing. This lets the delete
    ''' loops in DeleteKeywords and DeleteAssociate try every possible key for a row without
    ''' stopping on gaps.
    ''' </summary>
    Private Sub MyDeleteSetting(ByRef appName As String, ByRef section As String, ByRef keyName As String)
        On Error Resume Next
        DeleteSetting(appName, section, keyName)
        Err.Clear()
    End Sub
#End Region

#Region "Initialization Code"
    ''' <summary>
    ''' Empties grdKeywords down to its header row and defines the hidden integer key column and the
    ''' visible keyword and folder columns. It then replaces m_KeywordRowGridCollection with a new,
    ''' initialized collection, which FillGridKeywords reads its rows from.
    ''' </summary>
    Private Sub InitializeGridKeywords()
        grdKeywords.Clear(C1.Win.C1FlexGrid.ClearFlags.UserData)

        ' Rows = 1 keeps only the fixed header row at index 0, so data rows start at 1.
        grdKeywords.Rows = 1

        grdKeywords.ColumnCollection(m_KeyCol).Name = m_txtId
        grdKeywords.ColumnCollection(m_KeyCol).Caption = m_txtId
        grdKeywords.ColumnCollection(m_KeyCol).DataType = GetType(Integer)
        grdKeywords.ColumnCollection(m_KeyCol).Visible = False

        grdKeywords.ColumnCollection(m_ContactCol).Name = m_txtKeyword
        grdKeywords.ColumnCollection(m_ContactCol).Caption = m_txtKeyword
        grdKeywords.ColumnCollection(m_ContactCol).DataType = GetType(String)
        grdKeywords.ColumnCollection(m_ContactCol).Visible = True

        grdKeywords.ColumnCollection(m_FolderCol).Name = m_txtFolder
        grdKeywords.ColumnCollection(m_FolderCol).Caption = m_txtFolder
        grdKeywords.ColumnCollection(m_FolderCol).DataType = GetType(String)
        grdKeywords.ColumnCollection(m_FolderCol).Visible = True

        m_KeywordRowGridCollection = New CKeywordRowCollection
        m_KeywordRowGridCollection.Initialize()
    End Sub
    ''' <summary>
    ''' Same preparation for grdContacts, with the column count fixed at 3 and the key column given
    ''' zero width as well as hidden, followed by a new, initialized m_AssociateRowGridCollection.
    ''' </summary>
    Private Sub InitializeGridContacts()
        grdContacts.Clear(C1.Win.C1FlexGrid.ClearFlags.UserData)

        grdContacts.Cols = 3
        grdContacts.Rows = 1
        grdContacts.Row = 0

        grdContacts.ColumnCollection(m_KeyCol).Name = m_txtId
        grdContacts.ColumnCollection(m_KeyCol).Caption = m_txtId
        grdContacts.ColumnCollection(m_KeyCol).DataType = GetType(Integer)
        grdContacts.ColumnCollection(m_KeyCol).Width = 0
        grdContacts.ColumnCollection(m_KeyCol).Visible = False

        grdContacts.ColumnCollection(m_ContactCol).Name = m_txtContact
        grdContacts.ColumnCollection(m_ContactCol).Caption = m_txtContact
        grdContacts.ColumnCollection(m_ContactCol).DataType = GetType(String)
        grdContacts.ColumnCollection(m_ContactCol).Visible = True

        grdContacts.ColumnCollection(m_FolderCol).Name = m_txtFolder
        grdContacts.ColumnCollection(m_FolderCol).Caption = m_txtFolder
        grdContacts.ColumnCollection(m_FolderCol).DataType = GetType(String)
        grdContacts.ColumnCollection(m_FolderCol).Visible = True

        m_AssociateRowGridCollection = New CAssocRowCollection
        m_AssociateRowGridCollection.Initialize()
    End Sub
#End Region

#Region "Grid Initialization"
    ''' <summary>
    ''' Rebuilds grdKeywords with one row per entry of the 1-based keyword row collection, holding
    ''' the key, the keyword text and the folder names joined by semicolons. A row with folders
    ''' "A\B" and "A\C" shows "A\B;A\C", and a row with no folders shows an empty folder cell. On an
    ''' error, the last step is reported and the rows added so far remain.
    ''' </summary>
    Private Sub FillGridKeywords()
        On Error GoTo CatchErr
        Dim iStep As Integer
        Dim Index As Integer
        Dim Index2 As Integer
        Dim Count As Integer
        Dim FolderCount As Integer
        Dim sFolderList As String
        Dim sFolders As String
        Dim sKey As String
        Dim CurrentKeywordRow As CKeywordRow

        iStep = 10
        InitializeGridKeywords()

        iStep = 28
        Count = m_KeywordRowGridCollection.count
        iStep = 30
        For Index = 1 To Count

            sFolderList = ""
            sFolders = ""

            iStep = 32
            CurrentKeywordRow = m_KeywordRowGridCollection.Item(Index)
            iStep = 34
            FolderCount = CurrentKeywordRow.FolderCount
            iStep = 36
            sKey = CurrentKeywordRow.Key

            For Index2 = 1 To FolderCount
                If Index2 = 1 Then
                    sFolders = CurrentKeywordRow.FolderNames.Item(Index2)
                Else
                    sFolders = sFolders & ";" & CurrentKeywordRow.FolderNames.Item(Index2)
                End If
            Next Index2

            iStep = 38
            ' AddItem splits its text on vbTab, so the three values land in the key, keyword and
            ' folder columns in that order.
            grdKeywords.AddItem(CurrentKeywordRow.Key & vbTab & CurrentKeywordRow.Keywords & vbTab & sFolders)
        Next Index
        iStep = 40
        ' When at least one row exists, the first data row is selected, which gives EditKeywords
        ' and DeleteKeywords a current row.
        If Count > 0 Then
            grdKeywords.Select(1, 1)
        End If
        Exit Sub
CatchErr:
        YSUtil_MsgBox("Error occurred at line " & iStep & ".  Reason: " & Err.Description, , "SentOrganizer.FillGridKeywords")
    End Sub
    ''' <summary>
    ''' Rebuilds grdContacts the same way: one row per associate entry, with its key, the contact
    ''' names joined by semicolons and the folder names joined by semicolons.
    ''' </summary>
    Private Sub FillGridContacts()
        On Error GoTo CatchErr
        Dim iStep As Integer
        Dim Index As Integer
        Dim Index2 As Integer
        Dim Count As Integer
        Dim FolderCount As Integer
        Dim ContactCount As Integer
        Dim sFolders As String
        Dim sContacts As String
        Dim CurrentAssocRow As CAssociateRow

        iStep = 10
        InitializeGridContacts()

        iStep = 12
        Count = m_AssociateRowGridCollection.count
        iStep = 14
        For Index = 1 To Count

            sContacts = ""
            sFolders = ""

            iStep = 16
            CurrentAssocRow = m_AssociateRowGridCollection.Item(Index)
            iStep = 18
            ContactCount = CurrentAssocRow.ContactCount
            FolderCount = CurrentAssocRow.FolderCount

            iStep = 20
            For Index2 = 1 To ContactCount
                If Index2 = 1 Then
                    sContacts = CurrentAssocRow.ContactNames.Item(Index2)
                Else
                    sContacts = sContacts & ";" & CurrentAssocRow.ContactNames.Item(Index2)
                End If
            Next Index2

            iStep = 22
            For Index2 = 1 To FolderCount
                ' For the first folder, FolderNames is checked for being set and non-empty before
                ' it is read; if that check fails, the folder cell starts empty.
                If Index2 = 1 Then
                    iStep = 230
                    Dim CheckCol As Microsoft.VisualBasic.Collection
                    Dim ValidFlag As Boolean

                    ValidFlag = False
                    CheckCol = CurrentAssocRow.FolderNames
                    If (Not CheckCol Is Nothing) Then
                        If CheckCol.Count > 0 Then
                            ValidFlag = True
                        End If
                    End If
                    CheckCol = Nothing

                    If ValidFlag = True Then
                        iStep = 235
                        sFolders = CurrentAssocRow.FolderNames.Item(Index2)
                    End If
                Else
                    iStep = 237
                    sFolders = sFolders & ";" & CurrentAssocRow.FolderNames.Item(Index2)
                End If
            Next Index2

            iStep = 24
            grdContacts.AddItem(CurrentAssocRow.Key & vbTab & sContacts & vbTab & sFolders)
        Next Index
        iStep = 26
        If Count > 0 Then
            grdContacts.Select(1, 1)
        End If
        Exit Sub
CatchErr:
        YSUtil_MsgBox("Error occurred at line " & iStep & ".  Reason: " & Err.Description, , "SentOrganizer.FillGridContacts")

    End Sub
#End Region

#Region "Mouse Over Code"
    ''' <summary>
    ''' Builds m_helpTexts by taking numbered entries from m_langStrings and keying each by the
    ''' control's Name; the numbers are fixed positions in the language strings, not consecutive
    ''' ones. m_langStrings must already be loaded, which is why UserControl_Show calls this after
    ''' YSUtil_LoadLanguageStrings. Each control name can be added only once, because Collection.Add
    ''' raises an error on a duplicate key.
    ''' </summary>
    Private Sub LoadHelpText()
        m_helpTexts = New Collection
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, 0), frameSettings.Name)                           ' Settings frame help.
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, 1), Me.Label8.Name)                               ' Label8 help.
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, 2), Me.Label9.Name)                               ' Label9 help.
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, 3), Me.Label10.Name)                              ' Label10 help.
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, 4), Me.Label11.Name)                               ' Label11 help.
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, 5), cmdRunNow.Name)                                 ' cmdRunNow button
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, 6), OrganizeProgressBar.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, 9), optAlwaysPrompt.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, 10), txtSaveToFolder.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, 11), cmdChooseFolder.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, 13), grdKeywords.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, 15), grdContacts.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, 25), optAlwaysSave.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, 28), frameFromAccount.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, 29), chkIgnoreCC.Name)

    End Sub
    ''' <summary>
    ''' Shared by all the mouse-move and frame-enter handlers, and does nothing until SetHost has
    ''' supplied a host. An empty name clears the help. Otherwise help is looked up and sent only
    ''' when the name differs from m_lastHotHelp, so moving within one control sends its text once.
    ''' Under Option Compare Text, that comparison ignores case.
    ''' </summary>
    Private Sub HandleMouseMove(ByRef theControlName As String) ' New routine to be used to display the hot help from a mouse move event, instead of setting up the code within each mouse move control event
        Dim sHelp As String

        sHelp = ""
        ' Check to see if the host object is set.
        If (Not m_host Is Nothing) Then
            ' If the help string is empty, then check to see if the control's active.
            If theControlName = "" Then
                ' Control is disabled, or in some other non-active state, clear the help.
                m_lastHotHelp = ""
                m_host.SetHotHelp(sHelp, m_errorState) ' Don't want to interfere with other error states.
            ElseIf m_lastHotHelp <> theControlName Then
                ' Only update the hot help if the new help does not match the
                ' current flyover help.
                ' Set the private control to the current mouse object.
                m_lastHotHelp = theControlName

                ' Load the hot help.
                sHelp = YSUtil_GetHelpForControl(m_helpTexts, theControlName)

                ' Set the hot help.
                m_host.SetHotHelp(sHelp, m_errorState)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Each handler below passes only its own control's name; HandleMouseMove does the lookup and
    ''' the send.
    ''' </summary>
    Private Sub grdKeywords_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles grdKeywords.MouseMove
        HandleMouseMove(grdKeywords.Name)
    End Sub
    Private Sub Label10_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Label10.MouseMove
        HandleMouseMove(Label10.Name)
    End Sub
    Private Sub txtSaveToFolder_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtSaveToFolder.MouseMove
        HandleMouseMove(txtSaveToFolder.Name)
    End Sub
    Private Sub optAlwaysPrompt_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles optAlwaysPrompt.MouseMove
        HandleMouseMove(optAlwaysPrompt.Name)
    End Sub
    Private Sub optAlwaysSave_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles optAlwaysSave.MouseMove
        HandleMouseMove(optAlwaysSave.Name)
    End Sub
    Private Sub grdContacts_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles grdContacts.MouseMove
        HandleMouseMove(grdContacts.Name)
    End Sub
    Private Sub cmdChooseFolder_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles cmdChooseFolder.MouseMove
        HandleMouseMove(cmdChooseFolder.Name)
    End Sub
    Private Sub OrganizeProgressBar_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles OrganizeProgressBar.MouseMove
        HandleMouseMove(OrganizeProgressBar.Name)
    End Sub
    Private Sub cmdRunNow_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles cmdRunNow.MouseMove
        HandleMouseMove(cmdRunNow.Name)
    End Sub
    Private Sub Label11_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Label11.MouseMove
        HandleMouseMove(Label11.Name)
    End Sub
    Private Sub Label8_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Label8.MouseMove
        HandleMouseMove(Label8.Name)
    End Sub
    Private Sub Label9_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Label9.MouseMove
        HandleMouseMove(Label9.Name)
    End Sub
    Private Sub chkIgnoreCC_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles chkIgnoreCC.MouseMove
        HandleMouseMove(chkIgnoreCC.Name)
    End Sub
    ''' <summary>
    ''' The two frames use Enter, which fires when focus moves into the frame, not when the mouse
    ''' moves over it.
    ''' </summary>
    Private Sub AssocFrame1_Enter(sender As Object, e As EventArgs) Handles AssocFrame1.Enter
        HandleMouseMove(AssocFrame1.Name)
    End Sub
    Private Sub frameFromAccount_Enter(sender As Object, e As EventArgs) Handles frameFromAccount.Enter
        HandleMouseMove(frameFromAccount.Name)
    End Sub
#End Region

#Region "Control Events"


    ''' <summary>
    ''' All four order boxes mark the page dirty on text change, on selection change and on any key
    ''' press, including keys that change nothing.
    ''' </summary>
    Private Sub cboOrder1_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboOrder1.TextChanged
        SetDirty()
    End Sub

    Private Sub cboOrder2_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboOrder2.TextChanged
        SetDirty()
    End Sub

    Private Sub cboOrder3_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboOrder3.TextChanged
        SetDirty()
    End Sub

    Private Sub cboOrder4_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboOrder4.TextChanged
        SetDirty()
    End Sub

    Private Sub cboOrder1_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboOrder1.SelectedIndexChanged
        SetDirty()
    End Sub

    Private Sub cboOrder2_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboOrder2.SelectedIndexChanged
        SetDirty()
    End Sub

    Private Sub cboOrder3_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboOrder3.SelectedIndexChanged
        SetDirty()
    End Sub

    Private Sub cboOrder4_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboOrder4.SelectedIndexChanged
        SetDirty()
    End Sub

    Private Sub cboOrder1_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles cboOrder1.KeyDown
        SetDirty()
    End Sub
    Private Sub cboOrder2_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles cboOrder2.KeyDown
        SetDirty()
    End Sub
    Private Sub cboOrder3_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles cboOrder3.KeyDown
        SetDirty()
    End Sub
    Private Sub cboOrder4_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles cboOrder4.KeyDown
        SetDirty()
    End Sub
    Private Sub chkIgnoreCC_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkIgnoreCC.CheckStateChanged
        SetDirty()
    End Sub
    Private Sub chkSharedDefaults_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkSharedDefaults.CheckStateChanged
        SetDirty()
    End Sub
    ''' <summary>
    ''' Opens the advanced options form modelessly; clearing Dlg only drops this local reference and
    ''' does not close the form.
    ''' </summary>
    Private Sub cmdAdvancedSettings_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdvancedSettings.Click
        Dim Dlg As frmAdvancedOptions

        Dlg = New frmAdvancedOptions
        Dlg.Show()

        Dlg = Nothing
    End Sub
    Private Sub cmdBuildIndex_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBuildIndex.Click

    End Sub
    ''' <summary>
    ''' Checking optAlwaysPrompt disables the seven fixed-folder controls. Unchecking it re-enables
    ''' nothing here; that is done by optAlwaysSave_CheckedChanged. Both cases mark the page dirty.
    ''' </summary>
    Private Sub optAlwaysPrompt_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optAlwaysPrompt.CheckedChanged
        If optAlwaysPrompt.Checked = True Then
            txtSaveToFolder.Enabled = False
            cmdChooseFolder.Enabled = False
            lblFromInstructions.Enabled = False
            chkSharedDefaults.Enabled = False
            lblManageOverrides.Enabled = False
            cmdManageOverrides.Enabled = False
            frameFromAccount.Enabled = False
        End If
        SetDirty()
    End Sub
    ''' <summary>
    ''' Mirror of optAlwaysPrompt_CheckedChanged: enables the same seven controls when optAlwaysSave
    ''' becomes checked.
    ''' </summary>
    Private Sub optAlwaysSave_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optAlwaysSave.CheckedChanged
        If optAlwaysSave.Checked = True Then
            txtSaveToFolder.Enabled = True
            cmdChooseFolder.Enabled = True
            lblFromInstructions.Enabled = True
            chkSharedDefaults.Enabled = True
            lblManageOverrides.Enabled = True
            cmdManageOverrides.Enabled = True
            frameFromAccount.Enabled = True
        End If
        SetDirty()
    End Sub
    ''' <summary>
    ''' Opens the overrides dialog with the same app title and settings section this page uses, and
    ''' passes the host along.
    ''' </summary>
    Private Sub cmdManageOverrides_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdManageOverrides.Click

        Dim Dlg As New frmOverrides

        Dlg.ShowIt(YSUtil_GetAppTitle(), "SentOrganizer", m_host)
        Dlg = Nothing

    End Sub
    ''' <summary>
    ''' Blocks typing into the folder box. Every key except backspace (code 8) is replaced by
    ''' character 0 and marked handled, so the path text normally changes only through
    ''' cmdChooseFolder.
    ''' </summary>
    Private Sub txtSaveToFolder_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtSaveToFolder.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        If KeyAscii = 8 Then
        Else
            KeyAscii = 0
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Lets the user pick an Outlook folder through the MAPI namespace's PickFolder dialog.
    ''' Cancelling returns Nothing and leaves the current choice untouched. Otherwise the box shows
    ''' the folder's full path, built from the Outlook version and the folder, the folder's EntryID
    ''' and StoreID are kept for Apply, and the page becomes dirty.
    ''' </summary>
    Private Sub cmdChooseFolder_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdChooseFolder.Click
        On Error GoTo CatchErr
        Dim olNamespace As Outlook.NameSpace
        Dim olFolder As Outlook.MAPIFolder
        Dim olApplication As Outlook.Application

        olApplication = m_host.OutlookApplication
        olNamespace = olApplication.GetNamespace("MAPI")
        olFolder = olNamespace.PickFolder

        If Not olFolder Is Nothing Then
            txtSaveToFolder.Text = ""
            txtSaveToFolder.Text = Globals.GetFullOutlookPath(olApplication.Version, olFolder)
            m_entryId = olFolder.EntryID
            m_storeId = olFolder.StoreID
            cmdChooseFolder.Focus()
            SetDirty()
        End If

        olFolder = Nothing
        olNamespace = Nothing
        olApplication = Nothing
        Exit Sub
CatchErr:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, 0, "SentOrganizer.OrganizeFolder")
        Err.Clear()
    End Sub
    ''' <summary>
    ''' Runs the organizer over one folder the user picks, or cancels a run in progress. The button
    ''' caption is the state: during a run it reads "Cancel". Because the item loop calls
    ''' Application.DoEvents, a second click re-enters this handler and takes the cancel branch,
    ''' which only clears m_keepGoing; the running loop sees this after its current item and exits.
    ''' A dirty page blocks the run, so a run never starts while the page differs from what Apply
    ''' last saved.
    ''' </summary>
    Private Sub cmdRunNow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRunNow.Click
        On Error GoTo CatchErr
        Dim I As Integer
        Dim iStep As Integer
        Dim bBadSubject As Boolean
        Dim objOneSentItem As Object
        Dim EP As CExtendedMAPIProperties
        Dim OlApp As Outlook.Application
        Dim objNamespace As Outlook.NameSpace
        Dim objFolder As Outlook.MAPIFolder
        Dim objItems As Outlook.Items
        Dim objOneItem As Object
        Dim ProcessOneItem As CProcessOneSentItem
        Dim ItemMoved As Boolean
        Dim MovedCount As Integer
        Dim ItemCount As Integer

        iStep = 2
        If m_isDirty Then
            MsgBox("You must click Apply in order to continue, then you can click on Run Now.", , "Sent Items Organizer")
        Else
            WriteToLog("RunNow", "Button clicked: " & cmdRunNow.Text)
            ' The caption is compared with "Cancel" without regard to case, because of Option
            ' Compare Text.
            If cmdRunNow.Text = "Cancel" Then
                m_keepGoing = False
                Cursor.Current = System.Windows.Forms.Cursors.Default
                lblSubject.Text = "Cancelling..."
                lblSubject.Refresh()
            Else
                m_keepGoing = True
                Cursor.Current = System.Windows.Forms.Cursors.AppStarting
                cmdRunNow.Text = "Cancel"

                OlApp = m_host.OutlookApplication
                objNamespace = OlApp.GetNamespace("MAPI")
                ' The user chooses which folder to process; cancelling the picker restores the
                ' button and ends without changes.
                objFolder = objNamespace.PickFolder
                iStep = 4
                If objFolder Is Nothing Then
                    WriteToLog("RunNow", "User cancelled during Choose Sent Items Folders operation")
                    Cursor.Current = System.Windows.Forms.Cursors.Default
                    cmdRunNow.Text = "Run Now"
                Else
                    objItems = objFolder.Items
                    iStep = 6

                    WriteToLog("RunNow", "Sent Items count: " & objItems.Count)

                    If objItems.Count > 0 Then
                        iStep = 60
                        ' Progress runs from 1 to the item count. Items are visited from the last
                        ' index down, and the bar shows (ItemCount - I) + 1, so with 10 items,
                        ' index 10 shows 1 and index 1 shows 10.
                        OrganizeProgressBar.Maximum = objItems.Count
                        OrganizeProgressBar.Minimum = 1
                        iStep = 62
                        ItemCount = objItems.Count
                        iStep = 64
                        ProcessOneItem = New CProcessOneSentItem
                        iStep = 66
                        ProcessOneItem.olApp = m_host.OutlookApplication

                        ' The "RunNow" setting reads "On" while the loop runs and is set back to
                        ' "Off" after it, including after a cancel.
                        SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", "RunNow", "On")

                        EP = New CExtendedMAPIProperties
                        MovedCount = 0
                        ' Walking backward keeps the remaining indexes valid when an item is moved
                        ' out of the folder. With 5 items, moving item 5 leaves items 1 to 4 where
                        ' they were, whereas a forward walk would skip the item that shifts into a
                        ' vacated position.
                        For I = ItemCount To 1 Step -1

                            iStep = 68
                            objOneItem = objItems.Item(I)
                            If Not objOneItem Is Nothing Then
                                iStep = 14
                                objOneSentItem = EP.SafeCreateObject(objOneItem)
                                iStep = 16
                                WriteToLog("RunNow", "*** Email " & I & " of " & ItemCount)
                                WriteToLog("RunNow", "*** Type: " & OutlookTypeName(objOneItem))
                                WriteToLog("RunNow", "*** MessageClass: " & objOneItem.MessageClass)
                                WriteToLog("RunNow", "*** Sent: " & objOneItem.SentOn)

                                iStep = 8
                                bBadSubject = False
                                ' Reading Subject can fail for some items. The error from the log
                                ' write is discarded, but the error from the label assignment is
                                ' checked: a failure is reported, and the item is skipped without
                                ' being processed, advancing the progress bar or testing for
                                ' cancel.
                                On Error Resume Next
                                WriteToLog("RunNow", "*** Subject: " & objOneItem.Subject)
                                Err.Clear()
                                lblSubject.Text = objOneItem.Subject
                                If Err.Number <> 0 Then
                                    YSUtil_MsgBox("Error occurred trying to read Subject: " & Err.Description, , "SentOrganizer.RunNow")
                                    bBadSubject = True
                                End If
                                Err.Clear()
                                On Error GoTo CatchErr

                                If Not bBadSubject Then

                                    iStep = 86
                                    OrganizeProgressBar.Value = (ItemCount - I) + 1
                                    ' processOneSentItem returns True when it moved the item, and
                                    ' only those items are counted.
                                    ItemMoved = ProcessOneItem.processOneSentItem(objOneItem)
                                    If ItemMoved = True Then
                                        MovedCount = MovedCount + 1
                                    End If

                                    iStep = 88
                                    objOneSentItem = Nothing
                                    ' DoEvents lets the form repaint and lets a click on the
                                    ' Cancel caption run before the flag is tested.
                                    Application.DoEvents()
                                    If m_keepGoing = False Then
                                        Exit For
                                    End If

                                End If
                            End If
                            objOneItem = Nothing
                        Next I

                        EP = Nothing

                        SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", "RunNow", "Off")

                        OrganizeProgressBar.Value = OrganizeProgressBar.Minimum

                        ProcessOneItem = Nothing
                    End If
                    iStep = 70
                    Cursor.Current = System.Windows.Forms.Cursors.Default
                    cboOrder1.Focus()
                    ' m_keepGoing is still True when the loop ran to completion or the folder was
                    ' empty, so an empty folder reports "Done.  Moved 0 items."
                    If m_keepGoing = True Then
                        lblSubject.Text = "Done.  Moved " & MovedCount & " items."
                    Else
                        lblSubject.Text = "Cancelled.  Moved " & MovedCount & " items."
                    End If
                    cmdRunNow.Text = "Run Now"
                    cmdRunNow.Enabled = True
                End If
            End If
        End If
        Exit Sub
' On any error, the button, caption and cursor are restored and the number moved so far is shown,
' before the error and its last step are reported.
CatchErr:
        cmdRunNow.Enabled = True
        cmdRunNow.Text = "Run Now"
        Cursor.Current = System.Windows.Forms.Cursors.Default
        lblSubject.Text = "Done.  Moved " & MovedCount & " items."
        YSUtil_MsgBox("Error occurred at line " & iStep & ".  Reason: " & Err.Description, , "SentOrganizer.RunNow")
        Err.Clear()

    End Sub

    ''' <summary>
    ''' Opens frmKeyword in "ADD" mode and, when it returns True, appends a row built from the key,
    ''' keyword and folder values left in the local variables. Index is read before AddItem: with
    ''' Rows = 3 (the header plus two data rows), the new row gets index 3, and that row's RowData
    ''' stores the key.
    ''' </summary>
    Private Sub AddKeywords()
        On Error GoTo CatchErr
        Dim KeyValue As String
        Dim Folder As String
        Dim Keyword As String
        Dim Dlg As frmKeyword
        Dim Index As Integer

        Keyword = ""
        Folder = ""
        KeyValue = ""
        Index = grdKeywords.Rows

        Dlg = New frmKeyword
        If Dlg.ShowMe(grdKeywords.Row, "ADD", KeyValue, Folder, Keyword) = True Then
            grdKeywords.AddItem(KeyValue & vbTab & Keyword & vbTab & Folder)
            grdKeywords.RowData(Index) = KeyValue
        End If
        Exit Sub
CatchErr:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "SentOrganizer.AddKeywords")
    End Sub
    Private Sub AddAssociate()
        On Error GoTo CatchErr
        Dim Key As String
        Dim Folders As String
        Dim Contact As String
        Dim Index As Integer
        Dim Dlg As frmAssociateContact

        Key = ""
        Folders = ""
        Contact = ""
        Index = grdContacts.Rows
        Dlg = New frmAssociateContact
        If Dlg.ShowMe(grdContacts.Row, "ADD", Key, Folders, Contact) Then
            grdContacts.AddItem(Key & vbTab & Contact & vbTab & Folders)
            grdContacts.RowData(Index) = Key
        End If
        Exit Sub
CatchErr:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "SentOrganizer.AddAssociate")
    End Sub
    ''' <summary>
    ''' Works only when a data row is selected, since row 0 is the header. The current key, folder
    ''' and keyword cells go to frmKeyword in "EDIT" mode, with the keyword read from column
    ''' m_ContactCol. The grid is then rebuilt from a freshly initialized collection whatever the
    ''' dialog returned, so it shows the collection's content rather than these local values.
    ''' </summary>
    Private Sub EditKeywords()
        On Error GoTo CatchErr
        Dim Folder As String
        Dim Key As String
        Dim Keyword As String
        Dim Dlg As frmKeyword
        If grdKeywords.Row > 0 Then
            Key = grdKeywords.TextMatrix(grdKeywords.Row, m_KeyCol)
            Folder = grdKeywords.TextMatrix(grdKeywords.Row, m_FolderCol)
            Keyword = grdKeywords.TextMatrix(grdKeywords.Row, m_ContactCol)

            Dlg = New frmKeyword
            Dlg.ShowMe(grdKeywords.Row, "EDIT", Key, Folder, Keyword)
            FillGridKeywords()
        End If
        Exit Sub
CatchErr:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "SentOrganizer.EditKeywords")
    End Sub
    ''' <summary>
    ''' Same as EditKeywords, for grdContacts and frmAssociateContact.
    ''' </summary>
    Private Sub EditAssociate()
        On Error GoTo CatchErr
        Dim Folder As String
        Dim Key As String
        Dim Contact As String
        Dim Dlg As frmAssociateContact
        If grdContacts.Row > 0 Then
            Key = grdContacts.TextMatrix(grdContacts.Row, m_KeyCol)
            Folder = grdContacts.TextMatrix(grdContacts.Row, m_FolderCol)
            Contact = grdContacts.TextMatrix(grdContacts.Row, m_ContactCol)

            Dlg = New frmAssociateContact
            Dlg.ShowMe(grdContacts.Row, "EDIT", Key, Folder, Contact)
            FillGridContacts()
        End If
        Exit Sub
CatchErr:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "SentOrganizer.EditAssociate")
    End Sub
    ''' <summary>
    ''' For each selected row, removes every setting key belonging to that row's key, then rebuilds
    ''' the grid once. The grid is left untouched until all deletions are done, so the indexes
    ''' returned by SelectedRow stay valid throughout the loop.
    ''' </summary>
    Private Sub DeleteKeywords()
        Dim Index As Integer
        Dim Row As Integer
        Dim KeyValue As String
        Dim KeyValueSetting As String
        Dim iStep As Integer
        Dim FolderCount As Integer
        Dim Rows As Integer
        On Error GoTo CatchErr

        iStep = 3
        If grdKeywords.Rows > 1 Then
            iStep = 4
            Rows = grdKeywords.SelectedRows
            For Row = 1 To Rows
                iStep = 6
                Index = grdKeywords.SelectedRow(Row - 1)

                iStep = 8
                KeyValue = grdKeywords.TextMatrix(Index, m_KeyCol)
                ' The stored folder count decides how many numbered keys exist. For key "7" with a
                ' count of 2, this removes 7Keywords; 7KeywordFolderName1, 7KeywordFolderEntryId1
                ' and 7KeywordFolderStoreId1; the same three with 2; and finally
                ' 7KeywordFolderCount. A missing count reads as 0, so only the unnumbered keys are
                ' tried.
                FolderCount = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", KeyValue & "KeywordFolderCount", 0)
                iStep = 10
                KeyValueSetting = KeyValue & "Keywords"
                Me.MyDeleteSetting(YSUtil_GetAppTitle(), "SentOrganizer", KeyValueSetting)
                iStep = 12

                ' Index is reused as the folder counter here; the next selected row reassigns it
                ' from SelectedRow before it is read again.
                For Index = 1 To FolderCount
                    KeyValueSetting = KeyValue & "KeywordFolderName" & Index
                    Me.MyDeleteSetting(YSUtil_GetAppTitle(), "SentOrganizer", KeyValueSetting)
                    KeyValueSetting = KeyValue & "KeywordFolderEntryId" & Index
                    Me.MyDeleteSetting(YSUtil_GetAppTitle(), "SentOrganizer", KeyValueSetting)
                    KeyValueSetting = KeyValue & "KeywordFolderStoreId" & Index
                    Me.MyDeleteSetting(YSUtil_GetAppTitle(), "SentOrganizer", KeyValueSetting)
                Next Index
                KeyValueSetting = KeyValue & "KeywordFolderCount"
                Me.MyDeleteSetting(YSUtil_GetAppTitle(), "SentOrganizer", KeyValueSetting)
            Next Row
            iStep = 14
            FillGridKeywords()
        End If
        Exit Sub
CatchErr:
        YSUtil_MsgBox("Error occurred at line " & iStep & ".  Reason: " & Err.Description, , "SentOrganizer.DeleteKeywords")
    End Sub

    ''' <summary>
    ''' Same pattern as DeleteKeywords, for contact associations. For each selected row, the contact
    ''' and folder counts stored under the row's key decide which numbered keys are removed, and
    ''' grdContacts is rebuilt once at the end.
    ''' </summary>
    Private Sub DeleteAssociate()
        Dim Index As Short
        Dim Row As Short
        Dim Key As String
        Dim FolderList As String
        Dim KeyValueSetting As String
        Dim iStep As Integer
        Dim ContactCount As Short
        Dim FolderCount As Short
        Dim Rows As Short
        Dim TagList As String

        On Error GoTo CatchErr

        iStep = 2
        iStep = 3
        If grdContacts.Rows > 1 Then
            iStep = 4
            Rows = grdContacts.SelectedRows
            For Row = 1 To Rows
                iStep = 6
                Index = grdContacts.SelectedRow(Row - 1)

                iStep = 8
                Key = grdContacts.TextMatrix(Index, m_KeyCol)
                iStep = 10
                FolderList = grdContacts.TextMatrix(Index, m_FolderCol)
                iStep = 12
                TagList = grdContacts.TextMatrix(Index, m_ContactCol)
                ' With key "4", 2 contacts and 1 folder, the keys removed are 4AssocContactName1
                ' and 4AssocContactTag1, the same pair with 2, 4AssocContactCount, then
                ' 4AssocFolderName1, 4AssocFolderEntryId1, 4AssocFolderStoreId1 and
                ' 4AssocFolderCount.
                ContactCount = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", Key & "AssocContactCount", 0)
                FolderCount = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", Key & "AssocFolderCount", 0)
                iStep = 14
                For Index = 1 To ContactCount
                    KeyValueSetting = Key & "AssocContactName" & Index
                    iStep = 140
                    Me.MyDeleteSetting(YSUtil_GetAppTitle(), "SentOrganizer", KeyValueSetting)
                    KeyValueSetting = Key & "AssocContactTag" & Index
                    iStep = 142
                    Me.MyDeleteSetting(YSUtil_GetAppTitle(), "SentOrganizer", KeyValueSetting)
                Next Index
                ' The contact count key is deleted only when the count was above zero. The folder
                ' count key is always attempted, and MyDeleteSetting tolerates it being absent.
                If ContactCount > 0 Then
                    iStep = 144
                    KeyValueSetting = Key & "AssocContactCount"
                    Me.MyDeleteSetting(YSUtil_GetAppTitle(), "SentOrganizer", KeyValueSetting)
                End If
                iStep = 16
                For Index = 1 To FolderCount
                    KeyValueSetting = Key & "AssocFolderName" & Index
                    Me.MyDeleteSetting(YSUtil_GetAppTitle(), "SentOrganizer", KeyValueSetting)
                    KeyValueSetting = Key & "AssocFolderEntryId" & Index
                    Me.MyDeleteSetting(YSUtil_GetAppTitle(), "SentOrganizer", KeyValueSetting)
                    KeyValueSetting = Key & "AssocFolderStoreId" & Index
                    Me.MyDeleteSetting(YSUtil_GetAppTitle(), "SentOrganizer", KeyValueSetting)
                Next Index
                KeyValueSetting = Key & "AssocFolderCount"
                Me.MyDeleteSetting(YSUtil_GetAppTitle(), "SentOrganizer", KeyValueSetting)

            Next Row
            iStep = 20
            FillGridContacts()
        End If
        Exit Sub
CatchErr:
        YSUtil_MsgBox("Error occurred at line " & iStep & ".  Reason: " & Err.Description, , "SentOrganizer.DeleteAssociate")
    End Sub

    ''' <summary>
    ''' One context menu serves both grids, so the click handlers tell them apart by the Name of the
    ''' control the menu was opened on. A source with any other name does nothing.
    ''' </summary>
    Private Sub ClickAdd(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        If e.ContextInfo.Source.Name = "grdKeywords" Then
            AddKeywords()
        ElseIf e.ContextInfo.Source.Name = "grdContacts" Then
            AddAssociate()
        End If
    End Sub
    ''' <summary>
    ''' The query handlers keep Add, Edit and Delete enabled at all times; Edit and Delete guard
    ''' against an empty grid themselves.
    ''' </summary>
    Private Sub QueryAdd(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs)
        e.Enabled = True
    End Sub
    Private Sub ClickEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        If e.ContextInfo.Source.Name = "grdKeywords" Then
            EditKeywords()
        ElseIf e.ContextInfo.Source.Name = "grdContacts" Then
            EditAssociate()
        End If
    End Sub
    Private Sub QueryEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs)
        e.Enabled = True
    End Sub
    Private Sub ClickDelete(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        If e.ContextInfo.Source.Name = "grdKeywords" Then
            DeleteKeywords()
        ElseIf e.ContextInfo.Source.Name = "grdContacts" Then
            DeleteAssociate()
        End If
    End Sub
    Private Sub QueryDelete(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs)
        e.Enabled = True
    End Sub
    ''' <summary>
    ''' Creates a command holder for this control, three commands with Ctrl+A, Ctrl+E and Ctrl+D
    ''' shortcuts wired to the Click and Query handlers, and a single context menu linking them.
    ''' That same menu is then attached to both grids.
    ''' </summary>
    Private Sub InitializePopupMenus()
        Dim holder As C1.Win.C1Command.C1CommandHolder = C1.Win.C1Command.C1CommandHolder.CreateCommandHolder(Me)
        Dim command1 As C1.Win.C1Command.C1Command
        Dim command2 As C1.Win.C1Command.C1Command
        Dim command3 As C1.Win.C1Command.C1Command
        Dim cmenu As C1.Win.C1Command.C1ContextMenu

        ' create command1
        command1 = holder.CreateCommand()
        command1.Text = "&Add"
        command1.Shortcut = System.Windows.Forms.Shortcut.CtrlA
        AddHandler command1.Click, AddressOf ClickAdd
        AddHandler command1.CommandStateQuery, AddressOf QueryAdd

        ' create command2
        command2 = holder.CreateCommand()
        command2.Text = "&Edit"
        command2.Shortcut = System.Windows.Forms.Shortcut.CtrlE
        AddHandler command2.Click, AddressOf ClickEdit
        AddHandler command2.CommandStateQuery, AddressOf QueryEdit

        ' create command3
        command3 = holder.CreateCommand()
        command3.Text = "&Delete"
        command3.Shortcut = System.Windows.Forms.Shortcut.CtrlD
        AddHandler command3.Click, AddressOf ClickDelete
        AddHandler command3.CommandStateQuery, AddressOf QueryDelete

        ' create context menu and add commands
        cmenu = CType(holder.CreateCommand(GetType(C1.Win.C1Command.C1ContextMenu)), C1.Win.C1Command.C1ContextMenu)

        cmenu.CommandLinks.Add(New C1.Win.C1Command.C1CommandLink(command1))
        cmenu.CommandLinks.Add(New C1.Win.C1Command.C1CommandLink(command2))
        cmenu.CommandLinks.Add(New C1.Win.C1Command.C1CommandLink(command3))

        ' assign context menu
        holder.SetC1ContextMenu(grdKeywords, cmenu)
        holder.SetC1ContextMenu(grdContacts, cmenu)
    End Sub
    ''' <summary>
    ''' Runs on Load, and the order matters: LoadValues fills the controls, the language strings are
    ''' loaded next, and LoadHelpText needs those strings. The first tab is selected before the
    ''' values load, and the page ends clean even though loading fired change events.
    ''' </summary>
    Private Sub UserControl_Show() Handles Me.Load
        On Error GoTo CatchErr
        Dim iStep As Integer

        m_initializing = True
        iStep = 2
        vsFlexGridTab.SelectedIndex = 0
        iStep = 4
        LoadValues()
        iStep = 6
        YSUtil_LoadLanguageStrings(m_langStrings, "SentOrganizer")

        iStep = 8
        LoadHelpText()
        iStep = 10
        m_isDirty = False
        m_initializing = False
        Exit Sub
CatchErr:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "SentOrganizer.UserControl.Show")
    End Sub
    ''' <summary>
    ''' Drops this control's references to the row collections, the language and help strings, and
    ''' the host.
    ''' </summary>
    Private Sub UserControl_Terminate()
        m_AssociateRowGridCollection = Nothing
        m_KeywordRowGridCollection = Nothing
        m_copiedMailCollection = Nothing
        m_langStrings = Nothing
        m_helpTexts = Nothing
        m_host = Nothing
    End Sub
#End Region

End Class
