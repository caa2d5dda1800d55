Imports ElnetoShared

''' <summary>
''' Loads the stored advanced options into its controls when it opens, and writes them back only
''' when OK is pressed.
''' </summary>
Friend Class frmAdvancedOptions
    Inherits System.Windows.Forms.Form
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Closing here saves nothing, so any edits are dropped.
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        ' Each check state is stored as its integer as text, under the same keys that Load reads
        ' back with CShort.
        SaveSetting(CYSUtil.YSUtil_GetAppTitle, "SentOrganizer", "OverrideSendButton", CStr(CInt(chkOverrideSendButton.CheckState)))
        SaveSetting(CYSUtil.YSUtil_GetAppTitle, "SentOrganizer", "MoveWanted", CStr(CInt(chkMoveWanted.CheckState)))
        SaveSetting(CYSUtil.YSUtil_GetAppTitle, "SentOrganizer", "IndexPublicFoldersWanted", CStr(CInt(chkIndexPublicFoldersWanted.CheckState)))
        ' Priority is stored by its display name, and Load puts that name back into the combo's
        ' text.
        SaveSetting(CYSUtil.YSUtil_GetAppTitle, "SentOrganizer", "ProcessPriority", cboPriority.Text)
        SaveSetting(CYSUtil.YSUtil_GetAppTitle, "SentOrganizer", "DelayLength", txtDelayLength.Text)
        Me.Close()
    End Sub

    Private Sub frmAdvancedOptions_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' If nothing has been saved yet, send-button override and moving start checked, and
        ' public-folder indexing starts unchecked.
        chkOverrideSendButton.CheckState = CShort(GetSetting(CYSUtil.YSUtil_GetAppTitle, "SentOrganizer", "OverrideSendButton", CStr(1)))
        chkMoveWanted.CheckState = CShort(GetSetting(CYSUtil.YSUtil_GetAppTitle, "SentOrganizer", "MoveWanted", CStr(1)))
        chkIndexPublicFoldersWanted.CheckState = CShort(GetSetting(CYSUtil.YSUtil_GetAppTitle, "SentOrganizer", "IndexPublicFoldersWanted", CStr(0)))
        ' Clearing first keeps the four priority entries from repeating.
        cboPriority.Items.Clear()
        cboPriority.Items.Add("Idle")
        cboPriority.Items.Add("Low")
        cboPriority.Items.Add("Normal")
        cboPriority.Items.Add("High")
        cboPriority.Text = GetSetting(CYSUtil.YSUtil_GetAppTitle, "SentOrganizer", "ProcessPriority", "Idle")
        ' The delay defaults to "1000" when none has been saved.
        txtDelayLength.Text = GetSetting(CYSUtil.YSUtil_GetAppTitle, "SentOrganizer", "DelayLength", "1000")
    End Sub
End Class
