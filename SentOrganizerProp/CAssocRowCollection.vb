Option Strict Off
Option Explicit On

Imports ElnetoShared
''' <summary>
''' Rows loaded from the "SentOrganizer" settings section, one row per numeric key. Initialize must
''' run first; until then the list is Nothing and every member fails.
''' </summary>
<System.Runtime.InteropServices.ProgId("CAssocRowCollection_NET.CAssocRowCollection")> Public Class CAssocRowCollection
	
	'UPGRADE_NOTE: The Initialize method was changed from a private Sub to a public Sub.
	Public Sub Initialize()
		' Calling Initialize again discards the current rows and rebuilds them from settings.
		m_AssociateRowList = New Collection
		Load()
	End Sub
	Private Sub Class_Terminate()
		' Upon termination of the class, save the Association Row Collection.
		Save()
		'UPGRADE_NOTE: Object m_AssociateRowList may not be destroyed until it is garbage collected.
		m_AssociateRowList = Nothing
	End Sub
	
	
	Private m_AssociateRowList As Collection
	
	Public Sub Add(ByRef associateRow As CAssociateRow)
		m_AssociateRowList.Add(associateRow)
	End Sub
	
	''' <summary>
	''' Rows are added without a Collection key, so pass a 1-based position; use Find to look up by
	''' the row's Key.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As CAssociateRow
		Get
			Item = m_AssociateRowList.Item(vntIndexKey)
		End Get
	End Property
	Public ReadOnly Property count() As Integer
		Get
			count = m_AssociateRowList.Count
		End Get
	End Property
	Public Sub Remove(ByRef vntIndexKey As Object)
		m_AssociateRowList.Remove(vntIndexKey)
	End Sub
	Public Function Save() As Boolean
		
	End Function
	
	Public Function Load() As Boolean
		On Error GoTo ErrHandler
		Dim associateRow As CAssociateRow
		Dim contactNames As Collection
		Dim numberOfContacts As Integer
		Dim tagName As Collection
		Dim tmpString As String
		Dim tmpRange As Object
		Dim i As Short
		Dim parse1 As String
		Dim RowKey As Short
		Dim NumberKey As Integer
		Dim folderCount As Integer
		Dim collectionLength As Short
		Dim newRow As Boolean
		Dim iStep As Short
		Dim eidCount As Short
		Dim nameCount As Short
		Dim tagCount As Short
		Dim folderEntryIds As Collection
		Dim folderNames As Collection
		Dim folderStoreIds As Collection
		
		associateRow = Nothing
		contactNames = New Collection
		tagName = New Collection
		folderEntryIds = New Collection
		folderNames = New Collection
		folderStoreIds = New Collection
		tmpRange = GetAllSettings(CYSUtil.YSUtil_GetAppTitle, "SentOrganizer")
		If tmpRange Is Nothing Then tmpRange = New Object(-1, 1) {}
		' Setting names are read as a number followed by the field, for example "3AssocFolderName"
		' gives row key 3. Entries for one key must come together: the working collections are
		' only renewed when a new key starts, so a row found again gets whatever is being filled.
		For i = 0 To UBound(tmpRange)
			parse1 = CStr(tmpRange(i, 0) & " = " & tmpRange(i, 1) & vbCrLf)
			RowKey = InStr(parse1, "Assoc")
			If RowKey > 0 Then
				' A prefix that is not a number raises an error that ends the whole load; rows
				' added so far stay in the list.
				NumberKey = CInt(Left(parse1, RowKey - 1))
				collectionLength = m_AssociateRowList.Count
				If collectionLength = 0 Then
					newRow = True
				Else
					associateRow = Find(NumberKey)
					If associateRow Is Nothing Then
						newRow = True
					Else
						newRow = False
					End If
				End If
				
				If newRow Then
					associateRow = New CAssociateRow
					
					contactNames = New Collection
					tagName = New Collection
					folderEntryIds = New Collection
					folderNames = New Collection
					folderStoreIds = New Collection
				End If
				
				
				iStep = 10
				RowKey = InStr(parse1, "AssocContactCount")
				If RowKey <> 0 Then
					tmpString = CStr(tmpRange(i, 1))
					' Not reset for a new row, so a row without its own count entry keeps the
					' previous row's value; the same holds for folderCount.
					numberOfContacts = CInt(tmpString)
				End If
				
				iStep = 12
				RowKey = InStr(parse1, "AssocContactName")
				If RowKey <> 0 Then
					tmpString = CStr(tmpRange(i, 1))
					nameCount = contactNames.Count
					contactNames.Add(tmpString)
				End If
				
				iStep = 14
				RowKey = InStr(parse1, "AssocContactTag")
				If RowKey <> 0 Then
					tmpString = CStr(tmpRange(i, 1))
					tagCount = tagName.Count
					tagName.Add(tmpString)
				End If
				
				iStep = 16
				RowKey = InStr(parse1, "AssocFolderCount")
				If RowKey <> 0 Then
					tmpString = CStr(tmpRange(i, 1))
					folderCount = CInt(tmpString)
				End If
				
				iStep = 18
				RowKey = InStr(parse1, "AssocFolderEntryId")
				If RowKey <> 0 Then
					tmpString = CStr(tmpRange(i, 1))
					eidCount = folderEntryIds.Count
					folderEntryIds.Add(tmpString)
				End If
				
				iStep = 20
				RowKey = InStr(parse1, "AssocFolderName")
				If RowKey <> 0 Then
					tmpString = CStr(tmpRange(i, 1))
					eidCount = folderNames.Count
					folderNames.Add(tmpString)
				End If
				iStep = 22
				RowKey = InStr(parse1, "AssocStoreId")
				If RowKey <> 0 Then
					tmpString = CStr(tmpRange(i, 1))
					eidCount = folderStoreIds.Count
					folderStoreIds.Add(tmpString)
				End If
				' Reassigned on every matching entry, so the row always points at the current
				' working collections.
				associateRow.ContactCount = numberOfContacts
				associateRow.ContactNames = contactNames
				associateRow.ContactTags = tagName
				associateRow.FolderCount = folderCount
				associateRow.FolderNames = folderNames
				associateRow.FolderEntryIds = folderEntryIds
				associateRow.FolderStoreIds = folderStoreIds
				associateRow.Key = NumberKey
				
				If newRow Then
					' Added once; later entries for the same key still reach it through the shared
					' collections.
					m_AssociateRowList.Add(associateRow)
				End If
			End If
		Next 
		'UPGRADE_NOTE: Object contactNames may not be destroyed until it is garbage collected.
		contactNames = Nothing
		'UPGRADE_NOTE: Object tagName may not be destroyed until it is garbage collected.
		tagName = Nothing
		'UPGRADE_NOTE: Object folderEntryIds may not be destroyed until it is garbage collected.
		folderEntryIds = Nothing
		'UPGRADE_NOTE: Object folderNames may not be destroyed until it is garbage collected.
		folderNames = Nothing
		'UPGRADE_NOTE: Object folderStoreIds may not be destroyed until it is garbage collected.
		folderStoreIds = Nothing
		Load = True
		Exit Function
		
ErrHandler: 
		' Display a message to the user if errors are encountered.
		CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SentOrganizer.CAssociateRows.Load")
		'UPGRADE_NOTE: Object associateRow may not be destroyed until it is garbage collected.
		associateRow = Nothing
		Load = False
	End Function
	''' <summary>
	''' Linear scan from position 1; returns the first row with a matching Key, or Nothing when none
	''' matches or after an error is shown.
	''' </summary>
	Public Function Find(ByRef Key As Integer) As CAssociateRow
		On Error GoTo ErrHandler
		
		Dim scanIndex As Short
		Dim scanAssociateRow As CAssociateRow
		Dim resultAssociateRow As CAssociateRow
		
		resultAssociateRow = Nothing
		For scanIndex = 1 To m_AssociateRowList.Count
			scanAssociateRow = m_AssociateRowList.Item(scanIndex)
			If Key = m_AssociateRowList.Item(scanIndex).Key Then
				resultAssociateRow = scanAssociateRow
				Exit For
			End If
			'UPGRADE_NOTE: Object scanAssociateRow may not be destroyed until it is garbage collected.
			scanAssociateRow = Nothing
		Next 
		'UPGRADE_NOTE: Object scanAssociateRow may not be destroyed until it is garbage collected.
		scanAssociateRow = Nothing
		Find = resultAssociateRow
		Exit Function
		
ErrHandler: 
		CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SentOrganizer.CAssocRowCollection.Find")
		'UPGRADE_NOTE: Object scanAssociateRow may not be destroyed until it is garbage collected.
		scanAssociateRow = Nothing
		'UPGRADE_NOTE: Object resultAssociateRow may not be destroyed until it is garbage collected.
		resultAssociateRow = Nothing
		Find = resultAssociateRow
	End Function
End Class
