' Files a single sent Outlook item into a folder by running up to four passes, in the order given
' by the Order1 to Order4 settings of the SentOrganizer section. There are three kinds of pass.
' The confirmation pass either asks the user or applies sender-based rules. The keyword pass
' matches regular expressions against the subject and body. The contacts pass matches recipients
' against associated names and addresses. Each rule that fires ends in MoveIt, which opens a
' Redemption session, finds the item and the target folder by entry and store ID, and then moves
' or copies the item. The folder prompt is a modeless form whose FoldersChosen event moves the
' item held in m_olItem, so m_userChoosingFolder and m_olItem are state shared between the prompt
' and that handler.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports ElnetoShared
Imports ElnetoShared.CYSUtil

Namespace SentItemsOrganizerShared
''' <summary>
''' Every Outlook and Redemption lookup here starts from m_olApp, so olApp must be set before
''' processOneSentItem, MoveIt or ProcessQueuedItems runs. The two chooser forms are created on
''' first use and kept for reuse across items.
''' </summary>
<System.Runtime.InteropServices.ProgId("CProcessOneSentItem_NET.CProcessOneSentItem")> Public Class CProcessOneSentItem
	
	Private m_olApp As Outlook.Application
	''' <summary>
	''' The item waiting for the user's folder choice. processOneSentItem sets it before the prompt
	''' opens, and the FoldersChosen handler moves it and then releases it.
	''' </summary>
	Private m_olItem As Object
	''' <summary>
	''' Re-entry guard: True from the moment a prompt opens until its choice is handled.
	''' PickOutlookFolders3 clears it itself; for the modeless form only the FoldersChosen handler
	''' clears it.
	''' </summary>
	Private m_userChoosingFolder As Boolean
    Private m_frmChooseOutlookFolders3 As frmChooseOutlookFolders3
    ''' <summary>
    ''' Declared WithEvents so the modeless form's FoldersChosen event reaches
    ''' m_frmChooseOutlookFolders4_FoldersChosen in this class.
    ''' </summary>
    Private WithEvents m_frmChooseOutlookFolders4 As frmChooseOutlookFolders4
	
	''' <summary>
	''' Releases the pending item, shuts down each form that was created (Terminate before Close),
	''' and drops the Outlook reference last.
	''' </summary>
	Private Sub Class_Terminate()
		
		m_olItem = Nothing
		
		If Not (m_frmChooseOutlookFolders3 Is Nothing) Then
			m_frmChooseOutlookFolders3.Terminate()
			m_frmChooseOutlookFolders3.Close()
			m_frmChooseOutlookFolders3 = Nothing
		End If

        If Not (m_frmChooseOutlookFolders4 Is Nothing) Then
            m_frmChooseOutlookFolders4.Terminate()
            m_frmChooseOutlookFolders4.Close()
            m_frmChooseOutlookFolders4 = Nothing
        End If

        m_olApp = Nothing
		
	End Sub
	
	Public WriteOnly Property olApp() As Outlook.Application
		Set(ByVal Value As Outlook.Application)
			
			m_olApp = Value
			
		End Set
	End Property
	
	''' <summary>
	''' Shows the modal chooser and returns True only when the user confirmed a choice; in that case
	''' the form's folderList is copied back into the ByRef ioFoldersCollection. A call made while a
	''' prompt is open returns False at once and sets m_queueIt. A False result caused by an error
	''' inside the form also sets m_queueIt, so the caller can defer the item instead of dropping
	''' it.
	''' </summary>
	Private Function PickOutlookFolders3(ByRef olApp As Outlook.Application, ByRef allowMultiFolder As Boolean, ByRef ioFoldersCollection As Collection, ByRef emailTo As String, ByRef emailSubject As String) As Boolean
		
		On Error GoTo ErrHandler
		
		' We need to make sure we don't allow another call
		' to this routine until the current instance has shut
		' down.
		Dim OK As Boolean
		' Step marker reported by the error handler; it has no other use.
		Dim LineNum As Integer
		
		If m_userChoosingFolder Then
			m_queueIt = True
			' A refused call returns False and leaves the open prompt, the form and the guard
			' untouched.
			OK = False
			Exit Function
		End If
		m_userChoosingFolder = True
		m_queueIt = False
		
		LineNum = 3
		' The form is created once and reused, and all five inputs are set on every call, so
		' nothing from an earlier item carries over.
		If m_frmChooseOutlookFolders3 Is Nothing Then
			m_frmChooseOutlookFolders3 = New frmChooseOutlookFolders3
		End If
		m_frmChooseOutlookFolders3.Application = olApp
		' The form takes the inverse flag, so allowMultiFolder = False gives a single-folder
		' chooser.
		m_frmChooseOutlookFolders3.SingleFolderOnly = Not allowMultiFolder
		m_frmChooseOutlookFolders3.folderList = ioFoldersCollection
		m_frmChooseOutlookFolders3.emailTo = emailTo
		m_frmChooseOutlookFolders3.emailSubject = emailSubject
		
		LineNum = 4
		' ShowIt blocks until the dialog closes, so the chosen list is read back only after a
		' confirmed choice.
		OK = m_frmChooseOutlookFolders3.ShowIt()
		If OK Then
			ioFoldersCollection = m_frmChooseOutlookFolders3.folderList
		Else
			' A failure inside the form, as distinct from a cancel, asks the caller to retry the
			' item later.
			If m_frmChooseOutlookFolders3.ErrorOccurred Then
				m_queueIt = True
			End If
		End If
		
		LineNum = 6
		' The form is hidden rather than closed so the same instance can serve the next call. The
		' guard is released only after the form is hidden.
		m_frmChooseOutlookFolders3.HideIt()
		
		m_userChoosingFolder = False
		
		PickOutlookFolders3 = OK
		
		Exit Function
		
ErrHandler: 
		YSUtil_MsgBox("Error occurred at line " & LineNum & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.PickOutlookFolders3")
		
	End Function
	
	''' <summary>
	''' Opens the modeless chooser for one item. The move itself is done by the FoldersChosen
	''' handler, which also clears m_userChoosingFolder, so this function sets the guard but never
	''' releases it. A call made while a prompt is open returns False and sets m_queueIt. Otherwise
	''' the result is ShowIt's value, and ioFoldersCollection is replaced with the form's list.
	''' </summary>
	Private Function PickOutlookFolders4(ByRef olApp As Outlook.Application, ByRef allowMultiFolder As Boolean, ByRef ioFoldersCollection As Collection, ByRef emailTo As String, ByRef emailSubject As String) As Boolean
		
		On Error GoTo ErrHandler
		
		' We need to make sure we don't allow another call
		' to this routine until the current instance has shut
		' down.
		Dim OK As Boolean
		Dim LineNum As Integer
		
		If m_userChoosingFolder Then
			m_queueIt = True
			OK = False
			Exit Function
		End If
		m_userChoosingFolder = True
		m_queueIt = False
		
		' The old version of this form was setup
		' to be modal.  We want to give the user
		' the option to request other things while
		' the form is open.  Given this, the form is
		' now set to modeless and this means we
		' will need to obtain the users input
		' via events.
		LineNum = 4
		' As with the modal form, the instance is reused and every input is refreshed on each
		' call.
		If m_frmChooseOutlookFolders4 Is Nothing Then
			m_frmChooseOutlookFolders4 = New frmChooseOutlookFolders4
		End If
		m_frmChooseOutlookFolders4.Application = olApp
		' Inverse flag: passing False for allowMultiFolder limits the user to one folder.
		m_frmChooseOutlookFolders4.SingleFolderOnly = Not allowMultiFolder
		m_frmChooseOutlookFolders4.folderList = ioFoldersCollection
		m_frmChooseOutlookFolders4.emailTo = emailTo
		m_frmChooseOutlookFolders4.emailSubject = emailSubject
		
		LineNum = 4
		OK = (m_frmChooseOutlookFolders4.ShowIt())
		' ShowIt returns once the choice is made; FoldersChosen has already reported it, and the
		' caller gets the same list back.
		ioFoldersCollection = m_frmChooseOutlookFolders4.folderList
		
		PickOutlookFolders4 = OK
		
		Exit Function
ErrHandler: 
		YSUtil_MsgBox("Error occurred at line " & LineNum & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.PickOutlookFolders4")

	End Function
	
	''' <summary>
	''' Handles the user's finished choice. Only the first folder in the collection is used, and an
	''' empty collection means the user cancelled, so nothing moves. The item stays where it is when
	''' the chosen folder is the sent items folder, whose entry ID is held in
	''' m_sentItemsFolderEntryId. Whatever the outcome on the normal path, the guard is cleared and
	''' m_olItem is released so the next item can prompt.
	''' </summary>
	Private Sub m_frmChooseOutlookFolders4_FoldersChosen(ByRef foldersSelected As Collection) Handles m_frmChooseOutlookFolders4.FoldersChosen

		On Error GoTo ErrHandler
		
		Dim LineNum As Integer
		
		LineNum = 14
		' For example, if the user picks one folder, Count is 1 and Item(1) is that CFolder; if
		' the user cancels, Count is 0 and only the log line below runs.
		If foldersSelected.Count > 0 Then
			Dim selectedFolder As CFolder
			Dim status As Boolean
			selectedFolder = foldersSelected.Item(1)
			WriteToLog("SendAndFileWithSearch4", "IOFoldersCollection.Count: " & foldersSelected.Count & "; Folder: " & selectedFolder.Name)
			LineNum = 15
			WriteToLog("SendAndFileWithSearch4", "Outlook Folder: " & selectedFolder.Name)
			LineNum = 18
			' m_olItem is Nothing when processOneSentItem found a prompt already open and kept the
			' earlier item. In that case only the guard and the references are reset.
			If Not m_olItem Is Nothing Then
				' The comparison uses only the entry ID; the store ID is not checked here.
				If selectedFolder.EntryId <> m_sentItemsFolderEntryId Then
					WriteToLog("SendAndFileWithSearch4", "Moving item: " & m_olItem.Subject)
					' The reason text passed to MoveIt appears in its log lines.
					status = MoveIt(m_olItem, selectedFolder.EntryId, selectedFolder.StoreId, "User's Folder Choice")
					WriteToLog("SendAndFileWithSearch4", "Result: " & status)
				End If
			End If
			LineNum = 20
			selectedFolder = Nothing
		Else
			WriteToLog("SendAndFileWithSearch4", "IOFoldersCollection.Count: " & foldersSelected.Count & " (0 = cancel selected)")
		End If
		
		' Clearing the guard here, and not in PickOutlookFolders4, is what lets the next item open
		' the prompt.
		m_userChoosingFolder = False
		
		m_olItem = Nothing
		' foldersSelected is ByRef, so this also clears the argument the form raised the event
		' with.
		foldersSelected = Nothing
		
		Exit Sub
		
ErrHandler: 
		YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.FoldersChosen")

	End Sub
	
	''' <summary>
	''' Cumulative bit flags: 1 is space, 2 symbols, 4 control characters and 8 digits, matching the
	''' valCode values in IsValidChar. specialSep (0) instead makes IsValidChar compare against one
	''' caller-given separator. For example, spacesSymbolsAndCtrl is 7, so a comma (class 2) or a
	''' tab (class 4) separates words but a digit (class 8) does not.
	''' </summary>
	Public Enum sepType
		specialSep = 0
		spacesOnly = 1
		spacesAndSymbols = 1 + 2
		spacesSymbolsAndCtrl = 1 + 2 + 4
		spacesSymbolsCtrlAndDigits = 1 + 2 + 4 + 8
	End Enum
	' end enum
	
	Public Function processOneSentItem(ByRef olItem As Object) As Boolean
		
		' Returns True as soon as one pass files the item. An error shows the current lineNum tag
		' and returns the default False.
		On Error GoTo ErrHandler
		Dim OK As Boolean
		Dim lineNum As Integer
		Dim fromFolderName As String
		Dim madeIt As Boolean
		Dim weFoundOutlookAccountSentFolder As Boolean
		Dim result As Boolean
		Dim status As Boolean
		Dim iOFoldersCollection As Collection
		Dim rdoAddressEntryToFrom As Redemption.AddressEntry
		Dim rdoDefaultSharedFolder As Redemption.RDOFolder
		rdoDefaultSharedFolder = Nothing
		
		Dim olOutlookFolder As Outlook.MAPIFolder
		olOutlookFolder = Nothing
		
		Dim rdoMail As Redemption.RDOMail
		Dim olSentItems As Redemption.RDOFolder
		Dim myRDOSession As Redemption.RDOSession
		Dim myRDOFolder As Redemption.RDOFolder2
		Dim TempSentFolderEntryId As String
		Dim TempSentFolderStoreId As String
		Dim PromptOutlookFolder As Boolean
		Dim MoveToFolderName As String
		Dim MoveToFolderEntryId As String
		Dim MoveToFolderStoreId As String
		Dim myRDOAddressEntry As Redemption.RDOAddressEntry
		Dim myPickOutlookFolders As CExtendedMAPIProperties
		Dim processWhat As Integer
		
		Dim processOrder1 As Integer
		Dim processOrder2 As Integer
		Dim processOrder3 As Integer
		Dim processOrder4 As Integer
		
		' Get the processing order setting for each pass
		processOrder1 = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "Order1", -1)
		' Each OrderN should hold one of the mode values compared below. When a setting is absent
		' its default is -1, which leaves that pass idle unless a mode happens to have that value.
		processOrder2 = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "Order2", -1)
		processOrder3 = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "Order3", -1)
		processOrder4 = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "Order4", -1)
		
		Dim curMode As Short
		' Pass N uses OrderN. For example, with Order1 set to the keyword mode and Order2 to the
		' contacts mode, keywords are tried first and contacts run only if keywords filed nothing.
		' A mode listed in two slots runs twice.
		For curMode = 1 To 4
			
			If curMode = 1 Then processWhat = processOrder1
			If curMode = 2 Then processWhat = processOrder2
			If curMode = 3 Then processWhat = processOrder3
			If curMode = 4 Then processWhat = processOrder4
			
			lineNum = 4
			' madeIt is reset for each pass; it both ends the loop and becomes the function's
			' result.
			madeIt = False
			myPickOutlookFolders = New CExtendedMAPIProperties
			lineNum = 6
			WriteToLog("ProcessOneSentItem", "Index: " & curMode & "; Process: " & processWhat & "; (confirmation mode=" & m_confirmationMode & ")")
			
			' Confirmation mode has two branches, chosen by PromptOutlookFolder (default False):
			' ask the user, or run the automatic rule chain below.
			If processWhat = m_confirmationMode Then
				PromptOutlookFolder = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "PromptOutlookFolder", False)
				WriteToLog("ProcessOneSentItem", "Always Prompt Wanted: " & PromptOutlookFolder)
				If PromptOutlookFolder = True Then
					
					' This feature will allow a user to pick ANY Outlook Folder to move
					' the item to.  This allows us to move folders that are, say, in Exchange Server
					' public folders.  This puts the onus on the user to "screen" addresses and makes
					' the feature "advanced", in that a user would have to know how to set up rules
					' to achieve this feature.  For example, first I would set Unix.com as a contact
					' that was always BCC'd.  Next, I would create a Rule that said that every time something
					' came in BCC'd, look at the contact list and assign it to a "Unix" category.  That would
					' cause all Unix.com postings to get categorized as "Unix" items.  Finally I could set
					' the rule in Outlook so that whenever something got categorized with Unix, set it to
					' be moved to a Exchange Server public folder called "Unixmailingliststuff".
					lineNum = 8
					
					result = False
					' The fresh collection is the form's starting list; PickOutlookFolders4
					' replaces it with the form's own list.
					iOFoldersCollection = New Collection
					' The item is held here because the form reports its choice through an event.
					' The FoldersChosen handler moves this item and then releases it. While a
					' prompt is open its own item is kept, and PickOutlookFolders4 refuses this one.
					If Not m_userChoosingFolder Then
						m_olItem = Nothing
						m_olItem = olItem
					End If
					' To and Subject are copied to locals because PickOutlookFolders4 takes them
					' ByRef and only passes them to the form for display.
					Dim toStr As String = olItem.To
					Dim subjectStr As String = olItem.Subject
					
					OK = PickOutlookFolders4(m_olApp, False, iOFoldersCollection, toStr, subjectStr)
					
					' A True prompt result counts as filed for this pass. The move itself belongs
					' to the FoldersChosen handler.
					If OK Then
						madeIt = True
					End If
					
					iOFoldersCollection = Nothing
					If result Then
						If m_queuedItems.Count > 0 Then
							ProcessQueuedItems()
						End If
					End If
				Else
					lineNum = 1200
					Dim SharedDefaults As Integer
					' SharedDefaults defaults to "1". Any nonzero value turns on the search for
					' the sending account's own Sent Items folder, which the Default Sent From
					' Account rule uses further down.
					SharedDefaults = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "SharedDefaults", "1")
					If SharedDefaults Then
						lineNum = 1202
						myRDOSession = CreateObject("SSOutlook.SSRDOSession")
						' When the Outlook version string starts with 9, the Redemption session
						' logs on by itself. Otherwise it attaches to the MAPI session Outlook
						' already has open, so it sees the same profile.
						If Left(m_olApp.Version, 1) = "9" Then
							myRDOSession.Logon()
						Else
							myRDOSession.MAPIOBJECT = m_olApp.GetNamespace("MAPI").MAPIOBJECT
						End If
						' The session's own Sent Items folder is the reference point. If a found
						' folder has the same entry ID, the item came from the default account.
						olSentItems = myRDOSession.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderSentMail)
						Dim OutlookMailItem As Object
						lineNum = 1204
						' The safe mail wrapper exposes the sender properties read in the lookups
						' below.
						OutlookMailItem = CreateObject("SSOutlook.SSSafeMailItem")
						OutlookMailItem.Item = olItem
						lineNum = 1206
						' Any lookup below may raise. Errors are ignored here, so a failed step
						' leaves rdoDefaultSharedFolder Nothing and the next identity is tried.
						On Error Resume Next
						Err.Clear()
						' The lookups run in this order: the sender entry, the sender name, the
						' sender address, the sent-on-behalf name, the sent-on-behalf address, the
						' on-behalf address entry, and finally a direct logon to that mailbox.
						' Each one runs only when every earlier one found no folder.
						If Not OutlookMailItem.Sender Is Nothing Then
							WriteToLog("ProcessOneSentItem", "Sender: " & OutlookMailItem.Sender.Name)
							rdoAddressEntryToFrom = OutlookMailItem.Sender
							rdoDefaultSharedFolder = myRDOSession.GetSharedDefaultFolder(rdoAddressEntryToFrom, Redemption.rdoDefaultFolders.olFolderSentMail)
							If rdoDefaultSharedFolder Is Nothing Then
								WriteToLog("ProcessOneSentItem", "SenderName: " & OutlookMailItem.SenderName)
								rdoDefaultSharedFolder = myRDOSession.GetSharedDefaultFolder(OutlookMailItem.SenderName, Redemption.rdoDefaultFolders.olFolderSentMail)
								If rdoDefaultSharedFolder Is Nothing Then
									lineNum = 1208
									WriteToLog("ProcessOneSentItem", "SenderEmailAddress: " & OutlookMailItem.SenderEmailAddress & " (Note: Default email address => " & myRDOSession.CurrentUser.SMTPAddress & ")")
									rdoDefaultSharedFolder = myRDOSession.GetSharedDefaultFolder(OutlookMailItem.SenderEmailAddress, Redemption.rdoDefaultFolders.olFolderSentMail)
									If rdoDefaultSharedFolder Is Nothing Then
										lineNum = 1208
										WriteToLog("ProcessOneSentItem", "SentOnBehalfOfName: " & OutlookMailItem.SentOnBehalfOfName)
										rdoDefaultSharedFolder = myRDOSession.GetSharedDefaultFolder(OutlookMailItem.SentOnBehalfOfName, Redemption.rdoDefaultFolders.olFolderSentMail)
										If rdoDefaultSharedFolder Is Nothing Then
											' The RDO view of the item supplies
											' SentOnBehalfOfEmailAddress, SentOnBehalfOfEntryID
											' and Account for the remaining lookups.
											rdoMail = myRDOSession.GetRDOObjectFromOutlookObject(OutlookMailItem.item)
											WriteToLog("ProcessOneSentItem", "SentOnBehalfOfEmailAddress: " & rdoMail.SentOnBehalfOfEmailAddress)
											If Not rdoMail.Account Is Nothing Then
												WriteToLog("ProcessOneSentItem", "Account: " & rdoMail.Account.Name)
											End If
											rdoDefaultSharedFolder = myRDOSession.GetSharedDefaultFolder(rdoMail.SentOnBehalfOfEmailAddress, Redemption.rdoDefaultFolders.olFolderSentMail)
											If rdoDefaultSharedFolder Is Nothing Then
												' The entry ID of the sent-on-behalf address gives
												' an address entry object, which
												' GetSharedDefaultFolder accepts in place of a name
												' or address.
												myRDOAddressEntry = myRDOSession.GetAddressEntryFromID(rdoMail.SentOnBehalfOfEntryID)
												If Not (myRDOAddressEntry Is Nothing) Then
													WriteToLog("ProcessOneSentItem", "myRDOAddressEntry: " & myRDOAddressEntry.Name)
													rdoDefaultSharedFolder = myRDOSession.GetSharedDefaultFolder(myRDOAddressEntry, Redemption.rdoDefaultFolders.olFolderSentMail)
													If rdoDefaultSharedFolder Is Nothing Then
														' Explicitly log on to the other user's mailbox, which works
														' when that user has granted permission to open it.
														Dim myRDOSession3 As Redemption.RDOSession
														myRDOSession3 = CreateObject("SSOutlook.SSRDOSession")
														' A separate session opens the other mailbox, so the
														' main session stays attached to the user's own
														' profile; the server name is taken from the main
														' session.
														myRDOSession3.LogonExchangeMailbox(rdoMail.SentOnBehalfOfEmailAddress, myRDOSession.ExchangeMailboxServerName)
														WriteToLog("ProcessOneSentItems", "LoggedOn: " & myRDOSession3.LoggedOn)
														If myRDOSession3.LoggedOn Then
															rdoDefaultSharedFolder = myRDOSession3.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderSentMail)
															If rdoDefaultSharedFolder Is Nothing Then
																WriteToLog("ProcessOneSentItem", "Error: " & Err.Description)
																' The extra session is logged off only when the
																' mailbox opened but gave no Sent Items folder. When
																' a folder was found, that folder is kept in
																' rdoDefaultSharedFolder.
																myRDOSession3.Logoff()
															End If
														End If
														myRDOSession3 = Nothing
													End If
												Else
													WriteToLog("ProcessOneSentItem", "Could not obtain address entry.  Error: " & Err.Description)
												End If
											End If
											rdoMail = Nothing
										End If
									End If
								End If
							End If
						End If
						
						' Clears any error left by the last failed lookup before normal handling
						' resumes.
						Err.Clear()
						' This restores normal error handling, so errors after the lookups go to
						' ErrHandler again.
						On Error GoTo ErrHandler
						lineNum = 1210
						weFoundOutlookAccountSentFolder = False
						If Not rdoDefaultSharedFolder Is Nothing Then
							' When the found folder is the default account's own Sent Items, no
							' account folder is recorded and the later account rule does not fire.
							If olSentItems.EntryID <> rdoDefaultSharedFolder.EntryID Then
								lineNum = 1212
								Dim rdoSentFolderEntryId As String
								rdoSentFolderEntryId = rdoDefaultSharedFolder.EntryID
								Dim rdoSentFolderStoreId As String
								rdoSentFolderStoreId = rdoDefaultSharedFolder.StoreID
								
								' The RDO folder is reopened as an Outlook MAPIFolder by its two
								' IDs. If GetOutlookFolder returns Nothing, the flag stays False.
								olOutlookFolder = GetOutlookFolder(rdoSentFolderEntryId, rdoSentFolderStoreId)
								If Not (olOutlookFolder Is Nothing) Then
									lineNum = 1214
									weFoundOutlookAccountSentFolder = True
								End If
							Else
								WriteToLog("ProcessOneSentItem", "This item was sent from the default account...")
							End If
						Else
							WriteToLog("ProcessOneSentItem", "Associated sent items folder not found...continuing")
						End If
						
						' Every Redemption reference from the lookup is dropped here; only
						' olOutlookFolder survives until the account rule below.
						OutlookMailItem = Nothing
						rdoMail = Nothing
						myRDOFolder = Nothing
						rdoDefaultSharedFolder = Nothing
						olSentItems = Nothing
						myRDOSession = Nothing
						
					End If
					
					' Account rules 1 to 5 are tried in order. Each FromAccountN is a semicolon
					' list of sender identities, and the first match moves the item to
					' FromOutlookFolderEntryIdN/StoreIdN. An empty FromAccountN never matches.
					If madeIt = False Then
						' try from account filter 1 match
						lineNum = 12
						fromFolderName = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "FromAccount1", "")
                        If ProcessOverrides(fromFolderName, olItem) Then
                            ' set from folder with new item
                            TempSentFolderEntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "FromOutlookFolderEntryId1", "")
                            TempSentFolderStoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "FromOutlookFolderStoreId1", "")
                            lineNum = 14
                            ' madeIt is set after MoveIt whatever MoveIt returns, so a matched
                            ' rule ends the chain even when the move reports False.
                            status = MoveIt(olItem, TempSentFolderEntryId, TempSentFolderStoreId, "From Account 1")
                            ' do not process any more checks
                            madeIt = True
                        End If
					End If
					' Same rule as account 1, using the slot-2 settings.
					If madeIt = False Then
						' try from account filter 2 match
						lineNum = 22
						fromFolderName = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "FromAccount2", "")
                        If ProcessOverrides(fromFolderName, olItem) Then
                            ' set from folder with new item
                            TempSentFolderEntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "FromOutlookFolderEntryId2", "")
                            TempSentFolderStoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "FromOutlookFolderStoreId2", "")
                            lineNum = 24
                            status = MoveIt(olItem, TempSentFolderEntryId, TempSentFolderStoreId, "From Account 2")
                            ' do not process any more checks
                            madeIt = True
                        End If
					End If
					' Same rule, using the slot-3 settings.
					If madeIt = False Then
						' try from account filter 3 match
						lineNum = 32
						fromFolderName = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "FromAccount3", "")
                        If ProcessOverrides(fromFolderName, olItem) Then
                            ' set from folder with new item
                            TempSentFolderEntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "FromOutlookFolderEntryId3", "")
                            TempSentFolderStoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "FromOutlookFolderStoreId3", "")
                            lineNum = 34
                            status = MoveIt(olItem, TempSentFolderEntryId, TempSentFolderStoreId, "From Account 3")
                            ' do not process any more checks
                            madeIt = True
                        End If
					End If
					' Same rule, using the slot-4 settings.
					If madeIt = False Then
						' try from account filter 4 match
						lineNum = 42
						fromFolderName = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "FromAccount4", "")
                        If ProcessOverrides(fromFolderName, olItem) Then
                            ' set from folder with new item
                            TempSentFolderEntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "FromOutlookFolderEntryId4", "")
                            TempSentFolderStoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "FromOutlookFolderStoreId4", "")
                            lineNum = 44
                            status = MoveIt(olItem, TempSentFolderEntryId, TempSentFolderStoreId, "From Account 4")
                            ' do not process any more checks
                            madeIt = True
                        End If
					End If
					' Same rule, using the slot-5 settings.
					If madeIt = False Then
						' try from account filter 5 match
						lineNum = 52
						fromFolderName = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "FromAccount5", "")
                        If ProcessOverrides(fromFolderName, olItem) Then
                            ' set from folder with new item
                            TempSentFolderEntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "FromOutlookFolderEntryId5", "")
                            TempSentFolderStoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "FromOutlookFolderStoreId5", "")
                            lineNum = 54
                            status = MoveIt(olItem, TempSentFolderEntryId, TempSentFolderStoreId, "From Account 5")
                            ' do not process any more checks
                            madeIt = True
                        End If
					End If
                    If madeIt = False Then
                        ' try the sent items folder of the sending account found above
                        lineNum = 62
                        ' This is set only when the lookup above found a non-default Sent Items
                        ' folder that Outlook could open.
                        If weFoundOutlookAccountSentFolder Then
                            TempSentFolderEntryId = olOutlookFolder.EntryID
                            TempSentFolderStoreId = olOutlookFolder.StoreID
                            lineNum = 64
                            status = MoveIt(olItem, TempSentFolderEntryId, TempSentFolderStoreId, "Default Sent From Account")
                            ' do not process any more checks
                            madeIt = True
                        End If
                    End If
                    ' Release this folder reference so that it does not keep
                    ' Outlook objects alive.
                    olOutlookFolder = Nothing
					
					If madeIt = False Then
						' move to the user's default folder
						lineNum = 72
						' The user's default folder is the last resort. An empty MoveToFolderName
						' means none is configured, and the pass ends unfiled.
						MoveToFolderName = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MoveToFolderName", "")
						MoveToFolderEntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MoveToFolderEntryId", "")
						MoveToFolderStoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MoveToFolderStoreId", "")
						If MoveToFolderName <> "" Then
							' leave the item where it is if the default folder is the sent items folder
							If Not (MoveToFolderEntryId = m_sentItemsFolderEntryId And MoveToFolderStoreId = m_sentItemsFolderStoreId) Then
								lineNum = 74
								status = MoveIt(olItem, MoveToFolderEntryId, MoveToFolderStoreId, "User's Default Folder")
								' do not process any more checks
								madeIt = True
							End If
						End If
					End If
					
				End If
			End If
			If processWhat = m_keywordMode Then
				WriteToLog("ProcessOneSentItem", "Entering Keyword Mode")
				If madeIt = False Then
					lineNum = 28
					' True only when a matched keyword group led to a successful MoveIt.
					madeIt = ScanForKeywords(olItem)
				End If
			End If
			If processWhat = m_associateContactsMode Then
				WriteToLog("ProcessOneSentItem", "Entering Contacts Mode")
				If madeIt = False Then
					lineNum = 30
					' True once some recipient's name or address filed the item through its
					' associated folders.
					madeIt = LookForContacts(olItem)
				End If
			End If
			
			' An item filed by one pass is never seen by the later passes.
			If madeIt Then Exit For
		Next curMode
		processOneSentItem = madeIt
		
		myPickOutlookFolders = Nothing
		Exit Function
ErrHandler: 
		YSUtil_MsgBox("Error occurred at line " & lineNum & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.ProcessOneSentItem")
		Exit Function
		
	End Function
	
	''' <summary>
	''' Decides whether the item's sender matches any entry in a semicolon-separated account list.
	''' Only mail and meeting items are checked; an empty list or any other item type returns False.
	''' For each entry the sender address is compared first, then the sender name, and then, for
	''' mail items only, the sent-on-behalf name and the sender's SMTP address. A zero from
	''' YSUtil_Compare moves on to the next identity; any nonzero result is a match and stops the
	''' loop.
	''' </summary>
	Private Function ProcessOverrides(ByRef fromAccount As String, ByRef olItem As Object) As Boolean
		
		On Error GoTo ErrHandler
		
		Dim i As Integer
		Dim lineNum As Integer
		Dim matchMail As Boolean
		
		Dim fromAddress As String
		Dim fromDisplayName As String
		Dim fromOnBehalfOfName As String
		Dim fromSmtpAddress As String
		Dim matchResult As Integer
		
		ProcessOverrides = False
		If (fromAccount <> "") AndAlso ((OutlookTypeName(olItem) = "MailItem") Or (OutlookTypeName(olItem) = "MeetingItem")) Then
			Dim accountList As CKeywords
			accountList = New CKeywords
			' For example, with fromAccount "Team A;Team B" the list has two phrases. Each phrase
			' is tried against all identities before the next phrase.
			accountList.KeywordList = fromAccount
			accountList.KeywordListDelimiter = ";"
			
			Dim OutlookMailItem As Object
			' The safe wrapper is created once and reused for every phrase of the list.
			OutlookMailItem = CreateObject("SSOutlook.SSSafeMailItem")
			OutlookMailItem.Item = olItem
			
			lineNum = 120
			For i = 1 To accountList.PhraseCount
				lineNum = 122
				WriteToLog("ProcessSentItem", "Confirmation Mode: Comparing " & OutlookMailItem.SenderEmailAddress & " and " & accountList.PhraseItem(i))
				' Each phrase starts with a fresh comparison, so a result from the previous phrase
				' never carries over.
				fromAddress = OutlookMailItem.SenderEmailAddress
				matchResult = YSUtil_Compare(fromAddress, accountList.PhraseItem(i))
				If matchResult = 0 Then
					lineNum = 124
					WriteToLog("ProcessSentItem", "Confirmation Mode: Comparing " & OutlookMailItem.SenderName & " and " & accountList.PhraseItem(i))
					fromDisplayName = OutlookMailItem.SenderName
					matchResult = YSUtil_Compare(fromDisplayName, accountList.PhraseItem(i))
					' Meeting items stop after the address and name checks.
					If matchResult = 0 AndAlso OutlookTypeName(olItem) = "MailItem" Then
						lineNum = 126
						WriteToLog("ProcessSentItem", "Confirmation Mode: Comparing " & OutlookMailItem.SentOnBehalfOfName & " and " & accountList.PhraseItem(i))
						fromOnBehalfOfName = OutlookMailItem.SentOnBehalfOfName
						matchResult = YSUtil_Compare(fromOnBehalfOfName, accountList.PhraseItem(i))
						If (matchResult = 0) Then
							' The SMTP check runs only when the item exposes a Sender object.
							If Not OutlookMailItem.Sender Is Nothing Then
								lineNum = 128
								WriteToLog("ProcessSentItem", "Confirmation Mode: Comparing " & OutlookMailItem.Sender.smtpAddress & " and " & accountList.PhraseItem(i))
								fromSmtpAddress = OutlookMailItem.Sender.smtpAddress
								matchResult = YSUtil_Compare(fromSmtpAddress, accountList.PhraseItem(i))
							End If
						End If
					End If
				End If
				lineNum = 130
				' matchResult is nonzero only if one of the comparisons above matched this phrase.
				If matchResult Then
					matchMail = True
					Exit For
				End If
			Next 
			' end for
			
			OutlookMailItem = Nothing
			accountList = Nothing
		End If
		
		ProcessOverrides = matchMail
		
		Exit Function
		
ErrHandler: 
		YSUtil_MsgBox("Error occurred at line " & lineNum & ".  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SentOrganizer.ProcessOverrides")
		Exit Function
		
	End Function

	''' <summary>
	''' Replays items whose entry IDs were queued in m_queuedItems, first in first out, through the
	''' same modeless prompt. Each ID is removed before it is handled, so this loop does not see an
	''' item again if it cannot be opened or placed. When the collection comes back non-empty, the
	''' item is moved to its first folder unless that folder is the sent items folder.
	''' </summary>
	Private Sub ProcessQueuedItems()
		
		On Error GoTo ErrHandler
		
		Dim OK As Boolean
		Dim toFolder As CFolder
		toFolder = Nothing
		Dim lineNum As Integer
		lineNum = 2
		
		Dim itemsMoved As Integer
		Dim iOFoldersCollection As Collection
		
		itemsMoved = 0
		iOFoldersCollection = New Collection
		
		Dim strEntryId As String
		Dim myOlApp As Outlook.NameSpace
		' Queued items are stored as entry IDs, so they are reopened through the MAPI namespace.
		myOlApp = m_olApp.GetNamespace("MAPI")
		
		Dim status As Boolean
		Dim olItem As Object
		
		WriteToLog("ProcessQueuedItems", "Entering with " & m_queuedItems.Count & " queued items")
		lineNum = 4
		While m_queuedItems.Count > 0
			lineNum = 6
			strEntryId = m_queuedItems.Item(1)
			
			lineNum = 8
			' Removing the ID first keeps the loop finite even when handling the item fails.
			m_queuedItems.Remove(1)
			
			On Error Resume Next
			' Errors from GetItemFromId are ignored. olItem then stays Nothing, because it is
			' cleared at the end of every iteration, and the item is skipped with a warning.
			olItem = myOlApp.GetItemFromId(strEntryId)
			Err.Clear()
			On Error GoTo ErrHandler
			
			If olItem Is Nothing Then
				WriteToLog("ProcessQueuedItems", "Warning: Failed to create item from queue...skipping")
			Else
				
				lineNum = 10
				' The same collection object is passed for every queued item; PickOutlookFolders4
				' replaces it with the form's current list.
				OK = PickOutlookFolders4(m_olApp, False, iOFoldersCollection, olItem.To, olItem.Subject)
				lineNum = 12
				If OK Then
					If iOFoldersCollection.Count > 0 Then
						toFolder = iOFoldersCollection.Item(1)
						WriteToLog("ProcessQueuedItems", "IOFoldersCollection.Count: " & iOFoldersCollection.Count & "; Folder: " & toFolder.Name)
						lineNum = 15
						WriteToLog("ProcessQueuedItems", "Outlook Folder: " & toFolder.Name)
					End If
				Else
					' A refused prompt sets m_queueIt. Here the item is not queued again; the
					' refusal is only logged and the flag is reset.
					If m_queueIt = True Then
						WriteToLog("ProcessQueuedItems", "Warning: Failed to queue item a second time...skipping")
						m_queueIt = False
					End If
				End If
				
				lineNum = 14
				If Not toFolder Is Nothing Then
					If toFolder.EntryId <> m_sentItemsFolderEntryId Then
						status = MoveIt(olItem, toFolder.EntryID, toFolder.StoreID, "Process Queued Items")
					End If
					' The count includes items whose chosen folder is the sent items folder, which
					' are left in place.
					itemsMoved = itemsMoved + 1
				End If
				
				toFolder = Nothing
				olItem = Nothing
			End If
		End While
		
		lineNum = 16
		WriteToLog("ProcessQueuedItems", "Leaving after having moved " & itemsMoved & " items")
		
		myOlApp = Nothing
		
		iOFoldersCollection = Nothing
		
		Exit Sub
ErrHandler: 
		YSUtil_MsgBox("Error occurred at line " & lineNum & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.ProcessQueuedItems")
		Err.Clear()
		
		myOlApp = Nothing
		iOFoldersCollection = Nothing
		
		Exit Sub
		
	End Sub
	
	''' <summary>
	''' A setting whose name contains "Keywords" defines a group. The text before "Keywords" is the
	''' group key, and the value is a comma-separated list of regular expressions. The first phrase
	''' that matches the subject and body together moves the item through KeywordsMoveToFolder with
	''' that key, and the scan stops at the first successful move.
	''' </summary>
	Private Function ScanForKeywords(ByRef olItem As Object) As Boolean
		
		'----------------------------------------------------------------------
		' This function checks for a user's keyword filters in
		' the subject and body of the item. If found the item
		' is filed in the user's defined folder
		'---------------------------------------------------------------------
		
		On Error GoTo ErrHandler
		
		Dim curStr As String
		Dim oneRegSection As Object
		Dim phrase As String
		Dim keywordKey As String
		Dim fromAccount As String
		Dim i As Short
		Dim uBoundSections As Short
		Dim keywordList As CKeywords
		Dim uboundKey As Short
		Dim doPhraseMoveCheck As Integer
		Dim OK As Boolean
		Dim completeSearchStr As String
		Dim retPos As Integer
		Dim OutlookMailItem As Object
		ScanForKeywords = False
		
		oneRegSection = GetAllSettings(YSUtil_GetAppTitle(), "SentOrganizer")
		' GetAllSettings gives a two-dimensional array with the setting name in column 0 and its
		' value in column 1.
		uBoundSections = UBound(oneRegSection)
		
		For i = 0 To uBoundSections
			curStr = oneRegSection(i, 0) & " = " & oneRegSection(i, 1) & vbCrLf
			uboundKey = InStr(oneRegSection(i, 0), "Keywords")
			If uboundKey > 0 Then
				' curStr begins with the setting name. For "ProjKeywords", InStr gives 5 and the
				' key is "Proj", the prefix KeywordsMoveToFolder uses to find
				' ProjKeywordFolderCount and the numbered folder settings.
				keywordKey = Left(curStr, uboundKey - 1)
				fromAccount = oneRegSection(i, 1)
				keywordList = New CKeywords
				keywordList.KeywordList = fromAccount
				keywordList.KeywordListDelimiter = ","
				
				OutlookMailItem = CreateObject("SSOutlook.SSSafeMailItem")
				OutlookMailItem.Item = olItem
				' Subject and body are joined with a space so one phrase can match in either; the
				' body is read through the safe wrapper.
				completeSearchStr = OutlookMailItem.Subject & " " & OutlookMailItem.Body
				WriteToLog("ScanForKeywords", "Len(email.body): " & Len(OutlookMailItem.Body))
				For doPhraseMoveCheck = 1 To keywordList.PhraseCount
					phrase = keywordList.PhraseItem(doPhraseMoveCheck)
					retPos = FindRegularExpressionMatch(completeSearchStr, phrase)
					WriteToLog("ScanForKeywords", "Looking for '" & phrase & "'; Result: " & retPos)
					' Any nonzero count, or a position from the fallback search, counts as found.
					' If a phrase matches but the move fails, the next phrase may still try.
					If retPos Then
						OK = KeywordsMoveToFolder(keywordKey, olItem)
						If OK Then
							Exit For
						End If
					End If
				Next 
				keywordList = Nothing
				OutlookMailItem = Nothing
			End If
			' OK carries over from the inner loop, so a successful group ends the scan of the
			' remaining settings.
			If OK Then
				Exit For
			End If
		Next 
		ScanForKeywords = OK
		Exit Function
		
ErrHandler: 
		YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.ScanForKeywords")
		
	End Function
	
	'---------------------------------------------------------------------------------------
	' Procedure : FindRegularExpressionMatch
	' Purpose   : Determines how many instances of a regular expression exist in a
	'             search string.
	' Inputs    : findIn - String that is going to be searched for a regular expression.
	'             pattern - A regular expression that specifies what to search for.
	' Outputs   : Integer, answers how many instances of the pattern exist in the search
	'             string.
	'---------------------------------------------------------------------------------------
	'
	Private Function FindRegularExpressionMatch(ByRef findIn As String, ByRef pattern As String) As Integer
		
		On Error GoTo ErrHandler
		
		Dim reg As System.Text.RegularExpressions.Regex
		Dim numMatches As Integer
		numMatches = 0
		
		' Matching ignores case. An empty findIn returns 0 silently; an empty pattern shows a
		' message and also returns 0.
		If findIn <> "" Then
			If pattern <> "" Then
				reg = New System.Text.RegularExpressions.Regex(pattern, Text.RegularExpressions.RegexOptions.IgnoreCase)
				If reg.IsMatch(findIn) Then
					' IsMatch is a quick test before counting; Matches runs the same pattern with
					' the same options to get the count.
					Dim Matches As Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(findIn, pattern, Text.RegularExpressions.RegexOptions.IgnoreCase)
					numMatches = Matches.Count
				End If
			Else
				YSUtil_MsgBox("Error occurred.  Reason: No pattern specified.", MsgBoxResult.Ok, "SentOrganizer.FindRegularExpressionMatch")
			End If
		End If
		FindRegularExpressionMatch = numMatches
		Exit Function
ErrHandler: 
		YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.FindRegularExpressionMatch")
		Err.Clear()
		' The fallback runs when the pattern cannot be built or run. It returns a 1-based position
		' from InstrWordEx rather than a count, and the callers here only test the result against
		' zero.
		YSUtil_MsgBox("Continuing...", MsgBoxResult.Ok, "SentOrganizer.FindRegularExpressionMatch")
		' if an error occurred then just perform a whole word search
		' so no functionality is lost, only accuracy
		FindRegularExpressionMatch = InstrWordEx(1, findIn, pattern, VB.CompareMethod.Text)
	End Function
	
	'//////////////////////////////////////////////////////////////////////////////
	'////////////////////////////// InstrWordEx function //////////////////////////
	'//////////////////////////////////////////////////////////////////////////////
	
	'// Works like InStr, but only finds "find" where it stands as a whole word,
	'// that is where the characters before and after it are separators.
	
	'// SeparatorType: The kind of separators to use (see sepType):
	
	'// - specialSep - use only the character passed in Separator
	
	'// - spacesOnly - use spaces only as separator
	
	'// - spacesAndSymbols - use spaces and symbols as separators
	
	'// - spacesSymbolsAndCtrl - same as above but including control characters
	
	'// - spacesSymbolsCtrlAndDigits - same as above but including also digits
	
	'// Default value: spacesSymbolsCtrlAndDigits
	
	Private Function InstrWordEx(ByRef Start As Integer, ByRef Source As String, ByRef find As String, ByRef compareMethod As VB.CompareMethod, Optional ByRef separatorType As sepType = sepType.spacesSymbolsCtrlAndDigits, Optional ByRef Separator As String = Nothing) As Integer
		
		' Searches forward with InStr from Start and accepts the first hit whose neighbours on
		' both sides are separators; a hit inside a longer word resumes the search one character
		' further on. For example, finding "cat" in "concat cat" with the default separators: the
		' hit at 4 follows "n", a letter, so it is rejected. The hit at 8 follows a space and ends
		' the string, so 8 is returned.
		Dim pos As Integer
		Dim resultPos As Integer
		Dim charCode As Short
		resultPos = 0
		' pos starts one before Start because the loop adds one before every search.
		pos = Start - 1
		
		Do 
			pos = InStr(pos + 1, Source, find, compareMethod)
			' When there is no further hit, the function returns its default of 0.
			If pos = 0 Then Exit Function
			
			If pos > 1 Then
				charCode = VB.Asc(VB.UCase(VB.Mid(Source, pos - 1, 1)))
			Else
				' At the start of the string, the missing left neighbour counts as a space.
				charCode = &H20s
			End If
			
			If IsValidChar(charCode, separatorType, Separator) Then
				' Mid past the end returns an empty string, so appending a space makes a hit at
				' the very end see a space after it.
				charCode = VB.Asc(VB.UCase(VB.Mid(Source, pos + VB.Len(find), 1)) + " ")
				If IsValidChar(charCode, separatorType, Separator) Then
					resultPos = pos
					Exit Do
				End If
			End If
		Loop 
		
		InstrWordEx = resultPos
		Exit Function

	End Function
	
	''' <summary>
	''' Classifies an already upper-cased character code and tests its class bit against
	''' separatorType. Because of the uppercasing, lowercase letters fall in 0x41 to 0x5A and count
	''' as letters, while anything above 0x5A counts as a symbol. For specialSep, the character must
	''' equal the upper-cased first character of Separator.
	''' </summary>
	Private Function IsValidChar(ByRef charCode As Short, ByRef separatorType As sepType, ByRef Separator As String) As Boolean
		
		If separatorType = sepType.specialSep Then
			IsValidChar = charCode = VB.Asc(VB.UCase(Separator))

		Else
			Dim valCode As Short
			Select Case charCode
				Case Is < &H20s
					' control characters
					valCode = 4
				Case &H20s
					' space
					valCode = 1
				' This case is tested before the digit and letter ranges, so among the remaining
				' codes it catches 0x21 to 0x2F and everything above 0x5A.
				Case Is < &H30s, Is > &H5As
					' symbols
					valCode = 2
				' 0x30 to 0x39 are the digits 0 to 9.
				Case Is < &H3As
					' digits
					valCode = 8
				' 0x3A to 0x40 are the symbols between the digits and the capital letters.
				Case Is < &H41s
					' symbols
					valCode = 2
				Case Else
					' letters
					valCode = 0
			End Select
			
			' For example, a hyphen (0x2D) gets class 2. With spacesOnly (1), 2 And 1 is 0, so it
			' does not separate words; with spacesAndSymbols (3), it does.
			IsValidChar = ((valCode And separatorType) <> 0)
		End If
	End Function
	
	''' <summary>
	''' Moves the item to each folder listed for the key, from KeyKeywordFolderEntryId1/StoreId1 up
	''' to KeyKeywordFolderCount. The result is that of the last MoveIt call, and a count of 0
	''' returns False.
	''' </summary>
	Private Function KeywordsMoveToFolder(ByRef Key As String, ByRef olItem As Object) As Boolean
		
		On Error GoTo ErrHandler
		
		Dim strEntryId As String
		Dim folderCount As Short
		Dim phrase As String
		Dim strStoreId As String
		Dim i As Short
		Dim lineNum As Integer
		lineNum = 2
		KeywordsMoveToFolder = False
		' A non-numeric count raises in CShort, and the handler leaves the result False.
		folderCount = CShort(GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", Key & "KeywordFolderCount", "0"))
		For i = 1 To folderCount
			phrase = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", Key & "KeywordFolderName" & i, "0")
			strEntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", Key & "KeywordFolderEntryId" & i, "0")
			strStoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", Key & "KeywordFolderStoreId" & i, "0")
			lineNum = 4
			KeywordsMoveToFolder = MoveIt(olItem, strEntryId, strStoreId, "KeywordsMoveToFolder")
		Next i
		Exit Function
ErrHandler: 
		YSUtil_MsgBox("Error occurred at line " & lineNum & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.KeywordsMoveToFolder")
	End Function
	
	''' <summary>
	''' Walks the recipients in order. For each recipient used, it first tries the display name
	''' against every AssocContactName setting. If that files nothing, it tries the SMTP address
	''' against every AssocContactTag setting. A match takes the setting-name prefix before the tag
	''' as the contact key and calls ContactMoveToFolder, and the first successful move ends all
	''' scanning. iDefault starts True, turns False after a matched key whose move failed, and is
	''' passed to each later ContactMoveToFolder call.
	''' </summary>
	Private Function LookForContacts(ByRef olItem As Object) As Boolean
		
		On Error GoTo ErrHandler
		
		Dim oneRegSection As Object
		Dim toDisplayName As String
		Dim curStr As String
		Dim ContactKey As String
		Dim lineNum As Integer
		Dim TempAlt As String
		Dim MatchResult As Short
		Dim iDefault As Boolean
		Dim matchMail As Boolean
		Dim StartPos As Short
		Dim toAddress As String
		Dim regAltAddress As String
		Dim curToRecip As Redemption.SafeRecipient
		Dim recipCnt As Integer
		Dim saferecips As Redemption.SafeRecipients
		Dim ignoreCopyRecips As Integer
		Dim i As Short
		Dim uBoundSections As Short
		Dim matchAddress As Redemption.SafeMailItem
		
		lineNum = 2
		matchAddress = CreateObject("SSOutlook.SSSafeMailItem")
		matchAddress.Item = olItem
		lineNum = 4
		saferecips = matchAddress.Recipients
		
		WriteToLog("LookForContacts", "Num of  Recips are = " & saferecips.Count)
		lineNum = 6
		' A nonzero IgnoreCC makes CC and BCC recipients count for nothing; only To recipients are
		' matched.
		ignoreCopyRecips = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "IgnoreCC", 0)
		iDefault = True
		LookForContacts = False
		For recipCnt = 1 To saferecips.Count
			lineNum = 8
			curToRecip = saferecips.Item(recipCnt)
			Dim useRecipient As Boolean
			useRecipient = True
			If Not (ignoreCopyRecips = 0) Then
				If (curToRecip.Type = Outlook.OlMailRecipientType.olCC) Or (curToRecip.Type = Outlook.OlMailRecipientType.olBCC) Then
					WriteToLog("LookForContacts", "Ignoring a BCC/CC recipient: " & curToRecip.Name)
					useRecipient = False
				End If
			End If
			If useRecipient Then
				lineNum = 10
				' This code is used for scanning contacts that may only specify display names
				' without email addresses.
				toDisplayName = curToRecip.Name
				WriteToLog("LookForContacts", "toDisplayName = " & toDisplayName)
				ContactKey = Left(toDisplayName, 1)
				' For example, 'Sales Team' becomes Sales Team. Only the first character is
				' checked; the last one is dropped whatever it is.
				If ContactKey = "'" Then
					toDisplayName = Mid(toDisplayName, 2, Len(toDisplayName) - 2)
					WriteToLog("LookForContacts", "toDisplayName = " & toDisplayName)
				End If
				
				' The settings are re-read for each recipient, so this runs once per recipient
				' used.
				oneRegSection = GetAllSettings(YSUtil_GetAppTitle(), "SentOrganizer")
				
				lineNum = 12
				uBoundSections = UBound(oneRegSection)
				For i = 0 To uBoundSections
					curStr = oneRegSection(i, 0) & " = " & oneRegSection(i, 1) & vbCrLf
					StartPos = InStr(curStr, "AssocContactName")
					If StartPos > 0 Then
						WriteToLog("LookForContacts", "Reg entry: " & oneRegSection(i, 1) & "; Looking for name: " & toDisplayName)
						TempAlt = oneRegSection(i, 1)
						'Just to avoid regexp errors
						MatchResult = InStr(1, TempAlt, "*", VB.CompareMethod.Text)
						' A value containing * goes through YSUtil_Compare. A plain value needs a
						' case-insensitive exact match, which sets MatchResult to 1; otherwise
						' MatchResult keeps the InStr result, 0.
						If MatchResult Then
							MatchResult = YSUtil_Compare(toDisplayName, TempAlt)
						ElseIf toDisplayName.Equals(TempAlt, StringComparison.CurrentCultureIgnoreCase) Then 
							MatchResult = 1
						End If
						WriteToLog("LookForContacts", "Result: " & MatchResult)
						If MatchResult Then
							' StartPos is the tag's position in the "name = value" text, so Left
							' gives the name prefix. For example, "ProjAssocContactName" yields
							' the key "Proj".
							ContactKey = Left(curStr, StartPos - 1)
							WriteToLog("LookForContacts", "Key = " & ContactKey)
							lineNum = 14
							matchMail = ContactMoveToFolder(ContactKey, olItem, iDefault)
							If matchMail = True Then
								Exit For
							Else
								iDefault = False
							End If
						End If
					End If
				Next i
				' The address pass runs only when no display-name match filed the item.
				If matchMail = False Then
					lineNum = 16
					' The recipient's address is resolved once and then compared with every
					' AssocContactTag value.
					toAddress = GetRecipientSMTPAddress(curToRecip)
					WriteToLog("LookForContacts", "SMTP Address: " & toAddress)
					
					oneRegSection = GetAllSettings(YSUtil_GetAppTitle(), "SentOrganizer")
					
					lineNum = 18
					uBoundSections = UBound(oneRegSection)
					For i = 0 To uBoundSections
						curStr = oneRegSection(i, 0) & " = " & oneRegSection(i, 1) & vbCrLf
						StartPos = InStr(curStr, "AssocContactTag")
						If StartPos > 0 Then
							WriteToLog("LookForContacts", "reg entry = " & oneRegSection(i, 1) & "  Address = " & toAddress)
							regAltAddress = oneRegSection(i, 1)
							' Address entries always go through YSUtil_Compare; there is no
							' separate exact-match branch as there is for names.
							MatchResult = YSUtil_Compare(toAddress, regAltAddress)
							If MatchResult Then
								ContactKey = Left(curStr, StartPos - 1)
								WriteToLog("LookForContacts", "Key = " & ContactKey)
								lineNum = 20
								matchMail = ContactMoveToFolder(ContactKey, olItem, iDefault)
								If matchMail = True Then
									Exit For
								Else
									iDefault = False
								End If
							End If
						End If
					Next i
				End If
				' The first recipient whose name or address files the item ends the search.
				If matchMail Then
					curToRecip = Nothing
					Exit For
				End If
			End If
			curToRecip = Nothing
		Next 
		' end for each curToRecip in saferecips
		
		saferecips = Nothing
		
		LookForContacts = matchMail
		Exit Function
ErrHandler: 
		YSUtil_MsgBox("Error occurred at line " & lineNum & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.LookForContacts")
	End Function
	
	''' <summary>
	''' Returns an SMTP-style address for a recipient. Exchange ("EX") entries use the entry's
	''' SMTPAddress. Other entries use the recipient's Address, or the entry's own Address when that
	''' is empty. Without an entry, the recipient's Address is used. On error a message is shown and
	''' the function returns the default value.
	''' </summary>
	Private Function GetRecipientSMTPAddress(ByRef safeRecip As Redemption.SafeRecipient) As String
		
		On Error GoTo ErrHandler
		
		Dim lineNum As Integer
		Dim RetStr As String
		Dim oAddressEntry As Redemption.AddressEntry
		RetStr = ""
		oAddressEntry = safeRecip.AddressEntry
		lineNum = 2
		If Not oAddressEntry Is Nothing Then
			If oAddressEntry.Type = "EX" Then
				lineNum = 4
				RetStr = oAddressEntry.SMTPAddress
			Else
				lineNum = 6
				RetStr = safeRecip.Address
				If RetStr = "" Then
					If oAddressEntry.Type = "EX" Then
						lineNum = 10
						RetStr = oAddressEntry.SMTPAddress
					Else
						lineNum = 12
						RetStr = oAddressEntry.Address
					End If
				End If
			End If
		Else
			lineNum = 14
			RetStr = safeRecip.Address
		End If
		oAddressEntry = Nothing
		GetRecipientSMTPAddress = RetStr
		Exit Function
ErrHandler: 
		YSUtil_MsgBox("Error occurred at line " & lineNum & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.GetRecipientSMTPAddress")
	End Function
	
	''' <summary>
	''' Works like KeywordsMoveToFolder, but with the AssocFolderCount, AssocFolderEntryIdN and
	''' AssocFolderStoreIdN settings of the contact key. The result is that of the last MoveIt, and
	''' a count of 0 gives False.
	''' </summary>
	Private Function ContactMoveToFolder(ByRef Key As String, ByRef olItem As Object, ByRef firstTime As Boolean) As Boolean
		
		On Error GoTo ErrHandler
		
		Dim strEntryId As String
		Dim strStoreId As String
		Dim folderCount As Short
		Dim folderTxt As String
		Dim lineNum As Short
		lineNum = 2
		ContactMoveToFolder = False
		folderCount = CShort(GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", Key & "AssocFolderCount", "0"))
		Dim i As Short
		For i = 1 To folderCount
			folderTxt = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", Key & "AssocFolderName" & i, "0")
			strEntryId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", Key & "AssocFolderEntryId" & i, "0")
			strStoreId = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", Key & "AssocFolderStoreId" & i, "0")
			lineNum = 4
			ContactMoveToFolder = MoveIt(olItem, strEntryId, strStoreId, "ContactMoveToFolder")
		Next i
		Exit Function
ErrHandler: 
		YSUtil_MsgBox("Error occurred at line " & lineNum & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.ContactMoveToFolder")
	End Function
	
	''' <summary>
	''' Files olItem into the folder named by entry and store ID. A new Redemption session is built
	''' for each call and attached the same way as in processOneSentItem. The item is reopened
	''' through that session from its entry ID and its parent folder's store ID. With MoveWanted
	''' nonzero (default 1), RawMove moves the item; with 0 the item is only copied. The function
	''' returns True once the folder is found and the move or copy is issued, without checking
	''' RawMove's own result. A missing item or folder is logged and returns False.
	''' </summary>
	Public Function MoveIt(ByRef olItem As Object, ByVal olToFolderEntryId As String, ByVal olToFolderStoreId As String, ByVal whoMovedIt As String) As Boolean
		
		On Error GoTo ErrHandler
		
		Dim myRDOSession As Redemption.RDOSession
		Dim rdomailItem As Redemption.RDOMail
		Dim myRDOFolder As Redemption.RDOFolder2
		Dim lineNum As Integer
		lineNum = 2
		Dim olNameSpace As Object
		olNameSpace = m_olApp.Session
		
		myRDOSession = CreateObject("SSOutlook.SSRDOSession")
		lineNum = 4
		If Left(m_olApp.Version, 1) = "9" Then
			myRDOSession.Logon()
		Else
			myRDOSession.MAPIOBJECT = m_olApp.GetNamespace("MAPI").MAPIOBJECT
		End If
		
		lineNum = 6
		' olItem.parent.StoreID names the store of the folder that currently holds the item.
		rdomailItem = GetRDOMailItem(myRDOSession, olItem.EntryId, olItem.parent.StoreID)
		
		If Not rdomailItem Is Nothing Then
			WriteToLog("MoveIt", "Grabbed Item: '" & rdomailItem.Subject & "'")
			WriteToLog("MoveIt", "Original Item: '" & olItem.Subject & "'")
			WriteToLog("MoveIt", "Is it saved: '" & olItem.Saved & "'")
			lineNum = 8
			' A folder that cannot be opened by either ID form leaves the item untouched and the
			' result False.
			myRDOFolder = GetRDOFolder(myRDOSession, olToFolderEntryId, olToFolderStoreId)
			If Not myRDOFolder Is Nothing Then
				lineNum = 16
				Dim rdoMoveWanted As Integer
				lineNum = 10
				rdoMoveWanted = GetSetting(YSUtil_GetAppTitle(), "SentOrganizer", "MoveWanted", 1)
				If rdoMoveWanted <> 0 Then
					lineNum = 11
					Call RawMove(myRDOSession, rdomailItem, myRDOFolder)
					WriteToLog("MoveIt", "Moved Item to " & myRDOFolder.FolderPath & " by " & whoMovedIt)
				Else
					lineNum = 13
					rdomailItem.CopyTo(myRDOFolder)
					WriteToLog("MoveIt", "Copied Item to " & myRDOFolder.FolderPath & " by " & whoMovedIt)
				End If
				' Reached on both the move and the copy paths.
				MoveIt = True

			Else
				WriteToLog("MoveIt", "Error occurred: Could not fetch the RDO 'Move To' folder")
			End If
			myRDOFolder = Nothing

		Else
			WriteToLog("MoveIt", "Error occurred: Could not fetch the RDO Mail Item")
		End If
		myRDOFolder = Nothing
		olNameSpace = Nothing
		Exit Function
ErrHandler: 
		' Two message boxes are shown: the failing step, then the rule that asked for the move.
		YSUtil_MsgBox("Error occurred at line " & lineNum & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.MoveIt")
		YSUtil_MsgBox("Error information: " & whoMovedIt, MsgBoxResult.Ok, "SentOrganizer.MoveIt")
		myRDOSession = Nothing
		rdomailItem = Nothing
		myRDOFolder = Nothing
		Exit Function
	End Function
	
	Private Function RawMove(ByRef myRDOSession As Redemption.RDOSession, ByRef myRDOMail As Redemption.RDOMail, ByRef myRDOFolder As Redemption.RDOFolder2) As Boolean
		
		' Moves the item to the folder.  If the move fails, the item
		' is copied to the folder and the original is deleted.
		
		On Error Resume Next
		
		Dim lineNum As Integer
		RawMove = False
		lineNum = 2
		Err.Clear()
		' When a direct move fails, the item is copied and then the original is deleted, so the
		' item ends up in the target folder either way, or stays where it was if the copy fails.
		myRDOMail.Move(myRDOFolder)
		If Err.Number Then
			YSUtil_MsgBox("Error occurred moving item.  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.RawMove")
			Err.Clear()
			' If for any reason we can't move the item, copy it instead
			' Perhaps another application has just received or generated this
			' item and hasn't finished populating it.
			myRDOMail.CopyTo(myRDOFolder)
			' Without a copy the original stays where it is, and False is returned.
			If Err.Number Then Exit Function
			
			' Remove the original...
			lineNum = 4
			' The delete argument depends on the connection. Cached-disconnected and non-Exchange
			' sessions use Delete(1) directly; otherwise Delete(2) is tried first and Delete(1) is
			' used if it raises.
			If myRDOSession.ExchangeConnectionMode = Redemption.rdoExchangeConnectionMode.olCachedDisconnected Or myRDOSession.ExchangeConnectionMode = Redemption.rdoExchangeConnectionMode.olNoExchange Then
				lineNum = 5
				myRDOMail.Delete(1)
			Else
				lineNum = 6
				Err.Clear()
				myRDOMail.Delete(2)
				If Err.Number Then
					Err.Clear()
					myRDOMail.Delete(1)
					If Err.Number Then
						YSUtil_MsgBox("Error occurred deleting item.  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.RawMove")
					End If
				End If
			End If
		End If
		
		' True is returned once the item is moved or copied, even when the delete reported an error.
		RawMove = True
		Exit Function

ErrHandler: 
		YSUtil_MsgBox("Error occurred at line " & lineNum & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.RawMove")
		RawMove = False
	End Function
	
	''' <summary>
	''' Looks the message up by entry ID alone first and, if that yields nothing, by entry and store
	''' ID together. Errors are swallowed, so Nothing means neither lookup worked.
	''' </summary>
	Private Function GetRDOMailItem(ByRef myRDOSession As Redemption.RDOSession, ByVal EntryId As String, ByVal StoreId As String) As Redemption.RDOMail
		Dim myItem As Redemption.RDOMail
		
		On Error Resume Next
		myItem = myRDOSession.GetMessageFromID(EntryId)
		If myItem Is Nothing Then
			myItem = myRDOSession.GetMessageFromID(EntryId, StoreId)
		End If
		Err.Clear()
		GetRDOMailItem = myItem
		myItem = Nothing
	End Function
	
	''' <summary>
	''' Same two-step lookup as GetRDOMailItem, but for a folder through Outlook's MAPI namespace.
	''' Nothing means neither lookup worked.
	''' </summary>
	Private Function GetOutlookFolder(ByVal EntryId As String, ByVal StoreId As String) As Outlook.MAPIFolder
		Dim myNameSpace As Outlook.NameSpace
		Dim myItem As Outlook.MAPIFolder
		
		On Error Resume Next
		myNameSpace = m_olApp.GetNamespace("MAPI")
		myItem = myNameSpace.GetFolderFromID(EntryId)
		If myItem Is Nothing Then
			myItem = myNameSpace.GetFolderFromID(EntryId, StoreId)
		End If
		Err.Clear()
		GetOutlookFolder = myItem
		myItem = Nothing
		myNameSpace = Nothing
	End Function
	
	''' <summary>
	''' Creates a new CLog for each message and files it under "SentOrganizer" with the caller's
	''' module name; nothing is kept between calls.
	''' </summary>
	Private Sub WriteToLog(ByRef moduleName As String, ByRef message As String)
		Dim log As CLog
		log = New CLog
        log.SaveMessage("SentOrganizer", moduleName, message, False)
		log = Nothing
	End Sub
	
End Class
End Namespace
