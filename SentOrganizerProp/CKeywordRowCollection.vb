Option Strict Off
Option Explicit On

Imports ElnetoShared
''' <summary>
''' Keyword rows loaded from the same "SentOrganizer" settings section, one per numeric key.
''' Initialize must run first; until then every member fails on a Nothing list.
''' </summary>
<System.Runtime.InteropServices.ProgId("CKeywordRowCollection_NET.CKeywordRowCollection")> Public Class CKeywordRowCollection
	
	'UPGRADE_NOTE: The Initialize method was changed from a private Sub to a public Sub.
	Public Sub Initialize()
		m_KeywordRowList = New Collection
		Load()
	End Sub
	Private Sub Class_Terminate()
		' Upon termination of the class, save the Keyword Row Collection.
		Save()
		'UPGRADE_NOTE: Object m_KeywordRowList may not be destroyed until it is garbage collected.
		m_KeywordRowList = Nothing
	End Sub
	
	
	Private m_KeywordRowList As Collection
	
	Public Sub Add(ByRef keywordRow As CKeywordRow)
		m_KeywordRowList.Add(keywordRow)
	End Sub
	
	''' <summary>
	''' Rows are stored without a Collection key, so pass a 1-based position; Find looks up by Key.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As CKeywordRow
		Get
			Item = m_KeywordRowList.Item(vntIndexKey)
		End Get
	End Property
	Public ReadOnly Property count() As Integer
		Get
			count = m_KeywordRowList.Count
		End Get
	End Property
	Public Sub Remove(ByRef vntIndexKey As Object)
		m_KeywordRowList.Remove(vntIndexKey)
	End Sub
	Public Function Save() As Boolean
	End Function
	
	Public Function Load() As Boolean
		On Error GoTo ErrHandler
		Dim keywordRow As CKeywordRow
		Dim tmpString As String
		Dim tmpRange As Object
		Dim NumberKey As String
		Dim i As Short
		Dim parse1 As String
		Dim RowKey As Short
		Dim Key As Integer
		Dim Keywords As String
		Dim collectionLength As Short
		Dim newRow As Boolean
		Dim folderCount As Short
		Dim iStep As Short
		Dim folderEntryIds As Collection
		Dim folderNames As Collection
		Dim folderStoreIds As Collection
		'UPGRADE_NOTE: Object keywordRow may not be destroyed until it is garbage collected.
		keywordRow = Nothing
		Keywords = ""
		' iStep is a step marker, not a count; its last value is reported in the error
		' message to show where Load stopped.
		iStep = 2
		folderEntryIds = New Collection
		folderNames = New Collection
		folderStoreIds = New Collection
		tmpRange = GetAllSettings(CYSUtil.YSUtil_GetAppTitle, "SentOrganizer")
		If tmpRange Is Nothing Then tmpRange = New Object(-1, 1) {}
		iStep = 4
		iStep = 6
		For i = 0 To UBound(tmpRange)
			iStep = 8
			parse1 = CStr(tmpRange(i, 0) & " = " & tmpRange(i, 1) & vbCrLf)
			iStep = 10
			RowKey = InStr(parse1, "Keyword")
			If RowKey > 0 Then
				iStep = 12
				NumberKey = Left(parse1, RowKey - 1)
				' Names without a numeric prefix are skipped instead of ending the load, for
				' example a bare "Keywords" gives an empty prefix.
				If Not IsNumeric(NumberKey) Then GoTo nextLine
				Key = CInt(NumberKey)
				iStep = 14
				collectionLength = m_KeywordRowList.Count
				If collectionLength = 0 Then
					newRow = True
				Else
					iStep = 16
					keywordRow = Find(Key)
					If keywordRow Is Nothing Then
						newRow = True
					Else
						newRow = False
					End If
				End If
				iStep = 18
				' Entries of one key must come together; the working collections are renewed only
				' when a new key starts.
				If newRow Then
					keywordRow = New CKeywordRow
					folderEntryIds = New Collection
					folderNames = New Collection
					folderStoreIds = New Collection
				End If
				
				iStep = 20
				RowKey = InStr(CStr(tmpRange(i, 0)), "Keywords")
				If RowKey <> 0 Then
					tmpString = CStr(tmpRange(i, 1))
					' Keywords and folderCount are not reset for a new row, so a row without its
					' own entry keeps the previous row's value.
					Keywords = tmpString
				End If
				
				iStep = 26
				RowKey = InStr(parse1, "KeywordFolderCount")
				If RowKey <> 0 Then
					tmpString = CStr(tmpRange(i, 1))
					' A value above 32767 or not numeric raises an error that ends the load.
					folderCount = CShort(tmpString)
				End If
				
				iStep = 28
				RowKey = InStr(parse1, "KeywordFolderEntryId")
				If RowKey <> 0 Then
					tmpString = CStr(tmpRange(i, 1))
					collectionLength = folderEntryIds.Count
					folderEntryIds.Add(tmpString)
				End If
				
				iStep = 30
				RowKey = InStr(parse1, "KeywordFolderName")
				If RowKey <> 0 Then
					tmpString = CStr(tmpRange(i, 1))
					collectionLength = folderNames.Count
					folderNames.Add(tmpString)
				End If
				
				iStep = 32
				RowKey = InStr(parse1, "KeywordStoreId")
				If RowKey <> 0 Then
					tmpString = CStr(tmpRange(i, 1))
					collectionLength = folderStoreIds.Count
					folderStoreIds.Add(tmpString)
				End If
				iStep = 34
				' Reassigned on every entry, so the row points at the current working collections;
				' it is added to the list only once.
				keywordRow.Keywords = Keywords
				keywordRow.FolderCount = folderCount
				keywordRow.FolderNames = folderNames
				keywordRow.FolderEntryIds = folderEntryIds
				keywordRow.FolderStoreIds = folderStoreIds
				keywordRow.Key = Key
				If newRow Then
					iStep = 36
					m_KeywordRowList.Add(keywordRow)
				End If
			End If
nextLine: 
		Next 
		iStep = 38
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
		CYSUtil.YSUtil_MsgBox("Error occurred at line " & CStr(iStep) & ".  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SentOrganizer.CKeywordRows.Load")
	End Function
	''' <summary>
	''' Linear scan from position 1; returns the first matching row, or Nothing.
	''' </summary>
	Public Function Find(ByRef key As Integer) As CKeywordRow
		On Error GoTo ErrHandler
		
		Dim scanIndex As Short
		Dim scanKeywordRow As CKeywordRow
		Dim resultKeywordRow As CKeywordRow
		
		resultKeywordRow = Nothing
		For scanIndex = 1 To m_KeywordRowList.Count
			scanKeywordRow = m_KeywordRowList.Item(scanIndex)
			If key = m_KeywordRowList.Item(scanIndex).key Then
				resultKeywordRow = scanKeywordRow
				Exit For
			End If
			'UPGRADE_NOTE: Object scanKeywordRow may not be destroyed until it is garbage collected.
			scanKeywordRow = Nothing
		Next 
		'UPGRADE_NOTE: Object scanKeywordRow may not be destroyed until it is garbage collected.
		scanKeywordRow = Nothing
		Find = resultKeywordRow
		Exit Function
		
ErrHandler: 
		CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SentOrganizer.CKeywordRowCollection.Find")
		'UPGRADE_NOTE: Object scanKeywordRow may not be destroyed until it is garbage collected.
		scanKeywordRow = Nothing
		'UPGRADE_NOTE: Object resultKeywordRow may not be destroyed until it is garbage collected.
		resultKeywordRow = Nothing
		Find = resultKeywordRow
	End Function
End Class
