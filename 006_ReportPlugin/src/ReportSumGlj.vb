''' <summary>
''' Fills seven template sheets, numbered 0 to 6, from the result tables of the PR_Report_SumGlj
''' stored procedure, with sheet n taking ds.Tables(n), so the procedure must return at least seven
''' tables. Each sheet's layout comes from ReportCommon.ReportGetTableProperty, and data rows are
''' written column by column using the bracketed field name in each title. Afterwards, placeholders
''' in the footer rows are replaced with project properties. A progress form advances once per
''' sheet, and the connection lock is released in Finally.
''' </summary>
Public Class ReportSumGlj
    Inherits Business.DataAccess.PrjReport.ReportClass.ReportBase

    Public Sub New(ByVal theModule As Business.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.08、人材机汇总表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_人材机汇总表.cll"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim ds As DataSet
        Dim pb As frmReportPB
        Try
            _module.LockConnection()

            pb = New frmReportPB
            Dim bOK As Boolean
            Dim strSql As String = "Exec PR_Report_SumGlj"
            ds = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql)

            Try
                Dim dt As DataTable
                Dim sheet As Integer
                Dim colFormat As Integer() = Nothing
                Dim Title() As String = Nothing, nTitleRow As Integer
                Dim BeginRow, BeginCol As Integer, bDoubleTitleHead As Integer
                Dim str As String, i, j As Integer
                Dim m As Integer, nBottomRow As Integer
                Dim sj_str As String
                Dim drow As DataRow
                Dim SheetCol As Int16, ExcelRow As Integer, ExcelCol As Integer
                Dim curRow As Integer
                '获取题头行数，列数
                With cell
                    '取得印刷区域的底行
                    .PrintGetBottomTitle(m, nBottomRow)


                    pb.Show()
                    pb.setPB(6, 0)
                    For sheet = 0 To 6
                        ReportCommon.ReportGetTableProperty(cell, sheet, BeginCol, nTitleRow, bDoubleTitleHead, BeginRow, Title, colFormat, True)
                        pb.PBAdd(1)
                        .SetCurSheet(sheet)
                        dt = ds.Tables(sheet)
                        SheetCol = CType(sheet, Int16)
                        ExcelRow = BeginRow
                        i = 1
                        If dt.Rows.Count > nTitleRow Then
                            ' Records beyond the nTitleRow template rows are inserted before the
                            ' last template data row; with 10 template rows and 25 records, 15
                            ' rows go in at BeginRow + 9.
                            .InsertRow(BeginRow + nTitleRow - 1, dt.Rows.Count - nTitleRow, SheetCol)
                        End If
                        For Each drow In dt.Rows
                            For ExcelCol = 1 To .GetCols(SheetCol) - 1
                                If String.Concat(Title(1), "") = "[1]" And ExcelCol = 1 Then
                                    .SetCellString(1, ExcelRow, SheetCol, CType(ExcelRow - BeginRow + 1, String))
                                Else
                                    Try
                                        '当标准表格不符时，跳过该列.
                                        str = Title(ExcelCol).Substring(1, Title(ExcelCol).Length - 2)
                                    Catch ex As Exception
                                        ' A title that is too short or missing makes Substring
                                        ' throw; that column is then skipped for this record
                                        ' instead of failing the whole sheet.
                                        Continue For
                                    End Try
                                    sj_str = Trim(drow(str) & "")
                                    ' A non-negative colFormat is the decimal places of a numeric
                                    ' column; a negative one writes text as is. With 2 places
                                    ' "12.346" becomes 12.35. Zero amounts are not written.
                                    If colFormat(ExcelCol) >= 0 Then
                                        Dim strNum As String = New String("0", colFormat(ExcelCol))
                                        ' Zero places yields the pattern "0", so 12.6 is written
                                        ' as 13. Val of non-numeric text is 0, so such text is
                                        ' never written into a numeric column.
                                        Dim db As Decimal = Format$(Val(sj_str), If(strNum = "", "0", "#." & strNum))
                                        If db <> 0 Then .SetCellDouble(ExcelCol, ExcelRow, SheetCol, db)
                                    Else
                                        .SetCellString(ExcelCol, ExcelRow, SheetCol, sj_str)
                                    End If
                                End If
                            Next
                            ExcelRow = ExcelRow + 1
                            curRow = curRow + 1
                        Next
                        ' The last nBottomRow - m rows of the sheet are scanned as the footer;
                        ' with m 20, nBottomRow 22 and 40 rows, rows 38 and 39 are checked. Only
                        ' the first placeholder found in a cell is replaced, and a cell is
                        ' rewritten only when its text changed.
                        For i = .GetRows(SheetCol) - (nBottomRow - m) To .GetRows(SheetCol) - 1
                            For j = 1 To .GetCols(SheetCol) - 1
                                Dim mstr As String = .GetCellString(j, i, SheetCol) & ""
                                Dim oldstr As String = mstr
                                If InStr(mstr, "&施工单位&") > 0 Then
                                    mstr = Replace(mstr, "&施工单位&", _module.m_PrjProperty.ConstructUnit)
                                ElseIf InStr(mstr, "&编制人&") > 0 Then
                                    mstr = Replace(mstr, "&编制人&", _module.m_PrjProperty.EditerName)
                                ElseIf InStr(mstr, "&审核人&") > 0 Then
                                    mstr = Replace(mstr, "&审核人&", _module.m_PrjProperty.CheckerName)
                                ElseIf InStr(mstr, "&日期&") > 0 Then
                                    mstr = Replace(mstr, "&日期&", _module.m_PrjProperty.EditTime)
                                End If
                                If oldstr <> mstr Then .SetCellString(j, i, SheetCol, mstr)
                            Next
                        Next
                    Next

                End With
                bOK = True
            Catch ex As Exception
                System.Diagnostics.Debug.Write(ex.Message)
                bOK = False
            Finally
            End Try

            ' The inner Catch does not rethrow, so failures there still reach this line and return
            ' False after the progress form is closed.
            pb.Close()
            pb = Nothing
            Return bOK
        Catch ex As Exception
            ' Errors from the lock or the stored procedure show a message box; no Return follows,
            ' so the function yields False, the default Boolean value.
            If pb IsNot Nothing Then pb.Close()
            MsgBox(ex.Message)
        Finally
            _module.UnLockConnection()

        End Try

    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property
End Class
