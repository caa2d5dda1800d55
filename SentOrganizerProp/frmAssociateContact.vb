' Lets the user tie one Outlook folder to a set of contact names or addresses and stores the
' pairing under the SentOrganizer registry section via SaveSetting and GetSetting. The caller runs
' ShowMe, which seeds the form state, opens the form modally and copies the key, folder path and
' contact text back through its ByRef parameters. While the form is open, the folder picker and
' the address-book picker fill fields that OK then writes to settings. Every setting name is m_key
' followed by a prefix that the Load handler assigns, so saving only works once the form has
' loaded.
Option Strict Off
Option Explicit On

Imports C1.Win.C1FlexGrid

Imports ElnetoShared.CYSUtil
Imports ElnetoInterfaceEngine.CMsgMgr
Imports ElnetoShared.CFolder
Imports ElnetoShared.ElnetoConstant
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.VisualBasic.ApplicationServices

Friend Class frmAssociateContact
	
	'************************************************************************************
	'* Form:       frmAssociateContact
	'************************************************************************************
	'*   tab order is set via the TabIndex property for each control.
	'************************************************************************************
	'*************** PRIVATE STATE VARIABLES AND PROPERTIES *******************************
	
	Private m_synchronizeFolderList As Collection
	Private m_rowSelected As Short
	Private m_viewType As String
	Private m_RowPrefFolderCount As String
	Private m_RowPrefFolderName As String
	Private m_RowPrefFolderEntryId As String
	Private m_RowPrefFolderStoreId As String
	Private m_RowPrefContactName As String
	Private m_RowPrefContactTag As String
    ''' <summary>
    ''' Registry name prefix for this association; in ADD mode it is a fresh random number,
    ''' otherwise the key the caller passed.
    ''' </summary>
    Private m_key As String
    Private m_Folders As String
    Private m_Contacts As String
    Private m_entryId As String
    Private m_storeId As String
    ''' <summary>
    ''' Result of ShowMe; it becomes True only in the OK handler, so closing the form any other way
    ''' returns False.
    ''' </summary>
    Private m_returnVal As Boolean
    ''' <summary>
    ''' Tells OK whether the address-book picker already wrote the contact settings, so OK does not
    ''' overwrite them from the typed text.
    ''' </summary>
    Private m_ChooseContactClicked As Boolean

	''' <summary>
	''' Reads and writes the shared host object kept in SentOrganizerPropRoutines.
	''' </summary>
	Public Property Host() As Object
		Get
			Host = SentOrganizerPropRoutines.m_host
		End Get
		Set(Value As Object)
            SentOrganizerPropRoutines.m_host = Value
		End Set
	End Property
	''' <summary>
	''' Rnd is in [0,1), so the result runs from Low to High inclusive; for example, with Low=1,
	''' High=999999 and Rnd=0.5, Int(499999.5)+1 gives 500000.
	''' </summary>
	Public Function Rand(Low As Integer, High As Integer) As Integer
		Rand = Int((High - Low + 1) * Rnd()) + Low
	End Function
	
	''' <summary>
	''' Builds a backslash-separated path for a folder; anything that is not a folder yields just
	''' its Name.
	''' </summary>
	Private Function FolderPath(ByRef olFolderItem As Object) As String
		
        On Error GoTo HandleError
        FolderPath = olFolderItem.Name
		
        If olFolderItem.Class = Outlook.OlObjectClass.olFolder Then
            ' When the Outlook version string starts with "1", the folder's own FolderPath
            ' property is used; otherwise the path is built by walking up the parents.
            If Strings.Left(m_host.OutlookApplication.Version, 1) = "1" Then
                'UPGRADE_WARNING: Couldn't resolve default property of object olFolderItem.FolderPath. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                FolderPath = olFolderItem.FolderPath
                ' Strips every leading backslash, so "\\Mailbox\Sent Items" becomes "Mailbox\Sent
                ' Items".
                Do While Strings.Left(FolderPath, 1) = "\"
                    FolderPath = Strings.Right(FolderPath, Len(FolderPath) - 1)
                Loop
            Else
                ' Recurses while the parent is still a folder and stops at the first parent that
                ' is not, which gives root-to-leaf order.
                If olFolderItem.parent.Class = Outlook.OlObjectClass.olFolder Then
                    'UPGRADE_WARNING: Couldn't resolve default property of object olFolderItem.parent. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    FolderPath = FolderPath(olFolderItem.parent) & "\" & olFolderItem.Name
                Else
                    'UPGRADE_WARNING: Couldn't resolve default property of object olFolderItem.Name. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    FolderPath = olFolderItem.Name
                End If
            End If
        End If
		
		Exit Function
		
' Shows the error and returns whatever path had been built so far; no error reaches the caller.
HandleError: 
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.FolderPath")
        Err.Clear()
		
	End Function
	' ShowMe function
	Public Function ShowMe(ByRef row As Short, ByRef ViewType As String, ByRef Key As String, ByRef Folders As String, ByRef Contacts As String) As Object
		Dim aName() As Object
        Dim i As Short
        Dim lowerBound As Integer
        Dim upperBound As Integer

        ' The ByRef inputs are copied into fields so the event handlers can use them; after the
        ' modal dialog closes, the fields are written back to the same arguments.
        m_rowSelected = row
        m_viewType = ViewType
        m_key = Key
        m_Folders = Folders
        m_Contacts = Contacts

        m_ChooseContactClicked = False

        ' A new association gets a random key from 1 to 999999; that key prefixes every setting
        ' saved for it.
        If m_viewType = "ADD" Then

            Randomize()
            m_key = CStr(Rand(1, 999999))
        End If

        ' EDIT mode shows the stored contact text and rebuilds folder objects from settings kept
        ' under this key.
        If m_viewType = "EDIT" Then

            ContactName.Text = Contacts

            aName = Parse(Folders, ";")

            lowerBound = LBound(aName)
            upperBound = UBound(aName)

            m_synchronizeFolderList = New Collection
            Dim keyv As String
            Dim keyf As String


            Dim folder As ElnetoShared.CFolder

            ' The loop starts one past the array's lower bound, so the element at LBound is
            ' skipped; the text box ends up holding the last folder name.
            For i = lowerBound + 1 To upperBound
                keyv = Key & "AssocFolderEntryId" & CStr(i)
                keyf = Key & "AssocFolderStoreId" & CStr(i)

                txtFolderList.Text = CStr(aName(i))

                folder = New ElnetoShared.CFolder()

                folder.Name = CStr(aName(i))
                ' When a setting is missing, "0" is used for the entry and store IDs.
                folder.EntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", keyv, "0")
                folder.StoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", keyf, "0")

                m_synchronizeFolderList.Add(folder)
                folder = Nothing

            Next i
        End If
		
		' showmodal form ; code after this executes after form is unloaded
        Me.ShowDialog()

        ' Runs only after the dialog closes, so it returns what OK or Cancel set.
        ShowMe = m_returnVal

        Key = m_key
        Folders = m_Folders
        Contacts = m_Contacts
    End Function

	''' <summary>
	''' Opens Outlook's folder picker and keeps the chosen folder's path and IDs for OK to save.
	''' </summary>
	Private Sub ChooseFolderButton_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles ChooseFolderButton.Click
		Dim pfolder As String

        Dim olNs As Outlook.NameSpace
        Dim olFolder As Outlook.MAPIFolder
        Dim olApp As Outlook.Application

        ' attempt to create Outlook MAPI object.
        olApp = m_host.OutlookApplication
        olNs = olApp.GetNamespace("MAPI")
        ' PickFolder returns Nothing when the user cancels, and the guard below then leaves every
        ' field unchanged.
        olFolder = olNs.PickFolder()

        ' set selected folder information in application object
        ' for current job.
        If Not olFolder Is Nothing Then
            txtFolderList.Text = ""

            ' Only one folder is kept: the count and the row are always 1, so a new pick
            ' overwrites the last one. OK saves it, and Cancel leaves the stored folder as it was.
            pfolder = FolderPath(olFolder)
            m_Folders = pfolder
            m_entryId = olFolder.EntryID
            m_storeId = olFolder.StoreID

            txtFolderList.Text = pfolder

            SentOrganizerPropRoutines.SetDirty()
        End If

        ChooseFolderButton.Focus()

        olFolder = Nothing
        olNs = Nothing
        olApp = Nothing
    End Sub
	
	Private Sub cmdCancel_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdCancel.Click

        m_returnVal = False

        Me.Close()

    End Sub
	
	''' <summary>
	''' Checks the input in ADD mode, saves the picked folder if there is one, saves typed contacts
	''' when the picker was not used, then closes with a True result.
	''' </summary>
	Private Sub cmdOK_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdOk.Click
		Dim aName() As Object
        Dim i As Short
        Dim lowerBound As Integer
        Dim upperBound As Integer

        ' The empty-field checks run only for ADD; EDIT can be confirmed with empty fields.
        If m_viewType = "ADD" Then

            If ContactName.Text = "" Then

                Call MsgBox("Please enter at least one name for a contact")
                Exit Sub
            End If

            If txtFolderList.Text = "" Then

                Call MsgBox("Please choose at least one folder.")
                Exit Sub
            End If
        End If

        ' m_entryId is set only by the folder picker, so the folder settings are rewritten only
        ' when a folder was picked in this session. With key 500000 this writes
        ' 500000AssocFolderCount=1 and 500000AssocFolderName1.
        If m_entryId <> "" Then
            SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", m_key & m_RowPrefFolderCount, "" & 1)
            SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", (m_key & m_RowPrefFolderName) & CStr(1), m_Folders)
            SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", (m_key & m_RowPrefFolderEntryId) & CStr(1), m_entryId)
            SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", (m_key & m_RowPrefFolderStoreId) & CStr(1), m_storeId)
        End If

        WriteToLog("cmdOK", "m_chooseContactClicked: " & CStr(m_ChooseContactClicked))

        ' Typed names are saved with each name serving as its own tag, so the stored tag is the
        ' trimmed name.
        If m_ChooseContactClicked = False Then

            WriteToLog("cmdOK", "ContactName.Text: " & ContactName.Text)

            aName = Parse(ContactName.Text, ";")

            m_Contacts = ContactName.Text

            lowerBound = LBound(aName)
            upperBound = UBound(aName)

            WriteToLog("cmdOK", "UpperVal: " & CStr(upperBound))

            ' The count saved is the parsed array's upper bound, which matches the loop below that
            ' writes entries 1 through upperBound.
            SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", m_key & "AssocContactCount", upperBound)

            For i = lowerBound + 1 To upperBound

                WriteToLog("cmdOK", "Name: " & aName(i))
                WriteToLog("cmdOK", "Tag: " & aName(i))

                SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", (m_key & m_RowPrefContactName) & CStr(i), Trim(CStr(aName(i))))
                SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", (m_key & m_RowPrefContactTag) & CStr(i), Trim(CStr(aName(i))))

            Next i


        End If

        m_returnVal = True

        Me.Close()

    End Sub
	
	''' <summary>
	''' Opens the address book and writes the picked recipients, followed by any names already
	''' typed, as numbered name and tag settings, then updates the text box.
	''' </summary>
	Private Sub ContactButton_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles ContactButton.Click
		
		Dim upperBound As Integer
		Dim i As Integer
		Dim j As Integer
		Dim aName() As Object
		Dim contact1 As String
		Dim contact2 As String
		Dim existingName As String
        Dim test As Boolean
        Dim olContact As Redemption.SafeRecipient
		Dim olContacts As Redemption.SafeRecipients
		Dim storedTags As New Collection
		contact1 = ""
		contact2 = ""
		aName = Nothing
		test = False
		
		' Reads the current name-to-tag pairs before the picker overwrites those settings; the
		' Contains check keeps the first tag when a name repeats and avoids a duplicate-key error.
		If ContactName.Text <> "" Then
			
			aName = Parse(ContactName.Text, ";")
			test = True
			' The stored tags by name, so that names picked before keep their addresses.
			For j = 1 To Val(GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", m_key & "AssocContactCount", "0"))
				existingName = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", (m_key & m_RowPrefContactName) & CStr(j), "")
				If Not storedTags.Contains(existingName) Then storedTags.Add(GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", (m_key & m_RowPrefContactTag) & CStr(j), existingName), existingName)
			Next j
        End If

        Dim contactPicker As Redemption.MAPIUtils

        ' Creates the MAPI utility object by its ProgID and uses it through the Redemption
        ' MAPIUtils type.
        contactPicker = CreateObject("SSOutlook.SSMAPIUtils")

        ' A cancelled picker returns Nothing, and in that case no settings are changed.
        olContacts = contactPicker.AddressBook(, "Select addresses to associate", , , 1, "Add")

        If Not olContacts Is Nothing Then
            ' Set only when the picker returns, so after a cancelled pick OK saves the typed
            ' names.
            m_ChooseContactClicked = True

            If olContacts.Count > 0 Then
                contact1 = ContactName.Text
                contact2 = CStr(ContactName.Tag)
            End If

            m_Contacts = ""

            ' Picked recipients take settings 1 through Count; a recipient with no name is saved
            ' under its address, while the tag is always the address.
            For i = 1 To olContacts.Count

                olContact = olContacts.Item(i)

                If olContact.Name = "" Then
                    SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", (m_key & m_RowPrefContactName) & CStr(i), olContact.Address)
                Else
                    SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", (m_key & m_RowPrefContactName) & CStr(i), olContact.Name)
                End If

                ' Picked entries are appended after the existing text with "; ", and the Tag text
                ' gets matching addresses.
                If contact1 <> "" Then
                    contact1 = contact1 & "; "
                    contact2 = contact2 & "; "
                End If
                If olContact.Name = "" Then
                    contact1 = contact1 & olContact.Address
                Else
                    contact1 = contact1 & olContact.Name
                End If

                contact2 = contact2 & olContact.Address
                SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", (m_key & m_RowPrefContactTag) & CStr(i), olContact.Address)
                olContact = Nothing

            Next i

            m_Contacts = contact1

            If olContacts.Count > 0 Then

                ContactName.Text = contact1
                ContactName.Tag = contact2

            End If

            ' When the For loop ends, i is Count+1, so this gives the number picked.
            upperBound = i - 1

            ' Typed names go after the picked ones; for example, 2 picks and an array with upper
            ' bound 1 fill slots 1 and 2, put the typed name in slot 3, and store a count of 3.
            If test = True Then

                upperBound = upperBound + UBound(aName)

                For j = 1 To UBound(aName)
                    existingName = Trim(CStr(aName(j)))

                    SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", (m_key & m_RowPrefContactName) & CStr(j + (i - 1)), existingName)
                    ' A typed name gets back its earlier tag if it had one; otherwise the name
                    ' itself is used as the tag.
                    SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", (m_key & m_RowPrefContactTag) & CStr(j + (i - 1)), IIf(storedTags.Contains(existingName), storedTags(existingName), existingName))
                Next j


            End If

            ' If nothing was picked and no text was typed, the count becomes 0, while m_Contacts
            ' was already cleared above.
            SaveSetting(YSUtil_GetAppTitle(), "SentOrganizer", m_key & "AssocContactCount", CStr(upperBound))

            olContacts = Nothing

        End If

        ' Cleanup runs whether or not the user picked anyone.
        contactPicker.Cleanup()
        contactPicker = Nothing

    End Sub
	
	''' <summary>
	''' Runs when ShowDialog shows the form and sets the setting-name prefixes that OK and the
	''' picker handlers add to m_key.
	''' </summary>
	Private Sub frmAssociateContact_Load(eventSender As System.Object, eventArgs As System.EventArgs) Handles MyBase.Load

        m_RowPrefFolderCount = "AssocFolderCount"
        m_RowPrefFolderName = "AssocFolderName"
        m_RowPrefFolderEntryId = "AssocFolderEntryId"
        m_RowPrefFolderStoreId = "AssocFolderStoreId"

        m_RowPrefContactName = "AssocContactName"
        m_RowPrefContactTag = "AssocContactTag"

        m_synchronizeFolderList = New Collection
    End Sub
End Class
