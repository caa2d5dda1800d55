<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
	Public WithEvents lblWorkingOn As System.Windows.Forms.Label
	Public WithEvents lblFolderCount As System.Windows.Forms.Label
	Public WithEvents lblStoreCount As System.Windows.Forms.Label
	Public WithEvents frameProgress As System.Windows.Forms.GroupBox
	Public WithEvents Label1 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
Me.components = New System.ComponentModel.Container()
Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
Me.frameProgress = New System.Windows.Forms.GroupBox()
Me.lblWorkingOn = New System.Windows.Forms.Label()
Me.lblFolderCount = New System.Windows.Forms.Label()
Me.lblStoreCount = New System.Windows.Forms.Label()
Me.Label1 = New System.Windows.Forms.Label()
Me.cmdCancel = New C1.Win.C1Input.C1Button()
Me.cmdHide = New C1.Win.C1Input.C1Button()
Me.frameProgress.SuspendLayout()
Me.SuspendLayout()
'
'frameProgress
'
Me.frameProgress.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
Me.frameProgress.Controls.Add(Me.lblWorkingOn)
Me.frameProgress.Controls.Add(Me.lblFolderCount)
Me.frameProgress.Controls.Add(Me.lblStoreCount)
Me.frameProgress.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.frameProgress.ForeColor = System.Drawing.Color.Black
Me.frameProgress.Location = New System.Drawing.Point(11, 70)
Me.frameProgress.Name = "frameProgress"
Me.frameProgress.Padding = New System.Windows.Forms.Padding(0)
Me.frameProgress.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.frameProgress.Size = New System.Drawing.Size(655, 91)
Me.frameProgress.TabIndex = 2
Me.frameProgress.TabStop = False
Me.frameProgress.Text = "Progress"
'
'lblWorkingOn
'
Me.lblWorkingOn.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
Me.lblWorkingOn.Cursor = System.Windows.Forms.Cursors.Default
Me.lblWorkingOn.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblWorkingOn.ForeColor = System.Drawing.Color.Black
Me.lblWorkingOn.Location = New System.Drawing.Point(8, 60)
Me.lblWorkingOn.Name = "lblWorkingOn"
Me.lblWorkingOn.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.lblWorkingOn.Size = New System.Drawing.Size(638, 28)
Me.lblWorkingOn.TabIndex = 5
Me.lblWorkingOn.Text = "Working on:"
'
'lblFolderCount
'
Me.lblFolderCount.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
Me.lblFolderCount.Cursor = System.Windows.Forms.Cursors.Default
Me.lblFolderCount.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblFolderCount.ForeColor = System.Drawing.Color.Black
Me.lblFolderCount.Location = New System.Drawing.Point(8, 40)
Me.lblFolderCount.Name = "lblFolderCount"
Me.lblFolderCount.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.lblFolderCount.Size = New System.Drawing.Size(207, 17)
Me.lblFolderCount.TabIndex = 4
Me.lblFolderCount.Text = "Folder:"
'
'lblStoreCount
'
Me.lblStoreCount.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
Me.lblStoreCount.Cursor = System.Windows.Forms.Cursors.Default
Me.lblStoreCount.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblStoreCount.ForeColor = System.Drawing.Color.Black
Me.lblStoreCount.Location = New System.Drawing.Point(8, 21)
Me.lblStoreCount.Name = "lblStoreCount"
Me.lblStoreCount.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.lblStoreCount.Size = New System.Drawing.Size(207, 17)
Me.lblStoreCount.TabIndex = 3
Me.lblStoreCount.Text = "Store: "
'
'Label1
'
Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Label1.ForeColor = System.Drawing.Color.Black
Me.Label1.Location = New System.Drawing.Point(13, 14)
Me.Label1.Name = "Label1"
Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label1.Size = New System.Drawing.Size(635, 45)
Me.Label1.TabIndex = 0
Me.Label1.Text = resources.GetString("Label1.Text")
'
'cmdCancel
'
Me.cmdCancel.Location = New System.Drawing.Point(54, 172)
Me.cmdCancel.Name = "cmdCancel"
Me.cmdCancel.Size = New System.Drawing.Size(96, 22)
Me.cmdCancel.TabIndex = 7
Me.cmdCancel.Text = "&Cancel"
Me.cmdCancel.UseVisualStyleBackColor = True
Me.cmdCancel.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
'
'cmdHide
'
Me.cmdHide.Location = New System.Drawing.Point(534, 172)
Me.cmdHide.Name = "cmdHide"
Me.cmdHide.Size = New System.Drawing.Size(96, 22)
Me.cmdHide.TabIndex = 8
Me.cmdHide.Text = "&Hide"
Me.cmdHide.UseVisualStyleBackColor = True
Me.cmdHide.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
'
'frmMain
'
Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
Me.ClientSize = New System.Drawing.Size(675, 207)
Me.Controls.Add(Me.cmdHide)
Me.Controls.Add(Me.cmdCancel)
Me.Controls.Add(Me.frameProgress)
Me.Controls.Add(Me.Label1)
Me.Cursor = System.Windows.Forms.Cursors.Default
Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.ForeColor = System.Drawing.Color.Black
Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
Me.Location = New System.Drawing.Point(4, 30)
Me.Name = "frmMain"
Me.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Text = "Sent Items Organizer"
Me.frameProgress.ResumeLayout(False)
Me.ResumeLayout(False)

End Sub
	Friend WithEvents cmdCancel As C1.Win.C1Input.C1Button
	Friend WithEvents cmdHide As C1.Win.C1Input.C1Button
#End Region 
End Class
