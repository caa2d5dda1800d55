Option Strict Off
Option Explicit On

Imports ElnetoShared
''' <summary>
''' One keyword to folder association. FolderCount is a stored number and is not kept equal to
''' FolderNames.Count.
''' </summary>
<System.Runtime.InteropServices.ProgId("CKeywordRow_NET.CKeywordRow")> Public Class CKeywordRow
	Private m_keywordNames As Collection
	Private m_contactTags As Collection
	Private m_folderCount As Integer
	Private m_folderEntryIds As Collection
	Private m_folderNames As Collection
	Private m_folderStoreIds As Collection
	Private m_contactCount As Integer
	Private m_key As Integer
	Private m_keywords As String
	''' <summary>
	''' Empty collections let callers read and Add before any setter runs.
	''' </summary>
	Private Sub Class_Initialize()
		m_keywordNames = New Collection
		m_contactTags = New Collection
		m_folderEntryIds = New Collection
		m_folderNames = New Collection
		m_folderStoreIds = New Collection
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize()
	End Sub
	
	''' <summary>
	''' Only drops this object's references; collections also held by the loader stay alive.
	''' </summary>
	Private Sub Class_Terminate()
		'UPGRADE_NOTE: Object m_keywordNames may not be destroyed until it is garbage collected.
		m_keywordNames = Nothing
		'UPGRADE_NOTE: Object m_contactTags may not be destroyed until it is garbage collected.
		m_contactTags = Nothing
		'UPGRADE_NOTE: Object m_folderEntryIds may not be destroyed until it is garbage collected.
		m_folderEntryIds = Nothing
		'UPGRADE_NOTE: Object m_folderNames may not be destroyed until it is garbage collected.
		m_folderNames = Nothing
		'UPGRADE_NOTE: Object m_folderStoreIds may not be destroyed until it is garbage collected.
		m_folderStoreIds = Nothing
	End Sub
	Protected Overrides Sub Finalize()
		Class_Terminate()
		MyBase.Finalize()
	End Sub
	
	Public Property Key() As Integer
		Get
			Key = m_key
		End Get
		Set(ByVal value As Integer)
			m_key = value
		End Set
	End Property
	
	Public Property Keywords() As String
		Get
			Keywords = m_keywords
		End Get
		Set(ByVal value As String)
			' Holds the raw value of the "Keywords" setting as one string; nothing here splits it.
			m_keywords = value
		End Set
	End Property
	
	Public Property ContactCount() As Integer
		Get
			ContactCount = m_contactCount
		End Get
		Set(ByVal value As Integer)
			m_contactCount = value
		End Set
	End Property
	
	Public Property FolderStoreIds() As Collection
		Get
			FolderStoreIds = m_folderStoreIds
		End Get
		Set(ByVal value As Collection)
			' Keeps the caller's collection itself, so later Adds by the loader show up in this
			' row.
			m_folderStoreIds = value
		End Set
	End Property
	
	Public Property FolderNames() As Collection
		Get
			FolderNames = m_folderNames
		End Get
		Set(ByVal value As Collection)
			m_folderNames = value
		End Set
	End Property
	
	Public Property FolderEntryIds() As Collection
		Get
			FolderEntryIds = m_folderEntryIds
		End Get
		Set(ByVal value As Collection)
			m_folderEntryIds = value
		End Set
	End Property
	
	Public Property FolderCount() As Integer
		Get
			FolderCount = m_folderCount
		End Get
		Set(ByVal value As Integer)
			m_folderCount = value
		End Set
	End Property
End Class
