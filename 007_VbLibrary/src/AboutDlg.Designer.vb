Partial Public Class AboutDlg
    Inherits System.Windows.Forms.Form

#Region "Windows 窗体设计器生成的代码 "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(AboutDlg))
        Me.LabelWarning = New System.Windows.Forms.Label()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.LabelName = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LinkLabelWeb = New System.Windows.Forms.LinkLabel()
        Me.LabelLine = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.LabelUserId = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LabelWarning
        '
        Me.LabelWarning.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.LabelWarning.Location = New System.Drawing.Point(15, 171)
        Me.LabelWarning.Name = "LabelWarning"
        Me.LabelWarning.Size = New System.Drawing.Size(342, 45)
        Me.LabelWarning.TabIndex = 0
        Me.LabelWarning.Text = "警告：本计算机程序受版权法保护。如未经授权而擅自复制或传播本程序（或其中任何部分），将受" & _
        "到严厉的民事和刑事制裁，并将在法律许可的最大限度内受到起诉。"
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.ButtonOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(358, 179)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.TabIndex = 1
        Me.ButtonOk.Text = "确定"
        '
        'LabelName
        '
        Me.LabelName.Location = New System.Drawing.Point(30, 15)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(67, 18)
        Me.LabelName.TabIndex = 2
        Me.LabelName.Text = "版本："
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(30, 41)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 18)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "版权所有："
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(30, 67)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 18)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "联系电话："
        '
        'LinkLabelWeb
        '
        Me.LinkLabelWeb.Location = New System.Drawing.Point(96, 92)
        Me.LinkLabelWeb.Name = "LinkLabelWeb"
        Me.LinkLabelWeb.Size = New System.Drawing.Size(312, 16)
        Me.LinkLabelWeb.TabIndex = 5
        Me.LinkLabelWeb.TabStop = True
        Me.LinkLabelWeb.Text = "http://www.softvendor.example"
        '
        'LabelLine
        '
        Me.LabelLine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelLine.Location = New System.Drawing.Point(19, 161)
        Me.LabelLine.Name = "LabelLine"
        Me.LabelLine.Size = New System.Drawing.Size(409, 2)
        Me.LabelLine.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(30, 93)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(67, 15)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "网址："
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(30, 116)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(67, 15)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "技术支持："
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Location = New System.Drawing.Point(96, 115)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(312, 16)
        Me.LinkLabel1.TabIndex = 9
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "support@softvendor.example"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(96, 67)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(312, 18)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "010-55501234, 55501235"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(96, 41)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(312, 18)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "示例软件技术有限公司"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(96, 15)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(312, 18)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "示例水利概算 V2006"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(30, 139)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(67, 15)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "用户ID："
        '
        'LabelUserId
        '
        Me.LabelUserId.Location = New System.Drawing.Point(96, 139)
        Me.LabelUserId.Name = "LabelUserId"
        Me.LabelUserId.Size = New System.Drawing.Size(312, 15)
        Me.LabelUserId.TabIndex = 10
        '
        'AboutDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(446, 218)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.LabelLine)
        Me.Controls.Add(Me.LinkLabelWeb)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LabelName)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.LabelWarning)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.LabelUserId)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "关于"
        Me.ResumeLayout(False)

    End Sub
#End Region

    Friend WithEvents LabelWarning As System.Windows.Forms.Label
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LinkLabelWeb As System.Windows.Forms.LinkLabel
    Friend WithEvents LabelLine As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents LabelUserId As System.Windows.Forms.Label
End Class
