' Dialog form shown by GetInput; focusing TextBoxInput on each activation lets the user type at
' once.
Option Explicit On

Partial Public Class InputDialog

    Public Sub New()
        MyBase.New()

        'Windows 窗体设计器支持所必需的
        InitializeComponent()

    End Sub

    Private Sub InputDialog_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.TextBoxInput.Focus()
    End Sub

    Private Sub InputDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
