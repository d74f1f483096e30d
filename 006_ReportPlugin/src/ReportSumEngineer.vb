' Builds a quantity summary sheet with one column for each price type listed in dbo.PriceType.
' WriteWorkSheet creates a temporary table #T on the locked module connection, with a treeid
' column plus one decimal column per type. It adds one row per selected ProjTable node, first
' sortid 1 and then sortid 4, holding the amount summed per type over every row whose treecode
' starts with that node's treecode. It then joins #T back to ProjTable for code and name and
' writes the result through the template's bracketed header fields. SetReportFormat stores a
' frm_sumEngineer option whose IsPrintEndSon flag decides which nodes count, and WriteWorkSheet
' calls it first when no option has been saved yet. #T exists only in this connection's session,
' so every statement goes through _module.Connection until the drop in the outer Finally.
Imports option_report
Imports VbLibrary.DataLayer
Public Class ReportSumEngineer
    Inherits Business.DataAccess.PrjReport.ReportClass.ReportBase

#Region "构造函数"
    Public Sub New(ByVal theModule As Business.PrjModule)
        MyBase.New(theModule)
    End Sub
#End Region

#Region "重载函数"

#Region "报表基本属性"
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "2.6、主要工程量汇总表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "2、概算附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附表_主要工程量汇总表.cll"
        End Get
    End Property
#End Region

#Region "生成报表"
    ''' <summary>
    ''' Returns True once the sheet is filled and False if writing the sheet throws. A failure while
    ''' building #T is caught without a message, and the function then returns the default False.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            _module.LockConnection()
            Dim dtMaterialType As DataTable '工料机种类
            Dim dtSumEngineer As DataTable
            Dim dtProjTable1 As DataTable
            Dim dtProjTable2 As DataTable
            Dim Sql1 As String
            Dim Sql2 As String
            Dim dtdate As DataTable
            Dim ChangeOption As frm_sumEngineer
            Dim field1 As String
            Dim field2 As String
            Dim i As Integer
            Dim treecode As String
            Dim newstr As String
            Dim treeid As Integer
            Dim sqlcol As String
            Dim fieldvalue() As Double
            Dim j As Integer
            Dim strSQLad As String
            Dim field3 As String()
            Dim sql As String
            Dim blnResult As Boolean

            ' With no stored option, SetReportFormat shows the dialog and saves a choice, and the
            ' option is then loaded again.
            ChangeOption = CType(Me.LoadOption(), frm_sumEngineer)
            If ChangeOption Is Nothing Then
                SetReportFormat()
                ChangeOption = CType(Me.LoadOption(), frm_sumEngineer)
            End If
            sqlcol = "select pricetype,typename from dbo.PriceType order by smallorder"
            dtMaterialType = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlcol).Tables(0)
            ' Both arrays hold one slot for each price type, in PriceType smallorder.
            ReDim field3(dtMaterialType.Rows.Count - 1)
            ReDim fieldvalue(dtMaterialType.Rows.Count - 1)

            Sql1 = "delete from  #T"
            For i = 0 To dtMaterialType.Rows.Count - 1
                ' For types 1 and 2 the statement becomes "select 0 as treeid ,cast(1.0 as
                ' decimal(18,2)) as type1,cast(1.0 as decimal(18,2)) as type2 into #T". The casts
                ' fix the column type at decimal(18,2). field2 collects "type1,type2" for the
                ' inserts, and field3 collects the "[type1]" header placeholders.
                field1 = field1 & "cast(1.0 as decimal(18,2)) as type" & dtMaterialType.Rows(i).Item(0) & ","
                field3(i) = "[type" & dtMaterialType.Rows(i).Item(0) & "]"
                field2 = field2 & "type" & dtMaterialType.Rows(i).Item(0) & ","
            Next

            ' Drops the trailing comma. This needs at least one price type, because field1 is
            ' still Nothing when the type list is empty.
            field1 = field1.Remove(field1.Length - 1, 1)
            field2 = field2.Remove(field2.Length - 1, 1)
            field1 = "select 0 as treeid ," & field1 & " into #T"
            ' SELECT INTO creates #T with one placeholder row, and the delete that follows empties
            ' it, so only the column layout remains.
            SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, field1)
            SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, Sql1)

            ' With IsPrintEndSon every ProjTable row of the two sorts is marked as a node.
            ' Otherwise dbo.FUN_GetIsNode decides per row.
            If ChangeOption.IsPrintEndSon Then
                Sql2 = "select *, 1 as isnode from dbo.ProjTable where sortid=4 order by treecode"
                Sql1 = "select * , 1 as isnode from dbo.ProjTable where sortid=1 order by treecode"
            Else
                Sql2 = "select *, dbo.FUN_GetIsNode(sortid,treecode) as isnode from dbo.ProjTable where sortid=4 order by treecode"
                Sql1 = "select * , dbo.FUN_GetIsNode(sortid,treecode) as isnode from dbo.ProjTable where sortid=1 order by treecode"
            End If
            dtProjTable1 = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, Sql1).Tables(0)
            dtProjTable2 = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, Sql2).Tables(0)

            '循环汇总总表，获得该总表下各个分表的对应值，插入#T表中
            '先遍历总表
            For i = 0 To dtProjTable1.Rows.Count - 1
                ' Only rows flagged isnode get a row in #T.
                If dtProjTable1.Rows(i).Item("isnode") Then '是节点
                    treecode = dtProjTable1.Rows(i).Item("treecode")
                    treeid = dtProjTable1.Rows(i).Item("treeid")
                    ' For treeid 7 and types 1 and 2 this starts "insert into #T
                    ' (treeid,type1,type2)values (7," and the summed values are appended after it.
                    newstr = "insert into #T (treeid," & field2 & ")values (" & treeid & ","

                    '再遍历各工料机种类
                    For j = 0 To dtMaterialType.Rows.Count - 1
                        ' The left(treecode, len(code)) test matches the node and everything under
                        ' it: code '01' matches '01', '0102' and '010203'. The price type value is
                        ' compared to typename without quotes.
                        strSQLad = "select sum(amount) from dbo.ProjTable where sortid=1 and left(treecode,len('" & treecode.Replace("'", "''") & "'))='" & treecode.Replace("'", "''") & "' And typename = " & dtMaterialType.Rows(j).Item(0)

                        dtdate = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSQLad).Tables(0)
                        '生成insert语句，逐列插入#T表中
                        If dtdate.Rows(0).Item(0) Is Nothing Or dtdate.Rows(0).Item(0) Is DBNull.Value Then
                            fieldvalue(j) = 0
                        Else
                            fieldvalue(j) = dtdate.Rows(0).Item(0)
                        End If

                        newstr = newstr & fieldvalue(j) & ","
                    Next

                    ' Swaps the trailing comma for the closing parenthesis, which completes one
                    ' VALUES list per node.
                    newstr = newstr.Remove(newstr.Length - 1, 1)
                    newstr = newstr & ")"
                    SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, newstr)
                End If
            Next
            '在遍历分表，如果是节点，将节点所包含的各工料机总计插入#T中
            For i = 0 To dtProjTable2.Rows.Count - 1
                ' Same pass as above, for the sortid 4 rows, summing only sortid 4 amounts.
                If dtProjTable2.Rows(i).Item("isnode") Then '是节点
                    treecode = dtProjTable2.Rows(i).Item("treecode")
                    treeid = dtProjTable2.Rows(i).Item("treeid")
                    newstr = "insert into #T (treeid," & field2 & ")values (" & treeid & ","

                    '再遍历各工料机种类
                    For j = 0 To dtMaterialType.Rows.Count - 1
                        strSQLad = "select sum(amount) from dbo.ProjTable where sortid=4 and left(treecode,len('" & treecode.Replace("'", "''") & "'))='" & treecode.Replace("'", "''") & "' And typename = " & dtMaterialType.Rows(j).Item(0)
                        dtdate = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSQLad).Tables(0)
                        '生成insert语句，逐列插入#T表中
                        If dtdate.Rows(0).Item(0) Is Nothing Or dtdate.Rows(0).Item(0) Is DBNull.Value Then
                            fieldvalue(j) = 0
                        Else
                            fieldvalue(j) = dtdate.Rows(0).Item(0)
                        End If
                        newstr = newstr & fieldvalue(j) & ","
                    Next
                    newstr = newstr.Remove(newstr.Length - 1, 1)
                    newstr = newstr & ")"
                    SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, newstr)
                End If
            Next

            ' Rows come out in tree order: the summary table first, then the sub-tables, each by treecode.
            sql = "select a.code ,a.name,b.* from dbo.ProjTable a,#T b where a.treeid=b.treeid order by a.sortid, a.treecode"

            ' The inner join keeps only treeids present in #T. Each row carries code, name and one
            ' typeN column per price type, and these names are what the template placeholders
            ' select.
            dtSumEngineer = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)

            Dim frmPB As frmReportPB = New frmReportPB
            frmPB.Show()
            Try
                Dim FromRow As Short
                Dim FromColumn As Integer
                Dim BottomStartRow As Short
                Dim BottomEndRow As Short
                Dim PageIndex As Integer
                Dim PageRows As Integer
                Dim HeaderRows As Integer
                Dim pageHeadRows As Integer
                Dim HeaderStartRow As Integer
                Dim HeaderText() As String
                Dim IsintHeader() As Integer
                Dim j1 As Integer
                Dim k As Integer
                Dim row As Integer
                Dim fieldName As String
                Dim temp As Decimal
                Dim tmpStr As String
                Dim Value As String

                With cell

                    FromRow = beginSheetIndex
                    FromColumn = 1

                    Call .PrintGetBottomTitle(BottomStartRow, BottomEndRow)

                    ' The template holds one type column at column 3, and the remaining types are
                    ' inserted after it. With 4 types, columns 3 to 6 hold them: row 2 gets the
                    ' type name and row 3 gets the "[typeN]" placeholder.
                    .InsertCol(4, dtMaterialType.Rows.Count - 1, 0)

                    For i = 0 To dtMaterialType.Rows.Count - 1

                        .SetCellString(3 + i, 3, 0, field3(i))
                        .SetCellString(3 + i, 2, 0, dtMaterialType.Rows(i).Item("typename"))
                    Next

                    ' Merges the title row across the widened table.
                    .MergeCells(1, 1, .GetCols(0), 1)

                    ' Runs after the placeholders are written, so the HeaderText it returns
                    ' includes the inserted type columns.
                    Call ReportGetTableProperty(cell, FromRow, PageRows, HeaderRows, pageHeadRows, HeaderStartRow, HeaderText, IsintHeader)

                    ' PageIndex is 0, so only the first page's head and bottom areas are filled.
                    Call ReportFillHeadBotton(_module, cell, FromRow, Nothing, PageIndex * PageRows + 1, PageIndex * PageRows + HeaderStartRow, PageIndex * PageRows + HeaderStartRow + HeaderRows, (PageIndex + 1) * PageRows)
                    ' Clears the template's data rows across every column, including the inserted
                    ' ones.
                    .ClearArea(1, HeaderStartRow, .GetCols(0), HeaderStartRow + HeaderRows, 0, 1)
                    If dtSumEngineer.Rows.Count > HeaderRows Then
                        .InsertRow(HeaderStartRow + 1, dtSumEngineer.Rows.Count - HeaderRows, 0)
                    End If

                    frmPB.setPB(dtSumEngineer.Rows.Count)

                    row = HeaderStartRow
                    For Each drRow As DataRow In dtSumEngineer.Rows
                        If frmPB.PBAdd(1) Then Exit For

                        ' HeaderText(j1) holds the bracketed field for column j1, and the brackets
                        ' are stripped to get the column name, so "[type3]" becomes "type3". A
                        ' "[1]" header in column 1 means a running number instead of a field.
                        For j1 = 1 To .GetCols(FromRow) - 1
                            If HeaderText(1) & "" = "[1]" And j1 = 1 Then
                                .SetCellString(1, row, FromRow, CStr(row - HeaderStartRow + 1))
                            Else
                                fieldName = HeaderText(j1).Substring(1, HeaderText(j1).Length - 2)

                                If Not drRow.Item(fieldName) Is DBNull.Value Then
                                    ' Numbers other than zero are written, rounded to
                                    ' IsintHeader decimals. With 2 decimals, 3.456 formats as
                                    ' "3.46". Non-numeric values, and columns with no decimal
                                    ' count, are written as text.
                                    If IsNumeric(drRow.Item(fieldName)) And IsintHeader(j1) > 0 Then
                                        If drRow.Item(fieldName) <> 0 Then
                                            temp = CDec(drRow.Item(fieldName))
                                            tmpStr = New String("0", IsintHeader(j1))
                                            temp = Format(temp, "#." & tmpStr)
                                            .SetCellDouble(j1, row, FromRow, temp)
                                        End If
                                    Else
                                        Value = drRow.Item(fieldName)
                                        .SetCellString(j1, row, FromRow, Value)
                                    End If
                                End If
                            End If
                        Next

                        row = row + 1
                        k = k + 1

                    Next
                End With

                ' The number of rows written may be smaller than the query result when PBAdd
                ' returns True, but the result is still True.
                blnResult = True
            Catch ex As Exception
                Debug.Write(ex.Message)
                blnResult = False
            Finally
            End Try
            frmPB.Close()
            frmPB = Nothing
            Return blnResult
        Catch ex As Exception
        Finally
            ' The drop has its own Try, so a failed drop still lets UnLockConnection run.
            Try
                SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, "drop table #T")
            Catch ex As Exception
            End Try
            _module.UnLockConnection()
        End Try
    End Function

#End Region

    ''' <summary>
    ''' True tells the caller that this report offers SetReportFormat.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Opens the dialog preset from the stored flag, or with blnPrintSon False when nothing is
    ''' stored. After ShowDialog returns, the flag is read back into a new option. The option is
    ''' saved only when none existed or Equals reports a difference. The return value says whether a
    ''' save happened.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim theOption As Object = Me.LoadOption()
        Dim ChangeOption As frm_sumEngineer
        Dim frm As New frmSumEngineer
        With frm
            If theOption Is Nothing Then
                .blnPrintSon = False
            Else
                ChangeOption = CType(theOption, frm_sumEngineer)
                .loadSet(ChangeOption.IsPrintEndSon)
            End If
            .ShowDialog()
            ChangeOption = New frm_sumEngineer()
            ChangeOption.IsPrintEndSon = frm.blnPrintSon
        End With

        If theOption Is Nothing OrElse Not theOption.Equals(ChangeOption) Then
            Me.SaveOption(ChangeOption)
            SetReportFormat = True
        Else
            SetReportFormat = False
        End If

    End Function

#End Region

End Class
