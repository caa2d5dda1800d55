' Lets the user set up to five override rows, each pairing an account text with an Outlook folder,
' and keeps them in the per-user settings store through GetSetting and SaveSetting. ShowIt must
' run first: it stores the settings names and the host before Show, and the Load handler reads
' those fields. Load creates the five CFolder holders and fills the rows. The choose buttons open
' Outlook's folder picker and write the result into both a holder and its text box. OK writes
' every row back and closes. Settings are read under the name given to ShowIt but written under
' the value YSUtil_GetAppTitle returns.
Option Strict Off
Option Explicit On
Imports Microsoft.Office.Interop

Imports ElnetoShared

Friend Class frmOverrides
	Inherits System.Windows.Forms.Form
	
	
	Private m_appName As String
	Private m_section As String
	''' <summary>
	''' Late-bound host object; every Outlook access in this form reads its OutlookApplication
	''' property through CallByName.
	''' </summary>
	Private m_host As Object
	
	''' <summary>
	''' One holder per row, holding Name, EntryId and StoreId. They are created in Load, replaced by
	''' the picker handlers, read by OK, and set to Nothing when the form closes.
	''' </summary>
	Private m_fromFolder1 As CFolder
	Private m_fromFolder2 As CFolder
	Private m_fromFolder3 As CFolder
	Private m_fromFolder4 As CFolder
	Private m_fromFolder5 As CFolder
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		
		Me.Close()
		
	End Sub
	
	Private Sub frmOverrides_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		' Drops the host reference and the five holders once the form has closed.
		m_host = Nothing
		
		m_fromFolder1 = Nothing
		m_fromFolder2 = Nothing
		m_fromFolder3 = Nothing
		m_fromFolder4 = Nothing
		m_fromFolder5 = Nothing
		
	End Sub
	
	''' <summary>
	''' The folder box is read-only for typing. Only backspace (code 8) passes; any other key, for
	''' example "a" (97), becomes 0, is sent as Chr(0) and is marked handled. New values can
	''' therefore come only from the picker.
	''' </summary>
	Private Sub txtFromOutlookFolder1_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtFromOutlookFolder1.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		If KeyAscii <> 8 Then KeyAscii = 0
		eventArgs.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	''' <summary>
	''' Same typing rule as the first folder box.
	''' </summary>
	Private Sub txtFromOutlookFolder2_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtFromOutlookFolder2.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		If KeyAscii <> 8 Then KeyAscii = 0
		eventArgs.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	''' <summary>
	''' Same typing rule as the first folder box.
	''' </summary>
	Private Sub txtFromOutlookFolder3_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtFromOutlookFolder3.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		If KeyAscii <> 8 Then KeyAscii = 0
		eventArgs.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	''' <summary>
	''' Same typing rule as the first folder box.
	''' </summary>
	Private Sub txtFromOutlookFolder4_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtFromOutlookFolder4.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		If KeyAscii <> 8 Then KeyAscii = 0
		eventArgs.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	''' <summary>
	''' Same typing rule as the first folder box.
	''' </summary>
	Private Sub txtFromOutlookFolder5_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtFromOutlookFolder5.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		If KeyAscii <> 8 Then KeyAscii = 0
		eventArgs.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	''' <summary>
	''' Opens Outlook's folder picker for row 1. Any failure along the way, including a host without
	''' an OutlookApplication property, jumps to PROC_ERR, shows the reason and leaves the row
	''' unchanged.
	''' </summary>
	Private Sub cmdFromChooseOutlook1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFromChooseOutlook1.Click
		On Error GoTo PROC_ERR
		
		Dim olApp As Outlook.Application
		Dim olNs As Outlook.NameSpace
		Dim olFolderItem As Outlook.MAPIFolder
		olApp = CallByName(m_host, "OutlookApplication", CallType.Get)
		olNs = olApp.GetNamespace("MAPI")
		' PickFolder returns Nothing when the dialog is cancelled, so the If below leaves the
		' row's holder and text box as they were.
		olFolderItem = olNs.PickFolder
		If Not olFolderItem Is Nothing Then
			' The display path comes from FolderPath. EntryID and StoreID together let the saved
			' folder be found again without relying on its name.
			m_fromFolder1.Name = FolderPath(olFolderItem)
			Me.txtFromOutlookFolder1.Text = m_fromFolder1.Name
			m_fromFolder1.EntryId = olFolderItem.EntryID
			m_fromFolder1.StoreId = olFolderItem.StoreID
			cmdFromChooseOutlook1.Focus()
			SetDirty()
		End If
		' Releases the COM references on the success path. The error path exits without clearing
		' them.
		olFolderItem = Nothing
		olNs = Nothing
		olApp = Nothing
		
PROC_EXIT: 
		Exit Sub
		
PROC_ERR: 
		' The message box title is the settings section plus a tag naming this handler.
		MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OKOnly, m_section & ".cmdFromOutlookFolder1")
		Resume PROC_EXIT
	End Sub
	
	''' <summary>
	''' Same picker flow as row 1, writing into holder 2 and its text box.
	''' </summary>
	Private Sub cmdFromChooseOutlook2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFromChooseOutlook2.Click
		On Error GoTo PROC_ERR
		
		Dim olApp As Outlook.Application
		Dim olNs As Outlook.NameSpace
		Dim olFolderItem As Outlook.MAPIFolder
		olApp = CallByName(m_host, "OutlookApplication", CallType.Get)
		olNs = olApp.GetNamespace("MAPI")
		olFolderItem = olNs.PickFolder
		If Not olFolderItem Is Nothing Then
			m_fromFolder2.Name = FolderPath(olFolderItem)
			Me.txtFromOutlookFolder2.Text = m_fromFolder2.Name
			m_fromFolder2.EntryId = olFolderItem.EntryID
			m_fromFolder2.StoreId = olFolderItem.StoreID
			cmdFromChooseOutlook2.Focus()
			SetDirty()
		End If
		olFolderItem = Nothing
		olNs = Nothing
		olApp = Nothing
		
PROC_EXIT: 
		Exit Sub
		
PROC_ERR: 
		MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OKOnly, m_section & ".cmdFromOutlookFolder2")
		Resume PROC_EXIT
	End Sub
	
	''' <summary>
	''' Same picker flow as row 1, writing into holder 3 and its text box.
	''' </summary>
	Private Sub cmdFromChooseOutlook3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFromChooseOutlook3.Click
		On Error GoTo PROC_ERR
		
		Dim olApp As Outlook.Application
		Dim olNs As Outlook.NameSpace
		Dim olFolderItem As Outlook.MAPIFolder
		olApp = CallByName(m_host, "OutlookApplication", CallType.Get)
		olNs = olApp.GetNamespace("MAPI")
		olFolderItem = olNs.PickFolder
		If Not olFolderItem Is Nothing Then
			m_fromFolder3.Name = FolderPath(olFolderItem)
			Me.txtFromOutlookFolder3.Text = m_fromFolder3.Name
			m_fromFolder3.EntryId = olFolderItem.EntryID
			m_fromFolder3.StoreId = olFolderItem.StoreID
			cmdFromChooseOutlook3.Focus()
			SetDirty()
		End If
		olFolderItem = Nothing
		olNs = Nothing
		olApp = Nothing
		
PROC_EXIT: 
		Exit Sub
		
PROC_ERR: 
		MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OKOnly, m_section & ".cmdFromOutlookFolder3")
		Resume PROC_EXIT
	End Sub
	
	''' <summary>
	''' Same picker flow as row 1, writing into holder 4 and its text box.
	''' </summary>
	Private Sub cmdFromChooseOutlook4_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFromChooseOutlook4.Click
		On Error GoTo PROC_ERR
		
		Dim olApp As Outlook.Application
		Dim olNs As Outlook.NameSpace
		Dim olFolderItem As Outlook.MAPIFolder
		olApp = CallByName(m_host, "OutlookApplication", CallType.Get)
		olNs = olApp.GetNamespace("MAPI")
		olFolderItem = olNs.PickFolder
		If Not olFolderItem Is Nothing Then
			m_fromFolder4.Name = FolderPath(olFolderItem)
			Me.txtFromOutlookFolder4.Text = m_fromFolder4.Name
			m_fromFolder4.EntryId = olFolderItem.EntryID
			m_fromFolder4.StoreId = olFolderItem.StoreID
			cmdFromChooseOutlook4.Focus()
			SetDirty()
		End If
		olFolderItem = Nothing
		olNs = Nothing
		olApp = Nothing
		
PROC_EXIT: 
		Exit Sub
		
PROC_ERR: 
		MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OKOnly, m_section & ".cmdFromOutlookFolder4")
		Resume PROC_EXIT
	End Sub
	
	''' <summary>
	''' Same picker flow as row 1, writing into holder 5 and its text box.
	''' </summary>
	Private Sub cmdFromChooseOutlook5_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFromChooseOutlook5.Click
		On Error GoTo PROC_ERR
		
		Dim olApp As Outlook.Application
		Dim olNs As Outlook.NameSpace
		Dim olFolderItem As Outlook.MAPIFolder
		olApp = CallByName(m_host, "OutlookApplication", CallType.Get)
		olNs = olApp.GetNamespace("MAPI")
		olFolderItem = olNs.PickFolder
		If Not olFolderItem Is Nothing Then
			m_fromFolder5.Name = FolderPath(olFolderItem)
			Me.txtFromOutlookFolder5.Text = m_fromFolder5.Name
			m_fromFolder5.EntryId = olFolderItem.EntryID
			m_fromFolder5.StoreId = olFolderItem.StoreID
			cmdFromChooseOutlook5.Focus()
			SetDirty()
		End If
		olFolderItem = Nothing
		olNs = Nothing
		olApp = Nothing
		
PROC_EXIT: 
		Exit Sub
		
PROC_ERR: 
		MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OKOnly, m_section & ".cmdFromOutlookFolder5")
		Resume PROC_EXIT
	End Sub
	
	''' <summary>
	''' Saves each of the five rows as four keys. A row whose account box is non-empty saves the
	''' trimmed account, the trimmed holder name and both ids. Otherwise all four keys are
	''' overwritten with "". The test uses the untrimmed text, so an account of "  " counts as
	''' filled and is saved as "".
	''' </summary>
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		
		If txtFromAccount1.Text <> "" Then
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromAccount1", Trim(txtFromAccount1.Text))
			' The folder values come from the holder, not the text box. Clearing the box with
			' backspace does not change what is saved here.
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderName1", Trim(m_fromFolder1.Name))
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderEntryId1", m_fromFolder1.EntryId)
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderStoreId1", m_fromFolder1.StoreId)
		Else
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromAccount1", "")
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderName1", "")
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderEntryId1", "")
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderStoreId1", "")
		End If
		
		If txtFromAccount2.Text <> "" Then
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromAccount2", Trim(txtFromAccount2.Text))
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderName2", Trim(m_fromFolder2.Name))
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderEntryId2", m_fromFolder2.EntryId)
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderStoreId2", m_fromFolder2.StoreId)
		Else
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromAccount2", "")
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderName2", "")
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderEntryId2", "")
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderStoreId2", "")
		End If
		
		If txtFromAccount3.Text <> "" Then
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromAccount3", Trim(txtFromAccount3.Text))
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderName3", Trim(m_fromFolder3.Name))
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderEntryId3", m_fromFolder3.EntryId)
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderStoreId3", m_fromFolder3.StoreId)
		Else
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromAccount3", "")
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderName3", "")
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderEntryId3", "")
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderStoreId3", "")
		End If
		
		If txtFromAccount4.Text <> "" Then
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromAccount4", Trim(txtFromAccount4.Text))
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderName4", Trim(m_fromFolder4.Name))
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderEntryId4", m_fromFolder4.EntryId)
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderStoreId4", m_fromFolder4.StoreId)
		Else
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromAccount4", "")
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderName4", "")
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderEntryId4", "")
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderStoreId4", "")
		End If
		
		If txtFromAccount5.Text <> "" Then
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromAccount5", Trim(txtFromAccount5.Text))
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderName5", Trim(m_fromFolder5.Name))
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderEntryId5", m_fromFolder5.EntryId)
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderStoreId5", m_fromFolder5.StoreId)
		Else
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromAccount5", "")
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderName5", "")
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderEntryId5", "")
			SaveSetting(YSUtil_GetAppTitle, m_section, "FromOutlookFolderStoreId5", "")
		End If
		
		' Closing here fires FormClosed, which releases the holders after they have been written.
		Me.Close()
		
	End Sub
	
	
	
	''' <summary>
	''' Stores the names and host before Show, because Show raises Load, and Load reads m_appName
	''' and m_section. The arguments are ByRef but only read. Show is modeless, so this returns
	''' while the form is still open.
	''' </summary>
	Public Sub ShowIt(ByRef appName As String, ByRef section As String, ByRef host As Object)
		
		
		m_appName = appName
		m_section = section
		m_host = host
		
		Me.Show()
		
	End Sub
	
	
	
	''' <summary>
	''' The holders are created before any row is filled, so the picker and OK handlers can always
	''' dereference them.
	''' </summary>
	Private Sub frmOverrides_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		m_fromFolder1 = New CFolder
		m_fromFolder2 = New CFolder
		m_fromFolder3 = New CFolder
		m_fromFolder4 = New CFolder
		m_fromFolder5 = New CFolder
		
		' Both text boxes of a row are always filled from settings, with "" when a key is missing.
		txtFromAccount1.Text = GetSetting(m_appName, m_section, "FromAccount1", "")
		txtFromOutlookFolder1.Text = GetSetting(m_appName, m_section, "FromOutlookFolderName1", "")
		' The holder is loaded only when the row has an account. A folder name saved without an
		' account still appears in its box, but its holder keeps CFolder's initial values.
		If txtFromAccount1.Text <> "" Then
			m_fromFolder1.Name = txtFromOutlookFolder1.Text
			m_fromFolder1.EntryId = GetSetting(m_appName, m_section, "FromOutlookFolderEntryId1", "")
			m_fromFolder1.StoreId = GetSetting(m_appName, m_section, "FromOutlookFolderStoreId1", "")
		End If
		
		txtFromAccount2.Text = GetSetting(m_appName, m_section, "FromAccount2", "")
		txtFromOutlookFolder2.Text = GetSetting(m_appName, m_section, "FromOutlookFolderName2", "")
		If txtFromAccount2.Text <> "" Then
			m_fromFolder2.Name = txtFromOutlookFolder2.Text
			m_fromFolder2.EntryId = GetSetting(m_appName, m_section, "FromOutlookFolderEntryId2", "")
			m_fromFolder2.StoreId = GetSetting(m_appName, m_section, "FromOutlookFolderStoreId2", "")
		End If
		
		txtFromAccount3.Text = GetSetting(m_appName, m_section, "FromAccount3", "")
		txtFromOutlookFolder3.Text = GetSetting(m_appName, m_section, "FromOutlookFolderName3", "")
		If txtFromAccount3.Text <> "" Then
			m_fromFolder3.Name = txtFromOutlookFolder3.Text
			m_fromFolder3.EntryId = GetSetting(m_appName, m_section, "FromOutlookFolderEntryId3", "")
			m_fromFolder3.StoreId = GetSetting(m_appName, m_section, "FromOutlookFolderStoreId3", "")
		End If
		
		txtFromAccount4.Text = GetSetting(m_appName, m_section, "FromAccount4", "")
		txtFromOutlookFolder4.Text = GetSetting(m_appName, m_section, "FromOutlookFolderName4", "")
		If txtFromAccount4.Text <> "" Then
			m_fromFolder4.Name = txtFromOutlookFolder4.Text
			m_fromFolder4.EntryId = GetSetting(m_appName, m_section, "FromOutlookFolderEntryId4", "")
			m_fromFolder4.StoreId = GetSetting(m_appName, m_section, "FromOutlookFolderStoreId4", "")
		End If
		
		txtFromAccount5.Text = GetSetting(m_appName, m_section, "FromAccount5", "")
		txtFromOutlookFolder5.Text = GetSetting(m_appName, m_section, "FromOutlookFolderName5", "")
		If txtFromAccount5.Text <> "" Then
			m_fromFolder5.Name = txtFromOutlookFolder5.Text
			m_fromFolder5.EntryId = GetSetting(m_appName, m_section, "FromOutlookFolderEntryId5", "")
			m_fromFolder5.StoreId = GetSetting(m_appName, m_section, "FromOutlookFolderStoreId5", "")
		End If
		
	End Sub
	
	''' <summary>
	''' Builds the folder's display path. It starts from the folder's own Name. For a folder, the
	''' method then checks the first character of the Outlook Version string. If that character is
	''' "1", for example "12.0.0", it uses the folder's FolderPath and strips every leading
	''' backslash, so "\\Mailbox\Inbox" becomes "Mailbox\Inbox". For any other first character, for
	''' example "9.0", it recurses up the parents while they are folders, joining names with "\" to
	''' give "Mailbox\Inbox".
	''' </summary>
	Private Function FolderPath(ByRef olFolderItem As Object) As String
		On Error GoTo PROC_ERR
		
		' This Name is the result for objects that are not folders, and also when an error occurs
		' before the path is reassigned.
		FolderPath = CStr(olFolderItem.Name)
		
		If olFolderItem.Class = Outlook.OlObjectClass.olFolder Then
			If Microsoft.VisualBasic.Left(CallByName(m_host, "OutlookApplication", Microsoft.VisualBasic.CallType.Get).Version, 1) = "1" Then
				FolderPath = olFolderItem.FolderPath
				While Microsoft.VisualBasic.Left(FolderPath, 1) = "\"
					FolderPath = Microsoft.VisualBasic.Right(FolderPath, Len(FolderPath) - 1)
				End While
			Else
				If olFolderItem.parent.Class = Outlook.OlObjectClass.olFolder Then
					' Each recursive call has its own handler, so an error on a parent shows its
					' own message box and returns that level's partial result, and the path is
					' still built from it.
					FolderPath = FolderPath(olFolderItem.parent) & "\" & olFolderItem.Name
				Else
					FolderPath = olFolderItem.Name
				End If
			End If
		End If
		
PROC_EXIT: 
		Exit Function
		
PROC_ERR: 
		' After the message box the function returns whatever path it had assigned so far, not an
		' empty string.
		MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OKOnly, m_section & ".FolderPath")
		Resume PROC_EXIT
		
	End Function
End Class
