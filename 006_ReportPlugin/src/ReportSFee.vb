''' <summary>
''' Builds the water price calculation sheets. Each top-level group in PriceMaterialDFS (Sort 2, a
''' TreeCode two 4-character levels long) gets its own sheet copied from template sheet 0. The
''' group's child water sources fill repeated 7-row blocks on that sheet. WriteWorkSheet runs three
''' query levels in order: the groups, then each group's sources, then each source's parameter rows
''' from PriceMaterialDFSParMain. Those parameter values feed both a text price formula and direct
''' placeholder replacement in the cells. The module connection stays locked for the whole run and
''' is unlocked in Finally on every exit.
''' </summary>
Public Class ReportSFee
    Inherits Business.DataAccess.PrjReport.ReportClass.ReportBase

    Public Sub New(ByVal theModule As Business.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.06、施工用水价格计算书"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_施工用水价格计算书.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim ds As DataSet
        Dim pb As frmReportPB
        Try
            ' All queries share _module.Connection; the Finally at the end releases this lock on
            ' every exit, including the path through the inner Catch.
            _module.LockConnection()

            Dim bOK As Boolean
            ' LEN(TreeCode) / 4 = 2 keeps codes two 4-character levels long, which are the groups;
            ' children are matched later on their first 8 characters.
            Dim strSql As String = "SELECT * FROM PriceMaterialDFS WHERE (Sort = 2) AND (LEN(TreeCode) / 4 = 2)"
            ds = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql)
            pb = New frmReportPB
            pb.Show()
            pb.Close()
            Try
                Dim row_p As Integer
                Dim rowstart As Integer = 4
                Dim rowend As Integer = 10
                Dim colstart As Integer = 1
                Dim m As Int16, nBottomRow As Int16

                With cell
                    .ReDraw()
                    cell.Refresh()
                    ' One sheet per group: Rows.Count - 1 sheets are added. Sheets 1 to n-1 are
                    ' copied from template sheet 0, get the continuation caption in cell (1,2),
                    ' and are labelled 施工用水价格 plus i + 1, so 3 groups give extra sheets ending in
                    ' 2 and 3.
                    .InsertSheet(beginSheetIndex + 1, ds.Tables(0).Rows.Count - 1)
                    '取得印刷区域的底行
                    .PrintGetBottomTitle(m, nBottomRow)
                    For i As Integer = 1 To ds.Tables(0).Rows.Count - 1
                        .CopySheet(i, 0)
                        .SetCellString(1, 2, i, "续上表")
                        .SetSheetLabel(i, "施工用水价格" + (i + 1).ToString)
                    Next

                    For row_p = 0 To ds.Tables(0).Rows.Count - 1
                        Dim shuijia_full As String = ""
                        .SetCurSheet(row_p)
                        Dim daima As String = ds.Tables(0).Rows(row_p)("treecode")
                        ' Level-3 codes whose first 8 characters equal the group code are its
                        ' sources, e.g. 000100020001 under 00010002; doubled quotes keep the code
                        ' inside a single SQL literal.
                        Dim strSqlWater As String = "Select * from PriceMaterialDFS WHERE (Sort = 2) AND (LEN(TreeCode) / 4 = 3 ) AND LEFT(TreeCode, 8) ='" + Replace(daima, "'", "''") + "'"
                        Dim dsWater As DataSet = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSqlWater)

                        ' Rows 4-10 hold one source block. For each source after the first, 7 rows
                        ' are inserted after row 10 and filled cell by cell from rows 4-10,
                        ' pushing earlier copies down. With 3 sources the blocks sit at rows 4-10,
                        ' 11-17 and 18-24, the ranges the row_n loop computes for row_k 0, 1 and
                        ' 2.
                        For row_g As Integer = 1 To dsWater.Tables(0).Rows.Count - 1
                            For row_i As Integer = rowstart To rowend
                                .InsertRow(rowend + row_i - rowstart + 1, 1, row_p)
                                For cols_p As Integer = 1 To .GetCols(row_p) - 1
                                    .CopyRange(cols_p, row_i, cols_p, row_i)

                                    .Paste(cols_p, rowend + row_i - rowstart + 1, 0, 1, 0)
                                Next
                            Next
                            For row_i As Integer = 1 To rowstart - 1
                            Next

                        Next

                        Dim cellstr As String
                        cellstr = .GetCellString(1, 3, row_p)
                        cellstr = (cellstr.Replace("{gljcode}", CStr(ds.Tables(0).Rows(row_p)("gljcode"))) + "")
                        .SetCellString(1, 3, row_p, cellstr)
                        .SetCellString(3, 3, row_p, ds.Tables(0).Rows(row_p)("name") & "")
                        ' GetRows and GetCols are read after the blocks were inserted, so the
                        ' rounded group price lands in the bottom-right cell of the grown sheet.
                        .SetCellString(.GetCols(row_p) - 1, .GetRows(row_p) - 1, row_p, CType(Math.Round(CType(ds.Tables(0).Rows(row_p)("baseAndprice"), Double), 3), String))
                        Dim price_pr As Double
                        Dim B_price_pr As Double
                        Dim price As Double
                        For row_k As Integer = 0 To dsWater.Tables(0).Rows.Count - 1

                            Dim gljcode_str As String
                            gljcode_str = dsWater.Tables(0).Rows(row_k)("gljcode")

                            Dim sqlStr As String
                            sqlStr = "Select *  FROM PriceMaterialDFSParMain " & _
                                     " WHERE sort = 2 and gljcode='" & Replace(gljcode_str, "'", "''") & "' ORDER BY FldEle_ID "

                            Dim ds_daily As DataSet
                            ds_daily = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlStr)
                            '基价
                            price_pr = dsWater.Tables(0).Rows(row_k)("baseprice")
                            B_price_pr = dsWater.Tables(0).Rows(row_k)("baseAndprice")
                            price = dsWater.Tables(0).Rows(row_k)("price")

                            Dim shuiduijiaoqijia As String = ""
                            Dim shuidingshuiji As String = ""
                            Dim sanliaochuancao As String = ""
                            Dim jixieweixiu As String = ""
                            Dim shuiguanfei As String = ""
                            Dim shuibengfei As String = ""

                            ' Each recognised FldEle_Spell fills one string with its value rounded
                            ' to 3 places; a repeated spelling keeps the later value, and an
                            ' absent one leaves an empty gap in the formula text.
                            For i As Integer = 0 To ds_daily.Tables(0).Rows.Count - 1
                                Dim d_spell As String
                                Dim d_num As String
                                d_spell = ds_daily.Tables(0).Rows(i)("FldEle_Spell")
                                d_num = Math.Round(CDbl(ds_daily.Tables(0).Rows(i)("FldEle_Num")), 3)
                                If d_spell.Trim.Equals("_BengMachineFee") Then
                                    shuidingshuiji = d_num
                                ElseIf d_spell.Trim.Equals("_BengNum") Then
                                    shuiduijiaoqijia = d_num
                                ElseIf d_spell.Trim.Equals("_K") Then
                                    sanliaochuancao = d_num
                                ElseIf d_spell.Trim.Equals("_WaterLostNum") Then
                                    jixieweixiu = d_num
                                ElseIf d_spell.Trim.Equals("_MachineRepareFee") Then
                                    shuiguanfei = d_num
                                ElseIf d_spell.Trim.Equals("_WaterFee") Then
                                    shuibengfei = d_num
                                End If
                            Next
                            Dim shuijialiushui As String = ""
                            ' The formula is display text only and is never evaluated. With
                            ' _BengMachineFee 100, _BengNum 2, _K 0.8, _WaterLostNum 10 and
                            ' _MachineRepareFee 0.05 it reads (100÷(2×0.8))÷(1-10%)+0.05; a
                            ' nonzero baseprice of 0.3 appends +0.3.
                            shuijialiushui = "(" + shuidingshuiji + "÷(" + shuiduijiaoqijia + "×" + sanliaochuancao + "))÷(1-" + jixieweixiu + "%)+" + shuiguanfei
                            If price_pr <> 0 Then
                                shuijialiushui = shuijialiushui + "+" + CType(Math.Round(price_pr, 3), String)
                            End If
                            ' Each source adds a weighted term ending in " +": sources at 1.234
                            ' (60%) and 2.5 (40%) build "1.234×60% +2.5×40% +".
                            shuijia_full = shuijia_full & (CType(Math.Round(B_price_pr, 3), String) + "×" & dsWater.Tables(0).Rows(row_k)("sjpercent") & "% +")

                            ' Block k spans rowstart + k×7 to rowend + k×7. Within it the four
                            ' fixed placeholders take the source name with its share, the base
                            ' price, the combined price and the formula.
                            For row_n As Integer = rowstart + row_k * (rowend - rowstart + 1) To rowend + row_k * (rowend - rowstart + 1)
                                For cols_p As Integer = 1 To .GetCols(row_p) - 1
                                    Dim celltxt As String
                                    Dim Fld_order As Integer
                                    celltxt = .GetCellString(cols_p, row_n, row_p)
                                    If celltxt.Trim = "{subSystem}" Then
                                        .SetCellString(cols_p, row_n, row_p, " " & dsWater.Tables(0).Rows(row_k)("name") & ":" & dsWater.Tables(0).Rows(row_k)("sjpercent") & "%")
                                    ElseIf celltxt.Trim = "{BasePrice}" Then
                                        .SetCellString(cols_p, row_n, row_p, CType(Math.Round(price_pr, 3), String))
                                    ElseIf celltxt.Trim = "{BaseAndPrice}" Then
                                        .SetCellString(cols_p, row_n, row_p, CType(Math.Round(B_price_pr, 3), String))
                                    ElseIf celltxt.Trim.Equals("{F_BaseAndPrice}") Then
                                        .SetCellString(cols_p, row_n, row_p, shuijialiushui)
                                    End If
                                    ' Separately, a cell whose template text minus braces equals a
                                    ' parameter spelling, such as {_K}, receives the first
                                    ' matching FldEle_Num in FldEle_ID order, formatted to 2
                                    ' decimals.
                                    Fld_order = -1
                                    For j As Integer = 0 To ds_daily.Tables(0).Rows.Count - 1
                                        Dim FldEle_Spell As String
                                        FldEle_Spell = ds_daily.Tables(0).Rows(j)("FldEle_Spell")
                                        If FldEle_Spell.Trim = celltxt.Replace("{", "").Replace("}", "").Trim Then
                                            Fld_order = j
                                            Exit For
                                        End If
                                    Next
                                    If Fld_order <> -1 Then
                                        .SetCellString(cols_p, row_n, row_p, Format(ds_daily.Tables(0).Rows(Fld_order)("FldEle_Num"), "0.00"))
                                    End If
                                Next
                            Next
                            ' bOK turns True only once a source is written, so groups without any
                            ' sources make the function return False without an error.
                            bOK = True
                        Next
                        ' Cutting the last character leaves "1.234×60% +2.5×40% "; with no
                        ' sources, column 2 of the last row is written empty.
                        If shuijia_full.Length > 0 Then shuijia_full = shuijia_full.Remove(shuijia_full.Length - 1, 1)
                        .SetCellString(2, .GetRows(row_p) - 1, row_p, shuijia_full)
                    Next

                End With
            Catch ex As Exception
                System.Diagnostics.Debug.WriteLine(ex.Message)
                bOK = False
            End Try

            Return bOK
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
