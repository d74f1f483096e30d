' Builds a summary sheet of main-material quantities. A saved setting lists material columns, each
' with a header and a set of material codes, and for each project table row the code sums the
' amounts returned by a stored procedure for the matching codes. WriteWorkSheet needs that setting
' and, when none is stored, first runs SetReportFormat, whose dialog produces the delimited string
' kept through SaveOption. The template grid gets one column per extra material and one row per
' extra data row before it is filled. Two helpers replace {TAG} placeholders in header and footer
' cells and write one data row with per-column precision.
Option Explicit On
Imports Business

''' <summary>
''' 主材汇总表
''' </summary>
Public Class ReportMainSumGlj
    Inherits Business.DataAccess.PrjReport.ReportClass.ReportBase
    Public Sub New(ByVal theModule As PrjModule)
        MyBase.new(theModule)
    End Sub

    ''' <summary>
    ''' The report title, its group name and the template file together tie this class to its
    ''' template and its place in the report list.
    ''' </summary>
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "2.7、主要材料量汇总表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "2、概算附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附表_主要材料量汇总表.cll"
        End Get
    End Property

    ''' <summary>
    ''' 填充一个表单中的所有数据
    ''' </summary>
    ''' <param name="cell">当前报表控件</param>
    ''' <param name="beginSheetIndex">数据表单起始位置</param>
    ''' <param name="endSheetIndex">数据表单结束位置</param>
    ''' <returns>填充是否成功</returns>
    ''' <remarks>
    ''' 如果要生成的表单和模板使用的表单位置不一致，那么要使用当前表单的位置来操作数据，
    ''' beginSheetIndex是生成表单的开始位置。
    ''' </remarks>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        ' Reads the saved column setting. If nothing is stored, the setup dialog runs and the
        ' setting is read again. If it is still missing, the method returns False before any query
        ' runs.
        Dim objSetup As Object
        objSetup = LoadOption()
        If objSetup Is Nothing Then
            SetReportFormat()
        End If
        objSetup = LoadOption()
        If objSetup Is Nothing Then Return False
        Dim strSetup As String
        strSetup = CStr(objSetup)
        ' Each "&"-separated entry becomes one material column. The count sets how many columns
        ' are inserted and how many are filled per row.
        Dim datas() As String = strSetup.Split("&")
        Dim MaxGljNUm As Integer
        MaxGljNUm = datas.Length

        Dim frmJD As New frmReportPB
        Dim sql As String
        ' The left outer join (*=) keeps table rows that have no price, and those rows get only
        ' their code and name. Rows with sortid 5 are left out, and row order follows sort then
        ' tree code, which is also the output order.
        sql = " SELECT A.*,B.FeeSortID , [DBO].FUN_GetUnitPreNum(B.unit) unitnum " & _
              "  FROM ProjTable A , ProjPrice B , ProjTablesort c " & _
              " where a.PriceID*=B.priceID and a.sortid=c.sortid and a.sortid<>5" & _
              " order by c.sortid ,A.Treecode "

        Dim dtMain As DataTable
        dtMain = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)
        frmJD.Show()
        Dim intRow, intLevelCount, intBeginRow, intBeginCol, intNameCol As Integer
        Dim strHeader() As String
        Dim OutCols() As Integer
        Dim intCurRow As Integer
        Dim intCurSheet As Short


        Dim i As Int32
        Dim s As String
        Dim ss() As String
        Dim intStartRow, IntStartCol As Short
        Try

            With cell
                ' The two values read here are used at the end to set the bottom print title
                ' again, because the row inserts below move it.
                .PrintGetBottomTitle(IntStartCol, intStartRow)
                intCurSheet = beginSheetIndex
                Dim intRes As Integer
                intRes = 1
                ' The layout variables passed here drive all the later row and column arithmetic:
                ' intNameCol is used as the first data row and intBeginRow as the number of data
                ' rows the template already has.
                ReportGetTableProperty(cell, intCurSheet, intBeginCol, intBeginRow, intLevelCount, intNameCol, strHeader, OutCols, True)
                ' intRow is still zero at this point, so the ranges passed reduce to rows
                ' 1..intNameCol for the head and intNameCol+intBeginRow..intBeginCol for the
                ' bottom.
                ReportFillHeadBotton(_module, cell, intCurSheet, Nothing, intRow * intBeginCol + 1, intRow * intBeginCol + intNameCol, intRow * intBeginCol + intNameCol + intBeginRow, (intRow + 1) * intBeginCol)

                ' The template holds a single material column at column 3, so only MaxGljNUm-1
                ' columns are added starting at column 4. The title in row 1 is then merged across
                ' the new width.
                If MaxGljNUm > 1 Then
                    .InsertCol(4, MaxGljNUm - 1, intCurSheet)
                    .MergeCells(1, 1, .GetCols(intCurSheet), 1)
                End If
                ' The text before the first "|" of each entry becomes that column's header in row
                ' 2. For example, "Steel|x|G01*G02" puts "Steel" in column 3+i.
                For i = 0 To MaxGljNUm - 1
                    s = datas(i)
                    ss = s.Split("|")
                    .SetCellString(3 + i, 2, intCurSheet, ss(0))
                Next
                ' Rows are added only when the query returns more rows than the template provides.
                ' Otherwise the spare template rows stay empty.
                If dtMain.Rows.Count > intBeginRow Then
                    .InsertRow(intNameCol + 1, dtMain.Rows.Count - intBeginRow, intCurSheet)
                End If
                frmJD.setPB(dtMain.Rows.Count, 0)


                Dim DtRow As DataRow
                intCurRow = intNameCol
                For Each DtRow In dtMain.Rows

                    ' PBAdd advances the progress form. When it returns True the loop stops, and
                    ' the rows not yet reached stay blank.
                    If frmJD.PBAdd(1) Then
                        Exit For
                    End If
                    Dim PriceId, TreeId As Integer
                    Dim unitNum, Amount As Decimal
                    ' Val on the value joined with "" turns DBNull into 0, so a row without a
                    ' price gets PriceId 0 and skips the material lookup.
                    PriceId = Val(DtRow("PriceId") & "")
                    TreeId = Val(DtRow("treeId") & "")
                    unitNum = Val(DtRow("unitNum") & "")
                    Amount = Val(DtRow("amount") & "")
                    Dim dtGlj As DataTable
                    Dim selectAmount As Decimal
                    .SetCellString(1, intCurRow, intCurSheet, DtRow("code") & "")
                    .SetCellString(2, intCurRow, intCurSheet, DtRow("name") & "")

                    If PriceId > 0 Then
                        ' The stored procedure returns the material rows for this tree node. Its
                        ' gljcode and amount columns are the only ones read.
                        dtGlj = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, "exec PR_Report_TableSumGLj " & TreeId).Tables(0)
                        If dtGlj.Rows.Count > 0 Then
                            Dim j As Int32
                            For j = 0 To MaxGljNUm - 1
                                selectAmount = 0
                                s = datas(j)
                                ss = s.Split("|")
                                ' Only entries with exactly three "|" parts are summed. The third
                                ' part is a "*"-separated code list, and the second part is not
                                ' read here.
                                If UBound(ss) = 2 Then
                                    Dim ss1() As String
                                    ss1 = ss(2).Split("*")
                                    Dim k As Short
                                    For k = 0 To ss1.Length - 1
                                        Dim dtt As DataTable = dtGlj
                                        Dim m As Short
                                        For m = 0 To dtGlj.Rows.Count - 1
                                            ' Matching trims and upper-cases the row's code and
                                            ' upper-cases the setting code. Every match in every
                                            ' listed code adds up, so a code listed twice is
                                            ' counted twice. For example, G01 with 1.5 and g02
                                            ' with 2 gives 3.5.
                                            If Trim(dtt.Rows(m)("gljcode") & "").ToUpper = ss1(k).ToUpper Then
                                                selectAmount += Val(dtt.Rows(m)("amount") & "")
                                            End If
                                        Next

                                    Next
                                    ' Zero and negative totals leave the cell empty, so only
                                    ' positive quantities show.
                                    If selectAmount > 0 Then
                                        .D(3 + j, CInt(intCurRow), intCurSheet, CDbl(selectAmount))
                                    End If
                                End If
                            Next
                        End If


                    End If
                    ' The row advances even for rows without a price, so the output stays one
                    ' sheet row per query row.
                    intCurRow = intCurRow + 1
                Next
                ' The bottom print title keeps its original span of rows and is anchored to the
                ' last rows of the now longer sheet.
                .PrintSetBottomTitle(.GetRows(intCurSheet) - (intStartRow - IntStartCol + 1), .GetRows(intCurSheet) - 1)
            End With
            WriteWorkSheet = True
        Catch ex As Exception
            Debug.Write(ex.Message)
            MessageBox.Show("生成报表出现错误，请检查后重新生成！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            WriteWorkSheet = False
        Finally
        End Try
        frmJD.Close()
        frmJD = Nothing
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Opens the material selection dialog with the current setting and stores the new setting only
    ''' when it changed. It returns True in that case and otherwise falls through with the default
    ''' False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim frm As New frmSumGljSetup()
        frm.lx = 2  '暂时设置为材料
        frm.Text = "选择材料"
        Dim res As Object
        Dim str As String = ""
        frm.txtGlj = "所有材料列表："
        Try
            res = LoadOption()
            str = ""

            With frm
                ' The inner Try absorbs a failure to turn the stored object into text, in which
                ' case the dialog starts from an empty setting.
                Try
                    If res Is Nothing Then
                    Else
                        str = res
                    End If
                Catch ex As Exception

                End Try
                ' loadSet gets the connection and the current setting string. After the modal
                ' dialog closes, strSetup holds the setting text.
                .loadSet(_module.Connection, str)
                .ShowDialog()
                res = .strSetup
            End With
        Catch ex As Exception

        End Try

        ' A Nothing result is also passed to SaveOption. An unchanged string is not saved again.
        If res Is Nothing OrElse res.Equals(str) = False Then
            SaveOption(res)
            Return True
        End If
    End Function

#Region "报表常用函数"
    ''' <summary>
    ''' 填充报表头和报表尾
    ''' </summary>
    ''' <param name="conn">数据库连接</param>
    ''' <param name="cell">报表控件</param>
    ''' <param name="curSheet">当前表单</param>
    ''' <param name="dtRow">表单对应的上下文信息行，一般为分部工程，子分部工程和分项工程</param>
    ''' <param name="RowHeadBegin">报表头开始行</param>
    ''' <param name="RowHeadEnd">报表头结束行</param>
    ''' <param name="RowBottonBegin">报表尾开始行</param>
    ''' <param name="RowBottonEnd">报表尾结束行</param>
    ''' <param name="price">子目综合价</param>
    ''' <returns>返回Object</returns>
    ''' <remarks>传入<paramref name="dtRow" />是一个子目，price为该子目的综合单价</remarks>
    Public Shared Function ReportFillHeadBottonOther(ByVal conn As SqlClient.SqlConnection, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer, ByVal price As Decimal) As Object
        ' Scans the head rows and then the bottom rows of the sheet, replacing one {TAG} per cell
        ' with values from dtRow, the price or a query. Errors are only written to debug output.
        Try
            '循环单元格判断填充内容
            Dim i, j As Integer
            For i = RowHeadBegin To RowBottonEnd
                ' When the loop passes the end of the head, it jumps straight to the bottom rows,
                ' so the body rows in between are never scanned.
                If i = RowHeadEnd + 1 Then i = RowBottonBegin
                For j = 1 To cell.GetCols(curSheet) - 1
                    Dim Str As String = cell.GetCellString(j, i, curSheet) & ""
                    Dim FromatStr As String = Str
                    ' Only the first "{" and the first "}" are used, so a cell with several tags
                    ' gets just the first one replaced.
                    If InStr(Str, "{") > 0 And InStr(Str, "}") > 0 And InStr(Str, "{") < InStr(Str, "}") Then
                        Dim LableLeft As String = Str.Substring(InStr(Str, "{") - 1, InStr(Str, "}") - InStr(Str, "{") + 1)
                        If LableLeft.ToUpper = "{PRICE}".ToUpper Then
                            Str = Replace(Str, LableLeft, price.ToString)
                        ElseIf LableLeft.ToUpper = "{PRICE/unitnum}".ToUpper Then
                            Dim rationunit As Decimal
                            rationunit = Val(dtRow("rationunit"))
                            If rationunit > 0 Then
                                ' Per-unit price rounded to three decimals. For example, price 250
                                ' with rationunit 100 gives 2.500. A zero or negative unit leaves
                                ' the price as it is.
                                rationunit = Format(price / rationunit, "0.000")
                            Else
                                rationunit = price
                            End If
                            Str = Replace(Str, LableLeft, rationunit.ToString)
                        ElseIf LableLeft.ToUpper = "{debaseunit}".ToUpper Then
                            Dim rationunit As Decimal
                            Dim tmpstr As String
                            rationunit = Val(dtRow("rationunit"))
                            tmpstr = dtRow("deunit")
                            ' Strips the unit count from the unit text. For example, rationunit
                            ' 100 and deunit "100m3" give "m3".
                            If rationunit > 0 Then tmpstr = Replace(tmpstr, rationunit.ToString, "")
                            Str = Replace(Str, LableLeft, tmpstr)
                        ElseIf LableLeft.ToUpper = "{deunit}".ToUpper Then
                            Str = Replace(Str, LableLeft, dtRow(LableLeft.Substring(1, LableLeft.Length - 2)))
                        ElseIf LableLeft.ToUpper = "{DECODE}" Then
                            Dim code As String
                            code = Trim(dtRow("rationcode"))
                            ' For codes longer than two characters, up to two leading non-digit
                            ' characters are removed. For example, "AB123" becomes "123" and "A12"
                            ' becomes "12".
                            If code.Length > 2 Then
                                If Left(code, 1) <> "0" And Left(code, 1) <> "1" And Left(code, 1) <> "2" And Left(code, 1) <> "3" And Left(code, 1) <> "4" And Left(code, 1) <> "5" And Left(code, 1) <> "6" And Left(code, 1) <> "7" And Left(code, 1) <> "8" And Left(code, 1) <> "9" Then
                                    code = Right(code, code.Length - 1)
                                    If Left(code, 1) <> "0" And Left(code, 1) <> "1" And Left(code, 1) <> "2" And Left(code, 1) <> "3" And Left(code, 1) <> "4" And Left(code, 1) <> "5" And Left(code, 1) <> "6" And Left(code, 1) <> "7" And Left(code, 1) <> "8" And Left(code, 1) <> "9" Then
                                        code = Right(code, code.Length - 1)
                                    End If
                                End If
                            End If
                            Dim ss As String
                            ' ss starts as Nothing, so after this line it is "," plus the code,
                            ' and the next line drops that comma, leaving just the code.
                            ss += ("," + code)
                            If ss.Length > 0 Then ss = Right(ss, ss.Length - 1)
                            Str = Replace(Str, LableLeft, ss)
                        ElseIf LableLeft = "{DECODEANDNUM}" Then
                            Dim ss As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                            " where   a.rationid=B.rationid and  B.priceid=@priceId"
                            Dim dt As DataTable
                            ' The query is parameterised with the row's priceId and returns each
                            ' linked ration code with its amount.
                            dt = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(conn, CommandType.Text, ss, New SqlClient.SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
                            Dim ddr As DataRow
                            Dim vS As String = ""
                            For Each ddr In dt.Rows
                                Dim code As String
                                code = Trim(ddr(0))

                                If code.Length > 2 Then
                                    If Left(code, 1) <> "0" And Left(code, 1) <> "1" And Left(code, 1) <> "2" And Left(code, 1) <> "3" And Left(code, 1) <> "4" And Left(code, 1) <> "5" And Left(code, 1) <> "6" And Left(code, 1) <> "7" And Left(code, 1) <> "8" And Left(code, 1) <> "9" Then
                                        code = Right(code, code.Length - 1)
                                        If Left(code, 1) <> "0" And Left(code, 1) <> "1" And Left(code, 1) <> "2" And Left(code, 1) <> "3" And Left(code, 1) <> "4" And Left(code, 1) <> "5" And Left(code, 1) <> "6" And Left(code, 1) <> "7" And Left(code, 1) <> "8" And Left(code, 1) <> "9" Then
                                            code = Right(code, code.Length - 1)
                                        End If
                                    End If
                                End If
                                ' Builds "code*amount" pairs joined by commas. For example, two
                                ' rations give "123*2,456*1.5", with the leading comma removed
                                ' afterwards.
                                vS += "," + code + "*" + Val(Trim(ddr(1) & "")).ToString
                            Next
                            If vS.Length > 0 Then vS = Right(vS, vS.Length - 1)
                            Str = Replace(Str, LableLeft, vS)
                        End If
                    End If
                    ' Cells are written back only when a replacement changed the text.
                    If FromatStr <> Str Then
                        cell.SetCellString(j, i, curSheet, Str)
                    End If

                Next
            Next

        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 为一行填充数据
    ''' </summary>
    ''' <returns>成功，返回true,不成功，返回False</returns>
    ''' <remarks>填充一行数据，是最小数据单元，它需要明确当前表单，数据行和起始列，终止列循环，另外需要字段列表，每列的精度，对人工，工料机，还需要PriceID，便于找最小合计，本行的价格是计价，还是合计。</remarks>
    Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer)
        ' Writes one data row. strFiled and intNumDigital are indexed from 1 to ColCount. Each
        ' field name is the entry with its first and last characters removed, such as "{name}"
        ' becoming "name", and entries of two characters or fewer are skipped.
        Try
            Dim strfieldName As String
            With cell
                For intCol As Integer = 1 To ColCount
                    If strFiled(intCol).Length > 2 Then
                        strfieldName = strFiled(intCol).Substring(1, strFiled(intCol).Length - 2)
                        ' The memo field and DBNull values are never written.
                        If strfieldName = "memo" Then
                        ElseIf DtRow(strfieldName) IsNot System.DBNull.Value Then
                            ' Numeric values with a positive digit count are written as numbers,
                            ' and only when not zero. All other values are written as text.
                            If IsNumeric(DtRow(strfieldName)) And intNumDigital(intCol) > 0 Then
                                If DtRow(strfieldName) <> 0 Then
                                    Dim dValue As Decimal
                                    Dim s As String
                                    dValue = DtRow(strfieldName)
                                    ' The digit count builds the rounding pattern. For example, 2
                                    ' gives "#.00", so 3.14159 is written as 3.14.
                                    s = New String("0", intNumDigital(intCol))
                                    dValue = Format(dValue, "#." + s)
                                    .SetCellDouble(intCol, curRow, curSheet, dValue)
                                End If
                            Else
                                Dim strValue As String = DtRow(strfieldName)
                                .SetCellString(intCol, curRow, curSheet, strValue)
                            End If
                        Else

                        End If
                    End If
                Next
            End With
            Return True
        Catch ex As Exception
            Debug.Write(ex.Message)
            ' Any failure stops the row midway, so cells already written stay as they are and
            ' False is returned.
            Return False
        End Try
    End Function
#End Region


End Class
