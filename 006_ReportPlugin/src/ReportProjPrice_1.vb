' Builds the unit-price analysis report for installation work in a spreadsheet cell control, with
' one template block filled per price row from a stored procedure. WriteWorkSheet loads the saved
' report option, opening the SetReportFormat dialog first if none exists. It then queries the
' price rows and, for each price, copies a template block, fills header and footer placeholders
' through ReportFillHeadBottonOther and ReportCommon.ReportFillHeadBotton, and writes component
' and detail rows. Detail rows go through this class's FillCellData, which caches a memo lookup in
' dtMemo; WriteWorkSheet resets that cache at the start of each run. The module connection is
' locked for the whole write and unlocked in Finally.
Option Strict Off
Option Explicit On
Imports Business
Imports Business.DataAccess.PrjReport
Imports Business.DataAccess.PrjReport.ReportClass
Imports VbLibrary.DataLayer


Public Class ReportProjPrice_1
    Inherits ReportBase
    ''' <summary>
    ''' Memo lookup table shared by WriteWorkSheet and FillCellData. Nothing means not loaded yet;
    ''' the first memo column filled during a run loads it, and later rows reuse it.
    ''' </summary>
    Private dtMemo As DataTable

    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.12、安装工程单价分析表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_安装工程单价分析表_1.cll"
        End Get
    End Property

    ''' <summary>
    ''' Each price uses one template block of HeadRow rows at offset sheet * HeadRow. The result is
    ''' True only when the fill reaches the end; an exception rethrown from the inner Try is caught
    ''' by the outer Catch and leaves the result False.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim frm As frmReportPB = Nothing
        Try
            _module.LockConnection()
            ' Holds the unit and amount column indexes returned by the last detail-row
            ' FillCellData call, which the cleanup loop after the price loop reads.
            Dim NumIndex(2) As Integer
            dtMemo = Nothing
            Dim option_obj As Object = LoadOption()
            ' With no saved option, the format dialog runs and saves one, so the second LoadOption
            ' gives a value for op.
            If option_obj Is Nothing Then
                SetReportFormat()
                option_obj = LoadOption()
            End If

            Dim op As option_report.frm_option = option_obj
            Dim blnIsReport As Short
            ' The report flag becomes 0 or 1 and is passed as the first argument of the procedure;
            ' it also decides below whether repeated price IDs are skipped.
            If op.report = True Then
                blnIsReport = 1
            Else
                blnIsReport = 0
            End If
            frm = New frmReportPB
            frm.Show()

            Dim sSql As String
            ' For example, a report flag of True gives " exec PR_Report_ProjPrice  1,'',2".
            sSql = " exec PR_Report_ProjPrice  " & blnIsReport & ",'',2"
            Dim dtMain As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sSql).Tables(0)

            Dim sheet As Integer
            Dim HeadRow As Integer
            Try
                With cell
                    '取单表属性，取填报头的字段名，类型，数字位数
                    Dim iCol As Integer, InsertRow As Integer, FootRow As Integer
                    Dim strField() As String
                    Dim NumDigital() As Integer
                    ' Reads the template layout from the sheet: header, footer and insert row
                    ' counts, column count, the field name for each column and its digit count.
                    ' strField and NumDigital are read from index 1 to iCol.
                    ReportCommon.ReportGetTableProperty(cell, beginSheetIndex, HeadRow, FootRow, iCol, InsertRow, strField, NumDigital, True)
                    Dim blnCanWrite As Boolean

                    ' The progress bar maximum is the price row count. Each row adds one step, and
                    ' a True return from PBAdd ends the loop.
                    frm.setPB(dtMain.Rows.Count, 0)

                    Dim dtPriceID As New ArrayList

                    blnCanWrite = True
                    For Each rtMainRow As DataRow In dtMain.Rows
                        If frm.PBAdd(1) = True Then Exit For
                        Dim lnPriceID As Integer = rtMainRow("priceid")
                        ' With the flag at 0, only the first row of each priceid is written. For
                        ' priceids 5, 5, 7, blocks are written for 5 and 7 only.
                        If blnIsReport = 0 Then
                            If dtPriceID.Contains(lnPriceID) Then
                                blnCanWrite = False
                            Else
                                dtPriceID.Add(lnPriceID)
                                blnCanWrite = True
                            End If
                        Else
                            blnCanWrite = True
                        End If

                        If blnCanWrite Then
                            Dim objNameDic As New Hashtable
                            Dim chrPrice As DataTable
                            Dim chrgljper As DataTable
                            Dim blFeeSortID As Integer = rtMainRow("FeesortId")

                            Dim price As New Business.Dialog.EngineePrice.PriceAbalyseReport
                            price.TheModule = _module
                            price.FeeSortID = blFeeSortID

                            ' The price table, the detail table and the name-to-sort map used
                            ' below all come from this call.
                            price.GenPriceReportTable(lnPriceID, chrPrice, chrgljper, objNameDic)

                            '------------部件标题---------------
                            ReportCommon.InsertCopy(cell, beginSheetIndex, sheet, -1, HeadRow, FootRow, InsertRow, iCol, True)
                            ' Row ranges for one block: with HeadRow 20, InsertRow 6, FootRow 4
                            ' and sheet 1, the header is rows 21 to 26 and the footer rows 30 to
                            ' 40. The custom placeholders are replaced before the shared ones.
                            ReportFillHeadBottonOther(_module, cell, beginSheetIndex, rtMainRow, _
                                                 sheet * HeadRow + 1, sheet * HeadRow + InsertRow, _
                                                 sheet * HeadRow + InsertRow + FootRow, (sheet + 1) * HeadRow)
                            ReportCommon.ReportFillHeadBotton(_module, cell, beginSheetIndex, rtMainRow, _
                                                    sheet * HeadRow + 1, sheet * HeadRow + InsertRow, _
                                                    sheet * HeadRow + InsertRow + FootRow, (sheet + 1) * HeadRow)


                            '----------------填入数据------------------
                            '清空原数据区域   
                            Dim BodyRow As Integer
                            BodyRow = sheet * HeadRow + InsertRow
                            ' Clears the FootRow rows that start at the body row, so template
                            ' sample values do not remain under the rows inserted next.
                            .ClearArea(1, BodyRow, iCol, BodyRow + FootRow - 1, beginSheetIndex, 1)
                            Dim drRow As DataRow
                            For Each drRow In chrPrice.Rows
                                '填入构件
                                If drRow("ISSHOW") = True Then
                                    ReportCommon.InsertCopy(cell, beginSheetIndex, sheet, BodyRow, HeadRow, FootRow, InsertRow, iCol, False)

                                    ReportCommon.FillCellData(cell, beginSheetIndex, drRow, BodyRow, iCol, strField, NumDigital)
                                    BodyRow = BodyRow + 1

                                    ' objNameDic gives, for a component name, a list of GljSort
                                    ' values for an IN filter. For example, "1,2" gives "GljSort
                                    ' in (1,2)". A missing key yields Nothing, which compares
                                    ' equal to "", so no detail rows are written.
                                    Dim str As String = objNameDic.Item(drRow("name"))
                                    If str <> "" Then
                                        chrgljper.DefaultView.RowFilter = "GljSort in (" & str & ")"
                                        For i As Integer = 0 To chrgljper.DefaultView.Count - 1
                                            ReportCommon.InsertCopy(cell, beginSheetIndex, sheet, BodyRow, HeadRow, FootRow, InsertRow, iCol, False)
                                            ' Detail rows use this class's FillCellData, which
                                            ' adds memo lookup and returns the unit and amount
                                            ' columns. Component rows use the ReportCommon
                                            ' version.
                                            NumIndex = FillCellData(cell, beginSheetIndex, chrgljper.DefaultView(i).Row, BodyRow, iCol, strField, NumDigital, lnPriceID)
                                            BodyRow = BodyRow + 1
                                        Next
                                    End If
                                End If
                            Next

                            BodyRow = BodyRow + 1
                        End If
                    Next

                    ' Cleanup pass over rows 0 to GetRows inclusive: where the unit column is
                    ' blank and the amount cell equals exactly 100, the amount is cleared.
                    For i As Integer = 0 To .GetRows(beginSheetIndex)
                        If .GetCellString(NumIndex(0), i, beginSheetIndex).Trim.Equals("") And .GetCellDouble(NumIndex(1), i, beginSheetIndex) = 100 Then
                            .SetCellString(NumIndex(1), i, beginSheetIndex, "")
                        End If
                    Next
                End With

            Catch e As Exception
                Debug.Write(e.Message)
                Throw
            End Try

            If sheet > 0 Then
                cell.DeleteRow(1, HeadRow, 0)
            End If

            WriteWorkSheet = True

            ' Closing here and setting frm to Nothing keeps Finally from closing the form a second
            ' time.
            frm.Close()
            frm = Nothing
        Catch
        Finally
            If frm IsNot Nothing Then frm.Close()
            ' Unlocking in Finally pairs with LockConnection at the start on every exit path,
            ' including a caught exception.
            _module.UnLockConnection()
        End Try
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Shows the option dialog as a modal window. On first use, with no saved option, the report
    ''' flag is preset to True and Cancel is disabled. The option is saved, and True returned, only
    ''' when none existed or when the new one does not Equal the old one; otherwise the result is
    ''' False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim option_obj As Object = LoadOption()
        Dim frm As New frmReportProjPrice
        Dim obj As Object
        With frm
            If option_obj Is Nothing Then
                .blnReport = True
                .btnCancel.Enabled = False
            End If
            .loadSet()
            .ShowDialog()
            Dim op As New option_report.frm_option
            op.report = frm.blnReport
            op.dblprice = frm.dblPriceNum
            obj = op
        End With
        If option_obj Is Nothing OrElse Not option_obj.Equals(obj) Then
            SaveOption(obj)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Replaces placeholders in the header rows RowHeadBegin to RowHeadEnd and then in the footer
    ''' rows RowBottonBegin to RowBottonEnd, across columns 1 to GetCols - 1. Only the first {...}
    ''' in each cell is handled, and errors are only written to debug output.
    ''' </summary>
    Public Overloads Shared Function ReportFillHeadBottonOther(ByVal item As PrjModule, ByVal cell As AxCELL50Lib.AxCell, _
                                    ByVal curSheet As Integer, ByVal dtRow As DataRow, _
                                    ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, _
                                    ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Try


            With cell
                Dim rowBotton As Integer
                Dim colBotton As Integer
                For rowBotton = RowHeadBegin To RowBottonEnd
                    ' Skips the body. With header rows 21 to 26 and footer rows 30 to 40, reaching
                    ' row 27 jumps the loop to row 30.
                    If rowBotton = RowHeadEnd + 1 Then
                        rowBotton = RowBottonBegin
                    End If
                    For colBotton = 1 To .GetCols(curSheet) - 1
                        Dim cell_str As String = .GetCellString(colBotton, rowBotton, curSheet) & ""
                        Dim str As String = cell_str
                        If InStr(cell_str, "{") > 0 And InStr(cell_str, "}") > 0 And InStr(cell_str, "{") < InStr(cell_str, "}") Then
                            ' InStr is 1-based and Substring is 0-based, hence the -1. For "Code
                            ' {DECODE}", "{" is at 6 and "}" at 13, so Substring(5, 8) gives
                            ' "{DECODE}".
                            Dim strField As String = cell_str.Substring(InStr(cell_str, "{") - 1, InStr(cell_str, "}") - InStr(cell_str, "{") + 1)

                            ' Case-insensitive match. The placeholder is replaced with the value
                            ' of the column named inside the braces, here deunit.
                            If strField.ToUpper = "{deunit}".ToUpper Then
                                cell_str = Replace(cell_str, strField, dtRow(strField.Substring(1, strField.Length - 2)))
                            ElseIf strField.ToUpper = "{DECODE}" Then
                                Dim sSqlMarch As String
                                ' Joins the ration codes linked to this priceId with commas and
                                ' then drops the leading comma, so codes A1 and B2 give "A1,B2".
                                sSqlMarch = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                Dim dtMemo_jc As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sSqlMarch).Tables(0)
                                Dim CODENAME As String = ""
                                For Each dtship As DataRow In dtMemo_jc.Rows
                                    Dim rationcode As String = Trim(dtship.Item(0))
                                    CODENAME = CODENAME & "," & rationcode
                                Next
                                If CODENAME.Length > 0 Then
                                    CODENAME = Microsoft.VisualBasic.Strings.Right(CODENAME, CODENAME.Length - 1)
                                End If
                                cell_str = Replace(cell_str, strField, CODENAME)
                            ElseIf strField = "{DECODEANDNUM}" Then
                                Dim sSqlMarch As String
                                sSqlMarch = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                Dim dtMemo_jc As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sSqlMarch).Tables(0)
                                Dim CODENAME As String = ""
                                For Each dtship As DataRow In dtMemo_jc.Rows
                                    Dim rationcode As String = Trim(dtship.Item(0))
                                    CODENAME = CODENAME & "," & rationcode & "*" & Val(Trim(dtship(1) & ""))
                                Next

                                If CODENAME.Length > 0 Then
                                    CODENAME = Microsoft.VisualBasic.Strings.Right(CODENAME, CODENAME.Length - 1)
                                End If

                                cell_str = Replace(cell_str, strField, CODENAME)
                            End If
                        End If

                        ' Only cells whose text changed are written back.
                        If str <> cell_str Then
                            .SetCellString(colBotton, rowBotton, curSheet, cell_str)
                        End If

                    Next
                Next
            End With


        Catch e As Exception
            Debug.Write(e.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes one data row across columns 1 to ColCount. Each field name loses its first and last
    ''' characters (the braces) to give the column name. Returns the positions of the unit and
    ''' amount columns, or -1 for a column that is not found; the third element stays 0.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer) As Integer()
        Dim indexs(2) As Integer
        indexs(0) = -1
        indexs(1) = -1
        Try

            With cell
                Dim str As String
                For i As Integer = 1 To ColCount
                    ' Field names of two characters or fewer, such as "{}", are skipped and their
                    ' cells left untouched.
                    If strFiled(i).Length > 2 Then
                        str = strFiled(i).Substring(1, strFiled(i).Length - 2)
                        If str = "unit" Then indexs(0) = i
                        If str = "amount" Then indexs(1) = i
                        If str = "memo" Then

                            ' Loads every non-blank memo once, with the price ID and the item name
                            ' taken from the union of the price tables, so later rows filter the
                            ' cached table instead of querying again.
                            If dtMemo Is Nothing Then
                                Dim sql As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A " & _
                                 " , ProjPriceAndRation B , (select gljcode,name from PriceManual  union" & _
                                " select gljcode,name from priceMaterial  union" & _
                                " select gljcode,name from pricemachine  union" & _
                                " select  gljcode,name from priceassort union" & _
                                " select Pricecode gljcode,name from ProjPrice where pricesort=4) as C" & _
                                " where a.rationid=b.rationid " & _
                                " and a.memo<>'' and ltrim(rtrim(a.memo))<>''" & _
                                " and a.gljcode=c.gljcode"
                                dtMemo = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)
                            End If
                            ' Filters by price and row name, doubling single quotes so a name such
                            ' as a'b becomes 'a''b' in the filter. Only the first match is
                            ' written.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(i, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                            End If
                        Else
                            If DtRow(str) Is System.DBNull.Value = False Then
                                ' Numeric values with a digit count above 0 are rounded to that
                                ' many places, so 12.346 with 2 digits becomes 12.35. Zero leaves
                                ' the cell empty. Other values are written
                                ' as text.
                                If IsNumeric(DtRow(str)) And intNumDigital(i) > 0 Then
                                    If DtRow(str) <> 0 Then
                                        Dim num As Decimal = DtRow(str)
                                        Dim numDigital As String
                                        numDigital = New String("0", intNumDigital(i))
                                        Dim n As Decimal = Format(num, "#." & numDigital)

                                        .SetCellDouble(i, curRow, curSheet, CType(n, Double))
                                    End If
                                Else
                                    Dim midstr As String = DtRow(str)
                                    .SetCellString(i, curRow, curSheet, midstr)

                                End If
                            End If
                        End If
                    End If
                Next i
            End With

        Catch e As Exception
            ' An error ends the column loop and is only written to debug output; the column
            ' positions found up to that point are still returned.
            Debug.Write(e.Message)
        End Try
        Return indexs
    End Function

End Class
