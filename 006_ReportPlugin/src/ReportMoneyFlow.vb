' Builds the cash-flow calculation sheet from a template that gets one column per project year.
' WriteWorkSheet reads the year count and widens the template with year columns. It then reads the
' template's field layout again and writes each query row into the body. Each cell is matched to
' its column through a bracketed field name such as "[YP2]". The connection is locked for the
' whole run and released in the outer Finally, and any error shows a message box and returns
' False.
Imports Business
Imports System.Data.SqlClient
Imports VbLibrary.DataLayer

Imports Business.DataAccess.PrjReport.ReportClass


''' <summary>
'''  3.13、资金流量计算表
''' </summary>
Public Class ReportMoneyFlow

    Inherits ReportBase

#Region "构造函数"
    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub
#End Region

#Region "报表名称"
    '返回报表显示于报表列表中的名称

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.13、资金流量计算表"
        End Get
    End Property
#End Region

#Region "报表所属类别"
    '格式如："2、初步设计概算文件"
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property
#End Region

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_资金流量计算表.cll"
        End Get
    End Property

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean

    End Function

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            Me._module.LockConnection()
            Dim dr As DataTable
            Dim sql As String

            '定义年数
            sql = "SELECT YearSum FROM ProjTableYearSetup"
            dr = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sql).Tables(0)
            Dim YearSum As Integer = 1
            ' Only the first row's YearSum is used. An empty table, a null or a non-integer value
            ' sends the Catch back to a single year.
            Try
                YearSum = CType(dr.Rows(0).Item("YearSum"), Integer)
            Catch ex As Exception
                YearSum = 1
            End Try
            Dim strYearSum As String = ""
            ' For YearSum = 3 the loop gives "[YP1],[YP2],[YP3]," and Remove drops the trailing
            ' comma. The string goes into both halves of the UNION, and split on commas it
            ' supplies the header field names. A stored YearSum of 0 or less leaves the string
            ' empty, so Remove throws and the outer Catch reports it.
            For yearnum As Integer = 1 To YearSum
                strYearSum = strYearSum & "[YP" & yearnum.ToString & "],"
            Next
            strYearSum = strYearSum.Remove(strYearSum.Length - 1, 1)
            Dim YearSumArray() As String = strYearSum.Split(",")

            ' Detail rows with IsMoneyyear = 1, other than moneysort 4, 5, 7 and 8, get treeid -1.
            ' PrjMoneyFinal rows with treeid below 6 get fixed keys: sortid 1000, Treecode '9999'
            ' and moneysort 100. UNION also drops rows that are identical in every selected
            ' column.
            sql = "Select -1 as treeid,sortid,Treecode, moneysort, code,name,Totalmoney, " & strYearSum & " from dbo.ProjMoneyFlowdetail  where IsMoneyyear = 1 AND moneysort not in(4,5,7,8)  union SELECT treeid,1000 as sortid, '9999' as Treecode, 100 as moneysort ,'', name, total, " & strYearSum & " FROM PrjMoneyFinal where  treeid<6  order by sortid,Treecode, moneysort"
            dr = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sql).Tables(0)

            Dim pfrmProgressBar As New frmReportPB
            pfrmProgressBar.Show()
            pfrmProgressBar.Close()
            Try
                With cell
                    Dim nRowHeader As Integer
                    Dim nColHeader As Integer
                    .ReDraw()
                    .Refresh()
                    .PrintGetBottomTitle(nRowHeader, nColHeader)

                    '获取表体的参数
                    Dim sName As String               '表体字段名
                    Dim nTypeFlags() As Integer     '各列的数据类型
                    Dim nCol As Integer             '列字段名，如[1]
                    Dim strFieldNames() As String   '表体字段数组

                    Dim nBeginRow As Integer = 0     '开始行
                    Dim nBeginCol As Integer = 0     '开始列
                    Dim nEndCol As Integer = 0       '结束列
                    Dim nEndRow As Integer = 0       '结束行（数据区）
                    Dim nSheet As Int16 = CType(beginSheetIndex, Int16)
                    ' This first layout read sets row, the first sheet row the fill loop writes.
                    ' That happens before nEndRow is overwritten below.
                    Call ReportCommon.ReportGetTableProperty(cell, nSheet, nBeginRow, nBeginCol, nEndCol, nEndRow, strFieldNames, nTypeFlags, False)
                    Dim row As Integer = nEndRow
                    Dim i As Integer

                    Dim loopIndex As Integer = 1

                    ''''控制插入区时，不需要多列控制'''''''
                    If YearSum > 1 Then
                        ' Year columns start at column 4 (i + 3 for i = 1). For YearSum = 3, two
                        ' columns are inserted at column 5. Columns 4 to 6 then get "1", "2" and
                        ' "3" in row nEndRow - 1 and "[YP1]" to "[YP3]" in row nEndRow, where the
                        ' second layout read finds them.
                        .InsertCol(5, YearSum - 1, 0)
                        For i = 1 To YearSum
                            .SetCellString(i + 3, nEndRow - 1, nSheet, i.ToString)
                            .SetCellString(i + 3, nEndRow, nSheet, YearSumArray(i - 1))
                        Next
                        ' The header rows are re-merged up to the column before the last, so
                        ' titles span the widened table.
                        .MergeCells(4, 3, .GetCols(nSheet) - 1, 3)
                        .MergeCells(1, 2, .GetCols(nSheet) - 1, 2)
                        .MergeCells(1, 1, .GetCols(nSheet) - 1, 1)
                    End If

                    nEndRow = 0  ' 固定从第一行开始，否则自动数大小 nEndRow与行数有关系
                    ' This second read, with the flag True, comes after the columns were inserted,
                    ' so strFieldNames and nTypeFlags include every year column.
                    Call ReportCommon.ReportGetTableProperty(cell, nSheet, nBeginRow, nBeginCol, nEndCol, nEndRow, strFieldNames, nTypeFlags, True)
                    '填写表头表尾
                    Call ReportCommon.ReportFillHeadBotton(Me._module, cell, nSheet, Nothing, 1, nEndRow, nEndRow + nBeginCol, nBeginRow)

                    '调整单元格大小
                    If dr.Rows.Count > nBeginCol Then
                        Try
                            .InsertRow(nEndRow + 1, dr.Rows.Count - nBeginCol, nSheet)
                        Catch ex As Exception
                            MessageBox.Show(ex.StackTrace)
                        End Try
                    End If

                    '清空表体内容
                    .ClearArea(1, nEndRow, nEndCol, nBeginRow, nSheet, 1)
                    '填充数据
                    For Each dataRow As DataRow In dr.Rows
                        For nCol = 1 To (.GetCols(nSheet) - 1)
                            ' When the first field name is "[1]", column 1 holds a serial number,
                            ' row - nEndRow + 1, instead of data.
                            If (strFieldNames(1) & "" = "[1]") And (nCol = 1) Then
                                .SetCellString(1, row, nSheet, CStr(row - nEndRow + 1))
                            Else
                                ' "[YP2]" becomes "YP2" to index the DataRow. A name missing from
                                ' the query throws and ends the run through the Catch below.
                                sName = strFieldNames(nCol).Substring(1, strFieldNames(nCol).Length - 2)
                                If Not dataRow.Item(sName) Is DBNull.Value Then
                                    ' The flag is used as a decimal count. Numbers in columns with
                                    ' flag 0 fall through and are written as text, nulls stay
                                    ' cleared and zero amounts stay blank.
                                    If IsNumeric(dataRow.Item(sName)) And (nTypeFlags(nCol) > 0) Then
                                        If dataRow.Item(sName) <> 0 Then
                                            Dim ddata As Decimal = CType(dataRow.Item(sName), Decimal)
                                            Dim sFormat As String = New String("0", nTypeFlags(nCol))
                                            ' Flag 2 gives the format "#.00", so 12.346 becomes
                                            ' "12.35" and is parsed back before being written as a
                                            ' Double.
                                            ddata = CType(Format(ddata, "#." & sFormat), Decimal)
                                            .SetCellDouble(nCol, row, nSheet, CDbl(ddata))
                                        End If
                                    Else
                                        Dim sdata As String
                                        sdata = CStr(dataRow.Item(sName))
                                        .SetCellString(nCol, row, nSheet, sdata)
                                    End If
                                End If
                            End If
                        Next nCol
                        row = row + 1
                        i = i + 1
                    Next
                End With
                Return True
            Catch ex As Exception
                MessageBox.Show("资金流量计算表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally

            End Try
            ' A failure is shown by the message box, and the caller gets False.
            Return False
        Catch ex As Exception
            ' This catches errors outside the drawing block, such as a failing query, and adds the
            ' exception text.
            MessageBox.Show("资金流量计算表生成过程中出现了错误，请重新生成！" & vbCrLf & ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me._module.UnLockConnection()
        End Try
    End Function
End Class
