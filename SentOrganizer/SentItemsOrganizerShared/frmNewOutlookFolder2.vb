' Modal dialog that asks the user for the name of a new folder. The caller sets FolderParentName
' and FolderTypeName, then calls ShowIt, which blocks until OK or Cancel closes the form. It then
' returns the typed name, or "" after Cancel.
Option Strict Off
Option Explicit On
Namespace SentItemsOrganizerShared
Partial Public Class frmNewOutlookFolder2
	Inherits System.Windows.Forms.Form
	
	Private m_folderParentName As String
	Private m_folderTypeName As String
	''' <summary>
	''' Result that ShowIt returns: set from the text box by OK and cleared by Cancel.
	''' </summary>
	Private m_newOutlookFolderName As String
	
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	
	Public Property FolderParentName() As String
		Get
			FolderParentName = m_folderParentName
		End Get
		Set(ByVal Value As String)
			m_folderParentName = Value
		End Set
	End Property
	
	
	Public Property FolderTypeName() As String
		Get
			FolderTypeName = m_folderTypeName
		End Get
		Set(ByVal Value As String)
			m_folderTypeName = Value
		End Set
	End Property
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		'User has canceled, so assume no folder selected
		m_newOutlookFolderName = ""
		Me.Close()
	End Sub
	
	Public Function ShowIt() As String
		Me.ShowDialog()
		' Read only after ShowDialog returns, so it holds whatever the button that closed the form
		' stored.
		ShowIt = m_newOutlookFolderName
	End Function
	
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		'Get the settings and save them
		
		m_newOutlookFolderName = txtNewOutlookFolderName.Text
		
		Me.Close()
	End Sub
	
	Public Sub Terminate()
		Me.Close()
	End Sub
	
	Private Sub frmNewOutlookFolder2_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' The labels are filled once, at Load, so both properties must be set before ShowIt is
		' called.
		lblNewOutlookFolderHolds.Text = m_folderTypeName
		lblNewOutlookFolderParent.Text = m_folderParentName
	End Sub
End Class
End Namespace
