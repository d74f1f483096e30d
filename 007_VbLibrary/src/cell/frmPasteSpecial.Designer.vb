Option Strict Off
Option Explicit On
Namespace cell
Partial Class frmPasteSpecial
#Region "Windows 窗体设计器生成的代码 "
	'Form 重写 Dispose，以清理组件列表。
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Windows 窗体设计器所必需的
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents chkSamePaste As System.Windows.Forms.CheckBox
	Public WithEvents chkSkipBlankCell As System.Windows.Forms.CheckBox
	Public WithEvents cmdOk As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents _optPaste_3 As System.Windows.Forms.RadioButton
	Public WithEvents _optPaste_2 As System.Windows.Forms.RadioButton
	Public WithEvents _optPaste_1 As System.Windows.Forms.RadioButton
	Public WithEvents _optPaste_0 As System.Windows.Forms.RadioButton
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	'注意: 以下过程是 Windows 窗体设计器所必需的
	'可以使用 Windows 窗体设计器修改它。  不要使用代码编辑器修改它。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmPasteSpecial))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkSamePaste = New System.Windows.Forms.CheckBox
        Me.chkSkipBlankCell = New System.Windows.Forms.CheckBox
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me._optPaste_3 = New System.Windows.Forms.RadioButton
        Me._optPaste_2 = New System.Windows.Forms.RadioButton
        Me._optPaste_1 = New System.Windows.Forms.RadioButton
        Me._optPaste_0 = New System.Windows.Forms.RadioButton
        Me.Frame1.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkSamePaste
        '
        Me.chkSamePaste.BackColor = System.Drawing.SystemColors.Control
        Me.chkSamePaste.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSamePaste.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkSamePaste.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSamePaste.Location = New System.Drawing.Point(16, 152)
        Me.chkSamePaste.Name = "chkSamePaste"
        Me.chkSamePaste.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSamePaste.Size = New System.Drawing.Size(134, 17)
        Me.chkSamePaste.TabIndex = 8
        Me.chkSamePaste.Text = "等大小粘贴"
        '
        'chkSkipBlankCell
        '
        Me.chkSkipBlankCell.BackColor = System.Drawing.SystemColors.Control
        Me.chkSkipBlankCell.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSkipBlankCell.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkSkipBlankCell.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSkipBlankCell.Location = New System.Drawing.Point(16, 130)
        Me.chkSkipBlankCell.Name = "chkSkipBlankCell"
        Me.chkSkipBlankCell.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSkipBlankCell.Size = New System.Drawing.Size(134, 17)
        Me.chkSkipBlankCell.TabIndex = 7
        Me.chkSkipBlankCell.Text = "跳过空单元格"
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(164, 11)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(90, 22)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "确定(&O)"
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(164, 39)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(90, 22)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "取消(&C)"
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me._optPaste_3)
        Me.Frame1.Controls.Add(Me._optPaste_2)
        Me.Frame1.Controls.Add(Me._optPaste_1)
        Me.Frame1.Controls.Add(Me._optPaste_0)
        Me.Frame1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(8, 8)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(150, 116)
        Me.Frame1.TabIndex = 0
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "粘贴内容"
        '
        '_optPaste_3
        '
        Me._optPaste_3.BackColor = System.Drawing.SystemColors.Control
        Me._optPaste_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._optPaste_3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me._optPaste_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me._optPaste_3.Location = New System.Drawing.Point(10, 88)
        Me._optPaste_3.Name = "_optPaste_3"
        Me._optPaste_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optPaste_3.Size = New System.Drawing.Size(131, 17)
        Me._optPaste_3.TabIndex = 6
        Me._optPaste_3.TabStop = True
        Me._optPaste_3.Text = "单元格式"
        '
        '_optPaste_2
        '
        Me._optPaste_2.BackColor = System.Drawing.SystemColors.Control
        Me._optPaste_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._optPaste_2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me._optPaste_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me._optPaste_2.Location = New System.Drawing.Point(10, 64)
        Me._optPaste_2.Name = "_optPaste_2"
        Me._optPaste_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optPaste_2.Size = New System.Drawing.Size(131, 17)
        Me._optPaste_2.TabIndex = 5
        Me._optPaste_2.TabStop = True
        Me._optPaste_2.Text = "文本和数值"
        '
        '_optPaste_1
        '
        Me._optPaste_1.BackColor = System.Drawing.SystemColors.Control
        Me._optPaste_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._optPaste_1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me._optPaste_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._optPaste_1.Location = New System.Drawing.Point(10, 40)
        Me._optPaste_1.Name = "_optPaste_1"
        Me._optPaste_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optPaste_1.Size = New System.Drawing.Size(131, 17)
        Me._optPaste_1.TabIndex = 4
        Me._optPaste_1.TabStop = True
        Me._optPaste_1.Text = "单元公式"
        '
        '_optPaste_0
        '
        Me._optPaste_0.BackColor = System.Drawing.SystemColors.Control
        Me._optPaste_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._optPaste_0.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me._optPaste_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._optPaste_0.Location = New System.Drawing.Point(10, 18)
        Me._optPaste_0.Name = "_optPaste_0"
        Me._optPaste_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optPaste_0.Size = New System.Drawing.Size(131, 17)
        Me._optPaste_0.TabIndex = 3
        Me._optPaste_0.TabStop = True
        Me._optPaste_0.Text = "全部"
        '
        'frmPasteSpecial
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(261, 183)
        Me.Controls.Add(Me.chkSamePaste)
        Me.Controls.Add(Me.chkSkipBlankCell)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Frame1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(2, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPasteSpecial"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "选择性粘贴"
        Me.Frame1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region  
End Class
End Namespace
