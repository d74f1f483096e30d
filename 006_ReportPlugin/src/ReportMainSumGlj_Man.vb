' Builds a summary sheet in a spreadsheet-style cell control: one row per project table entry,
' plus one column per user-chosen group of resource codes, holding the summed amounts for that
' row. The column choice is a saved option string that SetReportFormat collects from a dialog.
' WriteWorkSheet reloads that string, widens the template to match it, and fills each row from a
' stored procedure keyed on the row's tree id. ReportFillHeadBottonOther and FillCellData are
' shared helpers that replace {…} placeholders and write DataRow fields into cells.
Imports AxCELL50Lib
Imports VB = Microsoft.VisualBasic
Imports Business
Imports VBFlexGrid = C1.Win.C1FlexGrid
Imports VbLibrary.DataLayer.SqlHelper
Imports Business.DataAccess.PrjReport
Imports System.Windows.Forms
Imports System.Data.SqlClient

Public Class ReportMainSumGlj_Man
    Inherits Business.DataAccess.PrjReport.ReportClass.ReportBase
    ''' <summary>
    ''' The module is handed to the base report, whose connection is later used as
    ''' _module.Connection for every query here.
    ''' </summary>
    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub
    '返回报表名称
    Protected Overrides ReadOnly Property ReportName() As String
        '报表名称
        Get
            Return "2.8、工时数量汇总表"
        End Get
    End Property
    '返回报表分类名称
    Public Overrides ReadOnly Property ReportSortName() As String
        '报表分类名称
        Get
            Return "2、概算附表"
        End Get
    End Property
    '表格文件名称
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            ' Names the template file that the base class opens before WriteWorkSheet fills it.
            Return "概算附表_工时数量汇总表.cll"
        End Get
    End Property
    '对某个单元工作表进行写入
    '返回 boolean
    '   True : 成功写入
    '   False: 不成功
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        ' CurBandRow and CurBandCol receive the bottom-title range read before any rows are
        ' inserted, so it can be moved down afterwards.
        Dim CurBandRow, CurBandCol As Short
        Dim ColCount, RowCount, RecCount As Integer
        Dim BandCols As Integer()
        Dim BandTop, Bandrow As Integer
        Dim CurRow As Integer
        Dim DtProject As DataTable
        Dim ret As Boolean
        Dim BandTitleRow As Short
        Dim StrColTitle As String()
        Dim sql As String
        Dim pb As frmReportPB
        Dim strSumGljList() As String
        Dim setup As Object
        Dim Strprice As String
        Dim messagelist, i As Integer
        Dim UnitNum As Decimal
        Dim price As Decimal

        Dim SortID, priceID As Integer
        Dim totalamount As Decimal
        Dim dtsum As DataTable

        ' The first load may find no saved column choice; the dialog is then shown once and the
        ' option is read again, and the report stops with False if there is still none.
        setup = Me.LoadOption()
        If setup Is Nothing Then
            SetReportFormat()
        End If

        setup = Me.LoadOption()
        If setup Is Nothing Then
            Return False
        End If

        Strprice = CType(setup, String)

        ' Each "&"-separated entry becomes one output column, e.g. "X|y|A*B&Z|w|C" gives two
        ' columns headed X and Z.
        strSumGljList = Strprice.Split("&")

        messagelist = strSumGljList.Length

        pb = New frmReportPB()
        pb.Show()
        ' The *= join is the old SQL Server outer join, so table rows without a matching price row
        ' are still listed; sort 5 is excluded and rows come in sort then tree-code order.
        sql = " SELECT A.*,B.FeeSortID , [DBO].FUN_GetUnitPreNum(B.unit) unitnum " & _
          "  FROM ProjTable A , ProjPrice B , ProjTablesort c " & _
          " where a.PriceID*=B.priceID and a.sortid=c.sortid and a.sortid<>5" & _
              " order by c.sortid ,A.Treecode "
        '查询数据库装载到内存
        DtProject = ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)
        Try
            '开始写入文件
            With cell

                '取得底部标签
                .PrintGetBottomTitle(CurBandRow, CurBandCol)
                ' The sheet index passed in is used as the title sheet for the property and
                ' header/footer calls.
                BandTitleRow = beginSheetIndex
                ret = 1

                '找到第一个出现{?}的行和列
                ReportCommon.ReportGetTableProperty(cell, BandTitleRow, BandTop, Bandrow, ColCount, RecCount, StrColTitle, BandCols, True)
                '将信息填入头部和底部
                ReportCommon.ReportFillHeadBotton(_module, cell, BandTitleRow, Nothing, RowCount * BandTop + 1, RowCount * BandTop + RecCount, RowCount * BandTop + RecCount + Bandrow, (RowCount + 1) * BandTop)
                ' 如果超过1个工料机，插入列
                If messagelist > 1 Then
                    ' The template has room for one value column; e.g. with 3 entries, 2 more
                    ' columns are inserted at column 4, and row 1 is re-merged across the new
                    ' width so the title still spans the table.
                    .InsertCol(4, messagelist - 1, BandTitleRow)
                    .MergeCells(1, 1, .GetCols(BandTitleRow), 1)
                End If

                '将选择的工料机，写在标题行里
                For i = 0 To UBound(strSumGljList)
                    Dim tmp() As String = strSumGljList(i).Split("|")
                    ' Column 3+i in row 2 gets the first "|" part of entry i as its header.
                    .SetCellString(3 + i, 2, 0, tmp(0))
                Next
                '为数据准备新行
                If DtProject.Rows.Count > Bandrow Then
                    ' The template already has Bandrow data rows, so only the surplus is inserted
                    ' below row RecCount, e.g. 50 data rows against 1 band row inserts 49.
                    .InsertRow(RecCount + 1, DtProject.Rows.Count - Bandrow, 0)
                End If
                pb.setPB(DtProject.Rows.Count, 0)
                ' Data starts on the first {?} row found by ReportGetTableProperty and moves down
                ' one row per table entry.
                CurRow = RecCount
                For Each projectRow As DataRow In DtProject.Rows ' 取得各行

                    ' A True from PBAdd (the user stopped) leaves the function at once with its default value False.
                    If pb.PBAdd(1) Then Exit Function
                    priceID = Val(projectRow("PriceId") & "")
                    ' Despite its name, SortID holds the row's treeId, and that value is what the
                    ' stored procedure receives.
                    SortID = Val(projectRow("treeId") & "")
                    UnitNum = Val(projectRow("unitNum") & "")
                    price = Val(projectRow("amount") & "")

                    .SetCellString(1, CurRow, 0, CStr(projectRow("code") & ""))
                    .SetCellString(2, CurRow, 0, CStr(projectRow("name") & ""))

                    ' Rows without a price id get only their code and name, with no sums and no
                    ' query.
                    If priceID > 0 Then

                        ' The stored procedure runs once per priced row, and its result is shared
                        ' by all chosen columns of that row.
                        dtsum = ExecuteDataset(_module.Connection, CommandType.Text, "exec PR_Report_TableSumGLj " & SortID).Tables(0)

                        If dtsum.Rows.Count > 0 Then
                            For i = 0 To UBound(strSumGljList)
                                totalamount = 0
                                Dim strArray() As String = strSumGljList(i).Split("|")
                                ' Entries that do not have exactly three "|" parts are skipped, so
                                ' their column stays blank.
                                If UBound(strArray) = 2 Then
                                    Dim strArr() As String = strArray(2).Split("*")
                                    For indextmp As Int16 = 0 To UBound(strArr)
                                        With dtsum
                                            For j As Int16 = 0 To .Rows.Count - 1
                                                ' Codes are compared trimmed and case-insensitively;
                                                ' every matching row is added, so duplicate codes in
                                                ' the result are counted each time.
                                                If Trim(.Rows(j)("gljcode") & "").ToUpper = strArr(indextmp).ToUpper Then
                                                    totalamount += Val(.Rows(j)("amount") & "")
                                                End If
                                            Next
                                        End With
                                    Next
                                    ' A zero or negative total writes nothing, so empty columns
                                    ' stay blank instead of showing 0.
                                    If totalamount > 0 Then
                                        .D(3 + i, CurRow, 0, totalamount)
                                    End If
                                End If
                            Next
                        End If

                    End If

                    CurRow += 1 ' 下一行
                Next
                '在底部找到第一个出现{?}的行和列，调整
                .PrintSetBottomTitle(.GetRows(BandTitleRow) - (CurBandCol - CurBandRow + 1), .GetRows(BandTitleRow) - 1)
            End With
            ret = True
        Catch ex As Exception
            Debug.Write(ex.Message)
            ' Any error while filling is swallowed after showing a notice, and the function
            ' returns False.
            MessageBox.Show("生成报表出现错误，请检查后重新生成！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ret = False
        Finally
        End Try

        ' The progress form is closed on both the success path and the error path.
        pb.Close()
        pb = Nothing
        Return ret
    End Function

    ''' <summary>
    ''' Always True.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Shows the resource-selection dialog pre-loaded with the saved choice and saves the new
    ''' choice; returns True when something was saved, so WriteWorkSheet's second LoadOption sees
    ''' it.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim setup As Object
        Dim menuSetup As String = ""
        Dim hk As New frmSumGljSetup()
        ' lx, Text and txtGlj configure the shared setup form for this report's list before it is
        ' shown.
        hk.lx = 1
        hk.Text = "选择人工"
        hk.txtGlj = "所有人工列表："
        Try

            setup = Me.LoadOption()
            menuSetup = ""
            With hk
                Try
                    If setup Is Nothing Then
                    Else
                        menuSetup = CType(setup, String)
                    End If

                Catch ex As Exception

                End Try

                ' An empty string is passed when nothing has been saved yet.
                .loadSet(_module.Connection, menuSetup)
                .ShowDialog()
                setup = .strSetup
            End With
        Catch ex As Exception

        End Try

        ' Saving happens when the dialog result is Nothing or differs from what was loaded; an
        ' unchanged choice returns False without saving.
        If setup Is Nothing OrElse Not setup.Equals(menuSetup) Then
            Me.SaveOption(setup)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Replaces one {…} placeholder per cell in the head and bottom rows with values from dtRow,
    ''' the given price, or a per-price query.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal conn As SqlConnection, ByVal cell As AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer, ByVal price As Decimal) As Object
        Dim iRowIndex, ColIndex As Integer
        Dim cellData, tempStr, tempStr1 As String
        Dim strCode As String
        Dim strDeCode As String
        Dim dblratio As Decimal
        Dim deunit As String
        Try
            With cell
                For iRowIndex = RowHeadBegin To RowBottonEnd
                    ' The body rows between the head and bottom ranges are skipped by jumping
                    ' straight to RowBottonBegin.
                    If iRowIndex = RowHeadEnd + 1 Then iRowIndex = RowBottonBegin
                    For ColIndex = 1 To .GetCols(curSheet) - 1
                        cellData = .GetCellString(ColIndex, iRowIndex, curSheet) & ""
                        tempStr = cellData
                        ' 开始替换
                        If InStr(cellData, "{") > 0 And InStr(cellData, "}") > 0 And InStr(cellData, "{") < InStr(cellData, "}") Then
                            ' Only the text from the first "{" to the first "}" is taken, so a
                            ' second placeholder in the same cell is left as it is.
                            tempStr1 = cellData.Substring(InStr(cellData, "{") - 1, InStr(cellData, "}") - InStr(cellData, "{") + 1)
                            If UCase(tempStr1) = UCase("{Price}") Then
                                cellData = Replace(cellData, tempStr1, CStr(price))
                            ElseIf UCase(tempStr1) = UCase("{Price/unitnum}") Then
                                dblratio = Val(dtRow("rationunit"))
                                If dblratio > 0 Then
                                    ' Price per unit to three decimals, e.g. price 10 with
                                    ' rationunit 3 gives 3.333; a zero or missing unit keeps the
                                    ' plain price.
                                    dblratio = Format(price / dblratio, "0.000")
                                Else
                                    dblratio = price
                                End If
                                cellData = Replace(cellData, tempStr1, CStr(dblratio))
                            ElseIf UCase(tempStr1) = UCase("{debaseunit}") Then
                                dblratio = Val(dtRow("rationunit"))
                                deunit = dtRow("deunit")
                                If dblratio > 0 Then
                                    ' The unit count is removed from the unit text, e.g. deunit
                                    ' "100m3" with rationunit 100 becomes "m3".
                                    deunit = Replace(deunit, CStr(dblratio), "")
                                End If
                                cellData = Replace(cellData, tempStr1, deunit)
                            ElseIf UCase(tempStr1) = UCase("{deunit}") Then
                                ' The column name is the tag without its braces.
                                cellData = Replace(cellData, tempStr1, CStr(dtRow(tempStr1.Substring(1, tempStr1.Length - 2))))
                            ElseIf UCase(tempStr1) = "{DECODE}" Then
                                strCode = Trim(dtRow("rationcode"))
                                If strCode.Length > 2 Then
                                    ' Up to two leading non-digit characters are dropped from
                                    ' codes longer than two characters, e.g. "AB123" becomes "123"
                                    ' and "A12" becomes "12".
                                    If Left(strCode, 1) <> "0" And Left(strCode, 1) <> "1" And Left(strCode, 1) <> "2" And Left(strCode, 1) <> "3" And Left(strCode, 1) <> "4" And Left(strCode, 1) <> "5" And Left(strCode, 1) <> "6" And Left(strCode, 1) <> "7" And Left(strCode, 1) <> "8" And Left(strCode, 1) <> "9" Then
                                        strCode = Right(strCode, strCode.Length - 1)
                                        If Left(strCode, 1) <> "0" And Left(strCode, 1) <> "1" And Left(strCode, 1) <> "2" And Left(strCode, 1) <> "3" And Left(strCode, 1) <> "4" And Left(strCode, 1) <> "5" And Left(strCode, 1) <> "6" And Left(strCode, 1) <> "7" And Left(strCode, 1) <> "8" And Left(strCode, 1) <> "9" _
                                            Then strCode = Right(strCode, strCode.Length - 1)
                                    End If
                                End If
                                strDeCode = strDeCode & "," & strCode
                                ' The leading comma added by the concatenation is cut off.
                                If strDeCode.Length > 0 Then strDeCode = Right(strDeCode, strDeCode.Length - 1)
                                cellData = Replace(cellData, tempStr1, strDeCode)
                            ElseIf tempStr1 = "{DECODEANDNUM}" Then
                                '求主要材料NUM
                                Dim dtCode As DataTable
                                Dim str As String
                                Dim drCode As DataRow
                                Dim sql As String
                                Dim codeAndNum As String = ""
                                sql = "select A.rationcode , B.amount " & _
                                    " from ProjRation A, ProjPriceAndRation B " & _
                                    " where   a.rationid=B.rationid and  B.priceid="
                                sql += CStr(Val(dtRow("priceId") & ""))
                                dtCode = ExecuteDataset(conn, CommandType.Text, sql).Tables(0)
                                For Each drCode In dtCode.Rows
                                    str = Trim(drCode(0))
                                    If str.Length > 2 Then
                                        If Left(str, 1) <> "0" And Left(str, 1) <> "1" And Left(str, 1) <> "2" And Left(str, 1) <> "3" And Left(str, 1) <> "4" And Left(str, 1) <> "5" And Left(str, 1) <> "6" And Left(str, 1) <> "7" And Left(str, 1) <> "8" And Left(str, 1) <> "9" Then
                                            str = Right(str, str.Length - 1)
                                            If Left(str, 1) <> "0" And Left(str, 1) <> "1" And Left(str, 1) <> "2" And Left(str, 1) <> "3" And Left(str, 1) <> "4" And Left(str, 1) <> "5" And Left(str, 1) <> "6" And Left(str, 1) <> "7" And Left(str, 1) <> "8" And Left(str, 1) <> "9" _
                                                Then str = Right(str, str.Length - 1)
                                        End If
                                    End If
                                    ' Each code is paired with its amount, e.g. rows (A12, 2) and
                                    ' (305, 1.5) give "12*2,305*1.5" after the leading comma is
                                    ' removed.
                                    codeAndNum = codeAndNum & "," & str & "*" & Val(Trim(drCode(1) & ""))
                                Next
                                If codeAndNum.Length > 0 Then codeAndNum = Right(codeAndNum, codeAndNum.Length - 1)
                                cellData = Replace(cellData, tempStr1, codeAndNum)
                            End If
                        End If
                        ' The cell is written back only when a replacement changed its text.
                        If cellData <> tempStr Then .SetCellString(ColIndex, iRowIndex, curSheet, cellData)
                    Next
                Next

            End With
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes columns 1..ColCount of one row; strFiled(i) holds a braced field name such as
    ''' "{name}", and intNumDigital(i) holds the number of decimals for that column, so index 0 of
    ''' both arrays is not used.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, _
                                    ByVal curRow As Integer, _
                                    ByVal ColCount As Integer, _
                                    ByVal strFiled As String(), _
                                    ByVal intNumDigital As Integer(), _
                                    ByVal PriceID As Integer) As Object
        Dim filed As String
        Dim cellData As Decimal
        Dim strVal As String
        Dim i As Integer
        Try
            With cell
                For i = 1 To ColCount
                    ' Names of two characters or fewer (e.g. "{}") and the memo field are skipped,
                    ' as are DBNull values.
                    If strFiled(i).Length > 2 Then
                        filed = strFiled(i).Substring(1, strFiled(i).Length - 2)
                        If filed = "memo" Then
                        Else
                            If DtRow(filed) IsNot DBNull.Value Then
                                ' Numeric values with a digit count above zero are written as
                                ' numbers, and only when not zero. Everything else is written as
                                ' text.
                                If IsNumeric(DtRow(filed)) And intNumDigital(i) > 0 Then
                                    If DtRow(filed) <> 0 Then
                                        cellData = CDec(DtRow(filed))
                                        strVal = New String("0", intNumDigital(i))
                                        ' The value is rounded through a format string, e.g.
                                        ' 3.14159 with 2 digits becomes "#.00" → 3.14, and is then
                                        ' written as a number.
                                        cellData = Format(cellData, "#." & strVal)
                                        .SetCellDouble(i, curRow, curSheet, cellData)
                                    End If
                                Else
                                    ' Non-numeric values and columns with no digit count are
                                    ' written as text.
                                    strVal = CType(DtRow(filed), String)
                                    .SetCellString(i, curRow, curSheet, strVal)
                                End If
                            Else
                                '不处理
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try
    End Function
End Class
