<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKeyword
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents lstFolderNames As System.Windows.Forms.ListBox
	Public WithEvents KeywordNames As System.Windows.Forms.TextBox
	Public WithEvents FolderLabel1 As System.Windows.Forms.Label
	Public WithEvents KeywordLabel As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmKeyword))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.Frame1 = New System.Windows.Forms.GroupBox
		Me.ChooseFolderButton = New C1.Win.C1Input.C1Button
		Me.cmdCancel = New C1.Win.C1Input.C1Button
		Me.cmdOk = New C1.Win.C1Input.C1Button
		Me.lstFolderNames = New System.Windows.Forms.ListBox
		Me.KeywordNames = New System.Windows.Forms.TextBox
		Me.FolderLabel1 = New System.Windows.Forms.Label
		Me.KeywordLabel = New System.Windows.Forms.Label
		Me.Label1 = New System.Windows.Forms.Label
		Me.Frame1.SuspendLayout()
		Me.SuspendLayout()
		'
		'Frame1
		'
		Me.Frame1.AutoSize = True
		Me.Frame1.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
		Me.Frame1.Controls.Add(Me.ChooseFolderButton)
		Me.Frame1.Controls.Add(Me.cmdCancel)
		Me.Frame1.Controls.Add(Me.cmdOk)
		Me.Frame1.Controls.Add(Me.lstFolderNames)
		Me.Frame1.Controls.Add(Me.KeywordNames)
		Me.Frame1.Controls.Add(Me.FolderLabel1)
		Me.Frame1.Controls.Add(Me.KeywordLabel)
		Me.Frame1.Controls.Add(Me.Label1)
		Me.Frame1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Frame1.ForeColor = System.Drawing.Color.Black
		Me.Frame1.Location = New System.Drawing.Point(7, 10)
		Me.Frame1.Name = "Frame1"
		Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame1.Size = New System.Drawing.Size(558, 248)
		Me.Frame1.TabIndex = 0
		Me.Frame1.TabStop = False
		Me.Frame1.Text = "Associate Keywords"
		'
		'ChooseFolderButton
		'
		Me.ChooseFolderButton.AutoSize = True
		Me.ChooseFolderButton.Location = New System.Drawing.Point(372, 150)
		Me.ChooseFolderButton.Name = "ChooseFolderButton"
		Me.ChooseFolderButton.Size = New System.Drawing.Size(175, 27)
		Me.ChooseFolderButton.TabIndex = 2
		Me.ChooseFolderButton.Text = "Choose &Outlook Folder..."
		Me.ChooseFolderButton.UseVisualStyleBackColor = True
		Me.ChooseFolderButton.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
		'
		'cmdCancel
		'
		Me.cmdCancel.AutoSize = True
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Location = New System.Drawing.Point(299, 202)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(90, 27)
		Me.cmdCancel.TabIndex = 4
		Me.cmdCancel.Text = "&Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = True
		Me.cmdCancel.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
		'
		'cmdOk
		'
		Me.cmdOk.AutoSize = True
		Me.cmdOk.Location = New System.Drawing.Point(187, 202)
		Me.cmdOk.Name = "cmdOk"
		Me.cmdOk.Size = New System.Drawing.Size(90, 27)
		Me.cmdOk.TabIndex = 3
		Me.cmdOk.Text = "&Ok"
		Me.cmdOk.UseVisualStyleBackColor = True
		Me.cmdOk.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
		'
		'lstFolderNames
		'
		Me.lstFolderNames.BackColor = System.Drawing.SystemColors.Window
		Me.lstFolderNames.Cursor = System.Windows.Forms.Cursors.Default
		Me.lstFolderNames.Enabled = False
		Me.lstFolderNames.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lstFolderNames.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lstFolderNames.Location = New System.Drawing.Point(22, 121)
		Me.lstFolderNames.Name = "lstFolderNames"
		Me.lstFolderNames.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lstFolderNames.Size = New System.Drawing.Size(523, 17)
		Me.lstFolderNames.TabIndex = 1
		'
		'KeywordNames
		'
		Me.KeywordNames.AcceptsReturn = True
		Me.KeywordNames.BackColor = System.Drawing.SystemColors.Window
		Me.KeywordNames.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.KeywordNames.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.KeywordNames.ForeColor = System.Drawing.SystemColors.WindowText
		Me.KeywordNames.Location = New System.Drawing.Point(22, 43)
		Me.KeywordNames.MaxLength = 0
		Me.KeywordNames.Name = "KeywordNames"
		Me.KeywordNames.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.KeywordNames.Size = New System.Drawing.Size(523, 20)
		Me.KeywordNames.TabIndex = 0
		'
		'FolderLabel1
		'
		Me.FolderLabel1.AutoSize = True
		Me.FolderLabel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
		Me.FolderLabel1.Cursor = System.Windows.Forms.Cursors.Default
		Me.FolderLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FolderLabel1.ForeColor = System.Drawing.Color.Black
		Me.FolderLabel1.Location = New System.Drawing.Point(22, 101)
		Me.FolderLabel1.Name = "FolderLabel1"
		Me.FolderLabel1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FolderLabel1.Size = New System.Drawing.Size(39, 13)
		Me.FolderLabel1.TabIndex = 8
		Me.FolderLabel1.Text = "Folder:"
		'
		'KeywordLabel
		'
		Me.KeywordLabel.AutoSize = True
		Me.KeywordLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
		Me.KeywordLabel.Cursor = System.Windows.Forms.Cursors.Default
		Me.KeywordLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.KeywordLabel.ForeColor = System.Drawing.Color.Black
		Me.KeywordLabel.Location = New System.Drawing.Point(22, 23)
		Me.KeywordLabel.Name = "KeywordLabel"
		Me.KeywordLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.KeywordLabel.Size = New System.Drawing.Size(56, 13)
		Me.KeywordLabel.TabIndex = 7
		Me.KeywordLabel.Text = "Keywords:"
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.ForeColor = System.Drawing.Color.Black
		Me.Label1.Location = New System.Drawing.Point(288, 70)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(169, 13)
		Me.Label1.TabIndex = 6
		Me.Label1.Text = "Separate keywords with a comma."
		'
		'frmKeyword
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.AutoSize = True
		Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
		Me.ClientSize = New System.Drawing.Size(574, 260)
		Me.Controls.Add(Me.Frame1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(4, 23)
		Me.Name = "frmKeyword"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text = "Associate Keywords"
		Me.Frame1.ResumeLayout(False)
		Me.Frame1.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents cmdCancel As C1.Win.C1Input.C1Button
	Friend WithEvents cmdOk As C1.Win.C1Input.C1Button
	Friend WithEvents ChooseFolderButton As C1.Win.C1Input.C1Button
#End Region 
End Class
