Partial Class ChangePassDlg
    Inherits System.Windows.Forms.Form

    '窗体重写 Dispose，以清理组件列表。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPassWord As System.Windows.Forms.TextBox
    'NOTE: 以下过程是 Windows 窗体设计器所必需的
    'NOTE: 可以使用 Windows 窗体设计器修改此过程。
    '不要使用代码编辑器修改它。
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBoxAgain As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxOldPass As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextBoxOldPass = New System.Windows.Forms.TextBox
        Me.TextBoxPassWord = New System.Windows.Forms.TextBox
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.TextBoxAgain = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(33, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 18)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "旧口令:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(33, 46)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 18)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "新口令:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBoxOldPass
        '
        Me.TextBoxOldPass.Location = New System.Drawing.Point(92, 16)
        Me.TextBoxOldPass.Name = "TextBoxOldPass"
        Me.TextBoxOldPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxOldPass.Size = New System.Drawing.Size(137, 21)
        Me.TextBoxOldPass.TabIndex = 0
        Me.TextBoxOldPass.Text = ""
        '
        'TextBoxPassWord
        '
        Me.TextBoxPassWord.Location = New System.Drawing.Point(92, 43)
        Me.TextBoxPassWord.Name = "TextBoxPassWord"
        Me.TextBoxPassWord.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxPassWord.Size = New System.Drawing.Size(137, 21)
        Me.TextBoxPassWord.TabIndex = 1
        Me.TextBoxPassWord.Text = ""
        '
        'ButtonOk
        '
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(56, 107)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(87, 23)
        Me.ButtonOk.TabIndex = 3
        Me.ButtonOk.Text = "确定(&O)"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCancel.Location = New System.Drawing.Point(164, 107)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(87, 23)
        Me.ButtonCancel.TabIndex = 4
        Me.ButtonCancel.Text = "取消(&C)"
        '
        'TextBoxAgain
        '
        Me.TextBoxAgain.Location = New System.Drawing.Point(92, 70)
        Me.TextBoxAgain.Name = "TextBoxAgain"
        Me.TextBoxAgain.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxAgain.Size = New System.Drawing.Size(137, 21)
        Me.TextBoxAgain.TabIndex = 2
        Me.TextBoxAgain.Text = ""
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(14, 72)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 18)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "再次验证:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ChangePassDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(274, 142)
        Me.Controls.Add(Me.TextBoxAgain)
        Me.Controls.Add(Me.TextBoxPassWord)
        Me.Controls.Add(Me.TextBoxOldPass)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ChangePassDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)

    End Sub

End Class
