Option Strict Off
Option Explicit On
Namespace cell
Partial Class frmLocate
#Region "Windows 窗体设计器生成的代码 "
    Inherits System.Windows.Forms.Form
	
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmLocate))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.txtSheet = New System.Windows.Forms.TextBox
		Me.cmdLocate = New System.Windows.Forms.Button
		Me.cmdClose = New System.Windows.Forms.Button
		Me.txtCell = New System.Windows.Forms.TextBox
		Me.lblSheet = New System.Windows.Forms.Label
		Me.lblCell = New System.Windows.Forms.Label
		Me.SuspendLayout()
		Me.txtSheet.AcceptsReturn = True
		Me.txtSheet.AutoSize = False
		Me.txtSheet.BackColor = System.Drawing.SystemColors.Window
		Me.txtSheet.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtSheet.Font = New System.Drawing.Font("Arial", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtSheet.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtSheet.Location = New System.Drawing.Point(216, 17)
		Me.txtSheet.MaxLength = 0
		Me.txtSheet.Name = "txtSheet"
		Me.txtSheet.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtSheet.Size = New System.Drawing.Size(53, 22)
		Me.txtSheet.TabIndex = 3
		Me.txtSheet.Text = ""
		Me.cmdLocate.BackColor = System.Drawing.SystemColors.Control
		Me.cmdLocate.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdLocate.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cmdLocate.Font = New System.Drawing.Font("Arial", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdLocate.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdLocate.Location = New System.Drawing.Point(326, 8)
		Me.cmdLocate.Name = "cmdLocate"
		Me.cmdLocate.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdLocate.Size = New System.Drawing.Size(117, 21)
		Me.cmdLocate.TabIndex = 5
		Me.cmdLocate.Text = "定位(&G)"
		Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
		Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cmdClose.Font = New System.Drawing.Font("Arial", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdClose.Location = New System.Drawing.Point(326, 31)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdClose.Size = New System.Drawing.Size(117, 22)
		Me.cmdClose.TabIndex = 6
		Me.cmdClose.Text = "关闭(&C)"
		Me.txtCell.AcceptsReturn = True
		Me.txtCell.AutoSize = False
		Me.txtCell.BackColor = System.Drawing.SystemColors.Window
		Me.txtCell.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtCell.Font = New System.Drawing.Font("Arial", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtCell.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtCell.Location = New System.Drawing.Point(76, 17)
		Me.txtCell.MaxLength = 0
		Me.txtCell.Name = "txtCell"
		Me.txtCell.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtCell.Size = New System.Drawing.Size(72, 22)
		Me.txtCell.TabIndex = 1
		Me.txtCell.Text = ""
		Me.lblSheet.BackColor = System.Drawing.SystemColors.Control
		Me.lblSheet.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblSheet.Font = New System.Drawing.Font("Arial", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblSheet.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblSheet.Location = New System.Drawing.Point(162, 22)
		Me.lblSheet.Name = "lblSheet"
		Me.lblSheet.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblSheet.Size = New System.Drawing.Size(53, 12)
		Me.lblSheet.TabIndex = 2
		Me.lblSheet.Text = "页号"
		Me.lblCell.BackColor = System.Drawing.SystemColors.Control
		Me.lblCell.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblCell.Font = New System.Drawing.Font("Arial", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblCell.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblCell.Location = New System.Drawing.Point(16, 22)
		Me.lblCell.Name = "lblCell"
		Me.lblCell.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblCell.Size = New System.Drawing.Size(61, 12)
		Me.lblCell.TabIndex = 0
		Me.lblCell.Text = "单元格"
		Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(452, 58)
		Me.ControlBox = False
		Me.Controls.Add(Me.txtSheet)
		Me.Controls.Add(Me.cmdLocate)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.txtCell)
		Me.Controls.Add(Me.lblSheet)
		Me.Controls.Add(Me.lblCell)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(2, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmLocate"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "定位"
		Me.ResumeLayout(False)
	End Sub
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
		If Not components Is Nothing Then
			components.Dispose()
		End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

    Public WithEvents txtSheet As System.Windows.Forms.TextBox
    Public WithEvents cmdLocate As System.Windows.Forms.Button
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents txtCell As System.Windows.Forms.TextBox
    Public WithEvents lblSheet As System.Windows.Forms.Label
    Public WithEvents lblCell As System.Windows.Forms.Label
#End Region 
End Class
End Namespace
