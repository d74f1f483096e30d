''' <summary>
''' Writes one sheet per material flagged MasterGive = 1 in PriceMaterial, each copied from template
''' sheet 0 and labelled with the material's name. For every sheet,
''' ReportCommon.ReportGetTableProperty supplies the column titles, decimal formats, first data row
''' and template row count. The material's PriceSslTable rows are then written row by row, each
''' column taking the field named inside its bracketed title. The connection lock is held across all
''' queries and released in Finally.
''' </summary>
Public Class ReportSSL
    Inherits Business.DataAccess.PrjReport.ReportClass.ReportBase

    Public Sub New(ByVal theModule As Business.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.09、砂石料单价计算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_砂石料单价计算表.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim dt As DataTable


        Try
            _module.LockConnection()
            Dim strSql As String
            strSql = "select GljCode,Name,Unit,Price from dbo.PriceMaterial where MasterGive=1 "
            dt = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)
            Dim pb As New frmReportPB
            pb.Show()
            pb.Close()
            Try

                Dim str As String, sj_str As String
                Dim colFormat As Integer() = Nothing
                Dim Title() As String = Nothing
                Dim nTitleRow As Integer, bDoubleTitleHead As Integer
                Dim BeginRow, BeginCol, rows As Integer
                Dim sheet As Int16, m As Int16, nBottomRow As Int16
                Dim curRow As Integer
                Dim r As Decimal
                Dim drow As DataRow
                Dim ExcelCol As Integer
                With cell
                    ' Rows.Count - 1 sheets are added, then sheets 1 to n-1 become copies of sheet
                    ' 0 carrying the continuation caption in (1,2); sheet i later holds material
                    ' i.
                    .InsertSheet(beginSheetIndex + 1, dt.Rows.Count - 1)
                    sheet = CType(beginSheetIndex, Int16)
                    curRow = 1
                    '取得印刷区域的底行
                    .PrintGetBottomTitle(m, nBottomRow)
                    For ti As Integer = 1 To dt.Rows.Count - 1
                        .CopySheet(ti, 0)
                        .SetCellString(1, 2, ti, "续上表")
                    Next
                    For row_i As Integer = 0 To dt.Rows.Count - 1
                        .SetSheetLabel(row_i, dt.Rows(row_i)("name"))
                        ReportCommon.ReportGetTableProperty(cell, row_i, BeginCol, nTitleRow, bDoubleTitleHead, BeginRow, Title, colFormat, True)
                        .SetCellString(1, BeginRow - 1, row_i, "")
                        ' The row just above the data area holds the material name in column 2,
                        ' with column 1 blanked.
                        .SetCellString(2, BeginRow - 1, row_i, dt.Rows(row_i)("name"))

                        rows = BeginRow

                        .ClearArea(1, BeginRow, .GetCols(row_i), BeginRow + nTitleRow, row_i, 1)
                        Dim gljcode As String = dt.Rows(row_i)("gljcode")

                        Dim sql_str As String = ""
                        sql_str = "select * from dbo.PriceSslTable where gljcode='" + Replace(gljcode, "'", "''") + "' order by treecode"

                        Dim data As DataTable

                        data = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql_str).Tables(0)
                        ' The template provides nTitleRow data rows and only the surplus is
                        ' inserted, after the first data row; with 5 template rows and 8 records,
                        ' 3 rows are added.
                        If data.Rows.Count > nTitleRow Then
                            .SetCurSheet(row_i)
                            .InsertRow(BeginRow + 1, data.Rows.Count - nTitleRow, row_i)
                        End If
                        sheet = CType(row_i, Int16)
                        For Each drow In data.Rows
                            For ExcelCol = 1 To .GetCols(sheet) - 1
                                ' A first title of [1] turns column 1 into a running number: 1 on
                                ' BeginRow, 2 on the next row, and so on.
                                If String.Concat(Title(1), "") = "[1]" And ExcelCol = 1 Then
                                    .SetCellString(1, rows, sheet, CType(rows - BeginRow + 1, String))
                                Else
                                    ' Titles take the form [Field]; stripping the brackets turns
                                    ' [Price] into the column name Price read from the record.
                                    str = Title(ExcelCol).Substring(1, Title(ExcelCol).Length - 2)
                                    If drow(str) Is DBNull.Value Then GoTo l
                                    ' Null fields leave the cell blank. A numeric field in a
                                    ' column with a positive format is written as a number only
                                    ' when greater than zero, rounded to that many places: with
                                    ' format 2 the pattern is #.00, so 3.14159 becomes 3.14.
                                    ' Columns with format 0 or below, and non-numeric values, are
                                    ' written as text.
                                    If IsNumeric(drow(str)) And colFormat(ExcelCol) > 0 Then
                                        If Not drow(str) > 0 Then GoTo l
                                        r = drow(str)
                                        Dim strNum As String = New String("0", colFormat(ExcelCol))
                                        r = Format$(r, "#." & strNum)
                                        .SetCellDouble(ExcelCol, rows, sheet, r)
                                    Else

                                        sj_str = drow(str)
                                        .SetCellString(ExcelCol, rows, sheet, sj_str)
                                    End If
l:
                                End If
                            Next
                            rows = rows + 1
                            curRow = curRow + 1
                        Next
                    Next

                End With
                Return True
            Catch ex As Exception
                System.Diagnostics.Debug.WriteLine(ex.Message)
                Return False
            End Try
        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine(ex.Message)
            Return False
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
