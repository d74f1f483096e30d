' Edits system user accounts in a grid backed by a SystemUser data table. Each grid row keeps its
' DataRow in UserData, so edits, additions and deletions go to that same row. Permissions are bit
' flags in row column 2, shown as two checkbox columns. Deletion takes a lock first: a global
' temporary table for that user is created, the row is deleted, and then the table is dropped.
Imports C1.Win.C1FlexGrid

Public Class SysUserDlg
	Inherits System.Windows.Forms.Form

#Region "构造/初始化/结束"
	Public Sub New()
		MyBase.New()
		'
		' WinForm 设计器需要该项
		'
		InitializeComponent()
		SpecialInitial()
	End Sub

	Private Sub SpecialInitial()
		m_Grid.AllowSorting = AllowSortingEnum.None
		m_Grid.SelectionMode = SelectionModeEnum.Row
		'初始列
		'Add Column
		m_Grid.Cols.Count = 1
		m_Grid.Rows.Count = 1
		Dim col As Column = m_Grid.Cols.Add
		col.DataType = GetType(System.String)
		col.Caption = "用户名"
		col.AllowEditing = False
		col = m_Grid.Cols.Add
		col.DataType = GetType(System.Boolean)
		col.Caption = "允许修改口令"
		col = m_Grid.Cols.Add
		col.DataType = GetType(System.Boolean)
		col.Caption = "允许新建项目"
		col = m_Grid.Cols.Add
		col.DataType = GetType(System.String)
		col.Caption = "备注"
		'
		m_data = New DataLayer.SystemUser
		Dim dr As DataRow
		Dim gridrow As Row
		For Each dr In m_data.MouduleTable.Rows
			gridrow = m_Grid.Rows.Add
			gridrow(GColName) = dr.Item(0)
			' Bit 2 of the permission value maps to the change-password checkbox and bit 4 to the
			' new-item checkbox; for example, 6 shows both checked.
			gridrow(GColCanChange) = ((Convert.ToInt32(dr.Item(2)) And 2) <> 0)
			gridrow(GColCanNewItem) = (Convert.ToInt32(dr.Item(2)) And 4) <> 0
			gridrow(GColMemo) = dr.Item(3)
			gridrow.UserData = dr
		Next
		m_Grid.AutoSizeCols()
		m_Grid.Cols(0).Width = 10
	End Sub

	Private Sub SysUserDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Button state is recomputed whenever the application goes idle; the handler is removed in
		' SysUserDlg_Closed.
		AddHandler Application.Idle, AddressOf Me.UpdateButtons
	End Sub

	Private Sub UpdateButtons(ByVal sender As Object, ByVal e As EventArgs)
		'按钮可用性
		'删除用户
		If m_Grid.Row >= m_Grid.Rows.Fixed AndAlso m_Grid.Row < m_Grid.Rows.Count Then
			ButtonDelete.Enabled = True
		Else
			ButtonDelete.Enabled = False
		End If
	End Sub

	Private Sub SysUserDlg_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
		' Application.Idle is a shared event, so without this removal the closed form would stay
		' referenced and keep being updated.
		RemoveHandler Application.Idle, AddressOf Me.UpdateButtons
	End Sub

#End Region

    Private Const GColName As Integer = 1
    Private Const GColCanChange As Integer = 2
    Private Const GColCanNewItem As Integer = 3
    Private Const GColMemo As Integer = 4

	Private m_data As DataLayer.SystemUser

	Private Sub m_Grid_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.AfterEdit
		'数据同步
		Dim dr As DataRow
		Dim gridrow As Row = m_Grid.Rows(e.Row)
		dr = CType(gridrow.UserData, DataRow)
		dr.BeginEdit()
		Select Case e.Col
			Case 2 '允许修改口令
				If Convert.ToBoolean(m_Grid(e.Row, e.Col)) Then
					'checked
					dr(2) = Convert.ToInt32(dr(2)) Or 2
				Else
					' Clearing keeps the other bits; for example, 7 And (Not 2) gives 5.
					dr(2) = Convert.ToInt32(dr(2)) And (Not 2)
				End If
			Case 3 '允许新建项目
				If Convert.ToBoolean(m_Grid(e.Row, e.Col)) Then
					'checked
					dr(2) = Convert.ToInt32(dr(2)) Or 4
				Else
					dr(2) = Convert.ToInt32(dr(2)) And (Not 4)
				End If
			Case 4 '备注
				dr(3) = m_Grid(e.Row, e.Col)
		End Select
		dr.EndEdit()
	End Sub

	Private Sub ButtonAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAdd.Click
		Dim dlg As New NewSysUserDlg
		Dim permission As Integer
		Dim dr As DataRow
		Dim gridrow As Row

		If dlg.ShowDialog() = DialogResult.OK Then
			' Bit 1 is always set for new users; with both boxes checked the value becomes 1 Or 2
			' Or 4 = 7.
			permission = 1
			'权限
			If dlg.CheckBoxChangePass.Checked Then
				permission = permission Or 2
			End If
			If dlg.CheckBoxNewItem.Checked Then
				permission = permission Or 4
			End If
			'数据同步
			dr = m_data.GetNextEmptyRow
			dr(0) = dlg.TextBoxUserName.Text
			dr(1) = dlg.PassWord
			dr(3) = dlg.TextBoxMemo.Text
			dr(2) = permission
            m_data.MouduleTable.Rows.Add(dr)
            ' A row with errors goes to ErrorUtility.ParseError and gets no grid row.
            If dr.HasErrors Then
                ErrorUtility.ParseError(dr, m_data, DataRowAction.Add, False)
            Else
                'Add Row
                gridrow = m_Grid.Rows.Add
                gridrow(GColName) = dr(0)
                gridrow(GColCanChange) = ((Convert.ToInt32(dr(2)) And 2) <> 0)
                gridrow(GColCanNewItem) = (Convert.ToInt32(dr(2)) And 4) <> 0
                gridrow(GColMemo) = dr(3)
                gridrow.UserData = dr
            End If
        End If
    End Sub

    Private Sub ButtonDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDelete.Click
        Dim dr As DataRow
        Dim username As String = m_Grid(m_Grid.Row, GColName).ToString
        If DataLayer.ItemsList.UserHaveItem(username) Then
            Resource.ShowMessage("USER_HAVEITEM_NOTDELETE", New Object() {username})
        Else
            '检查用户登陆状态(临时用户表)
            If Not Me.UserLoginIn(username) Then
                Resource.ShowMessage("USER_LOGIN_NOTDELETE", New Object() {username})
            Else
                dr = CType(m_Grid.Rows(m_Grid.Row).UserData, DataRow)
                dr.Delete()
                If dr.HasErrors Then
                    ErrorUtility.ParseError(dr, m_data, DataRowAction.Delete, False)
                Else
                    m_Grid.Rows.Remove(m_Grid.Row)
                End If
                ' The lock is dropped after the delete attempt, whether or not the delete
                ' succeeded.
                Me.UserLoginOut(username)
            End If
        End If
    End Sub

#Region "用户临时表管理"
    '加锁用户信息
    Public Function UserLoginIn(ByVal username As String) As Boolean
        Try
            ' SELECT INTO fails if the global temporary table already exists, so the table's
            ' existence marks the user as locked; its name comes from the username's hash code.
            DataLayer.SqlHelper.ExecuteNonQuery(DataLayer.FoundationConnstr.ConnStr, CommandType.Text, "SELECT 1 AS CANDO INTO [##USER_" & username.GetHashCode.ToString & "]")
			Return True
		Catch ex As Exception
			' On failure the function falls through and returns the default False.
			Debug.WriteLine(ex.Message)
		End Try
    End Function

    '解锁用户信息
    Public Sub UserLoginOut(ByVal username As String)
        Try
            DataLayer.SqlHelper.ExecuteNonQuery(DataLayer.FoundationConnstr.ConnStr, CommandType.Text, "DROP TABLE [##USER_" & username.GetHashCode.ToString & "]")
        Catch ex As Exception
            Debug.WriteLine(ex.Message)
        End Try
    End Sub
#End Region

End Class
