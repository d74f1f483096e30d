' Builds a unit price analysis sheet in a Cell control. The price items come from a stored
' procedure plus the pricesort 4 rows of ProjPrice, and they are laid out side by side in blocks,
' each holding as many items as the saved report option allows. WriteWorkSheet loads that option,
' or asks for it through SetReportFormat, and then gathers each item's price and ration tables. It
' merges a block's tables with getSpecialTable and ChangeORinsertRows, fills the block's header
' and footer placeholders with ReportFillHeadBottonOther, and writes each line with FillCellData.
' The dtMemo field caches memo rows across FillCellData calls within one run and is cleared when a
' run starts.
Imports Business.DataAccess.PrjReport.ReportClass
Imports Business
Imports Business.Dialog.EngineePrice
Imports VbLibrary.DataLayer



Public Class ReportProjPrice_Fundation
    Inherits ReportBase
    ''' <summary>
    ''' Memo lookup cache. WriteWorkSheet sets it to Nothing at the start of each run, and
    ''' FillCellData loads it the first time it meets a memo column.
    ''' </summary>
    Dim dtMemo As DataTable
    Public Sub New(ByVal theModule As Business.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overloads Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.11_浙江、建筑工程单价分析表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overloads Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_建筑工程单价分析表.cll"
        End Get
    End Property

    ''' <summary>
    ''' Returns True once the main pass ends, even if an error stopped the sheet partway. It returns
    ''' False only when an error escapes the outer Try before the return value is set. The
    ''' connection stays locked until the final Finally.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim pp As Integer
        Dim tmpSheet As Short
        Dim ColCount, RowCount As Integer
        Dim Rows() As Integer
        Dim cols() As String
        Dim NumDigital() As Integer
        Dim tmpHeadColName As Integer
        Dim tmpFootColName As String
        Dim HeadRows, FootRows As Integer
        Dim tmpID As Integer
        Dim BlockPriceIDs As String = ""
        Dim SortID As Integer
        Dim oldID As Integer
        Dim ExcuteReport As Boolean
        Dim ItemFooterCode As Integer
        Dim IntPriceNum As Integer
        Dim pricenum As Integer
        Dim row As DataRow
        Dim rowIndex As Integer
        Dim PpriceNum As Short
        Dim PriceNumII As Integer
        Dim currentID As Integer
        Dim FeeSortList As ArrayList
        Dim feesort As Integer
        Dim curFeeSortID As Integer
        Dim dtprice() As DataTable
        Dim dtration() As DataTable
        Dim dtPriceHead() As DataRow
        Dim tbPrice, tbRation As DataTable
        Dim bolIns As Boolean
        Dim reportType As Short
        Dim j As Integer
        Dim lastsheet As Short
        Dim id As Integer
        Dim htPricename As New Hashtable
        Dim pb As frmReportPB
        Try
            _module.LockConnection()
            lastsheet = 1
            dtMemo = Nothing
            PpriceNum = 2
            Dim oneopt As Object
            Dim frmopt As option_report.frm_option
            oneopt = LoadOption()
            ' With no saved option yet, the format dialog is shown first so that the option exists
            ' before it is read.
            If oneopt Is Nothing Then
                SetReportFormat()
                oneopt = LoadOption()
            End If
            frmopt = oneopt

            ' reportType stays 0 unless the option asks for mode 1; it is passed to the stored
            ' procedure and also decides whether repeated priceids are skipped.
            If frmopt.report = True Then reportType = 1
            ' PpriceNum is the number of price items placed side by side in one block. Every
            ' per-block array below is sized from it.
            PpriceNum = frmopt.dblprice

            ReDim dtprice(PpriceNum - 1)
            ReDim dtration(PpriceNum - 1)
            ReDim dtPriceHead(PpriceNum - 1)
            ' Rows holds column indexes (unit at 0, then one amount column per slot), matching the
            ' array that FillCellData returns.
            ReDim Rows(PpriceNum + 1)

            pb = New frmReportPB


            pb.Show()

            Dim sql As String
            sql = " exec PR_Report_ProjPrice  " & reportType & ",'',1"
            Dim dt As DataTable
            dt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)

            ' These pricesort 4 rows fill fixed values in the select (empty code, zero amount,
            ' deunit equal to unit) and are appended after the stored procedure rows, so they are
            ' reported last.
            sql = "SELECT c.pricecode as pricecode ,  c.priceid,c.feesortID, ''as code, c.name,c.unit ,0 as amount,c.price " & _
                    ",c.constructplan , c.unit as deunit   FROM   ItemFetchFeeSort A,  ProjPrice C " & _
                    " where   A.feesortid = c.feesortid " & _
                    " and c.pricesort=4 order by c.pricecode "
            Dim dtPriceRows As DataTable
            dtPriceRows = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)
            For i As Integer = 0 To dtPriceRows.Rows.Count - 1
                dt.ImportRow(dtPriceRows.Rows(i))
            Next
            pricenum = 1
            Try
                With cell
                    tmpSheet = beginSheetIndex
                    ReportGetTableProperty(cell, tmpSheet, RowCount, FootRows, ColCount, HeadRows, cols, NumDigital, True)
                    pb.setPB(dt.Rows.Count, 0)
                    FeeSortList = New ArrayList
                    ExcuteReport = True
                    feesort = 0

                    For rowIndex = 0 To dt.Rows.Count - 1
                        row = dt.Rows(rowIndex)
                        ' When PBAdd returns True the loop stops, and the rows already written
                        ' stay on the sheet.
                        If pb.PBAdd(1) Then Exit For
                        tmpID = row("priceid")

                        '售价存在判断
                        If reportType = 0 Then
                            ' In mode 0 a priceid that was already analysed is skipped. In mode 1
                            ' every row is analysed, even a repeated one.
                            If FeeSortList.Contains(tmpID) Then
                                ExcuteReport = False
                            Else
                                FeeSortList.Add(tmpID)
                                ExcuteReport = True
                            End If
                        Else
                            ExcuteReport = True
                        End If
                        ' The last row always enters here, even when it is a skipped duplicate, so
                        ' that a partly filled block still gets written.
                        If ExcuteReport Or rowIndex = dt.Rows.Count - 1 Then
                            If ExcuteReport Then
                                curFeeSortID = CType(row("FeesortId"), Integer)
                                Dim priceall As PriceAbalyseReport = New PriceAbalyseReport
                                priceall.TheModule = _module
                                priceall.FeeSortID = curFeeSortID
                                ' htPricename is created empty and is passed only here, so any
                                ' name-to-GljSort mapping used below comes from this call.
                                priceall.GenPriceReportTable(tmpID, tbPrice, tbRation, htPricename)
                                dtprice(feesort) = tbPrice
                                dtration(feesort) = tbRation

                                dtPriceHead(feesort) = row
                                feesort = feesort + 1
                                BlockPriceIDs = BlockPriceIDs & "," & tmpID

                            End If
                            ' A block is flushed when all slots are filled or at the last row. For
                            ' example, with PpriceNum 2 and five distinct prices, the blocks hold
                            ' 2, 2 and 1 items; the last block leaves slot 1 empty.
                            If feesort = PpriceNum Or (rowIndex = dt.Rows.Count - 1 And feesort > 0) Then
                                feesort = 0

                                tbPrice = getSpecialTable(PpriceNum, dtprice, True)
                                tbRation = getSpecialTable(PpriceNum, dtration, False)
                                ' Slots are cleared after merging so that a short final block sees
                                ' Nothing in unused slots; getSpecialTable and the header loop
                                ' both stop at the first Nothing.
                                For ii As Integer = 0 To PpriceNum - 1
                                    dtprice(ii) = Nothing
                                    dtration(ii) = Nothing
                                Next
                                InsertCopy(cell, tmpSheet, tmpHeadColName, -1, RowCount, FootRows, HeadRows, ColCount, True)
                                ItemFooterCode = 0
                                ' Each block occupies RowCount template rows starting after
                                ' tmpHeadColName*RowCount. Its header runs for HeadRows rows, and
                                ' the bottom part ends at the block's last row.
                                For j = 0 To PpriceNum - 1
                                    ' At the first empty slot, the header cells to the right of
                                    ' the column returned by the previous fill are cleared, so
                                    ' leftover template text is not shown for missing items.
                                    If dtPriceHead(j) Is Nothing Then
                                        Try
                                            cell.ClearArea(ItemFooterCode + 1, tmpHeadColName * RowCount + 1, cell.GetCols(tmpSheet) - 1, tmpHeadColName * RowCount + HeadRows - 2, tmpSheet, 1)
                                        Catch ex As Exception

                                        End Try
                                        Exit For
                                    End If
                                    '分解结构头的内容是变化的。
                                    ItemFooterCode = ReportFillHeadBottonOther(_module, cell, tmpSheet, dtPriceHead(j), tmpHeadColName * RowCount + 1, tmpHeadColName * RowCount + HeadRows, tmpHeadColName * RowCount + HeadRows + FootRows, (tmpHeadColName + 1) * RowCount)
                                    ReportFillHeadBotton_1(_module, cell, tmpSheet, dtPriceHead(j), tmpHeadColName * RowCount + 1, tmpHeadColName * RowCount + HeadRows, tmpHeadColName * RowCount + HeadRows + FootRows, (tmpHeadColName + 1) * RowCount, ItemFooterCode)
                                Next
                                For i As Integer = 0 To PpriceNum - 1
                                    dtPriceHead(i) = Nothing
                                Next
                                ' PriceNumII is the first data row of the block, just under the
                                ' header; each inserted line moves it down by one.
                                PriceNumII = tmpHeadColName * RowCount + HeadRows

                                ' Removes the template's FootRows placeholder rows from the data
                                ' area before the real lines are inserted.
                                cell.ClearArea(1, PriceNumII, ColCount, PriceNumII + FootRows - 1, tmpSheet, 1)
                                ' For each shown price row, its ration lines are written first.
                                ' The price rows themselves follow in the second loop.
                                For Each rowPrice As DataRow In tbPrice.Rows
                                    If rowPrice("ISSHOW") = True Then
                                        Dim CorrKeys As String = CType(htPricename(rowPrice("name")), String)
                                        If CorrKeys <> "" Then
                                            ' CorrKeys is placed into the filter expression
                                            ' unchanged, so it must be a comma list valid for the
                                            ' GljSort column type.
                                            tbRation.DefaultView.RowFilter = "GljSort in (" & CorrKeys & ")"
                                            For k As Integer = 0 To tbRation.DefaultView.Count - 1
                                                InsertCopy(cell, tmpSheet, tmpHeadColName, PriceNumII, RowCount, FootRows, HeadRows, ColCount, False)
                                                ' Substring(1) drops the leading comma, turning
                                                ' ",12,15" into "12,15" for the memo filter in
                                                ' FillCellData.
                                                Rows = FillCellData(cell, tmpSheet, tbRation.DefaultView(k).Row, PriceNumII, ColCount, cols, NumDigital, BlockPriceIDs.Substring(1), PpriceNum)

                                                PriceNumII = PriceNumII + 1
                                            Next
                                        End If
                                    End If
                                Next
                                For Each rowPrice As DataRow In tbPrice.Rows
                                    If rowPrice("ISSHOW") = True Then
                                        InsertCopy(cell, tmpSheet, tmpHeadColName, PriceNumII, RowCount, FootRows, HeadRows, ColCount, False)

                                        ReportCommon.FillCellData(cell, tmpSheet, rowPrice, PriceNumII, ColCount, cols, NumDigital)
                                        PriceNumII = PriceNumII + 1
                                    End If
                                Next
                                PriceNumII = PriceNumII + 1
                                BlockPriceIDs = ""
                            End If
                        End If

                    Next
                    ' Sweeps every sheet row using the columns from the last FillCellData call.
                    ' Where the unit cell is blank, an amount cell holding exactly 100 is emptied.
                    For i As Integer = 0 To .GetRows(tmpSheet)
                        If .GetCellString(Rows(0), i, tmpSheet).Trim.Equals("") Then
                            For j = 1 To PpriceNum
                                If .GetCellDouble(Rows(j), i, tmpSheet) = 100.0 Then
                                    .SetCellString(Rows(j), i, tmpSheet, "")
                                End If
                            Next
                        End If
                    Next
                End With

            Catch ex As Exception
                System.Diagnostics.Debug.Write(ex.Message)
            Finally

            End Try
            ' tmpHeadColName is never assigned directly here; only the InsertCopy calls can change
            ' it. When it is above zero, the first RowCount rows of sheet 0 are deleted.
            If tmpHeadColName > 0 Then
                cell.DeleteRow(1, RowCount, 0)
            End If

            WriteWorkSheet = True
            pb.Close()
            pb = Nothing
            Exit Try
        Catch ex As Exception
            System.Diagnostics.Debug.Write(ex.Message)
        Finally
            ' On the normal path pb is already Nothing, so this close only runs after an error.
            If Not pb Is Nothing Then pb.Close()
            _module.UnLockConnection()
        End Try
    End Function
    Public Overloads Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Returns True only when the option was missing or the dialog produced a different one.
    ''' Otherwise it returns False and nothing is saved.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean

        Dim oldOptionValue As Object = LoadOption()
        Dim frm As New frmReportProjPrice
        With frm
            ' On first use, mode 1 is preselected and Cancel is disabled, so the dialog always
            ' ends with values to save.
            If oldOptionValue Is Nothing Then
                .blnReport = True
                .btnCancel.Enabled = False

            Else

            End If
            .loadSet()


            .ShowDialog()
            Dim frmopt As New option_report.frm_option
            frmopt.report = frm.blnReport
            frmopt.dblprice = frm.dblPriceNum
            Dim newOption As Object
            newOption = frmopt
            '要将VB_MODULES自定义类型转换为object,否则oldOptionValue.Equals(newOption)
            If (oldOptionValue Is Nothing) OrElse Not oldOptionValue.Equals(newOption) Then
                SaveOption(newOption)
                SetReportFormat = True
            Else

            End If
        End With
    End Function
    ''' <summary>
    ''' Shared helper that expands brace placeholders in a block's header and bottom rows for one
    ''' price row. It returns the column of the first placeholder found in the last row that had
    ''' one, or 0 if no row had one. WriteWorkSheet passes that column on as ItemFooterCode.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As Business.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer) As Integer
        Dim tmpFootColName As String
        Dim FootCol As Integer
        Try
            Dim rowNo1 As Integer
            Dim strCell As String
            Dim i, j, MaxLen As Integer
            Dim strItem, strCell1, strItem1 As String
            Dim dt As DataTable
            Dim sql As String
            Dim strResult As String
            Dim strResult1 As String
            Dim rowDecode As DataRow
            Dim strCode As String
            ' Walks the header rows, then jumps to the bottom rows. For example, with RowHeadBegin
            ' 1, RowHeadEnd 4, RowBottonBegin 7 and RowBottonEnd 10, rows 1 to 4 and 7 to 10 are
            ' visited and rows 5 and 6 are skipped.
            For rowNo1 = RowHeadBegin To RowBottonEnd
                If rowNo1 = RowHeadEnd + 1 Then
                    rowNo1 = RowBottonBegin
                End If

                If rowNo1 = RowHeadEnd + 1 Then
                    '底部的公式不能在该处理
                    rowNo1 = RowBottonBegin
                End If
                With cell
                    '找{}关键字在列
                    For j = 1 To .GetCols(curSheet) - 1
                        strCell = .GetCellString(j, rowNo1, curSheet) & ""
                        strCell1 = strCell
                        If InStr(strCell, "{") > 0 And InStr(strCell, "}") > 0 And InStr(strCell, "{") < InStr(strCell, "}") Then
                            FootCol = j
                            Exit For
                        End If
                    Next

                    ' Only the columns up to FootCol are expanded. In each cell only the first
                    ' {...} is recognised.
                    For i = 1 To FootCol
                        strCell = .GetCellString(i, rowNo1, curSheet) & ""
                        strCell1 = strCell
                        If InStr(strCell, "{") > 0 And InStr(strCell, "}") > 0 And InStr(strCell, "{") < InStr(strCell, "}") Then
                            ' InStr is 1-based and Substring is 0-based, hence the -1. For "See
                            ' {DECODE}." this yields "{DECODE}".
                            strItem1 = strCell.Substring(InStr(strCell, "{") - 1, InStr(strCell, "}") - InStr(strCell, "{") + 1)
                            strItem = strItem1
                            ' {deunit} is matched in any letter case. The braces are stripped to
                            ' give the column name read from dtRow.
                            If strItem.ToUpper = "{deunit}".ToUpper Then
                                strCell = Replace(strCell, strItem, dtRow(strItem.Substring(1, strItem.Length - 2)), 1, -1, 0)
                            ElseIf strItem.ToUpper = "{DECODE}" Then
                                sql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                                " where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql).Tables(0)
                                strResult = ""
                                For Each rowDecode In dt.Rows '相当于rptItemEquipDes
                                    strCode = Trim(rowDecode(0))
                                    strResult = strResult & "," & strCode
                                Next
                                If Len(strResult) > 0 Then strResult = Right(strResult, strResult.Length - 1)
                                strCell = Replace(strCell, strItem, strResult, 1, -1, 0)

                            ElseIf strItem = "{DECODEANDNUM}" Then
                                sql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                               " where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")

                                dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql).Tables(0)
                                For Each rowDecode In dt.Rows '相当于rptItemEquipDes
                                    strCode = Trim(rowDecode(0))
                                    strResult1 = strResult1 & "," & strCode & "*" & Val(Trim(rowDecode(1) & ""))
                                Next
                                If Len(strResult1) > 0 Then strResult1 = Right(strResult1, strResult1.Length - 1)
                                strCell = Replace(strCell, strItem, strResult1, 1, -1, 0)
                            End If
                        End If
                        ' A cell is written back only when a replacement changed its text.
                        If strCell1 = strCell Then
                        Else
                            .SetCellString(i, rowNo1, curSheet, strCell)
                        End If
                    Next
                End With
            Next
            ReportFillHeadBottonOther = FootCol
        Catch ex As Exception
            System.Diagnostics.Debug.Write(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes the template fields of one data row into sheet row curRow. It returns the column
    ''' indexes of unit (slot 0) and of amount, amount_2 and so on (slots 1 to PpriceNum), with -1
    ''' where a column is absent. An error stops the fill but the array is still returned.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled As String(), ByVal intNumDigital As Integer(), ByVal PriceID As String, ByVal PpriceNum As Integer) As Integer()
        Dim strField As String
        Dim PrjPriceValue As Decimal
        Dim stFormaTStr As String
        Dim j As Integer
        Dim i As Integer
        Dim N, strDefine As String
        Dim rows(PpriceNum + 1) As Integer
        For i = 0 To PpriceNum
            rows(i) = -1
        Next

        Try
            With cell
                For j = 1 To ColCount
                    ' Template field names are wrapped in one character on each side, such as
                    ' "{name}", which is stripped to "name". Names of two characters or fewer are
                    ' ignored.
                    If strFiled(j).Length > 2 Then
                        strField = strFiled(j).Substring(1, strFiled(j).Length - 2)
                        If strField = "unit" Then
                            rows(0) = j
                        End If
                        '数量

                        If strField = "amount" Then
                            rows(1) = j
                        End If
                        If strField.StartsWith("amount") And strField <> "amount" Then
                            ' The slot comes from the last character only. "{amount_2}" gives
                            ' "amount_2", so rows(2) is set; this works for slots 2 to 9.
                            rows(CInt(strField.Substring(strField.Length - 1))) = j
                        End If


                        If strField = "memo" Then
                            ' The memo query runs once per report run. Later rows only change the
                            ' view filter.
                            If dtMemo Is Nothing Then
                                N = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A " & _
                                " , ProjPriceAndRation B , (select gljcode,name from PriceManual " & _
                                " union select gljcode,name from priceMaterial " & _
                                " union select gljcode,name from pricemachine " & _
                                " union select  gljcode,name from priceassort" & _
                                " union select Pricecode gljcode,name from ProjPrice " & _
                                "where pricesort=4) as C" & _
                                " where a.rationid=b.rationid  and a.memo<>'' " & _
                                "and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                dtMemo = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, N).Tables(0)
                            End If
                            ' Keeps memos for this block's price ids whose resource name matches
                            ' the row's name. Single quotes are doubled for the filter expression,
                            ' and only the first match is written.
                            dtMemo.DefaultView.RowFilter = "priceid in (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(j, curRow, curSheet, dtMemo.DefaultView.Item(0).Row("memo"))
                            End If
                        Else
                            ' Null fields are skipped, so the template cell keeps whatever it
                            ' held.
                            If DtRow(strField) Is DBNull.Value Then

                            ElseIf IsNumeric(DtRow(strField)) And intNumDigital(j) > 0 Then


                                ' Zero is not written and leaves the cell empty.
                                If DtRow(strField) <> 0 Then
                                    PrjPriceValue = DtRow(strField)

                                    ' With 2 digits the format is "#.00", so 12.3456 becomes
                                    ' "12.35" and then 12.35. Numbers are written as doubles, not
                                    ' text.
                                    stFormaTStr = New String("0"c, intNumDigital(j))
                                    PrjPriceValue = Format(PrjPriceValue, "#." & stFormaTStr)

                                    .SetCellDouble(j, curRow, curSheet, CDbl(PrjPriceValue))
                                End If
                            Else
                                ' Non-numeric values, and numeric fields whose column has no digit
                                ' setting, are written as text.
                                strDefine = DtRow(strField)
                                .SetCellString(j, curRow, curSheet, strDefine)
                            End If

                        End If

                    End If
                Next
            End With
        Catch ex As Exception
            System.Diagnostics.Debug.Write(ex.Message)
        End Try
        Return rows
    End Function

    '将同一张凭证的price和ration信息转入同一个表格中，形成具有总回的新的数据集

    Public Function getSpecialTable(ByVal PpriceNum As Short, ByVal tbArray() As DataTable, ByVal isfrm As Boolean) As DataTable
        ' Merges the tables of one block into tbArray(0) and returns it. For PpriceNum 3 it adds
        ' amount_2, total_2, amount_3 and total_3, and the data of slot i goes into amount_(i+1)
        ' and total_(i+1). Slot 0 keeps its own amount and total columns. tbArray(0) must not be
        ' Nothing.
        Dim cl As DataColumn
        Dim i, j As Integer
        For i = 1 To PpriceNum - 1
            cl = New DataColumn("amount_" & (i + 1), System.Type.GetType("System.Decimal"), "")
            tbArray(0).Columns.Add(cl)
            cl = New DataColumn("total_" & (i + 1), System.Type.GetType("System.Decimal"), "")
            tbArray(0).Columns.Add(cl)
        Next
        ' Merging stops at the first empty slot, which only happens in the final, partly filled
        ' block.
        For i = 1 To PpriceNum - 1
            If tbArray(i) Is Nothing Then
                Exit For
            End If
            For j = 0 To tbArray(i).Rows.Count - 1
                ChangeORinsertRows(i, tbArray(i).Rows(j), tbArray(0), isfrm)
            Next

        Next

        Return tbArray(0)

    End Function
    '相同工料机要合并到一行,不同则增加一行，其中pricenumid为循环中的id
    Public Sub ChangeORinsertRows(ByVal PpricenumID As Integer, ByVal dtRow As DataRow, ByRef tbArray As DataTable, ByVal isfrm As Boolean)
        ' Rows are matched by name, and the first match takes this slot's amount and total. An
        ' unmatched row is added only for ration tables (isfrm False); for price tables it is
        ' dropped.
        For i As Integer = 0 To tbArray.Rows.Count - 1
            If dtRow("name").Equals(tbArray.Rows(i)("name")) Then
                tbArray.Rows(i)("amount_" & (PpricenumID + 1)) = dtRow("amount")
                tbArray.Rows(i)("total_" & (PpricenumID + 1)) = dtRow("total")
                ' Marks the row unchanged after the slot values are set.
                tbArray.Rows(i).AcceptChanges()
                Exit Sub
            End If
        Next
        If Not isfrm Then
            Dim nRow As DataRow
            nRow = tbArray.NewRow
            nRow("ID") = dtRow("ID")
            nRow("UserCode") = dtRow("UserCode")
            nRow("name") = dtRow("name")
            nRow("unit") = dtRow("unit")
            nRow("amount_" & (PpricenumID + 1)) = dtRow("amount")
            nRow("price") = dtRow("price")
            nRow("total_" & (PpricenumID + 1)) = dtRow("Total")
            nRow("Custom") = dtRow("Custom")
            nRow("GljSort") = dtRow("GljSort")
            ' New rows with unit "%" go to the end of the table, and all other new rows go to the
            ' top, so percentage lines end up last.
            If "%".Equals(dtRow("unit")) Then
                tbArray.Rows.Add(nRow)

            Else
                tbArray.Rows.InsertAt(nRow, 0)
            End If
        End If

    End Sub

    Public Sub changedrow(ByVal PpricenumID As Integer, ByRef dtRow As DataRow)

    End Sub

End Class
