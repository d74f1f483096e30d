''' <summary>
''' Fills the capital-flow sheet of a cell-control workbook from the project database, using the
''' template named by TempletFileName under the group given by ReportSortName. WriteWorkSheet does
''' all of the writing. It reads the year count and builds one [YPn] column per year. It then
''' queries detail rows together with summary rows, rewrites the unit labels in the header, and
''' widens the template to one column per year. Finally it reads the layout again and writes each
''' result row below the header. The connection is locked for the whole run and unlocked in a
''' Finally block, and any failure returns False.
''' </summary>
Public Class ReportMoneyFlowMain
    Inherits Business.DataAccess.PrjReport.ReportClass.ReportBase
    Public Sub New(ByVal theModule As Business.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.9、资金流量表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_资金流量表.cll"
        End Get
    End Property

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides Function SetReportFormat() As Boolean

    End Function
    Public Overrides Function WriteWorkSheet( _
                ByVal cell As AxCELL50Lib.AxCell, _
                ByVal beginSheetIndex As Integer, _
                ByVal endSheetIndex As Integer) As Boolean
        Dim strSql As String
        Dim dataTable, dtShow As DataTable
        Dim dataRow As DataRow
        Dim tableTotal As Integer
        Dim MyPb As frmReportPB

        Dim HeadRowIndex, HeadTitleIndex, DataHeadTitle As Integer
        Dim topTitleNameArr() As String
        Dim selectData As String
        Dim tempInt01, tempInt02, YearSum, CurrentRow, CurrentCol, updateCol, UpdateRow, topRowIndex As Integer
        Dim topRowArr() As Integer
        Dim ReportSheetIndex As Short
        Dim tempString01, tempValue As String
        Dim TotalRowPcs, multiRowIndex As Integer
        Dim TotalValue01 As Decimal
        Dim strYear() As String
        Dim Sumstr, Sumstr1 As String
        Try
            _Module.LockConnection()
            dataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, "SELECT YearSum FROM ProjTableYearSetup").Tables(0)
            YearSum = 1
            ' The year count comes from the first row of ProjTableYearSetup; a missing row, a null
            ' or a value that cannot convert to Integer falls back to one year.
            Try
                YearSum = dataTable.Rows(0).Item("YearSum")
            Catch ex As Exception
                YearSum = 1
            End Try
            Sumstr = ""
            Sumstr1 = ""
            ' For YearSum 3 the loop yields "[YP1],[YP2],[YP3]," and the Remove below drops the
            ' final comma, so strYear holds the three bracketed names later written as column
            ' headers.
            For tempInt01 = 1 To YearSum
                Sumstr = Sumstr + "[YP" + tempInt01.ToString + "],"
                Sumstr1 = Sumstr1 + "a.[YP" + tempInt01.ToString + "],"
            Next
            Sumstr = Sumstr.Remove(Sumstr.Length - 1, 1)
            Sumstr1 = Sumstr1.Remove(Sumstr1.Length - 1, 1)
            strYear = Sumstr.Split(",")
            ' The second SELECT gives every summary row sortid 1000, Treecode '9999' and moneysort
            ' 100, and the ORDER BY uses these constants to place them. UNION takes column names
            ' from the first SELECT, so PrjMoneyFinal.total is read as Totalmoney, and UNION also
            ' drops duplicate rows.
            Sumstr = " select treeid,sortid,Treecode, moneysort, code,name,Totalmoney," + Sumstr + "  from dbo.ProjMoneyFlowdetail   where(IsMoneyyear = 1 And moneysort = 1)  union SELECT treeid,1000 as sortid, '9999' as Treecode, 100 as moneysort ,'' as code, name, total, " + Sumstr + " FROM PrjMoneyFinal where  treeid<6 order by sortid,Treecode,moneysort desc"
            dataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, Sumstr).Tables(0)
            ' The progress form is shown and closed at once, before anything is written to the
            ' sheet.
            MyPb = New frmReportPB
            MyPb.Show()
            MyPb.Close()
            Try
                With cell
                    .ReDraw()
                    .Refresh()
                    .PrintGetBottomTitle(tableTotal, HeadTitleIndex)
                    ReportSheetIndex = CType(beginSheetIndex, Short)
                    ' This first layout read is used for UpdateRow, the last header row; the label
                    ' scan below covers that row and the two rows above it.
                    ReportCommon.ReportGetTableProperty(cell, ReportSheetIndex, DataHeadTitle, TotalRowPcs, HeadRowIndex, UpdateRow, topTitleNameArr, topRowArr, False)
                    tempString01 = ""
                    For CurrentCol = 1 To .GetCols(ReportSheetIndex) - 1
                        For CurrentRow = UpdateRow - 2 To UpdateRow
                            tempString01 = .GetCellString(CurrentCol, CurrentRow, ReportSheetIndex)
                            ' A label is rewritten wherever RMB appears in it, including as
                            ' its first character.
                            If tempString01.IndexOf("RMB") >= 0 Then
                                ' The unit is compared with a tolerance rather than by equality: a
                                ' value within 0.00001 of 1 writes 元, and anything else writes 万元.
                                If Math.Abs(_Module.m_PrjProperty.CalcluteUnit - 1D) < 0.00001 Then
                                    tempString01 = tempString01.Replace("RMB", "元")
                                Else
                                    tempString01 = tempString01.Replace("RMB", "万元")
                                End If
                                .SetCellString(CurrentCol, CurrentRow, ReportSheetIndex, tempString01)
                            End If
                        Next
                    Next

                    topRowIndex = UpdateRow
                    multiRowIndex = 1

                    If YearSum > 1 Then
                        ' For YearSum 3, two columns are inserted at column 5. Columns 4 to 6 then
                        ' receive the serial numbers 1 to 3 in the row above UpdateRow and [YP1]
                        ' to [YP3] in UpdateRow. Rows UpdateRow-2 and UpdateRow-3 are then merged
                        ' across the widened width.
                        .InsertCol(5, YearSum - 1, 0)
                        For CurrentCol = 1 To YearSum
                            .SetCellString(CurrentCol + 3, UpdateRow - 1, ReportSheetIndex, CurrentCol.ToString)
                            .SetCellString(CurrentCol + 3, UpdateRow, ReportSheetIndex, strYear(CurrentCol - 1))
                        Next
                        .MergeCells(4, UpdateRow - 2, .GetCols(ReportSheetIndex) - 1, UpdateRow - 2)
                        .MergeCells(1, UpdateRow - 3, .GetCols(ReportSheetIndex) - 1, UpdateRow - 3)
                    End If
                    ' Resetting UpdateRow and reading the layout again with True picks up the
                    ' inserted columns, so topTitleNameArr and topRowArr line up with the year
                    ' headers just written.
                    UpdateRow = 0
                    ReportCommon.ReportGetTableProperty(cell, ReportSheetIndex, DataHeadTitle, TotalRowPcs, HeadRowIndex, UpdateRow, topTitleNameArr, topRowArr, True)
                    ReportCommon.ReportFillHeadBotton(_Module, cell, ReportSheetIndex, Nothing, 1, UpdateRow, UpdateRow + TotalRowPcs, DataHeadTitle)
                    ' When the query returns more rows than the template's TotalRowPcs data rows,
                    ' the difference is inserted; for example, 35 rows against 20 inserts 15. An
                    ' insert failure only shows the stack trace, and writing goes on.
                    If dataTable.Rows.Count > TotalRowPcs Then
                        Try
                            .InsertRow(UpdateRow + 1, dataTable.Rows.Count - TotalRowPcs, ReportSheetIndex)
                        Catch ex As Exception
                            MessageBox.Show(ex.StackTrace)
                        End Try
                    End If
                    .ClearArea(1, UpdateRow, HeadRowIndex, DataHeadTitle, ReportSheetIndex, 1)
                    For Each dataRow In dataTable.Rows
                        For updateCol = 1 To .GetCols(ReportSheetIndex) - 1
                            ' String.Concat turns a Nothing title into an empty string. A [1]
                            ' title makes column 1 a running number, which is 1 on the first data
                            ' row.
                            If String.Concat(topTitleNameArr(1), "") = "[1]" And updateCol = 1 Then
                                .SetCellString(1, topRowIndex, ReportSheetIndex, (topRowIndex - UpdateRow + 1).ToString)
                            Else
                                ' Titles carry one bracket on each side, so "[YP2]" selects field
                                ' YP2; DBNull values leave the cell untouched.
                                selectData = topTitleNameArr(updateCol).Substring(1, topTitleNameArr(updateCol).Length - 2)
                                If dataRow.Item(selectData) IsNot DBNull.Value Then
                                    If IsNumeric(dataRow.Item(selectData)) And topRowArr(updateCol) > 0 Then
                                        ' Only zero leaves the cell blank. Negative flows are
                                        ' written.
                                        If dataRow.Item(selectData) <> 0 Then
                                            TotalValue01 = dataRow.Item(selectData)
                                            ' topRowArr gives the decimal places: 2 builds the
                                            ' pattern "#.00", so 1234.567 is formatted as
                                            ' "1234.57" and converted back to Decimal before
                                            ' SetCellDouble.
                                            tempValue = New String("0", topRowArr(updateCol))
                                            TotalValue01 = Format(TotalValue01, "#." & tempValue)
                                            .SetCellDouble(updateCol, topRowIndex, ReportSheetIndex, TotalValue01)
                                        End If
                                    Else
                                        ' Text values, and numbers in columns with no decimal
                                        ' places set, are written as strings.
                                        selectData = dataRow.Item(selectData)
                                        .SetCellString(updateCol, topRowIndex, ReportSheetIndex, selectData)
                                    End If
                                End If
                            End If
                        Next
                        topRowIndex += 1
                        multiRowIndex += 1
                    Next
                End With
                WriteWorkSheet = True
            Catch err As Exception
                ' Errors while the sheet is being written show this message and return False.
                ' Errors in the queries reach the outer handler instead, which shows nothing and
                ' leaves the result False.
                MessageBox.Show("资金流量表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                WriteWorkSheet = False
            Finally
            End Try
        Catch ex As Exception
        Finally
            ' Runs whether or not writing succeeded, releasing the lock taken at the start.
            _Module.UnLockConnection()
        End Try
    End Function
End Class
