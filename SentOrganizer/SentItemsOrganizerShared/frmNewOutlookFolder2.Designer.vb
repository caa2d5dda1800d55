Namespace SentItemsOrganizerShared
Partial Class frmNewOutlookFolder2
#Region "Windows Form Designer generated code "
	Friend WithEvents lblTitleFolderName As C1.Win.C1SuperTooltip.C1SuperLabel
	Friend WithEvents frameNewOutlookFolder As System.Windows.Forms.GroupBox
	Friend WithEvents lblNewOutlookFolderHolds As C1.Win.C1SuperTooltip.C1SuperLabel
	Friend WithEvents lblTitleFolderHolds As C1.Win.C1SuperTooltip.C1SuperLabel
	Friend WithEvents lblNewOutlookFolderParent As C1.Win.C1SuperTooltip.C1SuperLabel
	Friend WithEvents lblTitleParent As C1.Win.C1SuperTooltip.C1SuperLabel
	Friend WithEvents txtNewOutlookFolderName As C1.Win.C1Input.C1TextBox
	Friend WithEvents cmdCancel As C1.Win.C1Input.C1Button
	Friend WithEvents cmdOk As C1.Win.C1Input.C1Button
	
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNewOutlookFolder2))
		Me.frameNewOutlookFolder = New System.Windows.Forms.GroupBox()
		Me.cmdCancel = New C1.Win.C1Input.C1Button()
		Me.cmdOk = New C1.Win.C1Input.C1Button()
		Me.lblNewOutlookFolderHolds = New C1.Win.C1SuperTooltip.C1SuperLabel()
		Me.lblTitleFolderHolds = New C1.Win.C1SuperTooltip.C1SuperLabel()
		Me.lblNewOutlookFolderParent = New C1.Win.C1SuperTooltip.C1SuperLabel()
		Me.lblTitleParent = New C1.Win.C1SuperTooltip.C1SuperLabel()
		Me.txtNewOutlookFolderName = New C1.Win.C1Input.C1TextBox()
		Me.lblTitleFolderName = New C1.Win.C1SuperTooltip.C1SuperLabel()
		Me.frameNewOutlookFolder.SuspendLayout()
		CType(Me.txtNewOutlookFolderName, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'frameNewOutlookFolder
		'
		Me.frameNewOutlookFolder.AutoSize = True
		Me.frameNewOutlookFolder.Controls.Add(Me.cmdCancel)
		Me.frameNewOutlookFolder.Controls.Add(Me.cmdOk)
		Me.frameNewOutlookFolder.Controls.Add(Me.lblNewOutlookFolderHolds)
		Me.frameNewOutlookFolder.Controls.Add(Me.lblTitleFolderHolds)
		Me.frameNewOutlookFolder.Controls.Add(Me.lblNewOutlookFolderParent)
		Me.frameNewOutlookFolder.Controls.Add(Me.lblTitleParent)
		Me.frameNewOutlookFolder.Controls.Add(Me.txtNewOutlookFolderName)
		Me.frameNewOutlookFolder.Controls.Add(Me.lblTitleFolderName)
		Me.frameNewOutlookFolder.ForeColor = System.Drawing.Color.Black
		Me.frameNewOutlookFolder.Location = New System.Drawing.Point(14, 14)
		Me.frameNewOutlookFolder.Name = "frameNewOutlookFolder"
		Me.frameNewOutlookFolder.Size = New System.Drawing.Size(312, 219)
		Me.frameNewOutlookFolder.TabIndex = 0
		Me.frameNewOutlookFolder.TabStop = False
		Me.frameNewOutlookFolder.Text = "New Outlook Folder"
		'
		'cmdCancel
		'
		Me.cmdCancel.AutoSize = True
		Me.cmdCancel.Location = New System.Drawing.Point(206, 171)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(82, 27)
		Me.cmdCancel.TabIndex = 7
		Me.cmdCancel.Text = "&Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = True
		Me.cmdCancel.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
		'
		'cmdOk
		'
		Me.cmdOk.AutoSize = True
		Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.cmdOk.Location = New System.Drawing.Point(108, 171)
		Me.cmdOk.Name = "cmdOk"
		Me.cmdOk.Size = New System.Drawing.Size(82, 27)
		Me.cmdOk.TabIndex = 6
		Me.cmdOk.Text = "&Ok"
		Me.cmdOk.UseVisualStyleBackColor = True
		Me.cmdOk.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
		'
		'lblNewOutlookFolderHolds
		'
		Me.lblNewOutlookFolderHolds.AutoSize = True
		Me.lblNewOutlookFolderHolds.ForeColor = System.Drawing.Color.Black
		Me.lblNewOutlookFolderHolds.Location = New System.Drawing.Point(134, 127)
		Me.lblNewOutlookFolderHolds.Name = "lblNewOutlookFolderHolds"
		Me.lblNewOutlookFolderHolds.Size = New System.Drawing.Size(53, 19)
		Me.lblNewOutlookFolderHolds.TabIndex = 5
		Me.lblNewOutlookFolderHolds.Text = "Mail Items"
		Me.lblNewOutlookFolderHolds.UseMnemonic = True
		'
		'lblTitleFolderHolds
		'
		Me.lblTitleFolderHolds.AutoSize = True
		Me.lblTitleFolderHolds.ForeColor = System.Drawing.Color.Black
		Me.lblTitleFolderHolds.Location = New System.Drawing.Point(26, 126)
		Me.lblTitleFolderHolds.Name = "lblTitleFolderHolds"
		Me.lblTitleFolderHolds.Size = New System.Drawing.Size(66, 19)
		Me.lblTitleFolderHolds.TabIndex = 4
		Me.lblTitleFolderHolds.Text = "Folder holds:"
		Me.lblTitleFolderHolds.UseMnemonic = True
		'
		'lblNewOutlookFolderParent
		'
		Me.lblNewOutlookFolderParent.AutoSize = True
		Me.lblNewOutlookFolderParent.ForeColor = System.Drawing.Color.Black
		Me.lblNewOutlookFolderParent.Location = New System.Drawing.Point(133, 100)
		Me.lblNewOutlookFolderParent.Name = "lblNewOutlookFolderParent"
		Me.lblNewOutlookFolderParent.Size = New System.Drawing.Size(84, 19)
		Me.lblNewOutlookFolderParent.TabIndex = 3
		Me.lblNewOutlookFolderParent.Text = "Personal Folders"
		Me.lblNewOutlookFolderParent.UseMnemonic = True
		'
		'lblTitleParent
		'
		Me.lblTitleParent.AutoSize = True
		Me.lblTitleParent.ForeColor = System.Drawing.Color.Black
		Me.lblTitleParent.Location = New System.Drawing.Point(26, 100)
		Me.lblTitleParent.Name = "lblTitleParent"
		Me.lblTitleParent.Size = New System.Drawing.Size(78, 19)
		Me.lblTitleParent.TabIndex = 2
		Me.lblTitleParent.Text = "Folder's parent:"
		Me.lblTitleParent.UseMnemonic = True
		'
		'txtNewOutlookFolderName
		'
		Me.txtNewOutlookFolderName.Location = New System.Drawing.Point(22, 58)
		Me.txtNewOutlookFolderName.Name = "txtNewOutlookFolderName"
		Me.txtNewOutlookFolderName.Size = New System.Drawing.Size(272, 20)
		Me.txtNewOutlookFolderName.TabIndex = 1
		Me.txtNewOutlookFolderName.Tag = Nothing
		Me.txtNewOutlookFolderName.TextDetached = True
		'
		'lblTitleFolderName
		'
		Me.lblTitleFolderName.AutoSize = True
		Me.lblTitleFolderName.ForeColor = System.Drawing.Color.Black
		Me.lblTitleFolderName.Location = New System.Drawing.Point(20, 36)
		Me.lblTitleFolderName.Name = "lblTitleFolderName"
		Me.lblTitleFolderName.Size = New System.Drawing.Size(178, 19)
		Me.lblTitleFolderName.TabIndex = 0
		Me.lblTitleFolderName.Text = "What is the name of this new folder?"
		Me.lblTitleFolderName.UseMnemonic = True
		'
		'frmNewOutlookFolder2
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.AutoSize = True
		Me.BackColor = System.Drawing.Color.FromArgb(234, 241, 250)
		Me.ClientSize = New System.Drawing.Size(341, 241)
		Me.Controls.Add(Me.frameNewOutlookFolder)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmNewOutlookFolder2"
		Me.Text = "New Outlook Folder Name"
		Me.frameNewOutlookFolder.ResumeLayout(False)
		Me.frameNewOutlookFolder.PerformLayout()
		CType(Me.txtNewOutlookFolderName, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region 
End Class
End Namespace
