Option Strict Off
Option Explicit On
Imports ElnetoShared
Namespace SentItemsOrganizerShared
Public Module Globals
	Public Const m_section As String = "SentOrganizer"
	Public Const m_friendlyName As String = "Sent Items Organizer"
	
	'DO NOT LOCALIZE
	Public Const m_prefFolderMods As String = "FolderMods"
	Public Const m_prefFolderValue As String = "FolderValue"
	Public Const m_prefFolderCount As String = "FolderCount"
	Public Const m_prefFolderAvailable As String = "FolderAvailable"
	Public Const m_prefFolderName As String = "FolderName"
	Public Const m_prefFolderEntryId As String = "FolderEntryId"
	Public Const m_prefFolderStoreId As String = "FolderStoreId"
	Public Const m_prefAssocFolderCount As String = "AssocFolderCount"
	Public Const m_prefAssocContactCount As String = "AssocContactCount"
	Public Const m_prefKeywordFolderCount As String = "KeywordFolderCount"
	
	'Form modes...SentItemsOrganizer is in the confirmation mode and if it's
	'been disabled, it goes into the "no-op" mode
	Public Const m_confirmationMode As Integer = 1
	Public Const m_keywordMode As Integer = 2
	Public Const m_associateContactsMode As Integer = 3
	Public Const m_doNothingMode As Integer = 0
	
	Public m_sentItemsFolderEntryId As String
	Public m_sentItemsFolderStoreId As String
	Public m_sentItemsFolderName As String
	
	Public m_queuedItems As Collection
	Public m_queueIt As Boolean
	
	'DESCRIPTION:  This function returns the parent chain
	'used to describe an Outlook folder.  Ie if an Outlook folder has
	'the following parents:
	'
	'|Personal Folders
	'|   |Inbox
	'|       |Hostile EMails
	'|           |Offensive
	'|               |Political
	'|                   |Campaign Ads
	'
	'you get "Personal Folders\Inbox\Hostile EMails\Offensive\Political\Campaign Ads".
	'
	'INPUTS:
	'  olAppVersion - this is used to test to see what Outlook version the user is running.
	'     You usually get this from Outlook.Version
	'
	'OUTPUTS:
	'  Returns "" if error occurs, otherwise a string result.
	'
	'KNOWN MODULES THAT USE THIS:
	'  SentItemsOrganizer
	
	Public Function GetFullOutlookPath(ByRef olAppVersion As String, ByRef olFolderItem As Object) As String
		On Error GoTo ErrorHandler
		
		Dim parentFolder As String
		
		' Stays "" when the object is not a folder or when an error is handled before a path is
		' built.
		GetFullOutlookPath = ""
		
		If olFolderItem.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olFolder Then
			
			' Versions starting with "1" read FolderPath directly, and all others walk up the
			' parent chain.
			If Left(olAppVersion, 1) = "1" Then
				'FolderPath returns where the folder resides in the hiearchy
				parentFolder = olFolderItem.folderPath
				' Strips every leading backslash, so "\\Personal Folders\Inbox" becomes "Personal
				' Folders\Inbox".
				While Left(parentFolder, 1) = "\"
					parentFolder = Right(parentFolder, Len(parentFolder) - 1)
				End While
				
			ElseIf olFolderItem.parent.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olFolder Then
				' Recursion stops at the first folder whose parent is not a folder, and that
				' folder's name begins the path.
				parentFolder = GetFullOutlookPath(olAppVersion, olFolderItem.parent) & "\" & CYSUtil.YSUtil_NormalizePath(olFolderItem.Name, "-")
			Else
				parentFolder = CYSUtil.YSUtil_NormalizePath(olFolderItem.Name, "-")
			End If
			GetFullOutlookPath = parentFolder
		End If
		
		Exit Function
		
ErrorHandler: 
		CYSUtil.YSUtil_MsgBox("Error occurred at line " & CStr(Erl()) & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.GetFullOutlookPath")
	End Function
	
	Public Function GetRDOFolder(ByRef myRDOSession As Redemption.RDOSession, ByRef EntryId As String, ByRef StoreId As String) As Redemption.RDOFolder
		On Error Resume Next
		' quick wrapper function for incompatible Redemption object
		
		Dim myRDOFolder As Redemption.RDOFolder
		
		' A raised error is swallowed and leaves the folder Nothing, so the store-qualified lookup
		' runs only after the entry id alone fails.
		myRDOFolder = myRDOSession.GetFolderFromID(EntryId)
		If myRDOFolder Is Nothing Then
			myRDOFolder = myRDOSession.GetFolderFromID(EntryId, StoreId)
		End If
		' Callers see no error, and a folder that cannot be found either way comes back as
		' Nothing.
		Err.Clear()
		GetRDOFolder = myRDOFolder
		myRDOFolder = Nothing
	End Function
	
	' Every node of a tree, each parent before its children, as one list: a loop over the
	' folders of the whole tree and not only its store nodes.
	Public Function AllNodes(ByVal nodes As System.Windows.Forms.TreeNodeCollection) As List(Of System.Windows.Forms.TreeNode)
		AllNodes = New List(Of System.Windows.Forms.TreeNode)
		For Each node As System.Windows.Forms.TreeNode In nodes
			AllNodes.Add(node)
			AllNodes.AddRange(Globals.AllNodes(node.Nodes))
		Next
	End Function
End Module
End Namespace
