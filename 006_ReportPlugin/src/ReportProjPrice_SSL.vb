' Builds a sheet that sets the unit prices of ProjPrice rows with pricesort 8 side by side, with a
' chosen number of prices in each group. WriteWorkSheet reads the saved option, and asks for it
' through SetReportFormat when none is saved. It then gets each price's analysis tables from
' PriceAbalyseReport and gathers them until a group is full or the last row is reached.
' getSpecialTable and ChangeORinsertRows merge the group into the first price's tables by adding
' amount_N and total_N columns. ReportFillHeadBottonOther then fills the header and footer
' placeholders, and FillCellData writes the detail rows, reading memo text through the cached
' dtMemo field.
Imports Business.DataAccess
Imports VbLibrary
Imports System.Data.SqlClient
Imports Business
Imports AxCELL50Lib

Public Class ReportProjPrice_SSL
    Inherits PrjReport.ReportClass.ReportBase
    ''' <summary>
    ''' Memo rows for all prices. The first FillCellData call that meets a memo column loads them,
    ''' later rows of the same run reuse them, and WriteWorkSheet clears them at its start.
    ''' </summary>
    Private dtMemo As DataTable
    Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.10_浙江、砂石料工序单价分析表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_砂石料工序单价分析表.cll"
        End Get
    End Property

    ''' <summary>
    ''' 填充sheet
    ''' </summary>
    ''' <param name="cell"></param>
    ''' <param name="beginSheetIndex"></param>
    ''' <param name="endSheetIndex"></param>
    ''' <returns>执行成功与否</returns>
    ''' <remarks></remarks>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim frm As frmReportPB = Nothing
        Try
            ' Paired with UnLockConnection in the outer Finally, so the connection is released
            ' even when the fill fails.
            _Module.LockConnection()
            Dim ShowCol As Short
            dtMemo = Nothing
            Dim PpricenumID As Short = 2   '默认对比两项

            ' With no saved option, the format dialog is shown once, which saves one, and the
            ' option is then read again. intShowDsp gives whether repeated prices are shown and
            ' how many prices go in one group.
            Dim tempObj As Object = MyClass.LoadOption()
            If tempObj Is Nothing Then
                MyClass.SetReportFormat()
                tempObj = MyClass.LoadOption()
            End If
            Dim intShowDsp As option_report.frm_option = tempObj
            If intShowDsp.report = True Then ShowCol = 1  ' 选择合计
            PpricenumID = intShowDsp.dblprice

            ' Each array is declared with upper bound PpricenumID, so it has one more slot than a
            ' group uses. Slots 0 to PpricenumID-1 take the group's tables and first rows.
            Dim tbArray(PpricenumID) As DataTable
            Dim tempArray(PpricenumID) As DataTable
            Dim dtFirst(PpricenumID) As DataRow
            ' Holds the unit column at index 0 and each price's amount column at indexes 1 to
            ' PpricenumID, as returned by FillCellData.
            Dim firstIndex(PpricenumID + 1) As Integer

            Dim Step1 As Integer = 0
            frm = New frmReportPB
            frm.Show()

            ' Selects ProjPrice rows of pricesort 8 whose fee sort appears in ItemFetchFeeSort, in
            ' price-code order. deunit repeats unit under the name that the {deunit} placeholder
            ' reads.
            Dim sql As String = " SELECT  c.priceid,c.pricecode  ,c.feesortID, " & _
                    " c.name,c.unit ,c.price ,c.constructplan ," & _
                    " c.unit as deunit  " & _
                    " FROM   ItemFetchFeeSort A, " & _
                    " ProjPrice C  where   A.feesortid = c.feesortid  and c.pricesort=8 order by c.pricecode "
            Dim dtSheet As DataTable = DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, sql).Tables(0)

            Dim rowCopyCount As Integer    '表头行数
            Dim icount As Integer           '复制行数
            Dim rowBegin As Integer
            Dim Col_End As Integer
            Dim strFiled() As String
            Dim intNumDigital() As Integer
            Dim dt As DataTable
            Dim tempDT As DataTable
            Try
                With cell
                    ' Reads the template's block layout, its per-column field names (strFiled) and
                    ' its decimal places (intNumDigital) into the variables the fill below uses.
                    ReportCommon.ReportGetTableProperty(cell, beginSheetIndex, rowCopyCount, rowBegin, Col_End, icount, strFiled, intNumDigital, True)
                    frm.setPB(dtSheet.Rows.Count)
                    Dim PpriceID As Integer
                    Dim IsCanCopy As Boolean = True
                    Dim ArrayPriceID As New ArrayList
                    ' Counts the prices in the current group and goes back to 0 each time a group
                    ' is written.
                    Dim ArrayN As Integer = 0   '对二个子节点计数，达到二就清空数组
                    Dim GroupPriceIDs As String = ""
                    Dim curHashtable As New Hashtable
                    For index As Integer = 0 To dtSheet.Rows.Count - 1
                        Dim dr As DataRow = dtSheet.Rows(index)
                        ' A True return from PBAdd stops the loop, and a group that is only partly
                        ' collected is then not written.
                        If frm.PBAdd(1) Then
                            Exit For
                        End If
                        PpriceID = dr("priceid")
                        ' When ShowCol is 0, a priceid already met is not analysed again.
                        ' ArrayPriceID covers the whole run, not just the current group.
                        If ShowCol = 0 Then
                            If ArrayPriceID.Contains(PpriceID) Then
                                IsCanCopy = False
                            Else
                                ArrayPriceID.Add(PpriceID)
                                IsCanCopy = True
                            End If
                        Else
                            IsCanCopy = True
                        End If

                        ' The last row always enters, so a partly filled group is still flushed
                        ' even when that row is a skipped repeat.
                        If IsCanCopy Or index = dtSheet.Rows.Count - 1 Then
                            ' GenPriceReportTable replaces curHashtable with each new price's
                            ' entries, which a group closed by a skipped duplicate row still reads.
                            If IsCanCopy Then
                                Dim FeeSortID As Integer = dr("FeesortId")
                                Dim prit As New Business.Dialog.EngineePrice.PriceAbalyseReport
                                prit.TheModule = _Module
                                prit.FeeSortID = FeeSortID
                                prit.GenPriceReportTable(PpriceID, dt, tempDT, curHashtable)
                                tbArray(ArrayN) = dt
                                tempArray(ArrayN) = tempDT
                                dtFirst(ArrayN) = dr
                                ArrayN += 1
                                ' Each price adds a leading comma, e.g. ",12,15", and Substring(1)
                                ' below drops the first comma to give "12,15" for the memo filter.
                                GroupPriceIDs = GroupPriceIDs & "," & PpriceID
                            End If

                            ' A group is written when it holds PpricenumID prices, or at the last
                            ' row with fewer. For example, 5 prices with PpricenumID 2 give groups
                            ' of 2, 2 and 1.
                            If ArrayN = PpricenumID Or (index = dtSheet.Rows.Count - 1 And ArrayN > 0) Then
                                ArrayN = 0
                                ' Merging must happen before the slots are cleared. dt takes the
                                ' first table plus the other prices' amounts for matching names
                                ' only, while tempDT also gains rows that only later prices have.
                                dt = getSpecialTable(PpricenumID, tbArray, True)
                                tempDT = getSpecialTable(PpricenumID, tempArray, False)
                                For i As Integer = 0 To PpricenumID - 1
                                    tbArray(i) = Nothing
                                    tempArray(i) = Nothing
                                Next

                                ReportCommon.InsertCopy(cell, beginSheetIndex, Step1, -1, rowCopyCount, rowBegin, icount, Col_End, True)

                                Dim first1 As Integer = 0
                                For ik As Integer = 0 To PpricenumID - 1  ' tbArray.Length - 1
                                    ' An empty slot marks the end of a short final group. The
                                    ' header cells right of the last filled price column are
                                    ' cleared, and the remaining slots are not visited.
                                    If dtFirst(ik) Is Nothing Then
                                        Try
                                            .ClearArea(first1 + 1, Step1 * rowCopyCount + 1, .GetCols(beginSheetIndex) - 1, Step1 * rowCopyCount + icount - 2, beginSheetIndex, 1)
                                        Catch ex As Exception

                                        End Try
                                        Exit For
                                    End If
                                    ' first1 is the column of the leftmost placeholder in the
                                    ' header and footer rows. It is passed to
                                    ' ReportFillHeadBotton_1 and is where clearing starts for an
                                    ' empty slot.
                                    first1 = ReportFillHeadBottonOther(_Module, cell, beginSheetIndex, dtFirst(ik), Step1 * rowCopyCount + 1, Step1 * rowCopyCount + icount, _
                                            Step1 * rowCopyCount + icount + rowBegin, (Step1 + 1) * rowCopyCount)
                                    ReportCommon.ReportFillHeadBotton_1(_Module, cell, beginSheetIndex, dtFirst(ik), Step1 * rowCopyCount + 1, Step1 * rowCopyCount + icount, _
                                           Step1 * rowCopyCount + icount + rowBegin, (Step1 + 1) * rowCopyCount, first1)
                                Next

                                ' Cleared so that a short next group leaves empty slots for the
                                ' loop above to detect.
                                For ik As Integer = 0 To PpricenumID - 1  ' tbArray.Length - 1
                                    dtFirst(ik) = Nothing
                                Next

                                ' Detail rows start right after the first icount rows of the
                                ' block, and that area is cleared before any rows are inserted.
                                Dim rowEnd1 As Integer = Step1 * rowCopyCount + icount
                                .ClearArea(1, rowEnd1, Col_End, rowEnd1 + rowBegin - 1, beginSheetIndex, 1)
                                For Each tempDR As DataRow In dt.Rows
                                    If tempDR("ISSHOW") = True Then
                                        ' curHashtable maps a shown item's name to a list of
                                        ' GljSort values. The matching tempDT rows are written
                                        ' first, each into a newly inserted row.
                                        Dim gls As String = curHashtable(tempDR("name"))
                                        If gls <> "" Then
                                            tempDT.DefaultView.RowFilter = "GljSort in (" & gls & ")"
                                            For index1 As Integer = 0 To tempDT.DefaultView.Count - 1
                                                ReportCommon.InsertCopy(cell, beginSheetIndex, Step1, rowEnd1, rowCopyCount, rowBegin, icount, Col_End, False)
                                                ' firstIndex keeps the columns from the last detail
                                                ' row written, and the cleanup loop after all groups
                                                ' relies on it. GroupPriceIDs lists the group's prices,
                                                ' among which FillCellData looks up the memo.
                                                firstIndex = FillCellData(cell, beginSheetIndex, tempDT.DefaultView(index1).Row, rowEnd1, Col_End, strFiled, intNumDigital, GroupPriceIDs.Substring(1), PpricenumID)
                                                rowEnd1 = rowEnd1 + 1
                                            Next
                                        End If
                                    End If

                                Next
                                ' Each shown row of the merged table is then written with the
                                ' shared ReportCommon.FillCellData, below its tempDT rows.
                                For Each tbDR As DataRow In dt.Rows
                                    If tbDR("ISSHOW") = True Then

                                        ReportCommon.InsertCopy(cell, beginSheetIndex, Step1, rowEnd1, rowCopyCount, rowBegin, icount, Col_End, False)
                                        ReportCommon.FillCellData(cell, beginSheetIndex, tbDR, rowEnd1, Col_End, strFiled, intNumDigital)
                                        rowEnd1 = rowEnd1 + 1
                                    End If
                                Next
                                rowEnd1 = rowEnd1 + 1
                                GroupPriceIDs = ""

                            End If

                        End If

                    Next
                    ' Scans every sheet row. Where the unit cell is blank, each price's amount
                    ' cell that holds exactly 100 is emptied, and rows with a unit keep their
                    ' values.
                    For index As Integer = 0 To .GetRows(beginSheetIndex)   '上行成本注意是 “－”
                        If .GetCellString(firstIndex(0), index, beginSheetIndex).Trim.Equals("") Then
                            For j As Integer = 1 To PpricenumID
                                If .GetCellDouble(firstIndex(j), index, beginSheetIndex) = 100 Then
                                    .SetCellString(firstIndex(j), index, beginSheetIndex, "")
                                End If
                            Next
                        End If
                    Next
                End With
            Catch ex As Exception
                Debug.Write(ex.Message)
                ' Rethrown so that the row deletion and the True result below are skipped.
                Throw
            Finally
            End Try
            If Step1 > 0 Then

                cell.DeleteRow(1, rowCopyCount, 0)
            End If
            ' An error inside or outside the fill leaves the default False.
            WriteWorkSheet = True
            ' frm is set to Nothing after closing so that the Finally block does not close it a
            ' second time.
            frm.Close()
            frm = Nothing
        Catch ex2 As Exception
            Debug.Write(ex2.Message)
        Finally
            If frm IsNot Nothing Then frm.Close()
            _Module.UnLockConnection()
        End Try
    End Function

    ''' <summary>
    ''' 填充表头表尾
    ''' </summary>
    ''' <param name="cell"></param>
    ''' <param name="curSheet"></param>
    ''' <param name="dtRow"></param>
    ''' <param name="RowHeadBegin"></param>
    ''' <param name="RowHeadEnd"></param>
    ''' <param name="RowBottonBegin"></param>
    ''' <param name="RowBottonEnd"></param>
    ''' <returns>
    ''' 单价所在列的右边列数
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, _
            ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer) As Integer
        ' Walks the header rows and then the footer rows, skipping the rows between them, and in
        ' each row replaces placeholders in columns 1 up to that row's first placeholder column.
        ' It returns the placeholder column of the last scanned row that had one, or 0 if none was
        ' found. An error is logged and ends the scan with the value found so far.
        Dim intDataSymbol As Integer = 0  '标记数据列出现的位置，值表示此列坐标
        Dim intRow As Integer
        Try
            For intRow = RowHeadBegin To RowBottonEnd
                ' Once past the header rows, the loop jumps to the first footer row.
                If intRow = RowHeadEnd + 1 Then intRow = RowBottonBegin
                If intRow = RowHeadEnd + 1 Then intRow = RowBottonBegin
                Dim kk As String
                For i As Integer = 1 To cell.GetCols(curSheet) - 1
                    kk = cell.GetCellString(i, intRow, curSheet) & ""
                    Dim MK As String = kk
                    ' A cell counts as a placeholder when it holds a "{" before a "}". intDataSymbol
                    ' is not reset per row, so a row with no placeholder reuses the previous row's
                    ' column as its range.
                    If InStr(kk, "{") > 0 And InStr(kk, "}") > 0 And InStr(kk, "{") < InStr(kk, "}") Then
                        intDataSymbol = i
                        Exit For
                    End If
                Next
                For i As Integer = 1 To intDataSymbol
                    Dim str1 As String = cell.GetCellString(i, intRow, curSheet) & ""
                    Dim Strnext As String = str1
                    If InStr(str1, "{") > 0 And InStr(str1, "}") > 0 And InStr(str1, "{") < InStr(str1, "}") Then
                        ' Only the first {...} in a cell is handled, and tmpStr keeps its braces,
                        ' e.g. "Unit: {deunit}" yields "{deunit}". Replace then swaps every
                        ' occurrence of that text in the cell.
                        Dim tmpStr As String = str1.Substring(InStr(str1, "{") - 1, InStr(str1, "}") - InStr(str1, "{") + 1)
                        If tmpStr.ToUpper = "{deunit}".ToUpper Then
                            ' {deunit} is matched in any case and replaced by the dtRow column
                            ' named by the text inside the braces.
                            str1 = Replace(str1, tmpStr, dtRow(tmpStr.Substring(1, tmpStr.Length - 2)))
                        ElseIf tmpStr.ToUpper = "{DECODE}" Then
                            ' {DECODE}, in any case, becomes the price's ration codes joined by
                            ' commas, e.g. codes A1 and B2 give "A1,B2". With no rations it
                            ' becomes an empty string.
                            Dim sql As String = "select A.rationcode , B.amount " & _
                            " from ProjRation A, ProjPriceAndRation B " & _
                            " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                            Dim dtRation As DataTable = DataLayer.SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql).Tables(0)
                            Dim rowDeCode As DataRow
                            Dim DeCode As String = "", tmpDeCode As String
                            For Each rowDeCode In dtRation.Rows
                                tmpDeCode = Trim(rowDeCode(0))
                                DeCode += "," + tmpDeCode
                            Next
                            ' Drops the leading comma added before the first code.
                            If DeCode.Length > 0 Then DeCode = Microsoft.VisualBasic.Right(DeCode, DeCode.Length - 1)
                            str1 = Replace(str1, tmpStr, DeCode)
                        ElseIf tmpStr = "{DECODEANDNUM}" Then
                            '预算子目科目按照[科目编码*数量]的形式,用逗号隔开显示在页面上.

                            Dim sql As String = "select A.rationcode , B.amount " & _
                            " from ProjRation A, ProjPriceAndRation B " & _
                            " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                            Dim dtRation As DataTable = DataLayer.SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql).Tables(0)
                            Dim rowDeCode As DataRow
                            Dim DeCode As String = "", tmpDeCode As String
                            For Each rowDeCode In dtRation.Rows
                                tmpDeCode = Trim(rowDeCode(0))
                                DeCode += "," + tmpDeCode + "*" + CStr(Val(Trim((rowDeCode(1) & ""))))
                            Next
                            If DeCode.Length > 0 Then DeCode = Microsoft.VisualBasic.Right(DeCode, DeCode.Length - 1)
                            str1 = Replace(str1, tmpStr, DeCode)

                        End If
                    End If
                    If Not (Strnext = str1) Then   '这里加此判断为了防止设置单元格时，引起break（奇怪）
                        cell.SetCellString(i, intRow, curSheet, str1)
                    End If
                Next
            Next
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try
        Return intDataSymbol
    End Function

    ''' <summary>
    ''' 写行数据
    ''' </summary>
    ''' <param name="cell"></param>
    ''' <param name="curSheet"></param>
    ''' <param name="DtRow"></param>
    ''' <param name="curRow"></param>
    ''' <param name="ColCount"></param>
    ''' <param name="strFiled"></param>
    ''' <param name="intNumDigital"></param>
    ''' <remarks></remarks>
    Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As String, ByVal PpriceNum As Integer) As Integer()
        ' Writes one row into sheet row curRow, reading each column's field name from strFiled
        ' with its first and last characters stripped. It returns the columns found: index 0 is
        ' the unit column, 1 the amount column and N the amount_N column. Indexes not found stay
        ' -1, and the extra last element stays 0. Names of two characters or fewer leave their
        ' column alone, and an error ends the row early with the array filled so far.
        Dim ReturnArray(PpriceNum + 1) As Integer
        For i As Integer = 0 To PpriceNum
            ReturnArray(i) = -1
        Next
        With cell
            Try
                Dim tmpstr As String
                Dim tmpValue As Decimal
                Dim ValString As String
                For col As Integer = 1 To ColCount
                    If strFiled(col).Length > 2 Then
                        tmpstr = strFiled(col).Substring(1, strFiled(col).Length - 2)
                        If tmpstr = "unit" Then ReturnArray(0) = col
                        If tmpstr = "amount" Then ReturnArray(1) = col
                        ' The index is the name's final character, so amount_3 sets
                        ' ReturnArray(3).
                        If tmpstr.StartsWith("amount") And tmpstr <> "amount" Then ReturnArray(tmpstr.Substring(tmpstr.Length - 1)) = col

                        If tmpstr = "memo" Then
                            If dtMemo Is Nothing Then
                                ' Joins ration-detail memos with the material names found in the
                                ' manual, material, machine, assort and pricesort-4 tables,
                                ' keeping only rows whose memo is not blank.
                                Dim sql As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B ," & _
                                    " (select gljcode,name from PriceManual " & _
                                    " union select gljcode,name from priceMaterial " & _
                                    " union select gljcode,name from pricemachine " & _
                                    " union select  gljcode,name from priceassort union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C " & _
                                    "where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                dtMemo = DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, sql).Tables(0)
                            End If
                            ' Quotes in the name are doubled for the filter expression. The first
                            ' match's memo is written, and a row with no match leaves the cell as
                            ' it is.
                            dtMemo.DefaultView.RowFilter = "priceid in (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(col, curRow, curSheet, dtMemo.DefaultView.Item(0).Row("memo"))
                            End If
                        Else
                            ' A DBNull value leaves the cell untouched.
                            If Not DtRow(tmpstr) Is DBNull.Value Then
                                ' A number is written as a double only when its column has decimal
                                ' places. Otherwise, as with text, the value is written as a
                                ' string.
                                If IsNumeric(DtRow(tmpstr)) And intNumDigital(col) > 0 Then

                                    ' Zero leaves the cell empty.
                                    If DtRow(tmpstr) <> 0 Then
                                        tmpValue = DtRow(tmpstr)
                                        Dim tmpValue_1 As String
                                        tmpValue_1 = (New String("0", intNumDigital(col)))
                                        ' Rounds to the column's decimal places by formatting and
                                        ' converting back, e.g. 3.14159 with 2 places uses "#.00"
                                        ' and gives 3.14.
                                        tmpValue = Format(tmpValue, "#." & tmpValue_1)
                                        .SetCellDouble(col, curRow, curSheet, tmpValue)
                                    End If


                                Else
                                    ValString = DtRow(tmpstr)
                                    .SetCellString(col, curRow, curSheet, ValString)
                                End If
                            Else

                            End If
                        End If
                    End If
                Next

            Catch ex As Exception
                Debug.Write(ex.Message)
            Finally
            End Try
        End With
        Return ReturnArray
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Shows the option dialog and saves its result. With no saved option, the report flag starts
    ''' True and Cancel is disabled. Returns True when a new or changed option is saved, and False
    ''' when the result equals the saved one.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim obj As Object = MyBase.LoadOption()
        Dim frm As New frmReportProjPrice
        If obj Is Nothing Then
            With frm
                .blnReport = True
                .btnCancel.Enabled = False
            End With
        Else

        End If
        frm.loadSet()
        frm.ShowDialog()
        Dim NewObj As New option_report.frm_option
        NewObj.report = frm.blnReport
        NewObj.dblprice = frm.dblPriceNum
        Dim newobjj As Object = NewObj
        frm = Nothing
        ' Equals decides whether anything is written, and with no earlier option the new one is
        ' always saved.
        If obj Is Nothing OrElse Not obj.Equals(newobjj) Then  '需要判读原对象是否存在
            MyBase.SaveOption(newobjj)
            Return True
        Else


        End If
    End Function
    ''' <summary>
    ''' Merges a group into its first table and returns that same DataTable, now changed. For
    ''' PpriceNum 3 it adds amount_2, total_2, amount_3 and total_3, and table x fills the pair with
    ''' suffix x+1, while the first table keeps its own amount and total. A Nothing slot stops the
    ''' merge, as in a short final group.
    ''' </summary>
    Function getSpecialTable(ByVal PpriceNum As Short, ByVal tbArray() As DataTable, ByVal isfrm As Boolean) As DataTable
        Dim col As DataColumn
        For i As Integer = 1 To PpriceNum - 1
            col = New DataColumn("amount_" & i + 1, Type.GetType("System.Decimal"), "")
            tbArray(0).Columns.Add(col)

            col = New DataColumn("total_" & i + 1, Type.GetType("System.Decimal"), "")
            tbArray(0).Columns.Add(col)

        Next

        For x As Integer = 1 To PpriceNum - 1
            If tbArray(x) Is Nothing Then Exit For
            For y As Integer = 0 To tbArray(x).Rows.Count - 1
                ChangeORinsertRows(x, tbArray(x).Rows(y), tbArray(0), isfrm)
            Next
        Next
        Return tbArray(0)
    End Function

    ''' <summary>
    ''' Copies this row's amount and total into the slot's pair on the first target row with the
    ''' same name, and accepts the change. With no match, isfrm True drops the row. isfrm False adds
    ''' a new row that takes its identifying columns and price from this row, with only its own pair
    ''' filled.
    ''' </summary>
    Public Sub ChangeORinsertRows(ByVal PpricenumID As Integer, ByVal dtRow As DataRow, ByRef tbArray As DataTable, ByVal isfrm As Boolean)
        Dim has As Boolean = False
        For j As Integer = 0 To tbArray.Rows.Count - 1
            If dtRow("name").Equals(tbArray.Rows(j).Item("name")) Then
                tbArray.Rows(j).Item("amount_" & PpricenumID + 1) = dtRow("amount")
                tbArray.Rows(j).Item("total_" & PpricenumID + 1) = dtRow("total")
                tbArray.Rows(j).AcceptChanges()
                Exit Sub
            End If
        Next
        If isfrm = False Then
            Dim newDR As DataRow
            newDR = tbArray.NewRow
            newDR("ID") = dtRow("ID")
            newDR("UserCode") = dtRow("UserCode")
            newDR("name") = dtRow("name")
            newDR("unit") = dtRow("unit")
            newDR("amount_" & PpricenumID + 1) = dtRow("amount")
            newDR("price") = dtRow("price")
            newDR("total_" & PpricenumID + 1) = dtRow("Total")
            newDR("Custom") = dtRow("Custom")
            newDR("GljSort") = dtRow("GljSort")

            ' Rows with unit "%" are appended at the end. Every other row is inserted at position
            ' 0, so percentage rows stay below the item rows.
            If "%".Equals(dtRow("unit")) Then
                tbArray.Rows.Add(newDR)
            Else
                tbArray.Rows.InsertAt(newDR, 0)
            End If
        End If
    End Sub
End Class
