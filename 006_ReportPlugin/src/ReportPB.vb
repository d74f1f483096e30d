' Fills three cost-estimate appendix reports into a Cell spreadsheet control, with one ReportBase
' subclass per report. Each WriteWorkSheet follows the same order: lock the module connection,
' query the price tables, open and close frmReportPB, and write into the sheets copied from the
' template. Any exception is written to the debug output and makes the method return False. The
' connection is unlocked in Finally on every path. ReportManul and ReportFFee make one sheet per
' parent row by copying sheet 0, while ReportDFee fills only the sheet at beginSheetIndex.
Imports Business
Imports Business.DataAccess
Imports System.Data.SqlClient
Imports Business.DataAccess.PrjReport.ReportClass
Imports VbLibrary.DataLayer


Public Class ReportManul
    Inherits ReportBase

    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.01、人工预算单价计算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_人工预算单价计算表.cll"
        End Get
    End Property

    '根据项目模块进行重载，完成各模块中附表填充数据的过程
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim dt As DataTable
        Dim sSQL As String
        Dim theFrm As frmReportPB
        Dim retDs As DataSet
        Try
            Me._module.LockConnection()

            ' A PriceManual row whose areakind is 0 meets the condition for every PriceManualArea
            ' row, so it comes back once per area and gets one sheet for each area.
            sSQL = "select A.gljcode,A.name,A.price,B.AreaName as areakind from dbo.PriceManual A, PriceManualArea B where (A.areakind=B.id ) or ( A.areakind =0)"
            retDs = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sSQL)
            dt = retDs.Tables(0)

            theFrm = New frmReportPB()
            theFrm.Show()
            theFrm.Close()
            Try
                With cell
                    ' Inserts one sheet fewer than there are rows, because the template sheet
                    ' holds the first row; for example, 4 price rows insert 3 sheets.
                    .InsertSheet(beginSheetIndex + 1, dt.Rows.Count - 1)
                    Dim index As Short = beginSheetIndex
                    Dim i As Integer

                    Dim nStartRow As Integer = 1 ' '模板起始行

                    Dim nTopTitleRow As Short
                    Dim nBottomTitleRow As Short
                    '取分页标题行
                    cell.PrintGetBottomTitle(nTopTitleRow, nBottomTitleRow)

                    ' Sheets 1 onward become copies of sheet 0 marked as continuations; sheet 0
                    ' keeps its own header text.
                    For i = 1 To dt.Rows.Count - 1
                        cell.CopySheet(i, 0)
                        cell.SetCellString(1, 2, i, "续上表")
                    Next
                    Dim n As Integer
                    ' Row n of the result is written to sheet n, so this loop depends on the sheet
                    ' count set up above.
                    For n = 0 To dt.Rows.Count - 1
                        cell.SetSheetLabel(n, dt.Rows(n).Item("name"))
                        Dim GljBeginRow As Integer
                        Dim GljTempRows As Integer
                        Dim nBeginRow As Integer
                        Dim nTempRows As Integer
                        Dim sbkvalue As String()
                        Dim bMergeRowflag As Integer()
                        ' Only nBeginRow, the first detail row, and nTempRows, the detail rows the
                        ' template already has, are used from what this call supplies.
                        ReportCommon.ReportGetTableProperty(cell, n, GljBeginRow, nTempRows, GljTempRows, nBeginRow, sbkvalue, bMergeRowflag, True)

                        ' The title cell holds a {name} placeholder that is replaced by this
                        ' item's name.
                        Dim strTopTitleOneCell As String = cell.GetCellString(1, 1, n)
                        strTopTitleOneCell = strTopTitleOneCell.Replace("{name}", dt.Rows(n).Item("name"))

                        cell.SetCellString(1, 1, n, strTopTitleOneCell)
                        cell.SetCellString(3, 3, n, dt.Rows(n).Item("areakind"))

                        Dim CurrentRow As Integer = nBeginRow


                        ' Clears the template's detail area on this sheet before the calculation
                        ' rows are written into it.
                        cell.ClearArea(1, nBeginRow, 1, nBeginRow + nTempRows, n, 1)
                        Dim gljcode As String = dt.Rows(n).Item("gljcode")
                        Dim sSQL2 As String = ""
                        ' Gets the calculation lines for this item in treecode order; this order
                        ' becomes the row order on the sheet.
                        sSQL2 = "select price, calbase as formula,name,usercode from dbo.pricemanualcal where gljcode=@gljcode"
                        sSQL2 = sSQL2 & " order by treecode"
                        Dim ds2 As DataSet
                        Dim dt2 As DataTable
                        ds2 = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sSQL2, New SqlParameter("@gljcode", gljcode))
                        dt2 = ds2.Tables(0)
                        ' Rows are added only when the template is short; for example, 8 lines
                        ' with nTempRows of 5 inserts 3 rows starting at nBeginRow+1.
                        If dt2.Rows.Count > nTempRows Then
                            '自动买入行
                            cell.SetCurSheet(n)
                            cell.InsertRow(nBeginRow + 1, dt2.Rows.Count - nTempRows, n)

                            ' Each inserted row gets columns 2–3 and 4–5 merged, to hold the name
                            ' and formula written below.
                            For i = nBeginRow + 1 To nBeginRow + dt2.Rows.Count - nTempRows
                                cell.MergeCells(2, i, 3, i)
                                cell.MergeCells(4, i, 5, i)
                            Next

                        End If


                        ' Line j goes to row nBeginRow+j. Appending "" turns a null text field
                        ' into an empty string, but a null price fails the Double conversion and
                        ' sends control to the catch.
                        For j As Integer = 0 To dt2.Rows.Count - 1


                            Dim Pricefbf As Double
                            Pricefbf = dt2.Rows(j).Item("price")

                            cell.SetCellDouble(6, j + nBeginRow, n, Pricefbf)

                            cell.SetCellString(4, j + nBeginRow, n, dt2.Rows(j).Item("Formula") & "")
                            cell.SetCellString(2, j + nBeginRow, n, dt2.Rows(j).Item("name") & "")
                            cell.SetCellString(1, j + nBeginRow, n, dt2.Rows(j).Item("usercode") & "")
                        Next
                    Next
                End With
                ' Returning from this inner Try still runs the outer Finally, so the connection is
                ' unlocked here as well.
                Return True
            Catch ex As Exception
                Debug.WriteLine(ex.Message)
                Return False
            End Try


        Catch ex As Exception
            Debug.WriteLine(ex.Message)
            Return False
        Finally
            Me._module.UnLockConnection()
        End Try

    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property


End Class

Public Class ReportFFee
    Inherits ReportBase

    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.07、施工用风价格计算书"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_施工用风价格计算书.cll"
        End Get
    End Property
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        '打开模板sheet1，写标题信息到cell
        Dim sSQL As String
        Dim dt As DataTable
        Dim theFrm As frmReportPB
        Try
            Me._module.LockConnection()

            ' Tree codes are compared in 4-character levels. With integer division, codes of
            ' length 8 to 11 count as level 2, and each such row gets its own sheet.
            sSQL = "SELECT * FROM PriceMaterialDFS WHERE (Sort = 3) AND (LEN(TreeCode) / 4 = 2)"
            dt = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sSQL).Tables(0)
            theFrm = New frmReportPB()
            theFrm.Show()
            theFrm.Close()
            Try

                With cell
                    .ReDraw()
                    .Refresh()
                    ' One sheet per level-2 row, made the same way as in ReportManul.
                    .InsertSheet(beginSheetIndex + 1, dt.Rows.Count - 1)
                    ' Rows 4 to 10 form the seven-row template block that describes one subsystem.
                    Dim beginRow As Integer = 4 '施工机械
                    Dim endRow As Integer = 10 '台时用量

                    Dim row As Integer
                    Dim col As Integer
                    Dim nStartRow As Integer = 1 ' '模板起始行

                    '取分页标题行
                    Dim beginSheetIndex1 As Short, endSheetIndex1 As Short
                    .PrintGetBottomTitle(beginSheetIndex1, endSheetIndex1)

                    Dim i As Integer
                    For i = 1 To dt.Rows.Count - 1
                        .CopySheet(i, 0)
                        .SetCellString(1, 2, i, "续上表")
                        ' The copies are numbered from 2, so sheet 1 is labelled with suffix 2,
                        ' and sheet 0 keeps its template label.
                        .SetSheetLabel(i, "施工用风价格" + (i + 1).ToString())
                    Next
                    Dim j As Integer
                    For j = 0 To dt.Rows.Count - 1
                        Dim str As String = ""
                        .SetCurSheet(j)
                        Dim tree As String = dt.Rows(j).Item("treecode")
                        Dim sSQL1 As String
                        Dim dt1 As DataTable
                        ' Selects the level-3 children (lengths 12 to 15) whose first 8 characters
                        ' equal the parent's tree code.
                        sSQL1 = "Select * from PriceMaterialDFS WHERE (Sort = 3) AND (LEN(TreeCode) / 4 = 3 ) AND LEFT(TreeCode, 8) =@treecode"
                        dt1 = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sSQL1, New SqlParameter("@treecode", tree)).Tables(0)
                        ' For each child after the first, rows 4–10 are copied into new rows
                        ' inserted below row 10. Each pass pushes the earlier copies down, so 3
                        ' children give blocks at rows 4–10, 11–17 and 18–24.
                        For k As Integer = 1 To dt1.Rows.Count - 1 ' 
                            For row = beginRow To endRow 'beginRow=4、endRow=10
                                ' Uses the same target row as the paste below: row 4 goes to 11,
                                ' row 5 to 12, and so on up to row 10 to 17.
                                .InsertRow(endRow + row - beginRow + 1, 1, j)


                                For col = 1 To .GetCols(j) - 1


                                    ' The source rows still hold their placeholders at this point,
                                    ' because the values are written only after all blocks exist.
                                    .CopyRange(col, row, col, row)

                                    .Paste(col, endRow + row - beginRow + 1, 0, 1, 0)
                                Next
                            Next

                            For row = 1 To beginRow - 1

                            Next
                        Next


                        Dim str0 As String = .GetCellString(1, 3, j)
                        ' Replaces the {gljcode} placeholder with the parent's code and adds a
                        ' trailing space.
                        str0 = str0.Replace("{gljcode}", dt.Rows(j).Item("gljcode")) + " "
                        .SetCellString(1, 3, j, str0)
                        .SetCellString(3, 3, j, dt.Rows(j).Item("name") & "")

                        ' The parent's total goes, rounded to 3 decimals, into the bottom-right
                        ' cell given by the last column and row indexes.
                        Dim pric As Double = (dt.Rows(j).Item("baseAndprice"))
                        .SetCellString(.GetCols(j) - 1, .GetRows(j) - 1, j, Math.Round(pric, 3))

                        Dim i1 As Integer
                        For i1 = 0 To dt1.Rows.Count - 1
                            Dim str1 As String = dt1.Rows(i1).Item("gljcode")

                            Dim sSQL2 As String
                            Dim dt2 As DataTable
                            ' Loads the sort-3 parameters of this child; they are used both for
                            ' the formula text and for the placeholder lookup further down.
                            sSQL2 = "Select *  FROM PriceMaterialDFSParMain  WHERE sort = 3 and gljcode=@gljcode ORDER BY FldEle_ID "
                            dt2 = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sSQL2, New SqlParameter("@gljcode", str1)).Tables(0)
                            Dim BXJJ As String = ""
                            Dim YCJF As String = ""
                            Dim QTJF As String = ""
                            Dim KS As String = ""
                            Dim LSLL As String = ""
                            Dim other As String = ""
                            Dim SJPercent As String = ""
                            Dim F_Price As String = ""
                            Dim Num As Object = ""
                            Dim j2 As Integer
                            ' Each known parameter name fills one slot of the formula text,
                            ' holding its value rounded to 3 decimals. Unknown names are ignored,
                            ' and a missing one leaves its slot as an empty string.
                            For j2 = 0 To dt2.Rows.Count - 1
                                Dim Spell As String = dt2.Rows(j2).Item("FldEle_Spell")

                                Dim Value As String = (Math.Round(CDbl(dt2.Rows(j2).Item("FldEle_Num")), 3))

                                If (Spell.Trim.Equals("_WindMachinefee")) Then
                                    BXJJ = Value

                                ElseIf (Spell.Trim.Equals("_WindWaterMachineFee")) Then
                                    YCJF = Value

                                ElseIf (Spell.Trim.Equals("_WindMachineNum")) Then
                                    QTJF = Value

                                ElseIf (Spell.Trim.Equals("_K")) Then
                                    KS = Value

                                ElseIf (Spell.Trim.Equals("_WindLost")) Then
                                    LSLL = Value

                                ElseIf (Spell.Trim.Equals("_WindForCoolfee")) Then
                                    other = Value

                                ElseIf (Spell.Trim.Equals("_WindmachineRepare")) Then
                                    SJPercent = Value

                                ElseIf (Spell.Trim.Equals("_WindFee")) Then
                                    Num = Value
                                End If
                            Next

                            ' Builds display text only, not a computed value; for example, 100,
                            ' 20, 2, 0.8, 10, 1.5 and 3 give ((100+20)÷(2×60×0.8))÷(1-10%)+1.5+3.
                            F_Price = "((" + BXJJ + "+" + YCJF + ")÷(" + QTJF + "×60×" _
                           + KS + "))÷(1-" + LSLL + "%)+" _
                           + other + "+" _
                           + SJPercent

                            ' Adds one term per child; two children with 0.12 at 60 and 0.15 at 40
                            ' give "0.12×60% +0.15×40% +" before the last character is removed.
                            str &= Num & "×" & dt1.Rows(i1).Item("sjpercent") & "% +"

                            ' Child i1 uses block rows 4+7×i1 to 10+7×i1; for example, i1 = 1
                            ' covers rows 11 to 17.
                            For row = beginRow + i1 * (endRow - beginRow + 1) To endRow + i1 * (endRow - beginRow + 1)
                                For col = 1 To .GetCols(j) - 1


                                    Dim str2 As String = .GetCellString(col, row, j)

                                    ' Only the three fixed placeholders are handled here; the loop
                                    ' below replaces the rest.
                                    If (str2.Trim = "{subSystem}") Then

                                        ' Shows the subsystem as its name and share, for example "
                                        ' Name:60%".
                                        .SetCellString(col, row, j, " " & dt1.Rows(i1).Item("name") & ":" & dt1.Rows(i1).Item("sjpercent") & "%")
                                    ElseIf (str2.Trim = "{Price}") Then

                                        .SetCellString(col, row, j, (Math.Round(CDbl(dt1.Rows(i1).Item("Price")), 3)))
                                    ElseIf (str2.Trim.Equals("{F_Price}")) Then
                                        .SetCellString(col, row, j, F_Price)
                                    End If

                                    ' A cell whose text, with the braces removed, equals a
                                    ' parameter name gets that parameter formatted to two
                                    ' decimals. The match uses the text read before the
                                    ' replacement above.
                                    Dim i2 As Integer = -1
                                    Dim k2 As Integer
                                    For k2 = 0 To dt2.Rows.Count - 1
                                        Dim Spell2 As String = dt2.Rows(k2).Item("FldEle_Spell")
                                        If (Spell2.Trim = str2.Replace("{", "").Replace("}", "").Trim) Then
                                            i2 = k2
                                            Exit For
                                        End If
                                    Next
                                    If i2 <> -1 Then
                                        .SetCellString(col, row, j, Format(dt2.Rows(i2).Item("FldEle_Num"), "0.00"))
                                    End If
                                Next
                            Next

                            ' There is no Return True, so this assignment is what makes a normal
                            ' run return True. If there are no parent rows, the loops never run
                            ' and the result stays False.
                            WriteWorkSheet = True

                        Next
                        ' Removes the final "+", leaving a trailing space. If a parent has no
                        ' children, str is empty, Remove throws, and the method returns False.
                        str = str.Remove((str.Length - 1), 1)
                        ' The weighted-sum text goes into column 2 of the last row.
                        .SetCellString(2, .GetRows(j) - 1, j, str)

                    Next
                End With
            Catch ex As Exception
                Debug.WriteLine(ex.Message)
                Return False
            End Try

        Catch ex As Exception
            Debug.WriteLine(ex.Message)
            Return False
        Finally
            Me._module.UnLockConnection()
        End Try
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
Public Class ReportDFee
    Inherits ReportBase

    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.05、施工用电价格计算书"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_施工用电价格计算书.cll"
        End Get
    End Property
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        '打开模板sheet1，写标题信息到cell
        Dim sSQL As String
        Dim dt As DataTable
        Dim theFrm As frmReportPB
        ' These hold the sort-0 parameters as text rounded to 3 decimals; any parameter not found
        ' stays an empty string inside the formulas.
        Dim pricecalcbs As String = ""
        Dim pricecalcbse As String = ""
        Dim pricecalcbf As String = ""
        Dim price1 As String = ""
        Dim price2 As String = ""
        Dim price1num As String = ""
        Dim price2num As String = ""
        Dim enginedfee As String = ""
        Dim highpressline As String = ""
        Dim change35kv As String = ""
        Dim ownrepairwithoutchanged As String = ""
        Dim ownrepairwithchanged As String = ""
        Dim factoryusednum As String = ""
        Dim KSFY As String = ""
        Dim ChangeFee As String = ""
        Dim CollectFee As String = ""
        Dim EngineTotalFee As String = ""
        Dim EngineSelfNumber As String = ""
        Try
            Me._module.LockConnection()


            ' Sort 0 selects the electricity parameters; the same rows feed both the formulas and
            ' the placeholder lookup below.
            sSQL = "SELECT * FROM PriceMaterialDFSParMain  WHERE sort = 0  ORDER BY FldEle_ID "
            dt = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sSQL).Tables(0)

            theFrm = New frmReportPB()
            theFrm.Show()
            theFrm.Close()
            Try

                Dim i As Integer
                ' Each recognised parameter name fills one variable; all other names are skipped.
                For i = 0 To dt.Rows.Count - 1

                    Dim Spell As String = dt.Rows(i).Item("FldEle_Spell")

                    Dim Value As String = Math.Round(CDbl(dt.Rows(i).Item("FldEle_Num")), 3)

                    If (Spell.Trim.Equals("_baseDFee")) Then
                        price1 = Value
                    ElseIf (Spell.Trim.Equals("_DnetFeeNum")) Then
                        price1num = Value
                    ElseIf (Spell.Trim.Equals("_EngineDFeeNum")) Then
                        price2num = Value
                    ElseIf (Spell.Trim.Equals("_DnetFee")) Then
                        price2 = Value
                    ElseIf (Spell.Trim.Equals("_EngineDfee")) Then
                        enginedfee = Value
                    ElseIf (Spell.Trim.Equals("_HighpressLineLost")) Then
                        highpressline = Value
                    ElseIf (Spell.Trim.Equals("_Change35KVLost")) Then
                        change35kv = Value
                    ElseIf (Spell.Trim.Equals("_RepareFeeWithoutChanged")) Then
                        ownrepairwithoutchanged = Value
                    ElseIf (Spell.Trim.Equals("_FactoryUsedNum")) Then
                        factoryusednum = Value
                    ElseIf (Spell.Trim.Equals("_ChangeLost")) Then
                        ChangeFee = Value
                    ElseIf (Spell.Trim.Equals("_RepareFeeWithChanged")) Then
                        ownrepairwithchanged = Value
                    ElseIf (Spell.Trim.Equals("_K")) Then

                        KSFY = Value
                    ElseIf (Spell.Trim.Equals("_DfeeforCooling")) Then

                        CollectFee = Value
                    ElseIf (Spell.Trim.Equals("_EngineTotalFee")) Then
                        EngineTotalFee = Value
                    ElseIf (Spell.Trim.Equals("_EngineSelfNumber")) Then
                        EngineSelfNumber = Value
                    End If
                Next

                pricecalcbs = price1 + "÷((1-" + highpressline + "%)×(1-" + change35kv + "%))+" + ownrepairwithoutchanged 'A5 调整后供冷工程特性
                ' Builds the same kind of display text; for example, 1000, 2, 0.8, 5, 3, 0.1 and
                ' 0.02 give 1000÷(2×0.8×(1-5%)×(1-3%))+0.1+0.02.
                pricecalcbse = EngineTotalFee + "÷(" + EngineSelfNumber + "×" + KSFY + "×(1-" + factoryusednum + "%)×(1-" + ChangeFee + "%))+" + CollectFee + "+" + ownrepairwithchanged
                ' Gives text such as 0.6×90% +1.2×10% from price2, price1num, enginedfee and
                ' price2num.
                pricecalcbf = price2 + "×" + price1num + "% +" + enginedfee + "×" + price2num + "%"
                ' The value was rounded before it was turned into text, so 0 or 0.0004 both become
                ' "0" and blank this formula. A missing parameter leaves "" and does not blank it.
                If EngineSelfNumber.Equals("0") Then
                    pricecalcbse = ""
                End If
                With cell

                    .ReDraw()
                    .Refresh()
                    ' Only this one sheet is filled; no sheets are inserted or copied.
                    Dim index As Short = beginSheetIndex

                    Dim nStartRow As Integer = 1 ' '模板起始行

                    '取分页标题行
                    Dim beginSheetIndex1 As Short, endSheetIndex1 As Short
                    .PrintGetBottomTitle(beginSheetIndex1, endSheetIndex1)

                    Dim RowsNumber As Integer = .GetRows(index)
                    Dim ColsNumber As Integer = .GetCols(index)
                    Dim i2 As Integer
                    ' Scans every cell from row 1 and column 1 up to the last indexes and replaces
                    ' the placeholders it finds.
                    For row As Integer = 1 To RowsNumber - 1
                        For col As Integer = 1 To ColsNumber - 1
                            Dim str As String = .GetCellString(col, row, index)
                            Dim i3 As Integer = -1
                            If (str.Trim.Equals("{F_DnetFee}")) Then
                                .SetCellString(col, row, index, pricecalcbs)
                            ElseIf (str.Trim.Equals("{F_EngineDfee}")) Then
                                .SetCellString(col, row, index, pricecalcbse)
                            ElseIf (str.Trim.Equals("{F_DFeeAll}")) Then
                                .SetCellString(col, row, index, pricecalcbf)
                            End If
                            ' Any {name} placeholder that matches a parameter gets its value
                            ' rounded to 3 decimals, unlike the two-decimal format used in
                            ' ReportFFee.
                            For i2 = 0 To dt.Rows.Count - 1
                                Dim Spell As String = dt.Rows(i2).Item("FldEle_Spell")
                                If (Spell.Trim = str.Replace("{", "").Replace("}", "").Trim) Then
                                    i3 = i2
                                    Exit For
                                End If
                            Next
                            If i3 <> -1 Then
                                .SetCellString(col, row, index, Math.Round(CDbl(dt.Rows(i3).Item("FldEle_Num")), 3))
                            End If
                        Next
                    Next
                End With
                ' Reached only when every cell was processed without an exception; the outer
                ' Finally still unlocks the connection.
                Return True
            Catch ex As Exception
                Debug.WriteLine(ex.Message)
                Return False
            End Try

        Catch ex As Exception
            Debug.WriteLine(ex.Message)
            Return False
        Finally
            Me._module.UnLockConnection()
        End Try
    End Function


    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
