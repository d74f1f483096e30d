' Lets the signed-in user change their password. The OK handler encrypts the typed old password
' and compares it with the cached one, checks the encrypted new password and the repeat entry,
' then calls UpdatePassWord to run a stored procedure. The cached password changes only after that
' call succeeds.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Public Class ChangePassDlg

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化

        Me.Text = "修改当前用户【" & DataLayer.FoundationConnstr.UserName & "】口令"
    End Sub

    '修改当前用户的口令并保存到数据库中
    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Dim strTemp As String
        Dim oldPass As String

        '验证旧口令
        oldPass = DataLayer.FoundationConnstr.EncyptString(TextBoxOldPass.Text)
        ' The case-sensitive comparison is between encrypted forms, so the cached password must
        ' already be held encrypted.
        If String.Compare(oldPass, DataLayer.FoundationConnstr.UserPassWord) <> 0 Then
            Resource.ShowMessage("OLD_PASSWORD_WRONG")
            Exit Sub
        End If

        strTemp = DataLayer.FoundationConnstr.EncyptString(TextBoxPassWord.Text)

        '验证密码长度
        If strTemp.Length > 50 Then
            Resource.ShowMessage("PASSWORD_TOO_LONG")
            Exit Sub
        End If

        ''验证两次口令
        If String.Compare(TextBoxPassWord.Text, TextBoxAgain.Text, False) <> 0 Then
            Resource.ShowMessage("USER_PASS_DIFF")
            Exit Sub
        End If

        If UpdatePassWord(strTemp) = True Then    '修改口令成功
            ' Updating the cache only after the database succeeds keeps the two in step.
            DataLayer.FoundationConnstr.UserPassWord = strTemp
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            Resource.ShowMessage("FAILED_EDIT_PASS")
        End If

    End Sub

    Public Shared Function UpdatePassWord(ByVal passWord As String) As Boolean
        Dim param(1) As SqlParameter
        param(0) = New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, DataLayer.FoundationConnstr.UserName)
        param(1) = New SqlParameter("@NewPass", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, passWord)
        ' A result of zero affected rows counts as failure, for example when no user row matches.
        If DataLayer.SqlHelper.ExecuteNonQuery(DataLayer.FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_SoftUser_UpdatePassWord]", param) < 1 Then
            Return False
        End If
        Return True
    End Function

    Private Sub NewSysUserDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

End Class
