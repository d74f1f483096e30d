' Prints the installation unit price analysis report into a Cell workbook, with a set number of
' prices side by side on each page. WriteWorkSheet reads the stored options, showing the
' SetReportFormat dialog first when none exist. It then runs the PR_Report_ProjPrice procedure and
' groups its rows into pages of dblprice prices. For each page, getSpecialTable and
' ChangeORinsertRows merge the per-price cost tables into one table with amount_N and total_N
' columns. ReportFillHeadBottonOther fills the header and footer placeholders, and FillCellData
' writes the body rows. The dtMemo field caches the memo lookup for one WriteWorkSheet run, which
' resets it at the start.
Imports Business.DataAccess.PrjReport.ReportClass
Imports Business.Dialog.EngineePrice
Imports VbLibrary.DataLayer
Imports Business
Public Class ReportProjPrice
    Inherits ReportBase
    ''' <summary>
    ''' Loaded lazily by FillCellData on the first "memo" column and reused for every later row of
    ''' the same run.
    ''' </summary>
    Private dtMemo As DataTable '备注分析表

    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub
    '使用此标记, 是要打印的校审表
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            '数据库中的名称
            Return "3.12_浙江、安装工程单价分析表"
        End Get
    End Property
    '打印排序名称, 如果为空, 则按系统默认顺序显示
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property
    '模板文件名
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_安装工程单价分析表.cll"
        End Get
    End Property
    '打印报表到cell, cell.sheet[beginSheetIndex-endSheetIndex] 打印报表
    '返回是否成功
    '如有选项,打印前选项自动读入
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Dim method As String
        Dim report As Short
        Dim dblprice As Short
        Dim rowcounts As Integer
        Dim nHy As Integer
        Dim k As Integer
        Dim CodeColIndex As Integer
        Dim CurSheet As Short
        Dim colheaderbegin As Integer
        Dim rowbegin As Integer
        Dim rowend As Integer
        Dim strField() As String
        Dim IntNumDigital() As Integer
        Dim intDj As Integer
        Dim i As Integer
        Dim m_dr() As DataRow
        Dim dt As DataTable
        Dim myOption As option_report.frm_option
        Dim frm As frmReportPB = Nothing
        ' LockConnection here is paired with UnLockConnection in the Finally block, so the
        ' connection is released even when an exception leaves the method.
        Try
            _module.LockConnection()

            CurSheet = 1

            Me.dtMemo = Nothing
            ' The default of 2 is replaced by the stored option value a few lines below.
            dblprice = 2
            ' When no option has been saved yet, the format dialog is shown first and the option
            ' is read again, so the report never runs without settings.
            Dim obj As Object = Me.LoadOption
            If obj Is Nothing Then
                Me.SetReportFormat()
                obj = Me.LoadOption()
            End If

            ' A stored object of another type would throw here, ending in the outer Catch with the
            ' default False result.
            myOption = DirectCast(obj, option_report.frm_option)
            If myOption.report Then
                report = 1
            End If
            dblprice = myOption.dblprice

            ' VB array bounds are upper indexes, so each of these arrays has dblprice+1 slots, and
            ' only the first dblprice are filled per page.
            Dim dtCost(dblprice) As DataTable
            Dim dtCostChanged(dblprice) As DataTable
            m_dr = New DataRow(dblprice) {}
            Dim intFillCellpos(dblprice + 1) As Integer

            Dim i_j As Integer

            frm = New frmReportPB
            frm.Show()

            ' The report flag is the first procedure argument. With report = 1 every returned row
            ' starts its own price block, and with 0 repeated price ids are merged.
            method = " exec PR_Report_ProjPrice  " & report & ",'',2"
            dt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, method).Tables(0)

            ' Errors while filling the sheet are only written to debug output. The template rows
            ' are still deleted, the progress form closed and True returned.
            Try
                nHy = 1
                Dim beginRow As Integer, m As Integer
                CodeColIndex = 0

                With cell
                    CurSheet = beginSheetIndex
                    ' Apart from CodeColIndex being set to 0 above, rowbegin, rowend,
                    ' colheaderbegin, strField and IntNumDigital get values only through this
                    ' call. Everything below depends on the template layout read here.
                    ReportGetTableProperty(cell, CurSheet, rowbegin, rowend, CodeColIndex, colheaderbegin, strField, IntNumDigital, True)

                    frm.setPB(dt.Rows.Count, 0)
                    Dim dtArrayList As New ArrayList
                    Dim NewTable As Boolean = True
                    Dim tbhashtb As New Hashtable
                    Dim arryCount As Integer = 0
                    Dim PagePriceIDs As String = ""
                    For rowIndex As Integer = 0 To dt.Rows.Count - 1
                        Dim dtRow As DataRow = dt.Rows(rowIndex)
                        ' A True result from PBAdd ends the loop early, and pages already written
                        ' stay on the sheet.
                        If frm.PBAdd(1) Then Exit For
                        Dim PriceID As Integer = dtRow("priceid")
                        If report = 0 Then
                            ' In merged mode a price id seen before adds no new block, but its row
                            ' can still flush the last page when it is the final row.
                            If dtArrayList.Contains(PriceID) = True Then
                                NewTable = False
                            Else
                                dtArrayList.Add(PriceID)
                                NewTable = True
                            End If
                        Else
                            NewTable = True
                        End If
                        ' Including the final row flushes a partly filled page. For example, with
                        ' dblprice 2 and three distinct prices, page one is written after the
                        ' second price and page two after the third.
                        If NewTable Or rowIndex = dt.Rows.Count - 1 Then
                            If NewTable Then
                                ' A fresh hashtable is created for each price, so the body loop
                                ' later reads the hashtable of the last price added to the page.
                                tbhashtb = New Hashtable
                                Dim dtResult As DataTable
                                Dim dtResultChanged As DataTable
                                Dim FeeSortID As Integer = dtRow("FeesortId")
                                Dim bll As New PriceAbalyseReport
                                bll.TheModule = _module
                                bll.FeeSortID = FeeSortID
                                ' The dtResult, dtResultChanged and tbhashtb passed here are what
                                ' get stored in the page slots below. dtResult supplies the group
                                ' rows and dtResultChanged the detail rows.
                                bll.GenPriceReportTable(PriceID, dtResult, dtResultChanged, tbhashtb)
                                dtCost(arryCount) = dtResult
                                dtCostChanged(arryCount) = dtResultChanged
                                m_dr(arryCount) = dtRow
                                arryCount = arryCount + 1
                                ' The list keeps a leading comma; Substring(1) strips it before it
                                ' is used as a filter list, for example ",12,15" becomes "12,15".
                                PagePriceIDs = PagePriceIDs & "," & PriceID
                            End If

                            ' arryCount is reset first because the page slots are reused for the
                            ' next page as soon as this one is written.
                            If arryCount = dblprice Or (rowIndex = dt.Rows.Count - 1 And arryCount > 0) Then

                                arryCount = 0
                                ' Both merges modify the first slot's table in place. The group
                                ' table (True) only gains columns for rows it already has, while
                                ' the detail table (False) also gains rows found only in later
                                ' prices.
                                Dim dtrsType As DataTable = getSpecialTable(dblprice, dtCost, True)
                                Dim dtrsData As DataTable = getSpecialTable(dblprice, dtCostChanged, False)
                                For i_j = 0 To dblprice - 1
                                    dtCost(i_j) = Nothing
                                    dtCostChanged(i_j) = Nothing
                                Next
                                ' InsertCopy is called with -1 and True for the page block here,
                                ' and later with the current row and False for each body row.
                                InsertCopy(cell, CurSheet, intDj, -1, rowbegin, rowend, colheaderbegin, CodeColIndex, True)
                                beginRow = 0

                                For k = 0 To dblprice - 1
                                    ' An empty slot means the page is short. The header area right
                                    ' of the last filled placeholder column is cleared and the
                                    ' remaining slots are skipped. Clearing errors are ignored.
                                    If m_dr(k) Is Nothing Then
                                        Try
                                            cell.ClearArea(beginRow + 1, intDj * rowbegin + 1, .GetCols(CurSheet) - 1, intDj * rowbegin + colheaderbegin - 2, CurSheet, 1)
                                        Catch ex As Exception

                                        End Try
                                        Exit For
                                    End If
                                    ' The returned placeholder column becomes beginRow. It is
                                    ' passed to ReportFillHeadBotton_1 and gives the start column
                                    ' for clearing an empty slot on the next pass.
                                    beginRow = ReportFillHeadBottonOther(_module, cell, CurSheet, m_dr(k), intDj * rowbegin + 1, _
                                          intDj * rowbegin + colheaderbegin, intDj * rowbegin + colheaderbegin _
                                          + rowend, (intDj + 1) * rowbegin)
                                    ReportFillHeadBotton_1(_module, cell, CurSheet, m_dr(k), intDj * rowbegin + 1, _
                                            intDj * rowbegin + colheaderbegin, intDj * rowbegin + colheaderbegin _
                                            + rowend, (intDj + 1) * rowbegin, beginRow)

                                Next
                                ' The header rows are cleared so that a short final page cannot
                                ' reuse rows from the page before it.
                                For m = 0 To dblprice - 1
                                    m_dr(m) = Nothing
                                Next
                                ' Body rows start right after the header block.
                                rowcounts = intDj * rowbegin + colheaderbegin

                                .ClearArea(1, rowcounts, CodeColIndex, rowcounts + rowend - 1, CurSheet, 1)

                                '价格表
                                For Each row As DataRow In dtrsType.Rows
                                    ' Only group rows flagged ISSHOW are printed. Their detail
                                    ' rows are picked by the GljSort values stored for the group
                                    ' name in the hashtable.
                                    If row("ISSHOW") = True Then
                                        Dim rationids As String
                                        ' A missing key returns Nothing, and VB treats Nothing as
                                        ' equal to "", so groups without an entry are skipped.
                                        rationids = tbhashtb(row("name"))
                                        If rationids <> "" Then
                                            dtrsData.DefaultView.RowFilter = "GljSort in (" & rationids & ")"
                                            For rowCurrentIndex As Integer = 0 To dtrsData.DefaultView.Count - 1
                                                InsertCopy(cell, CurSheet, intDj, rowcounts, rowbegin, rowend, colheaderbegin, CodeColIndex, False)
                                                ' Each detail row gets a copied template row. The
                                                ' returned column positions are kept for the cleanup
                                                ' pass after the loop.
                                                intFillCellpos = FillCellData(cell, CurSheet, dtrsData.DefaultView.Item(rowCurrentIndex).Row, rowcounts, CodeColIndex, _
                                                            strField, IntNumDigital, PagePriceIDs.Substring(1), dblprice)
                                                rowcounts = rowcounts + 1
                                            Next
                                        End If

                                    End If

                                Next

                                ' The shown fee rows are written after all shown groups, one sheet
                                ' row each.
                                For Each row As DataRow In dtrsType.Rows
                                    '子目
                                    If row("ISSHOW") = True Then
                                        InsertCopy(cell, CurSheet, intDj, rowcounts, rowbegin, rowend, colheaderbegin, CodeColIndex, False)
                                        ReportCommon.FillCellData(cell, CurSheet, row, rowcounts, CodeColIndex, strField, IntNumDigital)
                                        rowcounts = rowcounts + 1
                                    End If

                                Next
                                ' One extra row is left blank between pages, and the price id list
                                ' is cleared for the next page.
                                rowcounts = rowcounts + 1
                                PagePriceIDs = ""
                            End If
                        End If
                    Next


                    ' Cleanup pass over all sheet rows. The column positions come from the last
                    ' FillCellData call, where index 0 is the unit column and 1 to dblprice are
                    ' the amount columns.
                    For Index As Integer = 0 To .GetRows(CurSheet)

                        If .GetCellString(intFillCellpos(0), Index, CurSheet).Trim.Equals("") Then
                            For i = 1 To dblprice
                                ' On rows with a blank unit, an amount of exactly 100 is blanked,
                                ' so 100 is kept only where a unit is shown.
                                If .GetCellDouble(intFillCellpos(i), Index, CurSheet) = 100 Then
                                    .SetCellString(intFillCellpos(i), Index, CurSheet, "")
                                End If
                            Next
                        End If
                    Next
                End With
            Catch ex As Exception
                Debug.Write(ex.Message)
            End Try
            ' intDj is the multiplier InsertCopy and the offsets above use. The template rows are
            ' removed only when it is positive.
            If intDj > 0 Then cell.DeleteRow(1, rowbegin, 0) '删除模版行数
            Dim isReadonly As Boolean = True
            frm.Close()
            frm = Nothing

            ' True is returned only when the method reaches this point. An exception in the outer
            ' Try falls to the Catch and returns the default False.
            Return isReadonly

        Catch ex As Exception
        Finally
            _module.UnLockConnection()
            ' The form is closed again here only if it was not already closed and set to Nothing
            ' above.
            If frm IsNot Nothing Then frm.Close()
        End Try

    End Function
    ''' <summary>
    ''' Returning True tells the base class that this report has a format dialog.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get

    End Property
    ''' <summary>
    ''' Shows the price-count and report-mode dialog and saves the choice. It returns True only when
    ''' an option was saved, either because none existed or because Equals reports a difference;
    ''' otherwise it returns False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim obj As Object = Me.LoadOption
        Dim frm As New frmReportProjPrice
        With frm
            If obj Is Nothing Then
                ' On first use the report flag defaults to True and Cancel is disabled, so the
                ' user has to confirm a setting.
                .blnReport = True
                .btnCancel.Enabled = False
            End If
            .loadSet()
            .ShowDialog()
            Dim temp As Object = New option_report.frm_option
            With CType(temp, option_report.frm_option)
                .report = frm.blnReport
                .dblprice = frm.dblPriceNum
            End With
            If obj Is Nothing OrElse Not obj.Equals(temp) Then
                Me.SaveOption(temp)
                Return True
            End If
        End With
    End Function

    ''' <summary>
    ''' Fills the {…} placeholders in the header and footer rows of one price block. The body rows
    ''' between RowHeadEnd and RowBottonBegin are skipped. It returns the column of the first
    ''' placeholder found in the most recent row that had one, or 0 if no row had one.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, _
       ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, _
       ByVal RowBottonEnd As Integer) As Integer
        Dim RowAdded As Integer = 0
        Dim strCodes As String
        Dim strValue As String
        Dim i, curRow, curCol, KSCol, JJCol As Integer

        Dim strRationCodes As String
        Dim dt As DataTable
        Dim memo As String = ""
        Dim memoNum As String = ""
        Dim sql As String
        Dim row As DataRow
        Dim curStr As String
        Try
            With cell
                For curRow = RowHeadBegin To RowBottonEnd
                    ' Once the header is done the row jumps to the footer start, so body rows are
                    ' never touched.
                    If curRow = RowHeadEnd + 1 Then curRow = RowBottonBegin
                    If curRow = RowHeadEnd + 1 Then curRow = RowBottonBegin
                    ' Only the first placeholder column is found here. The second loop rewrites
                    ' columns 1 through that column, so placeholders further right in the row are
                    ' not filled.
                    For curCol = 1 To .GetCols(curSheet) - 1
                        strCodes = .GetCellString(curCol, curRow, curSheet) & ""
                        strValue = strCodes
                        If InStr(strCodes, "{") > 0 And InStr(strCodes, "}") > 0 And InStr(strCodes, "{") < InStr(strCodes, "}") Then
                            RowAdded = curCol
                            Exit For
                        End If
                    Next


                    For curCol = 1 To RowAdded

                        strCodes = .GetCellString(curCol, curRow, curSheet) & ""
                        strValue = strCodes
                        If InStr(strCodes, "{") > 0 And InStr(strCodes, "}") > 0 And InStr(strCodes, "{") < InStr(strCodes, "}") Then
                            ' InStr is 1-based and Substring is 0-based. For "x{deunit}", the
                            ' brace positions are 2 and 9, giving Substring(1, 8) = "{deunit}".
                            curStr = strCodes.Substring(InStr(strCodes, "{") - 1, InStr(strCodes, "}") - InStr(strCodes, "{") + 1)
                            If curStr.ToUpper = "{deunit}".ToUpper Then
                                ' Only {deunit} is matched case-insensitively. Its value is the
                                ' DataRow column named by the text inside the braces.
                                strCodes = Replace(strCodes, curStr, dtRow(curStr.Substring(1, curStr.Length - 2)))
                            ElseIf curStr.ToUpper = "{DECODE}" Then
                                sql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where " _
                                & "  a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql).Tables(0)
                                ' The ration codes of this price are joined with commas. For codes
                                ' A1 and B2, the text ",A1,B2" is built and the leading comma is
                                ' dropped to give "A1,B2".
                                For Each row In dt.Rows
                                    strRationCodes = Trim(row(0))
                                    memo = memo & "," & strRationCodes
                                Next
                                If memo.Length > 0 Then
                                    memo = Strings.Right(memo, memo.Length - 1)
                                End If
                                strCodes = Replace(strCodes, curStr, memo)

                            ElseIf curStr = "{DECODEANDNUM}" Then
                                sql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where " _
                                & "  a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql).Tables(0)
                                For Each row In dt.Rows
                                    strRationCodes = Trim(row(0))
                                    ' Each entry is code*amount, with Val turning an empty or
                                    ' non-numeric amount into 0. For example, A1 with amount 2.5
                                    ' gives "A1*2.5".
                                    memoNum = memoNum & "," & strRationCodes & "*" & Val(Trim(row(1) & ""))
                                Next
                                If memoNum.Length > 0 Then
                                    memoNum = Strings.Right(memoNum, memoNum.Length - 1)
                                End If
                                strCodes = Replace(strCodes, curStr, memoNum)
                            End If
                        End If
                        ' A cell is written back only when a placeholder was actually replaced.
                        If strValue <> strCodes Then
                            .SetCellString(curCol, curRow, curSheet, strCodes)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try
        Return RowAdded
    End Function
    ''' <summary>
    ''' Writes one body row by mapping each template column's field name, without its first and last
    ''' characters, to a DataRow column. It returns the column positions of the unit field (index 0)
    ''' and the amount fields (index 1 and up). Slots with no matching column stay -1.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, _
                           ByVal curRow As Integer, ByVal ColCount As Integer, _
                           ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As String, ByVal PpriceNum As Integer) As Integer()
        Dim strValue As String
        Dim dcValue As Decimal
        Dim Numvalue As String
        Dim curCol, i As Integer
        Dim intpos(PpriceNum + 1) As Integer
        Dim strFormat As String
        Dim strSql As String
        For i = 0 To PpriceNum
            intpos(i) = -1
        Next
        Try
            With cell
                For curCol = 1 To ColCount
                    If strFiled(curCol).Length > 2 Then
                        strValue = strFiled(curCol).Substring(1, strFiled(curCol).Length - 2)
                        If strValue = "unit" Then intpos(0) = curCol
                        If strValue = "amount" Then intpos(1) = curCol
                        If strValue.StartsWith("amount") And strValue <> "amount" Then
                            ' The slot is the last character of the field name, so amount_2 goes
                            ' to slot 2 and amount_3 to slot 3.
                            intpos(CInt(strValue.Substring(strValue.Length - 1))) = curCol
                        End If
                        If strValue = "memo" Then
                            ' The memo table is read once per report run and then only filtered.
                            ' The PriceID argument is the page's comma list of price ids.
                            If Me.dtMemo Is Nothing Then
                                strSql = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , " _
                                       & "(select gljcode,name from PriceManual  union select gljcode,name from priceMaterial  " _
                                       & "union select gljcode,name from pricemachine " _
                                       & " union select  gljcode,name from priceassort union select Pricecode gljcode,name from ProjPrice where pricesort=4) " _
                                       & "as C where a.rationid=b.rationid " _
                                       & " and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                Me.dtMemo = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)
                            End If
                            ' Single quotes in the name are doubled so the RowFilter string
                            ' literal stays valid. Only the first matching memo is written.
                            Me.dtMemo.DefaultView.RowFilter = "priceid in (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                            If Me.dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(curCol, curRow, curSheet, Me.dtMemo.DefaultView(0).Row("memo"))
                            End If
                            'N0.31 文件修改中数字值位数的保留
                        ElseIf DtRow(strValue) IsNot DBNull.Value Then
                            ' Numbers are rounded to the column's digits, and zero leaves the
                            ' cell blank. Example: 3.456 with 2 digits
                            ' is written as 3.46.
                            If IsNumeric(DtRow(strValue)) = True And intNumDigital(curCol) > 0 Then
                                If DtRow(strValue) <> 0 Then
                                    dcValue = DtRow(strValue)
                                    ' The digit count becomes the decimal part of the format. For
                                    ' example, 2 digits gives "#.00", and the formatted text is
                                    ' converted back to Decimal.
                                    strFormat = StrDup(intNumDigital(curCol), "0")
                                    dcValue = Format(dcValue, "#." & strFormat)
                                    .SetCellDouble(curCol, curRow, curSheet, dcValue)
                                End If
                            Else
                                ' Non-numeric values, and numbers in columns with no digit
                                ' setting, are written as plain text.
                                Numvalue = DtRow(strValue)
                                .SetCellString(curCol, curRow, curSheet, Numvalue)
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try
        Return intpos
    End Function
    ''' <summary>
    ''' Merges the tables of one page into the first one. It adds amount_N and total_N columns for
    ''' prices 2 through PpriceNum, then merges each later table until the first empty slot. For
    ''' example, with PpriceNum 3, the columns amount_2, total_2, amount_3 and total_3 are added.
    ''' The modified first table is returned.
    ''' </summary>
    Public Function getSpecialTable(ByVal PpriceNum As Int16, ByVal tbArray() As DataTable, ByVal isfrm As Boolean) As DataTable
        Dim col As DataColumn
        For intCount As Integer = 1 To PpriceNum - 1
            col = New DataColumn("amount_" & intCount + 1, Type.GetType("System.Decimal"), "")
            tbArray(0).Columns.Add(col)
            col = New DataColumn("total_" & intCount + 1, Type.GetType("System.Decimal"), "")
            tbArray(0).Columns.Add(col)
        Next
        For PpricenumID As Integer = 1 To PpriceNum - 1
            If tbArray(PpricenumID) Is Nothing Then
                Exit For
            End If
            For rowIndex As Integer = 0 To tbArray(PpricenumID).Rows.Count - 1
                ChangeORinsertRows(PpricenumID, tbArray(PpricenumID).Rows(rowIndex), tbArray(0), isfrm)
            Next
        Next

        Return tbArray(0)
    End Function
    ''' <summary>
    ''' Rows are matched by name. A match gets this price's amount and total in its numbered
    ''' columns. When isfrm is True, unmatched rows are dropped.
    ''' </summary>
    Public Sub ChangeORinsertRows(ByVal PpricenumID As Integer, ByVal dtRow As DataRow, ByRef tbArray As DataTable, ByVal isfrm As Boolean)
        For itype As Integer = 0 To tbArray.Rows.Count - 1
            If dtRow("name").Equals(tbArray.Rows(itype).Item("name")) Then
                tbArray.Rows(itype).Item("amount_" & CStr(PpricenumID + 1)) = dtRow("amount")
                tbArray.Rows(itype).Item("total_" & CStr(PpricenumID + 1)) = dtRow("total")
                ' AcceptChanges marks the updated row as unchanged.
                tbArray.Rows(itype).AcceptChanges()
                Exit Sub
            End If
        Next
        If isfrm = False Then
            Dim rlrow As DataRow = tbArray.NewRow
            rlrow.Item("ID") = dtRow("ID")
            rlrow.Item("UserCode") = dtRow("UserCode")
            rlrow.Item("name") = dtRow("name")
            rlrow.Item("unit") = dtRow("unit")
            rlrow.Item("amount_" & CStr(PpricenumID + 1)) = dtRow("amount")
            rlrow.Item("price") = dtRow("price")
            rlrow.Item("total_" & CStr(PpricenumID + 1)) = dtRow("Total")
            rlrow.Item("Custom") = dtRow("Custom")
            rlrow.Item("GljSort") = dtRow("GljSort")
            ' Percent rows are appended at the end. All other new rows are inserted at the top, so
            ' they end up in reverse order ahead of the rows already in the table.
            If "%".Equals(dtRow("unit")) Then
                tbArray.Rows.Add(rlrow)
            Else
                tbArray.Rows.InsertAt(rlrow, 0)
            End If

        End If
    End Sub
End Class
