' Fills a Cell report workbook with one unit price analysis page for each ProjPrice record of
' price sort 8, copying a template page block for every price. WriteWorkSheet queries those prices
' and asks PriceAbalyseReport for each price's cost lines and detail rows. It then fills page
' heads and footers through ReportFillHeadBottonOther and ReportCommon, and fills body rows
' through ReportCommon.FillCellData and this class's FillCellData. FillCellData reports which
' columns hold unit and amount, and once all pages are written WriteWorkSheet uses those columns
' to blank amounts of 100 on rows that have no unit. The dtMemo cache is cleared at the start of
' each WriteWorkSheet call and loaded lazily by FillCellData, and the module connection stays
' locked from the first query until the Finally block.
Option Strict Off
Imports Business.DataAccess.PrjReport.ReportClass
Imports Business
Imports VbLibrary
Imports AxCELL50Lib

Public Class ReportProjPrice_SSL_1
    Inherits ReportBase
    ''' <summary>
    ''' Hands the project module to ReportBase, which exposes it as _module, the source of the
    ''' connection used by every query here.
    ''' </summary>
    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.10、砂石料工序单价分析表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_砂石料工序单价分析表_1.cll"
        End Get
    End Property
    ''' <summary>
    ''' Memo lookup table kept across all FillCellData calls of one report run; WriteWorkSheet sets
    ''' it to Nothing first, so each run queries the memos once.
    ''' </summary>
    Private dtMemo As DataTable

    ''' <summary>
    ''' Returns True after the inner block finishes, even when that block caught and logged an
    ''' exception; only an exception outside it, such as in the first query, leaves the default
    ''' False.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim noVersionString As Boolean
        Dim frmRepPrice As frmReportPB = Nothing
        Try
            ' The lock covers every query and cell write below and is released only in Finally, so
            ' every exit path unlocks it.
            _module.LockConnection()


            Dim i, j As Integer
            Dim nRowsPerSheet As Integer
            Dim nColumnsPerSheet As Integer
            Dim nColumnCount As Integer
            Dim intColCount As Integer
            Dim nStart, nIndex, starRows As Integer
            Dim szFiled() As String
            Dim nNumDigital() As Integer
            Dim intColSign(2) As Integer
            Dim dt, dtSort, dt1 As DataTable
            Dim sSql As String
            Dim sheetIndex As Short
            Dim k As Short
            Dim nCount As Integer
            Dim checkLen As Boolean
            Dim alRate As ArrayList
            Dim htbel As Hashtable
            Dim strSelectGljCode As String
            Dim col As Integer

            Dim drPrice As DataRow
            Dim objBAndAdetail As Business.Dialog.EngineePrice.PriceAbalyseReport
            Dim strRation As String
            Dim PriceID As Integer
            Dim FeesortID As Integer
            Dim strFeturn As String
            dtMemo = Nothing
            ' The progress bar is sized to the price count; PBAdd returning True ends the price
            ' loop early, leaving later prices unwritten.
            frmRepPrice = New frmReportPB
            frmRepPrice.Show()

            ' Selects price sort 8 records that have a matching fee sort, ordered by code so pages
            ' follow code order; unit is selected a second time as deunit so the {deunit}
            ' placeholder can read it by that name.
            sSql = " SELECT  c.priceid,c.pricecode  ,c.feesortID,  c.name,c.unit ,c.price ,c.constructplan , c.unit as deunit " & _
                     "  FROM   ItemFetchFeeSort A, " & _
                     " ProjPrice C  where   A.feesortid = c.feesortid  and c.pricesort=8 order by c.pricecode "
            dt = DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sSql).Tables(0)


            nIndex = 1
            Try
                With cell
                    sheetIndex = beginSheetIndex
                    ' Reads the template layout from the start sheet: rows per page, head rows
                    ' (intColCount), body rows (nColumnCount), columns, and for each column the
                    ' field name and digit count used by both FillCellData methods.
                    ReportCommon.ReportGetTableProperty(cell, sheetIndex, nRowsPerSheet, nColumnCount, nColumnsPerSheet, _
                       intColCount, szFiled, nNumDigital, True)
                    frmRepPrice.setPB(dt.Rows.Count + 0, 0)
                    alRate = New ArrayList

                    checkLen = True

                    For Each drPrice In dt.Rows
                        If frmRepPrice.PBAdd(1) Then Exit For

                        i = CInt(drPrice("priceid"))

                        FeesortID = CInt(drPrice("FeesortId"))

                        htbel = New Hashtable

                        ' A fresh analysis object per price, with its fee sort set before
                        ' GenPriceReportTable, supplies dtSort (cost lines with ISSHOW and name),
                        ' dt1 (detail rows with GljSort) and htbel (line name to GljSort list),
                        ' all used below.
                        objBAndAdetail = New Business.Dialog.EngineePrice.PriceAbalyseReport
                        objBAndAdetail.TheModule = _module
                        objBAndAdetail.FeeSortID = FeesortID
                        objBAndAdetail.GenPriceReportTable(i, dtSort, dt1, htbel)


                        ' Appends a copy of the template page block, which is what the -1 position
                        ' asks for, before this page's head and footer rows are computed from
                        ' nCount.
                        ReportCommon.InsertCopy(cell, sheetIndex, nCount, -1, nRowsPerSheet, nColumnCount, _
                                     intColCount, nColumnsPerSheet, True)

                        ' With 20 rows per page, 5 head rows and 10 body rows, page nCount=1 has
                        ' head rows 21 to 25 and footer rows 35 to 40; this call resolves
                        ' {deunit}, {DECODE} and {DECODEANDNUM}, then ReportCommon processes the
                        ' same ranges.
                        ReportFillHeadBottonOther(_module, cell, sheetIndex, drPrice, _
                                              RowHeadBegin:=nCount * nRowsPerSheet + 1, RowHeadEnd:=nCount * nRowsPerSheet + intColCount, _
                                              RowBottonBegin:=nCount * nRowsPerSheet + intColCount + nColumnCount, _
                                              RowBottonEnd:=(nCount + 1) * nRowsPerSheet)

                        ReportCommon.ReportFillHeadBotton(_module, cell, sheetIndex, drPrice, _
                                              nCount * nRowsPerSheet + 1, nCount * nRowsPerSheet + intColCount, _
                                              nCount * nRowsPerSheet + intColCount + nColumnCount, _
                                              (nCount + 1) * nRowsPerSheet)

                        ' Body writing starts here; in the example above nStart is 25 and the
                        ' cleared area runs to row 34.
                        nStart = nCount * nRowsPerSheet + intColCount

                        .ClearArea(1, nStart, nColumnsPerSheet, nStart + nColumnCount - 1, sheetIndex, 1)


                        ' Each shown cost line gets an inserted row, followed by one inserted row
                        ' for each dt1 row whose GljSort is in that line's htbel list; hidden
                        ' lines and their details are skipped.
                        For Each dr1 As DataRow In dtSort.Rows
                            If dr1("ISSHOW") = True Then
                                ReportCommon.InsertCopy(cell, sheetIndex, nCount, nStart, nRowsPerSheet, nColumnCount, _
                                  intColCount, nColumnsPerSheet, False)

                                ReportCommon.FillCellData(cell, sheetIndex, dr1, nStart, nColumnsPerSheet, szFiled, nNumDigital)
                                nStart += 1



                                ' A line with no htbel entry compares equal to an empty string, so
                                ' it gets no detail rows; otherwise the list goes into an IN
                                ' filter, e.g. "1,3" gives GljSort in (1,3).
                                strSelectGljCode = htbel(dr1("name"))
                                If strSelectGljCode <> "" Then
                                    dt1.DefaultView.RowFilter = "GljSort in (" & strSelectGljCode & ")"
                                    For j = 0 To dt1.DefaultView.Count - 1


                                        ReportCommon.InsertCopy(cell, sheetIndex, nCount, nStart, nRowsPerSheet, nColumnCount, _
                                               intColCount, nColumnsPerSheet, False)

                                        ' The unit and amount column indices from the last detail
                                        ' row written are the ones the pass after the loop uses.
                                        intColSign = FillCellData(cell, sheetIndex, dt1.DefaultView(j).Row, nStart, nColumnsPerSheet, szFiled, nNumDigital, i)
                                        nStart = nStart + 1
                                    Next

                                End If
                            End If
                        Next
                        nStart = nStart + 1

                    Next

                    ' Runs once over every row of the sheet after all pages are written, and col
                    ' here walks rows. A row whose unit cell is blank and whose amount equals 100
                    ' has the amount cleared. If no detail row was ever filled, intColSign keeps
                    ' its initial zeros.
                    For col = 0 To .GetRows(sheetIndex)
                        If .GetCellString(intColSign(0), col, sheetIndex).Trim.Equals("") And .GetCellDouble(intColSign(1), col, sheetIndex) = 100.0# Then
                            .SetCellString(intColSign(1), col, sheetIndex, "")
                        End If

                    Next
                End With

            Catch ex As Exception
                Debug.Write(ex.Message)
                noVersionString = False
            End Try

            If nCount > 0 Then
                ' Deletes nRowsPerSheet rows starting at row 1 of sheet 0, but only when nCount is
                ' positive.
                cell.DeleteRow(1, nRowsPerSheet, 0)
            End If


            noVersionString = True
            frmRepPrice.Close()
            frmRepPrice = Nothing
            Return noVersionString
        Catch ex As Exception
            Debug.Write(ex.Message)
        Finally
            ' Closes the progress form only if the normal path has not already closed it and
            ' cleared the reference.
            If frmRepPrice IsNot Nothing Then frmRepPrice.Close()
            _module.UnLockConnection()
        End Try
    End Function
    ''' <summary>
    ''' Returns no value. Scans the head rows and then the footer rows of one page, skipping the
    ''' body by jumping i from RowHeadEnd+1 to RowBottonBegin, so the example above visits 21 to 25,
    ''' then 35 to 40. Only the first {...} token of each cell is examined, and a cell is written
    ''' back only when its text changed. An exception is logged and stops the scan, leaving later
    ''' cells unresolved.
    ''' </summary>
    Shared Function ReportFillHeadBottonOther(ByVal item As PrjModule, ByVal cell As AxCELL50Lib.AxCell, _
                                    ByVal curSheet As Integer, ByVal dtRow As DataRow, _
                                    ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, _
                                    ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)

        Try
            Dim i, j As Integer
            Dim strCell, StrSourece, strFiledName As String
            Dim dt As DataTable
            Dim strAG, sSql, strA As String
            Dim dr As DataRow
            Dim dt1 As DataTable
            Dim strRationCodeandAmount, sSql1, strG As String
            Dim dr1 As DataRow
            With cell
                For i = RowHeadBegin To RowBottonEnd
                    If i = RowHeadEnd + 1 Then
                        i = RowBottonBegin
                    End If
                    For j = 1 To .GetCols(curSheet) - 1
                        strCell = .GetCellString(j, i, curSheet) & ""
                        StrSourece = strCell
                        If InStr(strCell, "{") > 0 And InStr(strCell, "}") > 0 And InStr(strCell, "{") < InStr(strCell, "}") Then
                            ' Takes the token with its braces, e.g. a cell "Unit {deunit}" gives
                            ' "{deunit}".
                            strFiledName = strCell.Substring(InStr(strCell, "{") - 1, InStr(strCell, "}") - InStr(strCell, "{") + 1)
                            ' {deunit} and {DECODE} match in any letter case, {DECODEANDNUM} only
                            ' in upper case.
                            If strFiledName.ToUpper = "{deunit}".ToUpper Then
                                strCell = Replace(strCell, strFiledName, dtRow(strFiledName.Substring(1, strFiledName.Length - 2)))
                            ElseIf strFiledName.ToUpper = "{DECODE}" Then
                                ' Reads the rations linked to this price; CInt makes the price id
                                ' go into the SQL text as an integer.
                                sSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                                      " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                dt = DataLayer.SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sSql).Tables(0)
                                strAG = ""
                                For Each dr In dt.Rows
                                    strA = Trim(dr(0))
                                    strAG &= "," & strA
                                Next
                                If strAG.Length > 0 Then
                                    ' Drops the leading comma added by the loop, so codes X1 and
                                    ' X2 give "X1,X2"; a price with no rations gives an empty
                                    ' string.
                                    strAG = Microsoft.VisualBasic.Right(strAG, strAG.Length - 1)
                                End If

                                strCell = Replace(strCell, strFiledName, strAG)

                            ElseIf strFiledName = "{DECODEANDNUM}" Then

                                sSql1 = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                                        " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                dt1 = DataLayer.SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sSql1).Tables(0)

                                strRationCodeandAmount = ""
                                For Each dr1 In dt1.Rows
                                    strG = Trim(dr1(0))
                                    ' Each ration becomes code*amount, and Val turns an empty or
                                    ' null amount into 0, e.g. X1 with 2 and X2 with 0.5 give
                                    ' "X1*2,X2*0.5" once the leading comma is removed.
                                    strRationCodeandAmount &= "," & strG & "*" & Val(Trim(dr1(1) & ""))
                                Next

                                If strRationCodeandAmount.Length > 0 Then
                                    strRationCodeandAmount = Microsoft.VisualBasic.Right(strRationCodeandAmount, strRationCodeandAmount.Length - 1)
                                End If

                                strCell = Replace(strCell, strFiledName, strRationCodeandAmount)
                            End If

                        End If
                        If StrSourece <> strCell Then
                            .SetCellString(j, i, curSheet, strCell)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes one detail row column by column from the template field names. It returns a
    ''' three-element array whose first two items are the unit and amount column numbers, or -1 when
    ''' the template has no such field. An exception, such as a field name DtRow lacks, is logged
    ''' and ends the row early, returning the indices found so far.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, _
                ByVal DtRow As DataRow, _
               ByVal curRow As Integer, ByVal ColCount As Integer, _
               ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer) As Integer()
        Dim intColSign(2) As Integer
        intColSign(0) = -1
        intColSign(1) = -1


        Try
            Dim strFiledName As String
            Dim dv As Decimal
            Dim tt As String
            Dim i As Integer
            Dim strSql As String
            Dim strDig As String

            With cell
                For i = 1 To ColCount
                    If strFiled(i).Length > 2 Then

                        ' Strips the first and last characters of the template entry, e.g.
                        ' "{amount}" becomes "amount"; entries of two characters or fewer are
                        ' skipped.
                        strFiledName = strFiled(i).Substring(1, strFiled(i).Length - 2)
                        If strFiledName = "unit" Then
                            intColSign(0) = i
                        End If
                        If strFiledName = "amount" Then
                            intColSign(1) = i
                        End If
                        If strFiledName = "memo" Then
                            ' The memo query covers every price and runs once per report run;
                            ' later rows only filter the cached table.
                            If dtMemo Is Nothing Then
                                strSql = "select b.priceID,a.gljcode,c.name,a.memo " & _
                                        "from ProjRationDetail A  , ProjPriceAndRation B , " & _
                                        "(select gljcode,name from PriceManual  union " & _
                                        "select gljcode,name from priceMaterial  union " & _
                                        "select gljcode,name from pricemachine  union " & _
                                        "select  gljcode,name from priceassort union " & _
                                        "select Pricecode gljcode,name from ProjPrice where pricesort=4) as C " & _
                                        "where a.rationid=b.rationid  and " & _
                                        "a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"

                                dtMemo = DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)
                            End If
                            ' Matches on price id and on the row's name, doubling single quotes so
                            ' a name containing one stays a valid filter literal; only the first
                            ' match is written.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(i, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                            End If
                        ElseIf DtRow(strFiledName) IsNot DBNull.Value Then
                            ' A numeric value with digits set is written as a number rounded by
                            ' Format, e.g. 3.14159 with 2 digits gives 3.14. A value of 0
                            ' leaves the cell empty. A numeric value with 0 digits goes to the text
                            ' branch.
                            If IsNumeric(DtRow(strFiledName)) And intNumDigital(i) > 0 Then
                                If DtRow(strFiledName) <> 0 Then
                                    dv = DtRow(strFiledName)
                                    strDig = New String("0"c, intNumDigital(i))

                                    ' The formatted text is converted back to Decimal before it is
                                    ' written as a number.
                                    dv = (Format(CDec(dv), "#." & strDig))
                                    .SetCellDouble(i, curRow, curSheet, dv)
                                End If
                            Else
                                ' Text values, and numbers for columns with no digit count, are
                                ' written as strings.
                                tt = DtRow(strFiledName)
                                .SetCellString(i, curRow, curSheet, tt)
                            End If
                        End If


                    End If
                Next
            End With
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try

        Return intColSign
    End Function

    ''' <summary>
    ''' With NeedSetFormat False, SetReportFormat below keeps an empty body and returns the default
    ''' False.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean

    End Function
End Class
