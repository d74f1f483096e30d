Option Explicit On

Partial Public Class NewSysUserDlg
    Inherits System.Windows.Forms.Form

#Region " Windows 窗体设计器生成的代码 "

    'Form 重写 Dispose，以清理组件列表。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxUserName As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxPassWord As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents CheckBoxChangePass As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxNewItem As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBoxAgain As System.Windows.Forms.TextBox
    Friend WithEvents LabelMemo As System.Windows.Forms.Label
    Friend WithEvents TextBoxMemo As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextBoxUserName = New System.Windows.Forms.TextBox
        Me.TextBoxPassWord = New System.Windows.Forms.TextBox
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.CheckBoxChangePass = New System.Windows.Forms.CheckBox
        Me.CheckBoxNewItem = New System.Windows.Forms.CheckBox
        Me.TextBoxAgain = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.TextBoxMemo = New System.Windows.Forms.TextBox
        Me.LabelMemo = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(33, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 18)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "用户名:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(33, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 18)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "口令:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBoxUserName
        '
        Me.TextBoxUserName.Location = New System.Drawing.Point(92, 16)
        Me.TextBoxUserName.Name = "TextBoxUserName"
        Me.TextBoxUserName.Size = New System.Drawing.Size(137, 21)
        Me.TextBoxUserName.TabIndex = 0
        Me.TextBoxUserName.Text = ""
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
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonOk.Location = New System.Drawing.Point(149, 184)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(99, 23)
        Me.ButtonOk.TabIndex = 6
        Me.ButtonOk.Text = "确定(&O)"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonCancel.Location = New System.Drawing.Point(276, 184)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(99, 23)
        Me.ButtonCancel.TabIndex = 7
        Me.ButtonCancel.Text = "取消(&C)"
        '
        'CheckBoxChangePass
        '
        Me.CheckBoxChangePass.Checked = True
        Me.CheckBoxChangePass.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxChangePass.Location = New System.Drawing.Point(89, 159)
        Me.CheckBoxChangePass.Name = "CheckBoxChangePass"
        Me.CheckBoxChangePass.Size = New System.Drawing.Size(139, 19)
        Me.CheckBoxChangePass.TabIndex = 4
        Me.CheckBoxChangePass.Text = "允许该用户修改口令"
        '
        'CheckBoxNewItem
        '
        Me.CheckBoxNewItem.Checked = True
        Me.CheckBoxNewItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxNewItem.Location = New System.Drawing.Point(243, 159)
        Me.CheckBoxNewItem.Name = "CheckBoxNewItem"
        Me.CheckBoxNewItem.Size = New System.Drawing.Size(138, 19)
        Me.CheckBoxNewItem.TabIndex = 5
        Me.CheckBoxNewItem.Text = "允许该用户新建项目"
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
        Me.Label3.Location = New System.Drawing.Point(14, 69)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 18)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "再次验证:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBoxMemo
        '
        Me.TextBoxMemo.Location = New System.Drawing.Point(92, 97)
        Me.TextBoxMemo.Multiline = True
        Me.TextBoxMemo.Name = "TextBoxMemo"
        Me.TextBoxMemo.Size = New System.Drawing.Size(282, 47)
        Me.TextBoxMemo.TabIndex = 3
        Me.TextBoxMemo.Text = ""
        '
        'LabelMemo
        '
        Me.LabelMemo.Location = New System.Drawing.Point(14, 97)
        Me.LabelMemo.Name = "LabelMemo"
        Me.LabelMemo.Size = New System.Drawing.Size(72, 18)
        Me.LabelMemo.TabIndex = 10
        Me.LabelMemo.Text = "备注:"
        Me.LabelMemo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'NewSysUserDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(412, 224)
        Me.Controls.Add(Me.TextBoxMemo)
        Me.Controls.Add(Me.LabelMemo)
        Me.Controls.Add(Me.TextBoxAgain)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CheckBoxNewItem)
        Me.Controls.Add(Me.CheckBoxChangePass)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.TextBoxPassWord)
        Me.Controls.Add(Me.TextBoxUserName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NewSysUserDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "添加系统用户"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
