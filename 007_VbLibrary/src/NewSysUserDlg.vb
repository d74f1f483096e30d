Option Explicit On

Imports VbLibrary.DataLayer
Partial Public Class NewSysUserDlg

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

    End Sub

    Private m_pass As String = ""
    Public ReadOnly Property PassWord() As String
        Get
            Return m_pass
        End Get
    End Property

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        If (TextBoxUserName.Text.Length = 0) Then
            Resource.ShowMessage("USERNAME_CANNOT_NULL")
        ElseIf (TextBoxUserName.Text.Length > 50) Then
            Resource.ShowMessage("USERNAME_TOO_LONG")
        Else
            ' The 50-character limit is checked on the encrypted text, not on the typed password.
            m_pass = FoundationConnstr.EncyptString(TextBoxPassWord.Text)
            If m_pass.Length > 50 Then
                m_pass = ""
                Resource.ShowMessage("PASSWORD_TOO_LONG")
            ElseIf (String.Compare(TextBoxPassWord.Text, TextBoxAgain.Text, False) <> 0) Then
                Resource.ShowMessage("USER_PASS_DIFF")
            Else
                ' Setting DialogResult to OK tells the ShowDialog caller that the input passed
                ' every check.
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If
        End If
    End Sub


    Private Sub NewSysUserDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
