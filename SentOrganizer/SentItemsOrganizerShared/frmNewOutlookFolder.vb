' Asks the user for a new folder name in a modal dialog whose labels show the caller-supplied
' folder type and parent. The caller sets FolderTypeName and FolderParentName, then calls ShowIt,
' which blocks until OK or Cancel closes the form and returns the stored name.
#Region "Option Statements"

Option Strict On
Option Explicit On

#End Region

#Region "Imports Statements"

#End Region

Namespace SentItemsOrganizerShared
Public Class frmNewOutlookFolder

#Region "Private Declarations"

	Private m_folderParentName As String
	Private m_folderTypeName As String
	Private m_newOutlookFolderName As String

#End Region

	Public Sub New()
		MyBase.New()
	End Sub

#Region "Public Properties"
	Public Property NewOutlookFolderName() As String
		Get
			Return m_newOutlookFolderName
		End Get
		Set(ByVal Value As String)
			m_newOutlookFolderName = Value
		End Set
	End Property

	Public Property FolderParentName() As String
		Get
			Return m_folderParentName
		End Get
		Set(ByVal Value As String)
			m_folderParentName = Value
		End Set
	End Property

	Public Property FolderTypeName() As String
		Get
			Return m_folderTypeName
		End Get
		Set(ByVal Value As String)
			m_folderTypeName = Value
		End Set
	End Property

#End Region

#Region "Control Event Handlers"

	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		' Clearing the name here is what makes ShowIt return an empty string on Cancel.
		m_newOutlookFolderName = ""

		'Close this form target.
		Me.Close()
	End Sub

	''' <summary>
	''' Closing the window by any route other than OK or Cancel returns whatever the field already
	''' held, which is Nothing if it was never set.
	''' </summary>
	Public Function ShowIt() As String
		Me.ShowDialog()

		Return m_newOutlookFolderName
	End Function

	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click

		m_newOutlookFolderName = txtNewOutlookFolderName.Text

		'Close this form target.
		Me.Close()
	End Sub

	Public Sub Terminate()
		Me.Close()
	End Sub

#End Region

	Private Sub frmNewOutlookFolder_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		InitializeComponent()
		' Labels are filled only when the form loads, so both properties must be set before
		' ShowIt.
		lblNewOutlookFolderHolds.Text = m_folderTypeName
		lblNewOutlookFolderParent.Text = m_folderParentName
	End Sub

End Class
End Namespace
