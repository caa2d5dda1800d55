' Runs the index update from a form: loading applies a saved process priority and stores the form
' in m_frmUpdateIndex, and the first Shown event starts BuildIndex. Hiding records
' UpdateIndexVisible as 0, and closing clears m_keepGoing and m_frmUpdateIndex.
#If DEV <> 1 Then
Option Explicit On
#End If

Friend Class frmMain
    Inherits System.Windows.Forms.Form
	
	Public Sub CloseMe()
		Call SaveSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "SentOrganizer", "UpdateIndexVisible", 0)
		Me.Visible = False
		' Closing goes through the Cancel handler so m_keepGoing is cleared before the form
		' closes.
		cmdCancel_Click(cmdCancel, New System.EventArgs())
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		m_keepGoing = False
		Me.Close()
	End Sub
	
	Private Sub cmdHide_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHide.Click
		On Error GoTo cmdHide_Error
		Call SaveSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "SentOrganizer", "UpdateIndexVisible", 0)
		Me.Visible = False
		Exit Sub
cmdHide_Error: 
		Call MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OKCancel + MsgBoxStyle.DefaultButton1, "SentOrganizer.UpdateIndex.cmdHide")
        Exit Sub
	End Sub
	
	Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim myStr As String
		myStr = GetSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "SentOrganizer", "ProcessPriority", "Idle")
		Dim tempPriority As ProcessPriority.ProcessPriorities
		' A missing setting defaults to "Idle"; any unrecognised text falls through to
		' below-normal, the same as "Low". For example, "High" gives ppAboveNormal.
		If myStr = "Idle" Then
			tempPriority = ProcessPriority.ProcessPriorities.ppIdle
		ElseIf myStr = "Low" Then 
			tempPriority = ProcessPriority.ProcessPriorities.ppBelowNormal
		ElseIf myStr = "Normal" Then 
			tempPriority = ProcessPriority.ProcessPriorities.ppNormal
		ElseIf myStr = "High" Then 
			tempPriority = ProcessPriority.ProcessPriorities.ppAboveNormal
		Else
			tempPriority = ProcessPriority.ProcessPriorities.ppBelowNormal
		End If
		Call ProcessPriority.ProcessPrioritySet(0, Me.Handle.ToInt32, tempPriority)
		' FormClosed sets this back to Nothing.
		m_frmUpdateIndex = Me
	End Sub
	
	Private Sub frmMain_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        m_frmUpdateIndex = Nothing
    End Sub

    Private Sub frmMain_Shown(sender As System.Object, e As System.EventArgs) Handles MyBase.Shown
        ' Shown fires once, so BuildIndex starts after the window first appears.
        BuildIndex()
    End Sub
End Class
