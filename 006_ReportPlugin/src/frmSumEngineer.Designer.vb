Partial Public Class frmSumEngineer
  Inherits System.Windows.Forms.Form

#Region " Windows 窗体设计器生成的代码 "

  Public Sub New()
    MyBase.New()

    '该调用是 Windows 窗体设计器所必需的。
    InitializeComponent()

  End Sub

  '窗体重写 dispose 以清理组件列表。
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
  Friend WithEvents ckbObtain As System.Windows.Forms.CheckBox
  Friend WithEvents btnOK As System.Windows.Forms.Button
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.ckbObtain = New System.Windows.Forms.CheckBox()
    Me.btnOK = New System.Windows.Forms.Button()
    Me.SuspendLayout()
    '
    'ckbObtain
    '
    Me.ckbObtain.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.ckbObtain.Location = New System.Drawing.Point(40, 40)
    Me.ckbObtain.Name = "ckbObtain"
    Me.ckbObtain.Size = New System.Drawing.Size(136, 24)
    Me.ckbObtain.TabIndex = 0
    Me.ckbObtain.Text = "包含末级项目"
    '
    'btnOK
    '
    Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.btnOK.Location = New System.Drawing.Point(200, 40)
    Me.btnOK.Name = "btnOK"
    Me.btnOK.TabIndex = 1
    Me.btnOK.Text = "确定"
    '
    'frmSumEngineer
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
    Me.ClientSize = New System.Drawing.Size(296, 102)
    Me.Controls.Add(Me.btnOK)
    Me.Controls.Add(Me.ckbObtain)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmSumEngineer"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "报表设置"
    Me.TopMost = True
    Me.ResumeLayout(False)

  End Sub

#End Region

End Class
