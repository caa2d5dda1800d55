<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOverrides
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
	Public WithEvents txtFromOutlookFolder5 As System.Windows.Forms.TextBox
	Public WithEvents txtFromAccount5 As System.Windows.Forms.TextBox
	Public WithEvents txtFromOutlookFolder4 As System.Windows.Forms.TextBox
	Public WithEvents txtFromAccount4 As System.Windows.Forms.TextBox
	Public WithEvents txtFromOutlookFolder3 As System.Windows.Forms.TextBox
	Public WithEvents txtFromAccount3 As System.Windows.Forms.TextBox
	Public WithEvents txtFromOutlookFolder2 As System.Windows.Forms.TextBox
	Public WithEvents txtFromAccount2 As System.Windows.Forms.TextBox
	Public WithEvents txtFromOutlookFolder1 As System.Windows.Forms.TextBox
	Public WithEvents txtFromAccount1 As System.Windows.Forms.TextBox
	Public WithEvents lblFolder5 As System.Windows.Forms.Label
	Public WithEvents lblFromAccount5 As System.Windows.Forms.Label
	Public WithEvents lblFolder4 As System.Windows.Forms.Label
	Public WithEvents lblFromAccount4 As System.Windows.Forms.Label
	Public WithEvents lblFolder3 As System.Windows.Forms.Label
	Public WithEvents lblFromAccount3 As System.Windows.Forms.Label
	Public WithEvents lblFolder2 As System.Windows.Forms.Label
	Public WithEvents lblFromAccount2 As System.Windows.Forms.Label
	Public WithEvents lblFolder1 As System.Windows.Forms.Label
	Public WithEvents lblFromAccount1 As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdFromChooseOutlook5 As C1.Win.C1Input.C1Button
    Friend WithEvents cmdFromChooseOutlook4 As C1.Win.C1Input.C1Button
    Friend WithEvents cmdFromChooseOutlook3 As C1.Win.C1Input.C1Button
    Friend WithEvents cmdFromChooseOutlook2 As C1.Win.C1Input.C1Button
    Friend WithEvents cmdFromChooseOutlook1 As C1.Win.C1Input.C1Button
    Friend WithEvents cmdCancel As C1.Win.C1Input.C1Button
    Friend WithEvents cmdOk As C1.Win.C1Input.C1Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOverrides))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.cmdFromChooseOutlook5 = New C1.Win.C1Input.C1Button
        Me.cmdFromChooseOutlook4 = New C1.Win.C1Input.C1Button
        Me.cmdFromChooseOutlook3 = New C1.Win.C1Input.C1Button
        Me.cmdFromChooseOutlook2 = New C1.Win.C1Input.C1Button
        Me.cmdFromChooseOutlook1 = New C1.Win.C1Input.C1Button
        Me.txtFromOutlookFolder5 = New System.Windows.Forms.TextBox
        Me.txtFromAccount5 = New System.Windows.Forms.TextBox
        Me.txtFromOutlookFolder4 = New System.Windows.Forms.TextBox
        Me.txtFromAccount4 = New System.Windows.Forms.TextBox
        Me.txtFromOutlookFolder3 = New System.Windows.Forms.TextBox
        Me.txtFromAccount3 = New System.Windows.Forms.TextBox
        Me.txtFromOutlookFolder2 = New System.Windows.Forms.TextBox
        Me.txtFromAccount2 = New System.Windows.Forms.TextBox
        Me.txtFromOutlookFolder1 = New System.Windows.Forms.TextBox
        Me.txtFromAccount1 = New System.Windows.Forms.TextBox
        Me.lblFolder5 = New System.Windows.Forms.Label
        Me.lblFromAccount5 = New System.Windows.Forms.Label
        Me.lblFolder4 = New System.Windows.Forms.Label
        Me.lblFromAccount4 = New System.Windows.Forms.Label
        Me.lblFolder3 = New System.Windows.Forms.Label
        Me.lblFromAccount3 = New System.Windows.Forms.Label
        Me.lblFolder2 = New System.Windows.Forms.Label
        Me.lblFromAccount2 = New System.Windows.Forms.Label
        Me.lblFolder1 = New System.Windows.Forms.Label
        Me.lblFromAccount1 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdCancel = New C1.Win.C1Input.C1Button
        Me.cmdOk = New C1.Win.C1Input.C1Button
        Me.Frame1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Frame1
        '
        Me.Frame1.AutoSize = True
        Me.Frame1.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Frame1.Controls.Add(Me.cmdFromChooseOutlook5)
        Me.Frame1.Controls.Add(Me.cmdFromChooseOutlook4)
        Me.Frame1.Controls.Add(Me.cmdFromChooseOutlook3)
        Me.Frame1.Controls.Add(Me.cmdFromChooseOutlook2)
        Me.Frame1.Controls.Add(Me.cmdFromChooseOutlook1)
        Me.Frame1.Controls.Add(Me.txtFromOutlookFolder5)
        Me.Frame1.Controls.Add(Me.txtFromAccount5)
        Me.Frame1.Controls.Add(Me.txtFromOutlookFolder4)
        Me.Frame1.Controls.Add(Me.txtFromAccount4)
        Me.Frame1.Controls.Add(Me.txtFromOutlookFolder3)
        Me.Frame1.Controls.Add(Me.txtFromAccount3)
        Me.Frame1.Controls.Add(Me.txtFromOutlookFolder2)
        Me.Frame1.Controls.Add(Me.txtFromAccount2)
        Me.Frame1.Controls.Add(Me.txtFromOutlookFolder1)
        Me.Frame1.Controls.Add(Me.txtFromAccount1)
        Me.Frame1.Controls.Add(Me.lblFolder5)
        Me.Frame1.Controls.Add(Me.lblFromAccount5)
        Me.Frame1.Controls.Add(Me.lblFolder4)
        Me.Frame1.Controls.Add(Me.lblFromAccount4)
        Me.Frame1.Controls.Add(Me.lblFolder3)
        Me.Frame1.Controls.Add(Me.lblFromAccount3)
        Me.Frame1.Controls.Add(Me.lblFolder2)
        Me.Frame1.Controls.Add(Me.lblFromAccount2)
        Me.Frame1.Controls.Add(Me.lblFolder1)
        Me.Frame1.Controls.Add(Me.lblFromAccount1)
        Me.Frame1.Controls.Add(Me.Label1)
        Me.Frame1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.ForeColor = System.Drawing.Color.Black
        Me.Frame1.Location = New System.Drawing.Point(6, 5)
        Me.Frame1.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(460, 368)
        Me.Frame1.TabIndex = 0
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Manage Overrides"
        '
        'cmdFromChooseOutlook5
        '
        Me.cmdFromChooseOutlook5.AutoSize = True
        Me.cmdFromChooseOutlook5.Location = New System.Drawing.Point(305, 329)
        Me.cmdFromChooseOutlook5.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cmdFromChooseOutlook5.Name = "cmdFromChooseOutlook5"
        Me.cmdFromChooseOutlook5.Size = New System.Drawing.Size(134, 24)
        Me.cmdFromChooseOutlook5.TabIndex = 14
        Me.cmdFromChooseOutlook5.Text = "Choose &Outlook Folder..."
        Me.cmdFromChooseOutlook5.UseVisualStyleBackColor = True
        Me.cmdFromChooseOutlook5.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdFromChooseOutlook4
        '
        Me.cmdFromChooseOutlook4.AutoSize = True
        Me.cmdFromChooseOutlook4.Location = New System.Drawing.Point(305, 266)
        Me.cmdFromChooseOutlook4.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cmdFromChooseOutlook4.Name = "cmdFromChooseOutlook4"
        Me.cmdFromChooseOutlook4.Size = New System.Drawing.Size(134, 24)
        Me.cmdFromChooseOutlook4.TabIndex = 11
        Me.cmdFromChooseOutlook4.Text = "Choose &Outlook Folder..."
        Me.cmdFromChooseOutlook4.UseVisualStyleBackColor = True
        Me.cmdFromChooseOutlook4.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdFromChooseOutlook3
        '
        Me.cmdFromChooseOutlook3.AutoSize = True
        Me.cmdFromChooseOutlook3.Location = New System.Drawing.Point(305, 203)
        Me.cmdFromChooseOutlook3.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cmdFromChooseOutlook3.Name = "cmdFromChooseOutlook3"
        Me.cmdFromChooseOutlook3.Size = New System.Drawing.Size(134, 24)
        Me.cmdFromChooseOutlook3.TabIndex = 8
        Me.cmdFromChooseOutlook3.Text = "Choose &Outlook Folder..."
        Me.cmdFromChooseOutlook3.UseVisualStyleBackColor = True
        Me.cmdFromChooseOutlook3.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdFromChooseOutlook2
        '
        Me.cmdFromChooseOutlook2.AutoSize = True
        Me.cmdFromChooseOutlook2.Location = New System.Drawing.Point(305, 140)
        Me.cmdFromChooseOutlook2.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cmdFromChooseOutlook2.Name = "cmdFromChooseOutlook2"
        Me.cmdFromChooseOutlook2.Size = New System.Drawing.Size(134, 24)
        Me.cmdFromChooseOutlook2.TabIndex = 5
        Me.cmdFromChooseOutlook2.Text = "Choose &Outlook Folder..."
        Me.cmdFromChooseOutlook2.UseVisualStyleBackColor = True
        Me.cmdFromChooseOutlook2.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdFromChooseOutlook1
        '
        Me.cmdFromChooseOutlook1.AutoSize = True
        Me.cmdFromChooseOutlook1.Location = New System.Drawing.Point(305, 80)
        Me.cmdFromChooseOutlook1.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cmdFromChooseOutlook1.Name = "cmdFromChooseOutlook1"
        Me.cmdFromChooseOutlook1.Size = New System.Drawing.Size(134, 24)
        Me.cmdFromChooseOutlook1.TabIndex = 2
        Me.cmdFromChooseOutlook1.Text = "Choose &Outlook Folder..."
        Me.cmdFromChooseOutlook1.UseVisualStyleBackColor = True
        Me.cmdFromChooseOutlook1.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'txtFromOutlookFolder5
        '
        Me.txtFromOutlookFolder5.AcceptsReturn = True
        Me.txtFromOutlookFolder5.BackColor = System.Drawing.SystemColors.Window
        Me.txtFromOutlookFolder5.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFromOutlookFolder5.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFromOutlookFolder5.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFromOutlookFolder5.Location = New System.Drawing.Point(65, 330)
        Me.txtFromOutlookFolder5.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtFromOutlookFolder5.MaxLength = 0
        Me.txtFromOutlookFolder5.Name = "txtFromOutlookFolder5"
        Me.txtFromOutlookFolder5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFromOutlookFolder5.Size = New System.Drawing.Size(230, 20)
        Me.txtFromOutlookFolder5.TabIndex = 13
        '
        'txtFromAccount5
        '
        Me.txtFromAccount5.AcceptsReturn = True
        Me.txtFromAccount5.BackColor = System.Drawing.SystemColors.Window
        Me.txtFromAccount5.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFromAccount5.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFromAccount5.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFromAccount5.Location = New System.Drawing.Point(99, 307)
        Me.txtFromAccount5.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtFromAccount5.MaxLength = 0
        Me.txtFromAccount5.Name = "txtFromAccount5"
        Me.txtFromAccount5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFromAccount5.Size = New System.Drawing.Size(201, 20)
        Me.txtFromAccount5.TabIndex = 12
        '
        'txtFromOutlookFolder4
        '
        Me.txtFromOutlookFolder4.AcceptsReturn = True
        Me.txtFromOutlookFolder4.BackColor = System.Drawing.SystemColors.Window
        Me.txtFromOutlookFolder4.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFromOutlookFolder4.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFromOutlookFolder4.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFromOutlookFolder4.Location = New System.Drawing.Point(65, 268)
        Me.txtFromOutlookFolder4.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtFromOutlookFolder4.MaxLength = 0
        Me.txtFromOutlookFolder4.Name = "txtFromOutlookFolder4"
        Me.txtFromOutlookFolder4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFromOutlookFolder4.Size = New System.Drawing.Size(230, 20)
        Me.txtFromOutlookFolder4.TabIndex = 10
        '
        'txtFromAccount4
        '
        Me.txtFromAccount4.AcceptsReturn = True
        Me.txtFromAccount4.BackColor = System.Drawing.SystemColors.Window
        Me.txtFromAccount4.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFromAccount4.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFromAccount4.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFromAccount4.Location = New System.Drawing.Point(99, 245)
        Me.txtFromAccount4.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtFromAccount4.MaxLength = 0
        Me.txtFromAccount4.Name = "txtFromAccount4"
        Me.txtFromAccount4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFromAccount4.Size = New System.Drawing.Size(201, 20)
        Me.txtFromAccount4.TabIndex = 9
        '
        'txtFromOutlookFolder3
        '
        Me.txtFromOutlookFolder3.AcceptsReturn = True
        Me.txtFromOutlookFolder3.BackColor = System.Drawing.SystemColors.Window
        Me.txtFromOutlookFolder3.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFromOutlookFolder3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFromOutlookFolder3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFromOutlookFolder3.Location = New System.Drawing.Point(65, 204)
        Me.txtFromOutlookFolder3.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtFromOutlookFolder3.MaxLength = 0
        Me.txtFromOutlookFolder3.Name = "txtFromOutlookFolder3"
        Me.txtFromOutlookFolder3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFromOutlookFolder3.Size = New System.Drawing.Size(230, 20)
        Me.txtFromOutlookFolder3.TabIndex = 7
        '
        'txtFromAccount3
        '
        Me.txtFromAccount3.AcceptsReturn = True
        Me.txtFromAccount3.BackColor = System.Drawing.SystemColors.Window
        Me.txtFromAccount3.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFromAccount3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFromAccount3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFromAccount3.Location = New System.Drawing.Point(99, 181)
        Me.txtFromAccount3.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtFromAccount3.MaxLength = 0
        Me.txtFromAccount3.Name = "txtFromAccount3"
        Me.txtFromAccount3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFromAccount3.Size = New System.Drawing.Size(201, 20)
        Me.txtFromAccount3.TabIndex = 6
        '
        'txtFromOutlookFolder2
        '
        Me.txtFromOutlookFolder2.AcceptsReturn = True
        Me.txtFromOutlookFolder2.BackColor = System.Drawing.SystemColors.Window
        Me.txtFromOutlookFolder2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFromOutlookFolder2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFromOutlookFolder2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFromOutlookFolder2.Location = New System.Drawing.Point(65, 141)
        Me.txtFromOutlookFolder2.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtFromOutlookFolder2.MaxLength = 0
        Me.txtFromOutlookFolder2.Name = "txtFromOutlookFolder2"
        Me.txtFromOutlookFolder2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFromOutlookFolder2.Size = New System.Drawing.Size(230, 20)
        Me.txtFromOutlookFolder2.TabIndex = 4
        '
        'txtFromAccount2
        '
        Me.txtFromAccount2.AcceptsReturn = True
        Me.txtFromAccount2.BackColor = System.Drawing.SystemColors.Window
        Me.txtFromAccount2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFromAccount2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFromAccount2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFromAccount2.Location = New System.Drawing.Point(99, 117)
        Me.txtFromAccount2.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtFromAccount2.MaxLength = 0
        Me.txtFromAccount2.Name = "txtFromAccount2"
        Me.txtFromAccount2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFromAccount2.Size = New System.Drawing.Size(201, 20)
        Me.txtFromAccount2.TabIndex = 3
        '
        'txtFromOutlookFolder1
        '
        Me.txtFromOutlookFolder1.AcceptsReturn = True
        Me.txtFromOutlookFolder1.BackColor = System.Drawing.SystemColors.Window
        Me.txtFromOutlookFolder1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFromOutlookFolder1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFromOutlookFolder1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFromOutlookFolder1.Location = New System.Drawing.Point(65, 81)
        Me.txtFromOutlookFolder1.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtFromOutlookFolder1.MaxLength = 0
        Me.txtFromOutlookFolder1.Name = "txtFromOutlookFolder1"
        Me.txtFromOutlookFolder1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFromOutlookFolder1.Size = New System.Drawing.Size(230, 20)
        Me.txtFromOutlookFolder1.TabIndex = 1
        '
        'txtFromAccount1
        '
        Me.txtFromAccount1.AcceptsReturn = True
        Me.txtFromAccount1.BackColor = System.Drawing.SystemColors.Window
        Me.txtFromAccount1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFromAccount1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFromAccount1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFromAccount1.Location = New System.Drawing.Point(99, 57)
        Me.txtFromAccount1.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtFromAccount1.MaxLength = 0
        Me.txtFromAccount1.Name = "txtFromAccount1"
        Me.txtFromAccount1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFromAccount1.Size = New System.Drawing.Size(201, 20)
        Me.txtFromAccount1.TabIndex = 0
        '
        'lblFolder5
        '
        Me.lblFolder5.AutoSize = True
        Me.lblFolder5.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblFolder5.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFolder5.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFolder5.ForeColor = System.Drawing.Color.Black
        Me.lblFolder5.Location = New System.Drawing.Point(19, 333)
        Me.lblFolder5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFolder5.Name = "lblFolder5"
        Me.lblFolder5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFolder5.Size = New System.Drawing.Size(40, 14)
        Me.lblFolder5.TabIndex = 24
        Me.lblFolder5.Text = "Folder:"
        '
        'lblFromAccount5
        '
        Me.lblFromAccount5.AutoSize = True
        Me.lblFromAccount5.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblFromAccount5.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFromAccount5.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFromAccount5.ForeColor = System.Drawing.Color.Black
        Me.lblFromAccount5.Location = New System.Drawing.Point(14, 310)
        Me.lblFromAccount5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFromAccount5.Name = "lblFromAccount5"
        Me.lblFromAccount5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFromAccount5.Size = New System.Drawing.Size(77, 14)
        Me.lblFromAccount5.TabIndex = 22
        Me.lblFromAccount5.Text = "From Account:"
        '
        'lblFolder4
        '
        Me.lblFolder4.AutoSize = True
        Me.lblFolder4.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblFolder4.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFolder4.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFolder4.ForeColor = System.Drawing.Color.Black
        Me.lblFolder4.Location = New System.Drawing.Point(19, 271)
        Me.lblFolder4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFolder4.Name = "lblFolder4"
        Me.lblFolder4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFolder4.Size = New System.Drawing.Size(40, 14)
        Me.lblFolder4.TabIndex = 19
        Me.lblFolder4.Text = "Folder:"
        '
        'lblFromAccount4
        '
        Me.lblFromAccount4.AutoSize = True
        Me.lblFromAccount4.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblFromAccount4.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFromAccount4.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFromAccount4.ForeColor = System.Drawing.Color.Black
        Me.lblFromAccount4.Location = New System.Drawing.Point(14, 249)
        Me.lblFromAccount4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFromAccount4.Name = "lblFromAccount4"
        Me.lblFromAccount4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFromAccount4.Size = New System.Drawing.Size(77, 14)
        Me.lblFromAccount4.TabIndex = 17
        Me.lblFromAccount4.Text = "From Account:"
        '
        'lblFolder3
        '
        Me.lblFolder3.AutoSize = True
        Me.lblFolder3.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblFolder3.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFolder3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFolder3.ForeColor = System.Drawing.Color.Black
        Me.lblFolder3.Location = New System.Drawing.Point(19, 207)
        Me.lblFolder3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFolder3.Name = "lblFolder3"
        Me.lblFolder3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFolder3.Size = New System.Drawing.Size(40, 14)
        Me.lblFolder3.TabIndex = 14
        Me.lblFolder3.Text = "Folder:"
        '
        'lblFromAccount3
        '
        Me.lblFromAccount3.AutoSize = True
        Me.lblFromAccount3.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblFromAccount3.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFromAccount3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFromAccount3.ForeColor = System.Drawing.Color.Black
        Me.lblFromAccount3.Location = New System.Drawing.Point(14, 183)
        Me.lblFromAccount3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFromAccount3.Name = "lblFromAccount3"
        Me.lblFromAccount3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFromAccount3.Size = New System.Drawing.Size(77, 14)
        Me.lblFromAccount3.TabIndex = 12
        Me.lblFromAccount3.Text = "From Account:"
        '
        'lblFolder2
        '
        Me.lblFolder2.AutoSize = True
        Me.lblFolder2.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblFolder2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFolder2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFolder2.ForeColor = System.Drawing.Color.Black
        Me.lblFolder2.Location = New System.Drawing.Point(19, 144)
        Me.lblFolder2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFolder2.Name = "lblFolder2"
        Me.lblFolder2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFolder2.Size = New System.Drawing.Size(40, 14)
        Me.lblFolder2.TabIndex = 9
        Me.lblFolder2.Text = "Folder:"
        '
        'lblFromAccount2
        '
        Me.lblFromAccount2.AutoSize = True
        Me.lblFromAccount2.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblFromAccount2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFromAccount2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFromAccount2.ForeColor = System.Drawing.Color.Black
        Me.lblFromAccount2.Location = New System.Drawing.Point(14, 119)
        Me.lblFromAccount2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFromAccount2.Name = "lblFromAccount2"
        Me.lblFromAccount2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFromAccount2.Size = New System.Drawing.Size(77, 14)
        Me.lblFromAccount2.TabIndex = 7
        Me.lblFromAccount2.Text = "From Account:"
        '
        'lblFolder1
        '
        Me.lblFolder1.AutoSize = True
        Me.lblFolder1.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblFolder1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFolder1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFolder1.ForeColor = System.Drawing.Color.Black
        Me.lblFolder1.Location = New System.Drawing.Point(19, 84)
        Me.lblFolder1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFolder1.Name = "lblFolder1"
        Me.lblFolder1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFolder1.Size = New System.Drawing.Size(40, 14)
        Me.lblFolder1.TabIndex = 4
        Me.lblFolder1.Text = "Folder:"
        '
        'lblFromAccount1
        '
        Me.lblFromAccount1.AutoSize = True
        Me.lblFromAccount1.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblFromAccount1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFromAccount1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFromAccount1.ForeColor = System.Drawing.Color.Black
        Me.lblFromAccount1.Location = New System.Drawing.Point(14, 60)
        Me.lblFromAccount1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFromAccount1.Name = "lblFromAccount1"
        Me.lblFromAccount1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFromAccount1.Size = New System.Drawing.Size(77, 14)
        Me.lblFromAccount1.TabIndex = 2
        Me.lblFromAccount1.Text = "From Account:"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(9, 17)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(404, 28)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Emails will be saved to these folders if they come from the mailbox account you s" & _
            "pecify here. "
        '
        'cmdCancel
        '
        Me.cmdCancel.AutoSize = True
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(369, 381)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(77, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        Me.cmdCancel.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdOk
        '
        Me.cmdOk.AutoSize = True
        Me.cmdOk.Location = New System.Drawing.Point(284, 381)
        Me.cmdOk.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(77, 23)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "&Ok"
        Me.cmdOk.UseVisualStyleBackColor = True
        Me.cmdOk.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'frmOverrides
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(473, 413)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.Frame1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 30)
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Name = "frmOverrides"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "Manage Overrides"
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region 
End Class
