' Fills a spreadsheet control, page by page, with the cost rows of project table sort 4, read from
' SQL Server over the module's connection. WriteWorkSheet locks that connection, loads the sort
' row and its detail rows, and changes the RMB currency labels in the template header. It then
' copies a page for each sort, fills that page's header and footer, and writes one line per detail
' record. FillCellData maps each template column to a record field through bracketed field tokens.
' It calls getDeCodeNum, which runs its own query on the same connection, when a column asks for
' the list of linked ration codes.
Imports System.Data.SqlClient
Imports VbLibrary.DataLayer

Public Class ReportProjtemp

    Inherits Business.DataAccess.PrjReport.ReportClass.ReportBase

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ReportName = "1.6、施工临时工程概算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            ReportSortName = "1、概算表"
        End Get
    End Property

    Sub New(ByVal theModule As Business.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            TempletFileName = "概算表_施工临时工程概算表.cll"
        End Get
    End Property

    ''' <summary>
    ''' Returns True when the inner block finishes, including after the user cancels. Returns False
    ''' if filling the sheet throws. If an exception is raised before the inner Try, the empty outer
    ''' Catch swallows it and the function keeps its default False.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            ' Every query below and in getDeCodeNum uses this connection. The Finally block
            ' unlocks it on every exit path.
            _module.LockConnection()

            Dim DtSec, dtSheetCal As DataTable
            Dim FPB As New frmReportPB
            Dim strSQl As String
            ' Both queries are fixed to sort 4. DtSec gives the sort rows that drive the page
            ' loop, and dtSheetCal holds every detail row, which is later filtered per sort
            ' through its DefaultView.
            strSQl = "SELECT sortID, sortcode,sortname ,SortTotal,SortFixtureTotal  FROM ProjTableSort where sortid =4"
            DtSec = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSQl).Tables(0)
            dtSheetCal = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, "PR_Report_ProjTable @sortid= 4").Tables(0)
            FPB.Show()
            Try

                With cell
                    Dim i, j As Integer
                    Dim theDtRow As DataRow
                    Dim PageIndex, DivRow As Integer
                    Dim curRow As Integer
                    Dim Hpr, Hfo, Hsp, ColCount As Integer
                    Dim SortID As Integer
                    Dim strField() As Integer
                    Dim strReportField() As String
                    Dim curSheet As Short = beginSheetIndex
                    Dim CalAllRow As Integer = 1
                    ' Reads the template layout by reference. Hpr is the row stride of one page,
                    ' ColCount is the header row count, Hfo spans the data area, and Hsp is the
                    ' number of columns to fill. strReportField holds the field tokens and
                    ' strField the digit count for each column.
                    ReportCommon.ReportGetTableProperty(cell, curSheet, Hpr, Hfo, Hsp, ColCount, strReportField, strField, True)
                    Dim strText As String = ""
                    '把RMB改为元或者万元
                    For i = 1 To .GetCols(curSheet) - 1
                        ' The cell API takes (column, row, sheet), so this scans each column
                        ' across the three rows ending at header row ColCount.
                        For j = ColCount - 2 To ColCount
                            strText = .GetCellString(i, j, curSheet)
                            If strText.IndexOf("RMB") >= 0 Then
                                ' A CalcluteUnit of 1, within a tolerance for floating error,
                                ' selects 元. Any other unit selects 万元.
                                If Math.Abs(_module.m_PrjProperty.CalcluteUnit - 1) < 0.00001 Then
                                    strText = strText.Replace("RMB", "元")
                                Else
                                    strText = strText.Replace("RMB", "万元")
                                End If
                                .SetCellString(i, j, curSheet, strText)
                            End If
                        Next
                    Next
                    FPB.setPB(DtSec.Rows.Count, 0)       '添加进度条
                    For Each theDtRow In DtSec.Rows
                        ' PBAdd returns True when the user cancels. The remaining sorts are then
                        ' skipped, but the sheet already written is kept and the result is still
                        ' True.
                        If FPB.PBAdd(1) Then Exit For 'user cancel

                        SortID = theDtRow.Item("Sortid")
                        ReportCommon.InsertCopy(cell, curSheet, PageIndex, -1, Hpr, Hfo, ColCount, Hsp, True)
                        ' With PageIndex 0, Hpr 40, ColCount 5 and Hfo 30, the header spans rows
                        ' 1–5 and the footer spans rows 35–40.
                        ReportCommon.ReportFillHeadBotton(_module, cell, curSheet, theDtRow, PageIndex * Hpr + 1, _
                            PageIndex * Hpr + ColCount, PageIndex * Hpr + ColCount + Hfo, (PageIndex + 1) * Hpr)
                        DivRow = PageIndex * Hpr + ColCount
                        ' Clears the template's sample data area before real rows are inserted. In
                        ' the same example this is columns 1..Hsp, rows 5–34.
                        .ClearArea(1, DivRow, Hsp, DivRow + Hfo - 1, curSheet, 1)
                        ' Restricts the view to the detail rows of the current sort. The loop
                        ' below reads rows through DefaultView, so this filter decides what gets
                        ' written.
                        dtSheetCal.DefaultView.RowFilter = "sortID =" & SortID

                        For i = 0 To dtSheetCal.DefaultView.Count - 1
                            ' Inserts a fresh formatted row at DivRow before writing into it, so
                            ' the footer is pushed down instead of being overwritten.
                            ReportCommon.InsertCopy(cell, curSheet, PageIndex, DivRow, Hpr, Hfo, ColCount, Hsp, False)
                            FillCellData(_module, cell, curSheet, dtSheetCal.DefaultView(i).Row, DivRow, Hsp, strReportField, strField)
                            DivRow += 1
                        Next
                        ' The extra increment leaves one blank row between the blocks of two
                        ' sorts.
                        DivRow += 1
                    Next
                    ' After at least one page copy, rows 1 to Hpr of sheet 0 are removed. Those
                    ' are the first Hpr rows of the result.
                    If PageIndex > 0 Then
                        .DeleteRow(1, Hpr, 0)
                    End If

                End With
                WriteWorkSheet = True
            Catch ex As Exception
                System.Diagnostics.Debug.Write(ex.Message)
                WriteWorkSheet = False
            End Try
            FPB.Close()
            FPB = Nothing
        Catch ex1 As Exception
        Finally
            _module.UnLockConnection()
        End Try

    End Function

    ''' <summary>
    ''' Writes one data row into row curRow, columns 1 to ColCount, where strFiled(i) and
    ''' intNumDigital(i) describe column i. Any exception stops the remaining columns of that row
    ''' and is only written to the debug output.
    ''' </summary>
    Overloads Shared Function FillCellData(ByVal item As Business.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, _
         ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)
        Dim rsFiledName As String
        Dim i As Integer
        Dim dtSub As DataTable
        Dim strValue As String
        Try
            With cell
                For i = 1 To ColCount
                    ' A token of two characters or fewer, such as an empty string or "[]", leaves
                    ' the column untouched.
                    If strFiled(i).Length > 2 Then
                        If strFiled(i) = "[DECODEANDNUM]" Or strFiled(i) = "[DECODE]" Then
                            strValue = getDeCodeNum(item, DtRow, strFiled(i))
                            .SetCellString(i, curRow, curSheet, strValue)
                            '判取是否是数字 IsNumeric(object)
                        Else
                            ' Strips the enclosing characters, so "[Amount]" becomes the field
                            ' name "Amount". A name that is not in the row raises an error, which
                            ' ends this row.
                            rsFiledName = strFiled(i).Substring(1, strFiled(i).Length - 2)
                            ' A DBNull value leaves the cell as it was.
                            If DtRow.Item(rsFiledName) IsNot DBNull.Value Then
                                If IsNumeric(DtRow.Item(rsFiledName)) And intNumDigital(i) > 0 Then
                                    ' With a positive digit count, only values other than zero
                                    ' are written. Zero leaves the cell blank.
                                    If DtRow.Item(rsFiledName) <> 0 Then
                                        Dim Value As Decimal = DtRow.Item(rsFiledName)
                                        Dim iZero As String = New String("0", intNumDigital(i))
                                        ' Rounds through a formatted string. With 3.14159 and 2
                                        ' digits, "#.00" gives "3.14", which converts back to 3.14
                                        ' before it is written as a number.
                                        Value = Format(Value, "#." & iZero)
                                        '-------------------------------------------------------
                                        '将Decimal 类型给Double时会出现数字四舍五入现象
                                        '行政区划需显示小数点后2位(90.80 会显示为90.8)
                                        '-------------------------------------------------------
                                        .SetCellDouble(i, curRow, curSheet, Value)
                                    End If
                                Else
                                    ' Non-numeric values, and numeric values whose column has no
                                    ' positive digit count, are written as text.
                                    strValue = DtRow.Item(rsFiledName)
                                    .SetCellString(i, curRow, curSheet, strValue)
                                End If
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            System.Diagnostics.Debug.Write(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds a comma-separated list of the ration codes linked to dtRow's priceId.
    ''' "[DECODEANDNUM]" also appends "*amount" to each code, and the key comparison ignores case.
    ''' Any error returns an empty string.
    ''' </summary>
    Shared Function getDeCodeNum(ByVal item As Business.PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
        Dim strResult, strA As String
        Dim dtSource As DataTable
        Dim strSQl As String
        Dim dtRow1 As DataRow
        Try
            If strKey.ToUpper() = "[DECODE]" Then
                strSQl = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=@priceId"
                dtSource = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSQl, New SqlParameter("@priceId", dtRow.Item("priceId"))).Tables(0)
                For Each dtRow1 In dtSource.Rows
                    strA = Trim(dtRow1.Item(0))
                    If strA.Length > 2 Then
                        ' Codes longer than two characters lose up to two leading non-digit
                        ' characters. "AB123" becomes "123" and "A1B" becomes "1B", while "X9" is
                        ' kept whole.
                        If Left(strA, 1) <> "0" And Left(strA, 1) <> "1" And Left(strA, 1) <> "2" And Left(strA, 1) <> "3" And Left(strA, 1) <> "4" And Left(strA, 1) <> "5" And Left(strA, 1) <> "6" And Left(strA, 1) <> "7" And Left(strA, 1) <> "8" And Left(strA, 1) <> "9" Then
                            strA = Right(strA, strA.Length - 1)
                            If Left(strA, 1) <> "0" And Left(strA, 1) <> "1" And Left(strA, 1) <> "2" And Left(strA, 1) <> "3" And Left(strA, 1) <> "4" And Left(strA, 1) <> "5" And Left(strA, 1) <> "6" And Left(strA, 1) <> "7" And Left(strA, 1) <> "8" And Left(strA, 1) <> "9" Then
                                strA = Right(strA, strA.Length - 1)
                            End If
                        End If

                    End If

                    strResult = strResult & "," & strA
                Next
                ' When the query returns no rows, strResult is still Nothing. Reading Length then
                ' throws, and the Catch turns the result into "".
                If strResult.Length > 0 Then
                    ' Drops the leading comma added by the first append, so ",123,45" becomes
                    ' "123,45".
                    strResult = Right(strResult, strResult.Length - 1)
                End If
            ElseIf strKey.ToUpper() = "[DECODEANDNUM]" Then
                strSQl = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=@priceId"
                Dim dtNum As DataTable
                dtNum = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSQl, New SqlParameter("@priceId", dtRow.Item("priceId"))).Tables(0)

                For Each dtRow1 In dtNum.Rows
                    strA = Trim(dtRow1.Item(0))
                    If strA.Length > 2 Then
                        If Left(strA, 1) <> "0" And Left(strA, 1) <> "1" And Left(strA, 1) <> "2" And Left(strA, 1) <> "3" And Left(strA, 1) <> "4" And Left(strA, 1) <> "5" And Left(strA, 1) <> "6" And Left(strA, 1) <> "7" And Left(strA, 1) <> "8" And Left(strA, 1) <> "9" Then
                            strA = Right(strA, strA.Length - 1)
                            If Left(strA, 1) <> "0" And Left(strA, 1) <> "1" And Left(strA, 1) <> "2" And Left(strA, 1) <> "3" And Left(strA, 1) <> "4" And Left(strA, 1) <> "5" And Left(strA, 1) <> "6" And Left(strA, 1) <> "7" And Left(strA, 1) <> "8" And Left(strA, 1) <> "9" Then
                                strA = Right(strA, strA.Length - 1)
                            End If
                        End If
                    End If
                    ' Appending "" turns a DBNull amount into an empty string, which Val reads as
                    ' 0. Code "123" with amount 2.5 gives "123*2.5".
                    strResult = strResult & "," & strA & "*" & Val(Trim(dtRow1.Item(1) & ""))
                Next
                If strResult.Length > 0 Then
                    strResult = Right(strResult, strResult.Length - 1)
                End If

            End If
        Catch ex As Exception
            strResult = ""
        End Try
        Return strResult
    End Function
    ''---------------------------------------------------
    '' 如果有修改单元格的格式需要
    ''---------------------------------------------------
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            NeedSetFormat = False
        End Get
    End Property
    Public Overrides Function SetReportFormat() As Boolean

    End Function
End Class
