' Fills the sheet at beginSheetIndex of a cell-control report template with the rows returned by
' the stored procedure PR_Report_FinalAll. The overriding properties supply the report's title,
' its group name and the template file, and WriteWorkSheet does all the filling while the module's
' connection is locked. WriteWorkSheet reads the template layout through ReportCommon, fills the
' header and footer, and swaps the "RMB" unit placeholder. It then makes room for extra data rows
' and writes each row by the field names the template gives per column. Last, it labels and merges
' fixed group cells in column 1.
Option Explicit On

Imports VbLibrary.DataLayer
Imports Business.DataAccess
Public Class ReportAllFinal
    Inherits Business.DataAccess.PrjReport.ReportClass.ReportBase


    Sub New(ByVal theModule As Business.PrjModule)
        MyBase.New(theModule)

    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.1、工程概算总表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_工程概算总表.cll"
        End Get
    End Property

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The body is empty, so the function returns the Boolean default, False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean

    End Function


    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean


        Try
            ' The lock is taken inside the Try, so the Finally below unlocks the connection on
            ' every path, including a failed lock or query.
            Me._module.LockConnection()


            Dim dt As DataTable
            ' The procedure takes no parameters, and only its first result table is read; each of
            ' its rows becomes one report row.
            dt = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.StoredProcedure, "PR_Report_FinalAll").Tables(0)
            Dim pb As New frmReportPB
            pb.Show()
            pb.Close()
            Try
                With cell

                    .ReDraw()
                    .Refresh()
                    Dim rowStart, rowEnd As Integer
                    .PrintGetBottomTitle(rowStart, rowEnd)

                    Dim CurSheet As Int16
                    CurSheet = beginSheetIndex
                    Dim TempletRows, TempletCols As Integer
                    Dim TempletRowCount, TempletColCount As Integer
                    Dim TempletCols_Fld() As String
                    Dim TempletCols_Digital() As Integer
                    Dim index As Integer = 0
                    Dim RowNo As Integer
                    Dim iRow, iCol As Integer
                    Dim curRow As Integer
                    Dim i As Integer = 0
                    ' This first call, with False, is needed only for the TempletRows it yields,
                    ' which is saved in curRow as the row where data writing starts.
                    Call ReportCommon.ReportGetTableProperty(cell, CurSheet, TempletRowCount, TempletColCount, TempletCols, TempletRows, TempletCols_Fld, TempletCols_Digital, False) '计算数据库的长度
                    curRow = TempletRows
                    RowNo = 1
                    TempletRows = 0
                    ' TempletRows is reset to zero before this second call, and the header fill,
                    ' unit scan, row insert and clear below all use the values from this call.
                    Call ReportCommon.ReportGetTableProperty(cell, CurSheet, TempletRowCount, TempletColCount, TempletCols, TempletRows, TempletCols_Fld, TempletCols_Digital, 1) '计算最后的总和的长度

                    ' No data row is passed, so the header and footer are filled from the module
                    ' alone.
                    Call ReportCommon.ReportFillHeadBotton(Me._module, cell, CurSheet, Nothing, 1, TempletRows, TempletRows + TempletColCount, TempletRowCount)


                    Dim singleValue As String = ""
                    '====更改报表的输出单位
                    For iCol = 1 To .GetCols(CurSheet) - 1
                        For iRow = TempletRows - 2 To TempletRows
                            singleValue = .GetCellString(iCol, iRow, CurSheet)
                            If singleValue.IndexOf("RMB") >= 0 Then
                                ' A calculation unit within 0.00001 of 1 turns the placeholder
                                ' into "元"; any other unit gives "万元".
                                If System.Math.Abs(Me._module.m_PrjProperty.CalcluteUnit - 1) < 0.00001 Then
                                    singleValue = singleValue.Replace("RMB", "元")

                                Else
                                    singleValue = singleValue.Replace("RMB", "万元")
                                End If
                                .SetCellString(iCol, iRow, CurSheet, singleValue)
                            End If
                        Next
                    Next
                    ' TempletColCount is taken as the room the template has for data rows, e.g. 30
                    ' data rows and TempletColCount 20 insert 10 rows after row TempletRows.
                    If dt.Rows.Count > TempletColCount Then
                        Try
                            .InsertRow(TempletRows + 1, dt.Rows.Count - TempletColCount, CurSheet)
                        Catch ex As Exception
                            ' A failed insert is only shown, and filling goes on with the rows the
                            ' sheet already has.
                            MessageBox.Show(ex.StackTrace)
                        End Try

                    End If
                    ' Old template content in the data area is cleared before any value is
                    ' written, so cells left unwritten below end up blank.
                    .ClearArea(1, TempletRows, TempletCols, TempletRowCount, CurSheet, 1)
                    For Each dr As DataRow In dt.Rows

                        '<注意：最后的总概算表中第一列的序号不是按照自然序号排列的>
                        For col As Integer = 2 To .GetCols(CurSheet) - 1
                            If TempletCols_Fld(1) & "" = "[1]" And col = 1 Then
                                .SetCellString(1, curRow, CurSheet, CStr(curRow - TempletRows + 1))
                            Else
                                Dim strKey As String
                                ' The template field is a bracketed name and the key drops its
                                ' first and last characters, e.g. "[SortTotal]" gives "SortTotal";
                                ' a name missing from the table throws and is caught by the
                                ' handler at the end of the inner Try.
                                strKey = TempletCols_Fld(col).Substring(1, TempletCols_Fld(col).Length - 2)
                                If dr.Item(strKey) IsNot DBNull.Value Then
                                    ' Same rule as FillCellData: amounts other than zero are
                                    ' written, rounded to the column's digits.
                                    If IsNumeric(dr.Item(strKey)) And TempletCols_Digital(col) > 0 Then
                                        If dr.Item(strKey) <> 0 Then
                                            Dim db As Decimal
                                            db = dr.Item(strKey)
                                            Dim strDigt As String = StrDup(TempletCols_Digital(col), "0")
                                            ' Rounding goes through a text format, e.g. 2 digits
                                            ' give the format "#.00", so 1234.567 becomes
                                            ' "1234.57" and is written back as a number.
                                            db = CDec(Format(db, "#." & strDigt))
                                            .SetCellDouble(col, curRow, CurSheet, db)
                                        End If
                                    Else
                                        Dim strVal As String
                                        strVal = dr.Item(strKey)
                                        .SetCellString(col, curRow, CurSheet, strVal)
                                    End If
                                End If
                            End If
                        Next
                        ' Rows are written one after another, with no gap between data rows.
                        curRow = curRow + 1
                        i = i + 1
                    Next
                    ' Column 1 gets fixed labels at rows 4, 15 and 21, and each is merged down
                    ' over rows 4–14, 15–20 and 21–23; these positions do not depend on the data.
                    .SetCellString(1, 4, CurSheet, "一")
                    .SetCellString(1, 15, CurSheet, "二")
                    .SetCellString(1, 21, CurSheet, "三")
                    .MergeCells(1, 4, 1, 14)
                    .MergeCells(1, 15, 1, 20)
                    .MergeCells(1, 21, 1, 23)

                End With
                Return True
            Catch ex As Exception
                ' Errors while drawing the sheet get a generic message, while errors before it,
                ' such as a failed query, reach the outer handler with their own message.
                MessageBox.Show("总概算表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally

            End Try
        Catch ex As Exception
            MessageBox.Show("总概算表生成过程中出现了错误：" & ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            Me._module.UnLockConnection()
        End Try
    End Function
End Class
