' Wraps the software-user table. It loads all rows through a select procedure, hands the first
' table to TableBase through SetTable, and overrides the row hooks that map a row's columns onto
' stored-procedure parameters for insert, update and delete. The Col constants give the column
' positions used by every hook. UpdatePassWord is shared and changes the password of the user held
' in FoundationConnstr.UserName.
Imports System.Data.SqlClient

Namespace DataLayer
''' <summary>
''' 代表系统用户表，提供增删改后刷新
''' </summary>
Public Class SystemUser
	Inherits TableBase

	''' <summary>
	''' Column positions in the result of PR_SoftUser_SelectAll; they must follow that procedure's
	''' column order.
	''' </summary>
	Public Const ColUserName As Integer = 0
	Public Const ColPassW As Integer = 1
	Public Const ColAbility As Integer = 2
	Public Const ColMemo As Integer = 3

	Private _set As DataSet
	Public Sub New()
		' Loads at construction, so the table and ModuleSet are filled before any other call.
		ReLoad()
	End Sub

	Public Overrides Sub ReLoad()
		_set = SqlHelper.ExecuteDataset( _
			FoundationConnstr.ConnStr, _
			CommandType.StoredProcedure, _
			"[dbo].[PR_SoftUser_SelectAll]" _
			)
		SetTable(_set.Tables(0))
	End Sub

	''' <summary>
	''' 返回一个可以插入的行（用作界面的 Update 区）
	''' </summary>
	Public Overrides Function GetNextEmptyRow() As DataRow
		Dim row As DataRow
		' NewRow gives the table's schema without adding the row; each column is filled so no
		' field starts as DBNull.
		row = m_dataTable.NewRow
		row(ColUserName) = ""
		row(ColAbility) = 0
		row(ColPassW) = ""
		row(ColMemo) = ""
		Return row
	End Function

	Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
		' For the user admin this yields 用户名:"admin", with the name in double quotes.
		Return "用户名:""" & row(ColUserName).ToString() & """"
	End Function

	Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
		Get
			Return _set
		End Get
	End Property

	Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) _
		As Boolean

		' Each value is taken straight from the row, so the Proposed version and the empty source
		' column do not affect what is sent.
		Dim p() As SqlParameter = {New SqlParameter("@UserName", SqlDbType.NVarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUserName)), _
									 New SqlParameter("@PassW", SqlDbType.NVarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColPassW)), _
									 New SqlParameter("@Ability", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColAbility)), _
									 New SqlParameter("@Memo", SqlDbType.NVarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo))}

		' Counts as success only when the call reports at least one affected row.
		Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, _
			CommandType.StoredProcedure, "[dbo].[PR_SoftUser_Insert]", p) >= 1
	End Function

	''' <summary>
	''' 更新一行
	''' </summary>
	Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) _
		As Boolean

		' No password is sent here; UpdatePassWord is the member that passes a new one.
		Dim p() As SqlParameter = {New SqlParameter("@UserName", SqlDbType.NVarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUserName)), _
									 New SqlParameter("@Ability", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColAbility)), _
									 New SqlParameter("@Memo", SqlDbType.NVarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo))}

		Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, _
			CommandType.StoredProcedure, "[dbo].[PR_SoftUser_Update]", p) >= 1
	End Function

	Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) _
		As Boolean

		' Reads the Original version, so a row whose user name was edited, or that is marked
		' deleted (its Current version cannot be read), is removed by the name it was loaded with.
		Dim p() As SqlParameter = {New SqlParameter("@UserName", SqlDbType.NVarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUserName, DataRowVersion.Original))}
		Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, _
			CommandType.StoredProcedure, "[dbo].[PR_SoftUser_Delete]", p) >= 1
	End Function

	''' <summary>
	''' Needs no row; the user name comes from FoundationConnstr rather than from the table.
	''' </summary>
	Public Shared Function UpdatePassWord(ByVal passWord As String) As Boolean
		Dim p() As SqlParameter = {New SqlParameter("@UserName", SqlDbType.NVarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, FoundationConnstr.UserName), _
							 New SqlParameter("@NewPass", SqlDbType.NVarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, passWord)}

		Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, _
			CommandType.StoredProcedure, "[dbo].[PR_SoftUser_UpdatePassWord]", p) >= 1

	End Function
End Class
End Namespace
