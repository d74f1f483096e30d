' Fills one sheet of a cell-control report with a unit price analysis, writing one block per price
' row. WriteWorkSheet drives the work. It loads the saved report option, calling SetReportFormat
' first when none exists. It then builds a price list from a stored procedure plus pricesort 4
' rows. For each price it asks PriceAbalyseReport for a breakdown and writes the block through
' ReportCommon, ReportFillHeadBottonOther and this class's FillCellData. The dtMemo field caches a
' memo lookup that FillCellData shares across every row of one run. The module connection stays
' locked from the start of the fill until the final Finally.
Imports Business
Imports Business.DataAccess.PrjReport.ReportClass
Imports AxCELL50Lib
Imports VbLibrary.DataLayer

Public Class ReportProjPrice_Fundation_1
    Inherits ReportBase
    ''' <summary>
    ''' Rows of ration detail that have a non-blank memo, keyed by priceID and name. The first
    ''' FillCellData call that reaches a memo column loads it, and WriteWorkSheet clears it so each
    ''' run reads it again.
    ''' </summary>
    Private dtMemo As DataTable = Nothing
    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub
#Region "属性定义"
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.11、建筑工程单价分析表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_建筑工程单价分析表_1.cll"
        End Get
    End Property

    ''' <summary>
    ''' Only the sheet at beginSheetIndex is written; endSheetIndex is not read here.
    ''' </summary>
    Public Overloads Overrides Function WriteWorkSheet(ByVal cell As AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim f11 As frmReportPB = Nothing
        Try
            _module.LockConnection()
            '数量单位列位置
            Dim intColCount(2) As Integer
            ' Clearing the cache here forces FillCellData to re-query memos for this run instead
            ' of reusing rows from an earlier call.
            dtMemo = Nothing

            Dim intBeginCol, intTotalRowSpan, intBeginRow, i, intTableIndex As Integer
            Dim intEndRow As Integer
            Dim sTmp() As String '单元格的内容数组
            Dim nTmp() As Integer

            Dim MyOption As Object = LoadOption()
            ' With no saved option, SetReportFormat shows the setting dialog with Cancel disabled
            ' and saves the choice, so the second LoadOption is expected to return it.
            If MyOption Is Nothing Then
                SetReportFormat()
                MyOption = LoadOption()
            End If
            Dim option1 As option_report.frm_option = CType(MyOption, option_report.frm_option)
            ' strReport is 0 unless the option's report flag is set. It is passed as the
            ' procedure's first argument, and when 0 each priceid prints only once in the loop
            ' below.
            Dim strReport As Short
            If option1.report = True Then
                strReport = 1
            End If

            f11 = New frmReportPB
            f11.Show()

            Dim strsql As String
            Dim dtPrice As DataTable
            Dim dtPriceMain As DataTable

            '05/15/2007
            strsql = " exec PR_Report_ProjPrice  " & strReport & ",'',1"
            ' The first table of the procedure result is the base list of prices to print.
            dtPrice = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strsql).Tables(0)

            '只要工料机
            strsql = "SELECT c.pricecode as pricecode , " & _
                    " c.priceid,c.feesortID, ''as code, c.name,c.unit ,0 as amount,c.price ,c.constructplan , c.unit as deunit  " & _
                    " FROM   ItemFetchFeeSort A,  ProjPrice C " & _
                    " where   A.feesortid = c.feesortid  and c.pricesort=4 " & _
                    " order by c.pricecode "
            ' Columns are aliased to match dtPrice (empty code, amount 0, unit repeated as
            ' deunit), so these pricesort 4 rows are appended after the procedure rows and print
            ' last.
            dtPriceMain = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strsql).Tables(0)

            For i = 0 To dtPriceMain.Rows.Count - 1
                dtPrice.ImportRow(dtPriceMain.Rows(i))
            Next

            Dim ipriceCount As Integer

            ipriceCount = 1
            Try
                With cell
                    Dim shShIndex As Short
                    ' ReportGetTableProperty reads the template geometry and, per column, the
                    ' field tokens (sTmp) and digit counts (nTmp). Below, intBeginCol serves as
                    ' the row height of one block, and intEndRow serves as the column count for
                    ' ClearArea and FillCellData.
                    shShIndex = CShort(beginSheetIndex)
                    '对表头赋值操作
                    ReportCommon.ReportGetTableProperty(cell, shShIndex, intBeginCol, intTotalRowSpan, intEndRow, intBeginRow, sTmp, nTmp, True)
                    '设置进度条的信息
                    f11.setPB(dtPrice.Rows.Count, 0)

                    Dim alPriceId As New ArrayList
                    Dim bPrint As Boolean = True
                    For Each dr As DataRow In dtPrice.Rows
                        ' When PBAdd returns True the loop stops, and the blocks already written
                        ' stay on the sheet.
                        If f11.PBAdd(1) Then Exit For
                        Dim priceId As Integer = CInt(dr("priceid"))
                        If strReport = 0 Then
                            ' Example with strReport 0: if priceid 7 comes from both the procedure
                            ' and the appended rows, only its first occurrence gets a block.
                            If alPriceId.Contains(priceId) Then
                                bPrint = False
                            Else
                                alPriceId.Add(priceId)
                                bPrint = True
                            End If
                        Else
                            bPrint = True
                        End If
                        If bPrint = True Then

                            '补充工料机构成表
                            Dim dtSub As DataTable
                            Dim dtLimPriceDetail As DataTable
                            Dim pcodehash As New Hashtable
                            Dim printInedx As Integer
                            Dim feesortid As Integer = CInt(dr("FeesortId"))
                            Dim thisReportFunc As New Business.Dialog.EngineePrice.PriceAbalyseReport
                            thisReportFunc.TheModule = _module
                            thisReportFunc.FeeSortID = feesortid
                            ' The code below depends on this call to fill dtSub (rows with ISSHOW
                            ' and name), dtLimPriceDetail (rows with GljSort) and pcodehash (row
                            ' name to a GljSort list).
                            thisReportFunc.GenPriceReportTable(priceId, dtSub, dtLimPriceDetail, pcodehash)

                            '从第4行开始写单价表头，到第19行
                            ReportCommon.InsertCopy(cell, shShIndex, intTableIndex, -1, intBeginCol, intTotalRowSpan, intBeginRow, intEndRow, True)
                            ' Block rows are offset by intTableIndex * intBeginCol. Example: with
                            ' intTableIndex 1, intBeginCol 72, intBeginRow 19 and intTotalRowSpan
                            ' 53, the head spans rows 73 to 91 and the bottom starts and ends at
                            ' 144. This call runs first, so its marker replacements are already in
                            ' the cells when ReportFillHeadBotton reads them.
                            ReportFillHeadBottonOther(_module, cell, shShIndex, dr, intTableIndex * intBeginCol + 1, intTableIndex * intBeginCol + intBeginRow, intTableIndex * intBeginCol + intBeginRow + intTotalRowSpan, (intTableIndex + 1) * intBeginCol)
                            ReportCommon.ReportFillHeadBotton(_module, cell, shShIndex, dr, intTableIndex * intBeginCol + 1, intTableIndex * intBeginCol + intBeginRow, intTableIndex * intBeginCol + intBeginRow + intTotalRowSpan, (intTableIndex + 1) * intBeginCol)

                            ' Data rows start right after the head. ClearArea blanks the
                            ' template's data area across all columns, so only the rows written
                            ' below show.
                            printInedx = intTableIndex * intBeginCol + intBeginRow
                            .ClearArea(1, printInedx, intEndRow, printInedx + intTotalRowSpan - 1, shShIndex, 1)

                            For Each dr1 As DataRow In dtSub.Rows '从20行开始写数据，到72行
                                ' Only ISSHOW rows are printed. Each one gets a fresh template row
                                ' from InsertCopy before it is filled, and printInedx then moves
                                ' to the next row.
                                If dr1("ISSHOW") = True Then
                                    ReportCommon.InsertCopy(cell, shShIndex, intTableIndex, printInedx, intBeginCol, intTotalRowSpan, intBeginRow, intEndRow, False)
                                    ReportCommon.FillCellData(cell, shShIndex, dr1, printInedx, intEndRow, sTmp, nTmp)
                                    printInedx += 1
                                    ' A name missing from pcodehash gives Nothing, and in VB
                                    ' Nothing compares equal to "", so such a row adds no detail
                                    ' lines.
                                    Dim gljSort As String = CType(pcodehash(dr1("name")), String)

                                    If gljSort <> "" Then
                                        ' The hash value is placed verbatim inside IN (...), so it
                                        ' must be a comma list valid in a filter expression.
                                        ' intColCount keeps the unit and amount column positions
                                        ' from the last detail row written.
                                        dtLimPriceDetail.DefaultView.RowFilter = "GljSort in (" & gljSort & ")"
                                        For ii As Integer = 0 To dtLimPriceDetail.DefaultView.Count - 1
                                            ReportCommon.InsertCopy(cell, shShIndex, intTableIndex, printInedx, intBeginCol, intTotalRowSpan, intBeginRow, intEndRow, False)
                                            intColCount = FillCellData(cell, shShIndex, dtLimPriceDetail.DefaultView(ii).Row, printInedx, intEndRow, sTmp, nTmp, priceId)
                                            printInedx += 1
                                        Next
                                    End If
                                End If
                            Next
                            printInedx += 1
                        End If

                    Next
                    ' This post-pass scans every row. Where the unit column is blank and the
                    ' amount equals exactly 100, the amount cell is emptied. For example, a row
                    ' with no unit and amount 100 ends up with both cells blank.
                    For i = 0 To .GetRows(shShIndex)
                        If .GetCellString(intColCount(0), i, shShIndex).Trim().Equals("") And .GetCellDouble(intColCount(1), i, shShIndex) = 100 Then
                            .SetCellString(intColCount(1), i, shShIndex, "")
                        End If
                    Next

                End With
            Catch ex As Exception
                Debug.Write(ex.Message)
                Throw
            Finally
            End Try
            ' The delete runs only when intTableIndex is above 0. It removes rows starting at row
            ' 1, spanning the block height intBeginCol.
            If intTableIndex > 0 Then
                cell.DeleteRow(1, intBeginCol, beginSheetIndex)
            End If
            ' The result is set only after the whole fill. An exception thrown during the
            ' fill skips it and returns False.
            WriteWorkSheet = True
            f11.Close()
            f11 = Nothing
        Catch ex As Exception
        Finally
            _module.UnLockConnection()
            ' f11 is still set here only when an exception skipped the Close in the Try body.
            If Not f11 Is Nothing Then
                f11.Close()
            End If
        End Try
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            ' The format dialog is always offered for this report.
            NeedSetFormat = True
        End Get
    End Property
    ''' <summary>
    ''' On first use, blnReport defaults to True and Cancel is disabled, so a choice must be made.
    ''' The option is saved, and True returned, only when none existed or the new one differs by
    ''' Equals; otherwise the result stays False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim Myoption As Object = LoadOption()
        Dim thisOption As New frmReportProjPrice
        Dim newOption As Object
        With thisOption
            If Myoption Is Nothing Then
                .blnReport = True
                .btnCancel.Enabled = False
            Else
            End If
            .loadSet()
            .ShowDialog()
            Dim tmpOption As New option_report.frm_option
            tmpOption.report = thisOption.blnReport
            tmpOption.dblprice = thisOption.dblPriceNum
            newOption = tmpOption
        End With
        If Myoption Is Nothing OrElse Myoption.Equals(newOption) = False Then
            SaveOption(newOption)
            SetReportFormat = True
        Else
        End If
    End Function
#End Region
#Region "单元格赋值"
    ''' <summary>
    ''' Scans the head rows and bottom rows, over columns 1 to GetCols - 1, and replaces the first
    ''' {...} marker in each cell. {deunit} matches in any case, but {DECODEANDNUM} must match
    ''' exactly. The result is always Nothing, and errors are only written to Debug.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As PrjModule, ByVal cell As AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        ReportFillHeadBottonOther = Nothing

        Try
            Dim j As Integer
            Dim i As Integer
            Dim strTmp As String
            With cell
                For j = RowHeadBegin To RowBottonEnd '头角
                    ' Example: with RowHeadEnd 19 and RowBottonBegin 72, the loop reaches 20,
                    ' jumps to 72 and skips rows 20 to 71.
                    If j = RowHeadEnd + 1 Then
                        j = RowBottonBegin '跳过中间项
                    End If
                    For i = 1 To .GetCols(curSheet) - 1
                        strTmp = .GetCellString(i, j, curSheet) & ""
                        Dim mystr As String = strTmp
                        If InStr(strTmp, "{") > 0 And InStr(strTmp, "}") > 0 And InStr(strTmp, "{") < InStr(strTmp, "}") Then
                            ' Example: for "A{DECODE}B", { is at 2 and } at 9, so Substring(1, 8)
                            ' yields "{DECODE}". Only the first brace pair in a cell is handled.
                            Dim allmemo As String = strTmp.Substring(InStr(strTmp, "{") - 1, InStr(strTmp, "}") - InStr(strTmp, "{") + 1)
                            If allmemo.ToUpper() = "{deunit}".ToUpper Then
                                ' The brace-stripped marker is used as the column name, so
                                ' {deunit} reads dtRow("deunit").
                                strTmp = Replace(strTmp, allmemo, dtRow(allmemo.Substring(1, allmemo.Length - 2)))
                            ElseIf allmemo.ToUpper() = "{DECODE}" Then
                                Dim strSql As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                                        " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                Dim dtRation As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
                                Dim strTmp1 As String = ""
                                Dim ndrRation1 As DataRow
                                For Each ndrRation1 In dtRation.Rows
                                    Dim tempStr As String = Trim(ndrRation1(0))
                                    strTmp1 = strTmp1 & "," & tempStr
                                Next
                                ' Drops the leading comma, turning ",A1,B2" into "A1,B2". With no
                                ' rations, the marker is replaced by an empty string.
                                If strTmp1.Length > 0 Then
                                    strTmp1 = Microsoft.VisualBasic.Strings.Right(strTmp1, strTmp1.Length - 1)
                                End If
                                strTmp = Replace(strTmp, allmemo, strTmp1)
                            ElseIf allmemo = "{DECODEANDNUM}" Then
                                Dim strSql As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                                        " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                Dim dtRation As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
                                Dim strTmp1 As String = ""
                                Dim ndrRation1 As DataRow
                                For Each ndrRation1 In dtRation.Rows
                                    Dim tempStr As String = Trim(ndrRation1(0))
                                    ' Val turns an amount of "2.5" into 2.5 and a null into 0,
                                    ' giving entries such as "A1*2.5".
                                    strTmp1 = strTmp1 & "," & tempStr & "*" & Val(Trim(ndrRation1(1) & ""))
                                Next
                                If strTmp1.Length > 0 Then
                                    strTmp1 = Microsoft.VisualBasic.Strings.Right(strTmp1, strTmp1.Length - 1)
                                End If
                                strTmp = Replace(strTmp, allmemo, strTmp1)
                            End If
                        End If
                        ' Writes back only cells whose text actually changed.
                        If mystr <> strTmp Then
                            .SetCellString(i, j, curSheet, strTmp)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For columns 1 to ColCount, each template token has its first and last characters stripped
    ''' ("{name}" becomes "name"), and tokens of two characters or fewer are skipped. Returns the
    ''' positions of the unit and amount columns, each -1 when absent.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer) As Integer()
        Dim intColCount(2) As Integer
        intColCount(0) = -1
        intColCount(1) = -1
        Try
            Dim i As Integer
            With cell
                For i = 1 To ColCount
                    If (strFiled(i).Length > 2) Then
                        Dim sField As String = (strFiled(i)).Substring(1, strFiled(i).Length - 2)
                        If sField = "unit" Then intColCount(0) = i
                        If sField = "amount" Then intColCount(1) = i
                        If sField = "memo" Then
                            If dtMemo Is Nothing Then
                                ' Collects names from the four price tables and the pricesort 4
                                ' ProjPrice rows, and keeps only ration detail with a non-blank
                                ' memo.
                                Dim strSql As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B ," & _
                                " (select gljcode,name from PriceManual  union select gljcode,name from priceMaterial  union select gljcode,name from pricemachine " & _
                                    " union select  gljcode,name from priceassort union select Pricecode gljcode,name from ProjPrice where pricesort=4)" & _
                                    " as C where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                dtMemo = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)

                            End If
                            ' Single quotes in the name are doubled for the filter expression; the
                            ' first matching memo is written.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(i, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                            End If
                        ElseIf Not DtRow(sField) Is DBNull.Value Then
                            ' A numeric value with a digit count above 0 is written only when
                            ' it is not 0, so zero leaves the cell blank.
                            If IsNumeric(DtRow(sField)) And intNumDigital(i) > 0 Then
                                If DtRow(sField) <> 0 Then
                                    Dim num As Decimal = CDec(DtRow(sField))
                                    Dim mystr As String
                                    mystr = New String("0"c, intNumDigital(i))
                                    ' The value is rounded to the column's digit count. With 2
                                    ' digits, 3.456 formats as "3.46" and converts back to 3.46
                                    ' before it is written as a double.
                                    num = Format(num, "#." & mystr)
                                    .SetCellDouble(i, curRow, curSheet, CType(num, Double))
                                End If
                            Else
                                ' Non-numeric values, and numeric ones whose column has a digit
                                ' count of 0, are written as text.
                                Dim strTmp As String = DtRow(sField)
                                .SetCellString(i, curRow, curSheet, strTmp)
                            End If
                        Else

                        End If
                    End If
                Next
            End With

        Catch ex As Exception
            ' Columns filled before the error keep their values, and the returned positions
            ' reflect only the columns reached.
            System.Diagnostics.Debug.Write(ex.Message)
        End Try
        Return intColCount
    End Function
#End Region
End Class
