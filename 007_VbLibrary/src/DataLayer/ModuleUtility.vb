' Holds shared lookup data, helpers that build SQL text from a DataTable and split unit strings,
' and a class that finds which databases a user may open. ModuleUtility is all shared: its static
' constructor fills the resource-type map once before first use. Its format builders turn a
' table's column list into composite format strings whose placeholders are column ordinals, to be
' filled later with a row's values. ItemsList keeps three parallel lists indexed together:
' database names, item names and, after Open, ability values. Manage and Open walk every database
' returned by PR_OPEN_ITEMS, drop those holding at most one user table, and record those where the
' user has an ITEMUSER row.
Namespace DataLayer

    Public Class ModuleUtility
        ''' <summary>
        ''' 消耗量定编码前缀
        ''' </summary>
        Public Const PreManual As Char = "A"c
        Public Const PreMaterial As Char = "C"c
        Public Const PreAssort As Char = "H"c
        Public Const PreMachine As Char = "J"c
        Public Const PreSemi As Char = "Q"c
        Public Const PreSemiPrice As Char = "R"c

        ''' <summary>
        ''' Result codes: zero is success and the three negatives are distinct failure kinds;
        ''' nothing in this file returns or checks them.
        ''' </summary>
        Public Const DLLRESULT_RUNERROR As Integer = -1
        Public Const DLLRESULT_NOROCK As Integer = -2
        Public Const DLLRESULT_TIMEOUT As Integer = -3
        Public Const DLLRESULT_OK As Integer = 0

        ''' <summary>
        ''' 工料机费用
        ''' </summary>
        Public Shared m_GljMap As System.Collections.Specialized.ListDictionary

        ''' <summary>
        ''' 基础数据换算符号
        ''' </summary>
        Private Shared ReadOnly m_ChangeSign() As String = New String() {"加", "减", "乘", "除", "换"}

        ''' <summary>
        ''' Runs once before any shared member is used, so GljMap is never empty when read. The keys
        ''' are the powers of two 1 through 64, each a single bit. Convert.ToInt32 makes every key a
        ''' boxed Int32, so lookups must pass Integer keys; a Long 2 would not match. ListDictionary
        ''' keeps insertion order, so enumeration yields ascending keys.
        ''' </summary>
        Shared Sub New()
            m_GljMap = New System.Collections.Specialized.ListDictionary()
            m_GljMap.Add(Convert.ToInt32(1), "人工")
            m_GljMap.Add(Convert.ToInt32(2), "材料")
            m_GljMap.Add(Convert.ToInt32(4), "机械")
            m_GljMap.Add(Convert.ToInt32(8), "未计价装置性材料")
            m_GljMap.Add(Convert.ToInt32(16), "中间单价")
            m_GljMap.Add(Convert.ToInt32(32), "其他费用")
            m_GljMap.Add(Convert.ToInt32(64), "其他项")
        End Sub


        ''' <summary>
        ''' 基础数据换算符号集合
        ''' </summary>
        Public Shared ReadOnly Property ChangeSign(ByVal index As ChangeSignEnum) As String
            Get
                ' The enum value is used directly as the array position, so ChangeSignEnum's
                ' values must run 0 to 4 in the same order as m_ChangeSign; any other value throws
                ' IndexOutOfRangeException.
                Return m_ChangeSign(index)
            End Get
        End Property

        ''' <summary>
        ''' 显示的时候使用
        ''' </summary>
        Public Shared ReadOnly Property ChangeSignList() As String
            Get
                ' Joins the five signs with "|" in array order, giving one pipe-separated string
                ' for display lists.
                Return m_ChangeSign(ChangeSignEnum.Add) & "|" & m_ChangeSign(ChangeSignEnum.Minus) & _
                    "|" & m_ChangeSign(ChangeSignEnum.Times) & "|" & m_ChangeSign(ChangeSignEnum.Divide) & _
                    "|" & m_ChangeSign(ChangeSignEnum.Change)
            End Get
        End Property

        ''' <summary>
        ''' 工料机费用
        ''' </summary>
        Public Shared ReadOnly Property GljMap() As System.Collections.IDictionary
            Get
                ' Returns the same mutable instance the public shared field holds, so a change
                ' made through either is seen by every caller.
                Return m_GljMap
            End Get
        End Property

        ''' <summary>
        ''' 材料走
        ''' </summary>
        Public Shared ReadOnly Property GljMaterialList() As String
            Get
                ' The two names are exactly the map values for keys 2 and 8, so callers comparing
                ' against this list must use those same strings.
                Return "材料|未计价装置性材料"
            End Get
        End Property

        ''' <summary>
        ''' 返回整理表格的插入格式语句
        ''' </summary>
        Public Shared Function GetInsertFormatStr(ByVal table As DataTable) As String
            Dim str1 As String = ""
            Dim str2 As String = ""
            Dim i As Integer
            For i = 0 To table.Columns.Count - 1
                ' Only the first column goes in without a leading comma; every later one is
                ' prefixed with ", " in both lists.
                If i = 0 Then
                    str1 &= "[" & table.Columns(i).ColumnName & "]"
                    If table.Columns(i).DataType Is Type.GetType("System.Boolean") Then
                        str2 &= "{" & i.ToString & ":I}"
                    ElseIf table.Columns(i).DataType Is Type.GetType("System.String") Then
                        str2 &= "'{" & i.ToString & "}'"
                    Else
                        str2 &= "{" & i.ToString & "}"
                    End If
                Else
                    str1 &= ", [" & table.Columns(i).ColumnName & "]"
                    If table.Columns(i).DataType Is Type.GetType("System.Boolean") Then
                        str2 &= ", {" & i.ToString & ":I}"
                    ElseIf table.Columns(i).DataType Is Type.GetType("System.String") Then
                        str2 &= ", '{" & i.ToString & "}'"
                    Else
                        str2 &= ", {" & i.ToString & "}"
                    End If
                End If
            Next
            ' A table with no columns yields INSERT DBO.Foo () VALUES() with both lists empty.
            Return String.Format("INSERT DBO.{0} ({1}) VALUES({2})", table.TableName, str1, str2)
        End Function

        ''' <summary>
        ''' 返回整理表格的更新格式语句
        ''' </summary>
        Public Shared Function GetUpdateFormatStr(ByVal table As DataTable, ByVal keyCol As Int32) As String
            ' keyCol is the ordinal of the key column: it is left out of SET and used in WHERE,
            ' where its placeholder is always quoted whatever its type. For Bar with Code As
            ' String as key 0, Qty As Decimal and Active As Boolean the result is UPDATE DBO.Bar
            ' SET [Qty]={1}, [Active]={2:I} WHERE Code= '{0}'.
            Dim sqlstr As String = String.Format("UPDATE DBO.{0} SET ", table.TableName)
            Dim First As Boolean = True
            Dim i As Integer
            Dim arr() As String
            For i = 0 To table.Columns.Count - 1
                ' A column named Spell is not set from its own value; the SQL function
                ' FUN_GETSPELL is applied to the Name column's placeholder. A table with Spell
                ' must therefore also have a Name column, or Columns("Name") returns Nothing and
                ' reading Ordinal throws.
                If table.Columns(i).ColumnName = "Spell" Then
                    sqlstr &= ", Spell=DBO.FUN_GETSPELL('{" & table.Columns("Name").Ordinal.ToString & "}')"
                ElseIf i <> keyCol Then
                    ' First tracks whether a SET item has been written yet, so that only later
                    ' items get a leading comma.
                    If First Then
                        If table.Columns(i).DataType Is Type.GetType("System.Boolean") Then
                            arr = New String() {sqlstr, "[", table.Columns(i).ColumnName, "]={", i.ToString, ":I}"}
                            sqlstr = String.Concat(arr)
                        ElseIf table.Columns(i).DataType Is Type.GetType("System.String") Then
                            arr = New String() {sqlstr, "[", table.Columns(i).ColumnName, "]='{", i.ToString, "}'"}
                            sqlstr = String.Concat(arr)
                        Else
                            arr = New String() {sqlstr, "[", table.Columns(i).ColumnName, "]={", i.ToString, "}"}
                            sqlstr = String.Concat(arr)
                        End If
                        First = False
                    Else
                        If table.Columns(i).DataType Is Type.GetType("System.Boolean") Then
                            arr = New String() {sqlstr, ", [", table.Columns(i).ColumnName, "]={", i.ToString, ":I}"}
                            sqlstr = String.Concat(arr)
                        ElseIf table.Columns(i).DataType Is Type.GetType("System.String") Then
                            arr = New String() {sqlstr, ", [", table.Columns(i).ColumnName, "]='{", i.ToString, "}'"}
                            sqlstr = String.Concat(arr)
                        Else
                            arr = New String() {sqlstr, ", [", table.Columns(i).ColumnName, "]={", i.ToString, "}"}
                            sqlstr = String.Concat(arr)
                        End If
                    End If
                End If
            Next
            ' keyCol must be a valid ordinal or this indexing throws; the WHERE column name is
            ' written without brackets.
            arr = New String() {sqlstr, " WHERE ", table.Columns(keyCol).ColumnName, "= '{", keyCol.ToString, "}'"}
            sqlstr = String.Concat(arr)
            Return sqlstr
        End Function

        ''' <summary>
        ''' 返回整理表格的插入格式语句
        ''' </summary>
        Public Shared Function GetInsertFormatStr(ByVal dSet As DataSet) As String()
            ' One format string per table, in the DataSet's table order; an empty DataSet gives an
            ' empty array because the upper bound is -1.
            Dim str(dSet.Tables.Count - 1) As String
            Dim i As Integer
            For i = 0 To dSet.Tables.Count - 1
                str(i) = GetInsertFormatStr(dSet.Tables(i))
            Next
            Return str
        End Function

        ''' <summary>
        ''' Drops the leading digits of a unit, so "100m3" becomes "m3". If every character is a
        ''' digit, as in "100", the loop never finds a non-digit and the whole string comes back
        ''' unchanged; an empty string comes back empty.
        ''' </summary>
        Public Shared Function GetUnitBase(ByVal unit As String) As String
            Dim unitbase As String = unit
            Dim i As Integer
            For i = 0 To unit.Length - 1
                If Not Char.IsDigit(unit(i)) Then
                    unitbase = unit.Substring(i)
                    Exit For
                End If
            Next
            Return unitbase
        End Function

        ''' <summary>
        ''' Reads the leading digits as a multiplier, the counterpart of GetUnitBase: "100m3" gives
        ''' 100 and "m3" gives 1. With no leading digits the default of 1 stands.
        ''' </summary>
        Public Shared Function GetPreNumber(ByVal unit As String) As Decimal
            Dim num As Decimal = Decimal.One
            Dim n As String = ""
            Dim i As Integer
            For i = 0 To unit.Length - 1
                If Char.IsDigit(unit.Chars(i)) Then
                    n &= unit.Chars(i)
                Else
                    Exit For
                End If
            Next
            If n.Length > 0 Then
                ' If Decimal.Parse fails, for instance on a digit run too long for Decimal, the
                ' result falls back to 1 instead of throwing.
                Try
                    num = Decimal.Parse(n)
                Catch ex As Exception
                    num = Decimal.One
                End Try
            End If
            Return num
        End Function

    End Class
    ''' <summary>
    ''' Lists the databases a user may open as parallel collections sharing one index: position k of
    ''' DBNameList, ItemNameList and m_CanDo all describe the same database.
    ''' </summary>
    Public Class ItemsList
        Private m_dbNames As New Collections.Specialized.StringCollection
        Private m_itemNames As New Collections.Specialized.StringCollection
        ''' <summary>
        ''' Ability value per database, at the same index as m_dbNames; only Open grows and fills
        ''' it.
        ''' </summary>
        Private m_CanDo() As Int32

        Public ReadOnly Property ItemNameList() As Collections.Specialized.StringCollection
            Get
                Return m_itemNames
            End Get
        End Property

        Public ReadOnly Property DBNameList() As Collections.Specialized.StringCollection
            Get
                Return m_dbNames
            End Get
        End Property

        Public ReadOnly Property CanDo(ByVal itemName As String) As Integer
            Get
                ' itemName must be one already added and Open must have sized m_CanDo; an unknown
                ' name gives IndexOf -1 and the array access throws. With duplicate item names the
                ' first match wins.
                Return m_CanDo(m_itemNames.IndexOf(itemName))
            End Get
        End Property

        Public ReadOnly Property DbName(ByVal itemName As String) As String
            Get
                ' Same lookup as CanDo: the first database recorded under itemName, and an unknown
                ' name throws.
                Return m_dbNames(m_itemNames.IndexOf(itemName))
            End Get
        End Property

        ''' <summary>
        ''' Walks the same databases as Open with the same drop and user checks, appending to both
        ''' name lists only; m_CanDo is neither grown nor written here.
        ''' </summary>
        Public Sub Manage(ByVal userName As String)
            Dim DbList As New Collections.Specialized.StringCollection
            Dim dr As SqlClient.SqlDataReader
            ' The procedure's first column is read as a string database name; the reader is fully
            ' drained and closed before any per-database query runs.
            dr = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_OPEN_ITEMS]")
            While dr.Read
                DbList.Add(dr.GetString(0))
            End While
            dr.Close()

            Dim iCount As Int32
            Dim objResult As Object
            Dim i As Int32

            iCount = DbList.Count - 1
            If iCount < 0 Then Exit Sub
            For i = 0 To iCount
                Try
                    ' Counts user tables (xtype U) in the other database through a three-part
                    ' name; the database name is inserted as raw text, so it must be a valid
                    ' identifier.
                    objResult = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, String.Format("SELECT COUNT(*) FROM {0}..SYSOBJECTS WHERE XTYPE='U'", DbList(i)))
                    ' A database with zero or one user table is dropped; a failed drop is only
                    ' written to debug output and the loop goes on.
                    If CInt(objResult) <= 1 Then
                        Try
                            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format("DROP DATABASE {0}", DbList(i)))
                        Catch ex As Exception
                            Debug.WriteLine(ex.Message)
                        End Try
                    Else
                        ' The user name is passed as a parameter, with Nothing sent as an empty
                        ' string. Both a missing row (Nothing) and a NULL ABILITY mean no access,
                        ' and the database is skipped.
                        objResult = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, String.Format("SELECT ABILITY FROM {0}..ITEMUSER WHERE USERNAME = @UserName", DbList(i)), New SqlClient.SqlParameter("@UserName", If(userName, "")))
                        If Not (objResult Is Nothing OrElse objResult Is DBNull.Value) Then
                            Dim n As Integer
                            ' ExecuteScalar keeps only the first column of the first ITEMSETUP row
                            ' as the item name.
                            Dim itemName As String = CStr(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, String.Format("SELECT ITEMNAME FROM {0}..ITEMSETUP", DbList(i))))
                            ' Both name lists are appended in step, so the index Add returns also
                            ' locates the item name.
                            n = m_dbNames.Add(DbList(i))
                            m_itemNames.Add(itemName)
                        End If
                    End If
                Catch ex As SqlClient.SqlException
                    ' When the first error in the SqlException has number 945 the database is
                    ' dropped; any other SqlException is swallowed and the loop moves on.
                    ' Exceptions of other types are not caught and end the method.
                    If ex.Errors(0).Number = 945 Then
                        Try
                            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format("DROP DATABASE {0}", DbList(i)))
                        Catch ex1 As Exception
                            Debug.WriteLine(ex1.Message)
                        End Try
                    End If
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Same scan as Manage, but it also stores each accepted database's ABILITY in m_CanDo.
        ''' Calling it again appends new entries after the ones already held.
        ''' </summary>
        Public Sub Open(ByVal userName As String)
            Dim DbList As New Collections.Specialized.StringCollection
            Dim dr As SqlClient.SqlDataReader
            dr = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_OPEN_ITEMS]")
            While dr.Read
                DbList.Add(dr.GetString(0))
            End While
            dr.Close()

            Dim iCount As Int32
            Dim strSQL As String
            Dim objResult As Object
            Dim i As Int32

            iCount = DbList.Count - 1
            If iCount < 0 Then Exit Sub
            ' One slot for each existing entry plus each candidate database, so every accepted
            ' database has room at the index returned by Add.
            ReDim Preserve m_CanDo(m_dbNames.Count + iCount)
            For i = 0 To iCount
                Try
                    strSQL = String.Format("SELECT COUNT(*) FROM {0}..SYSOBJECTS WHERE XTYPE='U'", DbList(i))
                    objResult = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, strSQL)
                    If CInt(objResult) <= 1 Then
                        Try
                            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format("DROP DATABASE {0}", DbList(i)))
                        Catch ex As Exception
                            Debug.WriteLine(ex.Message)
                        End Try
                    Else
                        objResult = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, String.Format("SELECT ABILITY FROM {0}..ITEMUSER WHERE USERNAME = @UserName", DbList(i)), New SqlClient.SqlParameter("@UserName", If(userName, "")))
                        If Not (objResult Is Nothing OrElse objResult Is DBNull.Value) Then
                            Dim n As Integer
                            Dim itemName As String = CStr(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, String.Format("SELECT ITEMNAME FROM {0}..ITEMSETUP", DbList(i))))
                            n = m_dbNames.Add(DbList(i))
                            m_itemNames.Add(itemName)
                            ' Storing at the index Add returned keeps m_CanDo aligned with both
                            ' name lists.
                            m_CanDo(n) = CInt(objResult)
                        End If
                    End If
                Catch ex As SqlClient.SqlException
                    If ex.Errors(0).Number = 945 Then
                        Try
                            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format("DROP DATABASE {0}", DbList(i)))
                        Catch ex1 As Exception
                            Debug.WriteLine(ex1.Message)
                        End Try
                    End If
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Returns True at the first listed database with an ITEMUSER row holding a non-NULL
        ''' ABILITY for the user, and False if none has one or no databases are listed. Unlike Open
        ''' it drops nothing and catches nothing, so a database whose query fails makes the call
        ''' throw.
        ''' </summary>
        Public Shared Function UserHaveItem(ByVal username As String) As Boolean
            Dim DbList As New Collections.Specialized.StringCollection
            Dim dr As SqlClient.SqlDataReader
            dr = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_OPEN_ITEMS]")
            While dr.Read
                DbList.Add(dr.GetString(0))
            End While
            dr.Close()

            Dim objResult As Object
            Dim i As Int32

            For i = 0 To DbList.Count - 1
                objResult = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, _
                        String.Format("SELECT ABILITY FROM {0}..ITEMUSER WHERE USERNAME = @UserName", DbList(i)), New SqlClient.SqlParameter("@UserName", If(username, "")))
                If Not (objResult Is Nothing OrElse objResult Is DBNull.Value) Then
                    Return True
                End If
            Next
            Return False
        End Function

    End Class
End Namespace
