' Keeps the rows of table FoundationRationSort in a DataSet loaded by stored procedures, and
' writes inserts, updates and deletes back through matching procedures. The constructor and ReLoad
' fetch all rows and the next free id, sort the default view by SortIndex and pass the first table
' to SetTable. GetNextEmptyRow then issues ids from that counter. Shared helpers read a single
' name, or the id and name list, straight from the database.
Namespace DataLayer

    Public Class RationSort : Inherits TableBase

        ''' <summary>
        ''' Column ordinals of the loaded table; GetNextEmptyRow and the write methods address
        ''' columns 0 to 3 by these same positions.
        ''' </summary>
        Public Const ColRationSort As Integer = 0
        Public Const ColSortIndex As Integer = 1
        Public Const ColName As Integer = 2
        Public Const ColMemo As Integer = 3

#Region "私有成员"
        Private m_set As DataSet
        ''' <summary>
        ''' Next id to hand out, kept as Object because it comes straight from ExecuteScalar; set to
        ''' 1 when the procedure returns nothing or NULL.
        ''' </summary>
        Private m_nextid As Object
#End Region

#Region "构造函数"
        Public Sub New()
            m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationSort_SelectAll]")
            m_nextid = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationSort_NextId]")
            If m_nextid Is Nothing OrElse m_nextid Is DBNull.Value Then m_nextid = 1

            ' Sorting DefaultView by SortIndex orders the rows a view shows without reordering the
            ' table's own rows.
            m_set.Tables(0).DefaultView.Sort = "SortIndex"
            SetTable(m_set.Tables(0))
        End Sub
#End Region

        Public Overrides Sub ReLoad()
            ' Repeats the constructor's load and replaces m_set with a new DataSet, so references
            ' to the old ModuleSet or its tables stop reflecting later data.
            m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "PR_FoundationRationSort_SelectAll")
            m_nextid = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationSort_NextId]")
            If m_nextid Is Nothing OrElse m_nextid Is DBNull.Value Then m_nextid = 1

            m_set.Tables(0).DefaultView.Sort = "SortIndex"
            SetTable(m_set.Tables(0))
        End Sub

        Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
            Get
                Return m_set
            End Get
        End Property

        ''' <summary>
        ''' 获取一个空行
        ''' </summary>
        Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
            Dim row As DataRow = m_dataTable.NewRow
            ' With AutoSave the id is fetched fresh from the server for each new row; otherwise a
            ' local counter advances. If NextId returned 5, an AutoSave row gets 5, and a
            ' non-AutoSave row also gets 5 while the counter becomes 6.
            If AutoSave Then
                m_nextid = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationSort_NextId]")
                If m_nextid Is Nothing OrElse m_nextid Is DBNull.Value Then m_nextid = 1

                ' The same id fills RationSort and SortIndex, so in the SortIndex view a new row
                ' follows rows with smaller ids.
                row(0) = m_nextid
                row(1) = m_nextid
                m_nextid = CInt(m_nextid) + 1
            Else
                Dim n As Integer = CInt(m_nextid)
                row(0) = n
                row(1) = n
                m_nextid = n + 1
            End If
            ' Name and Memo start as empty strings rather than DBNull.
            row(2) = ""
            row(3) = ""
            Return row
        End Function

        Public Overrides Function GetPrimaryKey(ByVal row As DataRow) As String
            Return ""
        End Function

        Public Shared Function GetRationName(ByVal sortID As Integer) As String
            ' sortID is an Integer, so concatenating it puts only a numeric literal into the SQL
            ' text; the Name of the first matching row is returned.
            Return CType(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, "SELECT Name FROM DBO.FoundationRationSort WHERE RationSort = " + sortID.ToString), String)
        End Function

        Public Shared Function GetRationList() As SqlClient.SqlDataReader
            ' Returns an open reader over id and name in id order; the caller reads it and then
            ' closes it.
            Return SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.Text, "SELECT RationSort,Name FROM DBO.FoundationRationSort ORDER BY RationSort")
        End Function

        ''' <summary>
        ''' 添加一行
        ''' </summary>
        Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
            ' New SqlParameter(3) declares bounds 0 to 3, four parameters, one per column. Each
            ' value is taken directly from the row by ordinal, in the order of the Col constants.
            Dim paras() As SqlClient.SqlParameter = New SqlClient.SqlParameter(3) {}
            paras(0) = New SqlClient.SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(0))
            paras(1) = New SqlClient.SqlParameter("@SortIndex", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(1))
            paras(2) = New SqlClient.SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(2))
            paras(3) = New SqlClient.SqlParameter("@Memo", SqlDbType.VarChar, 500, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(3))

            ' Success means at least one affected row. If the procedure runs with NOCOUNT on,
            ' ExecuteNonQuery reports -1 and this returns False even when the insert succeeded.
            Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationSort_Insert]", paras) >= 1
        End Function

        Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
            Dim paras() As SqlClient.SqlParameter = New SqlClient.SqlParameter(3) {}
            paras(0) = New SqlClient.SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(0))
            paras(1) = New SqlClient.SqlParameter("@SortIndex", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(1))
            paras(2) = New SqlClient.SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(2))
            paras(3) = New SqlClient.SqlParameter("@Memo", SqlDbType.VarChar, 500, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(3))

            ' Same four parameters as InsertRow, sent to the update procedure; the result follows
            ' the same affected-row rule.
            Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationSort_Update]", paras) >= 1
        End Function

        Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
            Dim paras() As SqlClient.SqlParameter = New SqlClient.SqlParameter(0) {}
            ' A deleted row's current values cannot be read, so the key comes from its Original
            ' version.
            paras(0) = New SqlClient.SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(0, DataRowVersion.Original))
            Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationSort_Delete]", paras) >= 1
        End Function

    End Class

End Namespace
