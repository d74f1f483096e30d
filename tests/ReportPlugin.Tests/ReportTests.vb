Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports AxCELL50Lib
Imports Business
Imports Business.DataAccess.PrjReport.ReportClass
Imports WaterCost.Tests

''' <summary>
''' The reports of the plug-in generated as the report page does: template opened, WriteWorkSheet over
''' the project's data while the user answers what it asks.
''' </summary>
Public Class ReportTests
    ''' <summary>A new project with the given rows added, as the pages would have saved them.</summary>
    Private Shared Function Project(ByVal name As String, ByVal ParamArray sql() As String) As PrjModule
        ' Each statement runs in the order given, so a later UPDATE can change rows that an
        ' earlier INSERT in the same call created.
        Dim m As PrjModule = GridPages.Open(name)
        For Each s As String In sql
            m.ExecuteNonQuery(CommandType.Text, s)
        Next
        Return m
    End Function

    ''' <summary>
    ''' Overload for tests that do not need the report instance; the ByRef slot is filled into a
    ''' local that is then dropped.
    ''' </summary>
    Private Shared Function Generate(ByVal m As PrjModule, ByVal report As String, Optional ByVal user As Func(Of Form, Boolean) = Nothing) As AxCell
        Dim made As ReportBase = Nothing
        Return Generate(m, report, made, user)
    End Function

    ''' <summary>The report of the given class as the report page lists it from Reports\.</summary>
    Private Shared Function Report(ByVal m As PrjModule, ByVal name As String) As ReportBase
        ' Lists what the report page would list from the Reports folder beside the running
        ' program, and matches on the short runtime type name rather than any display title; the
        ' first match is returned.
        For Each r As ReportBase In ReportUtility.GetReportList(Application.StartupPath & "\Reports", m)
            If r.GetType().Name = name Then Return r
        Next
        ' An unknown class name fails the test here instead of returning Nothing and failing later
        ' with a null reference.
        Throw New InvalidOperationException(name & " is not in Reports")
    End Function

    ''' <summary>ReportControl.LoadReport's rebuild: the report's template opened in the report control and filled over
    ''' all its sheets; each window it opens goes to user (or is cancelled).</summary>
    Private Shared Function Generate(ByVal m As PrjModule, ByVal name As String, ByRef made As ReportBase, Optional ByVal user As Func(Of Form, Boolean) = Nothing) As AxCell
        ' made is set before the template is opened, so a caller holding it through ByRef can
        ' still reach the report if a later assertion throws.
        Dim r As ReportBase = Report(m, name)
        made = r
        ' The ActiveX cell control is docked into a form that is then shown, so the control is
        ' created before OpenFile and the sheet calls reach it.
        Dim host As New Form()
        Dim cell As New AxCell With {.Dock = DockStyle.Fill}
        host.Controls.Add(cell)
        host.Show()
        ' A negative return from OpenFile counts as failure, and the message names the template
        ' path that could not be opened.
        Assert.True(cell.OpenFile(r.TempletFileFullName, "") >= 0, "template " & r.TempletFileFullName)
        Dim ok As Boolean = False
        ' WriteWorkSheet is given every sheet of the template, 0 to GetTotalSheets() - 1. The
        ' lambda only records the report's Boolean result, and ok is checked once Answer has
        ' returned.
        TheProgram.Answer(Sub() ok = r.WriteWorkSheet(cell, 0, cell.GetTotalSheets() - 1), user, DialogResult.OK, DialogResult.Cancel, False)
        Assert.True(ok, name & " failed")
        ' Every report made through Generate passes the column-width check before any test looks
        ' at its text.
        Fits(cell)
        Return cell
    End Function

    ''' <summary>Each figure fits its column as the report control draws it (9 pt, 2 pixels in from either side), so
    ''' that none loses its leading digits; merged cells aside.</summary>
    Private Shared Sub Fits(ByVal cell As AxCell)
        Dim buffer As Object = Nothing
        ' The control's content comes back through the ByRef buffer, which is then read as UTF-8
        ' text: one record per line, fields split by tabs.
        cell.SaveToBuffer(buffer)
        ' Starts at -1 so the first "sheet" record moves it to 0, the index GetCellString and
        ' GetSheetLabel take.
        Dim sheet As Integer = -1
        ' Column widths are read from "col" records: field 1 is the column and field 2 its width.
        ' They are cleared at each new sheet, and a column with no record is taken as 72 wide.
        Dim widths As New Dictionary(Of Integer, Integer)
        ' Each entry holds fields 1 to 4 of a "merge" record. The check below reads a(0) and a(2)
        ' as the column range and a(1) and a(3) as the row range.
        Dim merged As New List(Of Integer())
        ' The 1×1 bitmap exists only to give a Graphics object to measure with; the font is the
        ' one the report control draws figures in.
        Using bitmap As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bitmap), font As New Font("宋体", 9)
            For Each line As String In Encoding.UTF8.GetString(DirectCast(buffer, Byte())).Split(ChrW(10))
                Dim f() As String = line.Split(ChrW(9))
                If f(0) = "sheet" Then
                    sheet += 1 : widths.Clear() : merged.Clear()
                ElseIf f(0) = "col" Then
                    widths(CInt(f(1))) = CInt(f(2))
                ElseIf f(0) = "merge" Then
                    merged.Add(New Integer() {CInt(f(1)), CInt(f(2)), CInt(f(3)), CInt(f(4))})
                ElseIf f(0) = "c" AndAlso Array.Exists(f, Function(x) x.StartsWith("v=")) Then
                    Dim c As Integer = CInt(f(1)), r As Integer = CInt(f(2))
                    ' A cell inside any merged range of the current sheet is skipped, because its
                    ' drawn width spans several columns and the single-column width would be wrong
                    ' for it.
                    If merged.Exists(Function(a) c >= a(0) AndAlso c <= a(2) AndAlso r >= a(1) AndAlso r <= a(3)) Then Continue For
                    ' The text is read back from the control as it shows it, not from the buffer,
                    ' so the measured string is the formatted one.
                    Dim text As String = cell.GetCellString(c, r, sheet)
                    Dim width As Integer = If(widths.ContainsKey(c), widths(c), 72)
                    ' The 4 pixels are the 2-pixel inset on each side. A column with no width
                    ' record is 72 wide, so its text must measure at most 68 pixels.
                    Assert.True(g.MeasureString(text, font).Width <= width - 4, text & " does not fit column " & c & " of " & cell.GetSheetLabel(sheet))
                End If
            Next
        End Using
    End Sub

    Private Shared Function Row(ByVal cell As AxCell, ByVal sheet As Integer, ByVal r As Integer) As String
        ' Column 0 is skipped, so the array has GetCols - 1 slots: with 6 columns, columns 1 to 5
        ' fill texts(0) to texts(4) and join to "a|b|c|d|e". An empty cell leaves an empty part,
        ' which is why expected rows hold "||".
        Dim texts(cell.GetCols(sheet) - 2) As String
        For c As Integer = 1 To cell.GetCols(sheet) - 1
            texts(c - 1) = cell.GetCellString(c, r, sheet)
        Next
        Return String.Join("|", texts)
    End Function

    ''' <summary>The first sheet's rows as "a|b|c" lines, empty rows left out; none shows a placeholder left unfilled.</summary>
    Private Shared Function Text(ByVal cell As AxCell) As String
        Dim sb As New StringBuilder()
        ' Rows start at 1, as columns do in Row. A row whose cells are all empty joins to pipes
        ' alone, so trimming "|" leaves nothing and the row is dropped.
        For r As Integer = 1 To cell.GetRows(0) - 1
            Dim line As String = Row(cell, 0, r)
            If line.Trim("|"c).Length > 0 Then sb.Append(line).Append(ChrW(10))
        Next
        ' Any text of the form "&name&" with no "&" or "|" inside counts as a template field the
        ' report did not replace, and the test fails.
        Assert.DoesNotMatch("&[^&|]+&", sb.ToString())
        Return sb.ToString()
    End Function

    ''' <summary>Clicks the button of the dialog that shows text.</summary>
    Private Shared Function Press(ByVal text As String) As Func(Of Form, Boolean)
        ' After the click the handler returns True, the same value GenerateWithOptions returns for
        ' the one form it handles.
        Return Function(f)
                   Find(Of Button)(f, text).PerformClick()
                   Return True
               End Function
    End Function

    Private Shared Function Find(Of T As Control)(ByVal c As Control, ByVal name As String) As T
        ' A control matches by its exact Name or by a Text that begins with the given string, so a
        ' caption only has to start with the button label passed in.
        Return TheProgram.Find(Of T)(c, Function(k) k.Name = name OrElse k.Text.StartsWith(name))
    End Function

#Region "reports 1.1–2.8, on a project holding one unit price of each kind, used in the estimate lists, the annual investment and the money flow"
    ''' <summary>
    ''' Shared by every test in this region. It is built on first use, and each later test reads or
    ''' changes the same project. Tests that change options or rows undo the change in Finally so
    ''' the tests that follow see the seed data.
    ''' </summary>
    Private Shared filled As PrjModule

    Private Shared ReadOnly Property Estimate As PrjModule
        Get
            ' The seed is split on ";" and each piece is run as its own statement through Project.
            If filled Is Nothing Then filled = Project("报表工程", ReportPageTests.Seed.Split(";"c))
            Return filled
        End Get
    End Property

    <Fact>
    Public Sub EstimateSummary11()
        ' The last figure is the sum of the three before it: 167884.60 + 760000.00 + 88000.00 =
        ' 1015884.60.
        Assert.Contains("一|工程部分投资|167884.60|760000.00|88000.00|1015884.60", Text(Generate(Estimate, "ReportAllFinal")))
    End Sub

    <Fact>
    Public Sub TotalEstimate12()
        Dim t As String = Text(Generate(Estimate, "ReportAllGys"))
        ' Same rule per part: 129140.00 + 600000.00 = 729140.00. The independent costs have only
        ' the third column filled.
        Assert.Contains("3|金属结构设备及安装工程|129140.00|600000.00||729140.00", t)
        Assert.Contains("5|独立费用|||88000.00|88000.00", t)
    End Sub

    <Fact>
    Public Sub BuildingWorks13()
        ' The item row comes straight after its section heading, and its total is quantity times
        ' price: 1000.00 × 25.83 = 25830.00.
        Assert.Contains("一|建筑工程||||" & ChrW(10) & "1|坝基开挖|m3|1000.00|25.83|25830.00", Text(Generate(Estimate, "ReportProjTable")))
    End Sub

    ''' <summary>
    ''' Totals are quantity times each price: 2 × 80000.00 = 160000.00 and 2 × 2582.80 = 5165.60.
    ''' </summary>
    <Fact>
    Public Sub MechanicalAndElectrical14()
        ' 设备 (FixturePrice/FixtureTotal) before 安装 (Price/Total), as the page holds them.
        Assert.Contains("1|水轮机|台|2.00|80000.00|2582.80|160000.00|5165.60", Text(Generate(Estimate, "ReportProjTableFixture")))
    End Sub

    <Fact>
    Public Sub MetalStructures15()
        ' The first non-empty row is the title, so StartsWith below checks the report's heading.
        Dim t As String = Text(Generate(Estimate, "ReportProjTableMMFixture"))
        Assert.StartsWith("金属结构设备及安装工程概算表", t)
        ' 50 × 12000.00 = 600000.00 and 50 × 2582.80 = 129140.00, the same two figures that make
        ' up row 3 of the total estimate above.
        Assert.Contains("三|金属结构设备及安装工程||||||" & ChrW(10) & "1|弧形闸门|t|50.00|12000.00|2582.80|600000.00|129140.00", t)
    End Sub

    <Fact>
    Public Sub TemporaryWorks16()
        ' 300.00 × 25.83 = 7749.00.
        Assert.Contains("1|导流洞|m|300.00|25.83|7749.00", Text(Generate(Estimate, "ReportProjtemp")))
    End Sub

    <Fact>
    Public Sub IndependentCosts17()
        ' The independent cost is a single unit with its unit price left blank; only its total of
        ' 88000.00 is printed.
        Assert.Contains("1|工程建设监理费|元|1.00||88000.00", Text(Generate(Estimate, "ReportProjDepend")))
    End Sub

    <Fact>
    Public Sub AnnualInvestment18()
        ' For this item the total and the year figure after it are equal.
        Assert.Contains("1|主体建筑工程|25830.00|25830.00", Text(Generate(Estimate, "ReportMoneyYear")))
    End Sub

    <Fact>
    Public Sub MoneyFlow19()
        ' Two separate checks: building works from the estimate list, and the summary totals
        ' listed in their own order.
        Dim t As String = Text(Generate(Estimate, "ReportMoneyFlowMain"))
        Assert.Contains("1|建筑工程|25830.00|25830.00", t)
        ' The totals of PrjMoneyFinal follow the flow in their own order.
        Assert.Contains("2|工程部分投资|1015884.60|1015884.60" & ChrW(10) & "3|移民和环境投资||" & ChrW(10) & "4|基本预备费||" & ChrW(10) & "5|价差预备费||" & ChrW(10) & "6|建设期融资利息||", t)
    End Sub

    <Fact>
    Public Sub BuildingUnitPrices21()
        ' 费用设置 opens first; its defaults put 一类费 and 二类费 under 机械使用费.
        Dim t As String = Text(Generate(Estimate, "ReportProjSubPrice", Press("保存")))
        Assert.Contains("单价编号|名称|单位|人工费|材料费|机械使用费|一类费|二类费", t)
        ' In this layout each price is one row keyed by its code J001; the per-item layout tested
        ' next prints no codes.
        Assert.Contains("J001|土方开挖|100m3|11.24|6.00|3.53|1.07|2.47", t)
    End Sub

    <Fact>
    Public Sub BuildingUnitPricesRepeatedPerItem21()
        ' 重复打印 (_True): one row per estimate item using a price, rather than one per price.
        Report(Estimate, "ReportProjSubPrice").SaveOption(",人工费,材料费,_True")
        ' SaveOption writes to the shared project, so Finally deletes that option row by report
        ' name and later runs of 2.1 go back to their default options and dialog.
        Try
            Dim t As String = Text(Generate(Estimate, "ReportProjSubPrice"))
            ' Both estimate items that use the price appear, each numbered 1, and only the two fee
            ' columns named in the saved option follow the unit.
            Assert.Contains("1|坝基开挖|m3|11.24|6.00", t)
            Assert.Contains("1|导流洞|m|11.24|6.00", t)
            Assert.DoesNotContain("J001", t)
        Finally
            ' The key is the report's title as stored in ItemReports, not its class name.
            Estimate.ExecuteNonQuery(CommandType.Text, "DELETE FROM ItemReports WHERE Name = '2.1、建筑工程单价汇总表'")
        End Try
    End Sub

    <Fact>
    Public Sub InstallationUnitPrices22()
        ' The first run answers the options dialog with 保存; the shared project keeps those options
        ' for the run below.
        Assert.Contains("I001|水轮机安装|台|1124.00|600.00|353.47|106.80|246.67", Text(Generate(Estimate, "ReportProjFixtureEngineerPrice", Press("保存"))))
        ' A price made per 100 m shows its fees per metre, as 2.1 does.
        Estimate.ExecuteNonQuery(CommandType.Text, "UPDATE ProjPrice SET Unit = '100m' WHERE PriceID = 2")
        ' The unit change is made on the shared project, so Finally puts back 台 for the other
        ' tests.
        Try
            ' Each fee is the per-unit figure divided by 100 and rounded to two places: 1124.00 →
            ' 11.24, 353.47 → 3.53, 106.80 → 1.07, 246.67 → 2.47.
            Assert.Contains("I001|水轮机安装|100m|11.24|6.00|3.53|1.07|2.47", Text(Generate(Estimate, "ReportProjFixtureEngineerPrice")))
        Finally
            Estimate.ExecuteNonQuery(CommandType.Text, "UPDATE ProjPrice SET Unit = '台' WHERE PriceID = 2")
        End Try
    End Sub

    <Fact>
    Public Sub MainMaterialPrices23()
        Dim t As String = Text(Generate(Estimate, "ReportPriceMaterial"))
        ' In this row the last figure is the first minus the second: 300.00 − 280.00 = 20.00.
        Assert.Contains("1|水泥|t|300.00|280.00|20.00", t)
        ' 块石 belongs to the other material list (2.4), and 2.4 in turn leaves out 水泥, so each
        ' material appears in only one of the two reports.
        Assert.DoesNotContain("块石", t)
    End Sub

    <Fact>
    Public Sub OtherMaterialPrices24()
        Dim t As String = Text(Generate(Estimate, "ReportsecondMaterial"))
        Assert.Contains("1|块石|m3|50.00||当地采购", t)
        Assert.DoesNotContain("水泥", t)
    End Sub

    <Fact>
    Public Sub MachineHourCosts25()
        ' A column for each labour, fuel or power item and each fee part the machines use, with its amount per hour.
        Dim t As String = Text(Generate(Estimate, "ReportMachine"))
        ' The header ends with a line feed, so 三类费用 is the last column; between 一类费用 and 三类费用
        ' there is no 二类费用 column.
        Assert.Contains("|中级工|柴油|电|一类费用|三类费用" & ChrW(10), t)
        ' An empty field is a column this machine has no amount for; the trailing "|" is an empty
        ' last cell.
        Assert.Contains("1|单斗挖掘机|台时|117.82|2.70|14.90||35.60|" & ChrW(10), t)
    End Sub

    <Fact>
    Public Sub MainQuantities26()
        ' The options dialog that opens is answered by pressing 确定.
        Dim t As String = Text(Generate(Estimate, "ReportSumEngineer", Press("确定")))
        Assert.Contains("序号|项目|土方工程|石方工程", t)
        ' The leading "|" leaves the row number unchecked. 1000.00 and 300.00 are the quantities
        ' of 坝基开挖 and 导流洞 in the seed.
        Assert.Contains("|建筑工程|1000.00|", t)
        Assert.Contains("|施工临时工程|300.00|", t)
    End Sub

    <Fact>
    Public Sub MainMaterialQuantities27()
        ' 选择材料: a new category 水泥 holding C00001, then 确定.
        Dim t As String = Text(Generate(Estimate, "ReportMainSumGlj",
            Function(f)
                ' The steps depend on their order. 新建 first adds a category row, which is then
                ' selected as the last row and given its name before a material is chosen.
                Find(Of Button)(f, "新建").PerformClick()
                Dim sort As C1.Win.C1FlexGrid.C1FlexGrid = Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(f, "c1Sort")
                sort.Row = sort.Rows.Count - 1
                sort(sort.Row, 0) = "水泥"
                Dim all As C1.Win.C1FlexGrid.C1FlexGrid = Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(f, "c1Detail")
                ' Looks for C00001 in column 1, starting from row 0, without matching case.
                all.Row = all.FindRow("C00001", 0, 1, False)
                ' With the new category and C00001 both selected, ↑ moves the material into the
                ' category, and 确定 then closes the dialog.
                Find(Of Button)(f, "↑").PerformClick()
                Find(Of Button)(f, "确定").PerformClick()
                Return True
            End Function))
        Assert.Contains("|水泥", t)
        Assert.Contains("1|坝基开挖|20.00", t)
    End Sub

    <Fact>
    Public Sub LabourHours28()
        ' The option is saved on the shared project and is not removed afterwards, so the report
        ' runs with it without asking.
        Report(Estimate, "ReportMainSumGlj_Man").SaveOption("中级工|工时|A0003")
        Dim t As String = Text(Generate(Estimate, "ReportMainSumGlj_Man"))
        Assert.Contains("编号|项目|中级工", t)
        Assert.Contains("1|坝基开挖|2000.00", t)
        Assert.Contains("1|水轮机|400.00", t)
    End Sub
#End Region

#Region "the 概算附件附表 reports 3.01–3.13, each on a project of its own"
    <Fact>
    Public Sub LabourPricesGetASheetEachWithTheirCalculationRows()
        ' The rows are inserted with TreeCode 0002 first, yet rows 5 and 6 come out as 0001 then
        ' 0002, so the report does not keep insertion order.
        Dim m As PrjModule = Project("人工单价表", "INSERT INTO PriceManualCAL (TreeCode, GLjCode, UserCode, Name, CalBase, Price) VALUES " &
            "('0002', 'A0001', '2', '辅助工资', '550×15%', 4.5), ('0001', 'A0001', '1', '基本工资', '550×12÷251', 26.29)")
        Dim cell As AxCell = Generate(m, "ReportManul")
        ' The report makes four sheets, the first labelled 工长. Each sheet has its own title, and
        ' every sheet after the first adds 续上表 at row 2.
        Assert.Equal(4, cell.GetTotalSheets())
        Assert.Equal("工长", cell.GetSheetLabel(0))
        Assert.Equal("工长人工预算单价计算表", cell.GetCellString(1, 1, 0))
        Assert.Equal("一般地区", cell.GetCellString(3, 3, 0))
        Assert.Equal("1|基本工资||550×12÷251||26.29", Row(cell, 0, 5))
        ' Prices print with two decimals, so the stored 4.5 shows as 4.50.
        Assert.Equal("2|辅助工资||550×15%||4.50", Row(cell, 0, 6))
        Assert.Equal("续上表", cell.GetCellString(1, 2, 1))
        Assert.Equal("高级工人工预算单价计算表", cell.GetCellString(1, 1, 1))
    End Sub

    ''' <summary>
    ''' One material with two delivery conditions, weighted 60 and 40, and one transport line under
    ''' each condition; the tests below share these statements.
    ''' </summary>
    Const DriveSort As String = "INSERT INTO priceMaterialDriveSort (driveSortID, driveSortName, driveunit, TranGoodNum, CarGoodNum, Price) VALUES (1, '水泥', 't', 30, 70, 45.6)",
        DriveMain As String = "INSERT INTO priceMaterialDriveMain (driveSortID, ConditionID, `Condition`, ConditionAdress, ConditionPercent, ConditionNum) VALUES " &
            "(1, 1, '厂家', '某水泥厂', 60, 40), (1, 2, '中转站', '某火车站', 40, 53.9)",
        DriveDetail As String = "INSERT INTO priceMaterialDriveDetail (driveSortID, ConditionID, DriveFeeSortName, DriveBEAdress, DriveLenght, DriveFeeFormula, DriveFeeFormulaOther, DriveFeeSUM) VALUES " &
            "(1, 1, '汽车运费', '水泥厂-工地', 30, '0.5×30+1.2', NULL, 16.2), (1, 2, '火车运费', '车站-工地', 120, '0.2×120', '2.5', 26.5)"

    <Fact>
    Public Sub MaterialTransportListsEachDeliveryConditionInItsOwnBlock()
        Dim m As PrjModule = Project("运输费用表", DriveSort, DriveMain, DriveDetail)
        Dim one As AxCell = Generate(m, "ReportPriceMaterialDriveFee_1")
        Assert.Equal("水泥", one.GetSheetLabel(0))
        Assert.Equal("水泥", one.GetCellString(9, 2, 0))
        Assert.Equal("中转站", one.GetCellString(4, 3, 0))
        ' With DriveFeeFormulaOther NULL the formula prints as stored. Lengths and sums print with
        ' four decimals.
        Assert.Equal("1|汽车运费||||水泥厂-工地||30.0000||0.5×30+1.2||16.2000", Row(one, 0, 7))
        ' A non-null DriveFeeFormulaOther is appended with "+": "0.2×120" and "2.5" give
        ' "0.2×120+2.5".
        Assert.Equal("2|火车运费||||车站-工地||120.0000||0.2×120+2.5||26.5000", Row(one, 0, 12))
        Assert.Equal("53.9000", one.GetCellString(12, 16, 0))
        ' The last row shows the material's Price, 45.6, which agrees with 40 × 60% + 53.9 × 40% =
        ' 45.56 rounded to one place.
        Assert.Equal("45.6000", one.GetCellString(10, one.GetRows(0) - 1, 0))

        ' The other layout of the same data puts the condition address, fee name and formula at
        ' different cells, with its own per-t label in the last row.
        Dim two As AxCell = Generate(m, "ReportPriceMaterialDriveFee")
        Assert.Equal("某火车站", two.GetCellString(3, 15, 0))
        Assert.Equal("火车运费", two.GetCellString(4, 13, 0))
        Assert.Equal("0.2×120+2.5", two.GetCellString(8, 13, 0))
        Assert.Equal("每t运杂费(元)", two.GetCellString(1, two.GetRows(0) - 1, 0))
        Assert.Equal("45.6000", two.GetCellString(12, two.GetRows(0) - 1, 0))
    End Sub

    <Fact>
    Public Sub MixesShowAPairOfColumnsPerMaterial()
        ' No rows are added; the report works only on what GridPages.Open gives a new project.
        Dim cell As AxCell = Generate(Project("配合比表"), "ReportAssort")
        Assert.Equal("水泥", cell.GetCellString(4, 3, 0))
        Assert.Equal("数量(t)", cell.GetCellString(4, 4, 0))
        Assert.Equal("混凝土 C20 二级配", cell.GetCellString(2, 5, 0))
        ' The amount is compared to three decimal places.
        Assert.Equal(0.261, cell.GetCellDouble(4, 5, 0), 3)
        Assert.Equal("混凝土 C25 二级配", cell.GetCellString(2, 6, 0))
    End Sub

    <Fact>
    Public Sub EquipmentTransportRatesNameTheOrigin()
        ' SBFrom '1' prints as 国产 and '2' as 进口. A train length of 0 leaves its cell blank, while
        ' 500 prints as 500.00.
        Dim m As PrjModule = Project("设备运杂费表", "INSERT INTO PriceFeeForSBDrive (SBUserCode, SBName, SBType, SBFrom, SBTrainlength, SBAllFee) VALUES " &
            "('1', '水轮发电机组', '主要设备', '1', 500, 5.23), ('2', '桥式起重机', '主要设备', '2', 0, 3.1)")
        Dim cell As AxCell = Generate(m, "ReportSBDriveFee")
        Assert.Equal("1|水轮发电机组|主要设备|国产|500.00||||5.23", Row(cell, 0, 4))
        Assert.Equal("2|桥式起重机|主要设备|进口|||||3.10", Row(cell, 0, 5))
    End Sub

    <Fact>
    Public Sub ElectricityPriceShowsTheGridFormulaAndLeavesTheEngineOneBlankWithoutEngines()
        ' No rows are added, so only the default grid price gives figures.
        Dim cell As AxCell = Generate(Project("施工用电表"), "ReportDFee")
        Assert.Equal("0.55", cell.GetCellString(2, 4, 0))
        Assert.Equal("0.55÷((1-5%)×(1-4%))+0.03", cell.GetCellString(2, 11, 0))
        Assert.Equal("", cell.GetCellString(2, 12, 0))
        ' With no engines both terms of the weighted formula are 0 and the percentages show as
        ' 100% and 0%.
        Assert.Equal("0×100% +0×0%", cell.GetCellString(2, 13, 0))
    End Sub

    ''' <summary>
    ''' One water system (TreeCode 00010001) with two subsystems one level below it, at 60% and 40%.
    ''' SW11 has five parameters; SW12 has only a machine fee.
    ''' </summary>
    Const Water As String = "INSERT INTO PriceMaterialDFS (TreeCode, GljCode, Sort, Name, SJPercent, BasePrice, Price, baseAndPrice) VALUES " &
            "('00010001', 'SW1', 2, '一级供水', 100, 0, 0.8, 0.86), ('000100010001', 'SW11', 2, '取水泵站', 60, 0.1, 0.8, 0.85), ('000100010002', 'SW12', 2, '加压泵站', 40, 0, 0.9, 0.9)",
        WaterPars As String = "INSERT INTO PriceMaterialDFSParMain (GljCode, FldEle_ID, FldEle_Num, FldEle_SPell, sort) VALUES ('SW11', 1, 120, '_BengMachineFee', 2), " &
            "('SW11', 2, 200, '_BengNum', 2), ('SW11', 3, 0.8, '_K', 2), ('SW11', 4, 8, '_WaterLostNum', 2), ('SW11', 5, 0.03, '_MachineRepareFee', 2), ('SW12', 1, 90, '_BengMachineFee', 2)"

    <Fact>
    Public Sub WaterPriceGetsOneBlockPerSubsystemAndTheWeightedSum()
        Dim cell As AxCell = Generate(Project("施工用水表", Water, WaterPars), "ReportSFee")
        Assert.Equal("SW1|名称|一级供水|", Row(cell, 0, 3))
        Assert.Equal(" 取水泵站:60.0000%", cell.GetCellString(2, 4, 0))
        Assert.Equal("120.00", cell.GetCellString(2, 5, 0))
        ' Built from SW11's parameters in their roles: 120 machine fee, 200 count, 0.8 factor, 8%
        ' loss, 0.03 repair, and the 0.1 BasePrice added last.
        Assert.Equal("(120÷(200×0.8))÷(1-8%)+0.03+0.1", cell.GetCellString(2, 8, 0))
        Assert.Equal(" 加压泵站:40.0000%", cell.GetCellString(2, 11, 0))
        Assert.Equal("90.00", cell.GetCellString(2, 12, 0))
        ' The weighted sum takes each subsystem's baseAndPrice (0.85 and 0.9) with its SJPercent.
        Assert.Equal("0.85×60.0000% +0.9×40.0000% ", cell.GetCellString(2, cell.GetRows(0) - 1, 0))
        ' The price cell shows the system row's stored baseAndPrice, 0.86, and not a value worked
        ' out from the formula above.
        Assert.Equal("0.86", cell.GetCellString(4, cell.GetRows(0) - 1, 0))
    End Sub

    <Fact>
    Public Sub AirPriceFillsItsSubsystemFromTheParameters()
        Dim m As PrjModule = Project("施工用风表", "INSERT INTO PriceMaterialDFS (TreeCode, GljCode, Sort, Name, SJPercent, Price, baseAndPrice) VALUES " &
            "('00010001', 'FW1', 3, '固定式空压站', 100, 0, 0.145), ('000100010001', 'FW11', 3, '一号空压站', 100, 0.145, 0.145)",
            "INSERT INTO PriceMaterialDFSParMain (GljCode, FldEle_ID, FldEle_Num, FldEle_SPell, sort) VALUES ('FW11', 1, 300, '_WindMachinefee', 3), " &
            "('FW11', 2, 20, '_WindWaterMachineFee', 3), ('FW11', 3, 40, '_WindMachineNum', 3), ('FW11', 4, 0.75, '_K', 3), ('FW11', 5, 10, '_WindLost', 3), " &
            "('FW11', 6, 0.005, '_WindForCoolfee', 3), ('FW11', 7, 0.003, '_WindmachineRepare', 3), ('FW11', 8, 0.2, '_WindFee', 3)")
        Dim cell As AxCell = Generate(m, "ReportFFee")
        ' The system code is printed with a trailing space.
        Assert.Equal("FW1 ", cell.GetCellString(1, 3, 0))
        ' 300 and 20 are the two machine fees, 40 the machine count, 0.75 the factor, 10 the loss,
        ' and 0.005 and 0.003 the cooling and repair additions; the 60 is not one of the inserted
        ' parameters.
        Assert.Equal("((300+20)÷(40×60×0.75))÷(1-10%)+0.005+0.003", cell.GetCellString(2, 9, 0))
        ' 0.2 is the _WindFee parameter (FldEle_ID 8), weighted by the subsystem's 100%.
        Assert.Equal("0.2×100.0000% ", cell.GetCellString(2, cell.GetRows(0) - 1, 0))
        ' The system's price is its baseAndPrice, as for water; its Price is left 0 by the computation.
        Assert.Equal("0.145", cell.GetCellString(cell.GetCols(0) - 1, cell.GetRows(0) - 1, 0))
    End Sub

    <Fact>
    Public Sub ResourceSummarySortsLabourAndMainMaterialsOntoTheirSheets()
        ' One price with one norm: labour A0003 at 20 and diesel C00006 at 3, used by estimate
        ' item 0001 with Amount 1000.
        Dim m As PrjModule = Project("人材机汇总表",
            "INSERT INTO ProjPrice (PriceID, PriceCode, Name, Unit, FeeSortID, UserName) VALUES (1, 'JZ001', '一般土方开挖', '100m3', 1, 'admin')",
            "INSERT INTO ProjRation (RationID, RationCode, Name, Unit) VALUES (1, '10001', '一般土方开挖', '100m3')",
            "INSERT INTO ProjPriceAndRation (PriceID, RationID, Amount) VALUES (1, 1, 1)",
            "INSERT INTO ProjRationDetail (RationID, GljCode, Unit, Price, NewAmount, GljSort) VALUES (1, 'A0003', '工时', 5.62, 20, 1), (1, 'C00006', 'kg', 6.5, 3, 2)",
            "UPDATE ProjTable SET PriceID = 1, Amount = 1000 WHERE SortID = 1 AND TreeCode = '0001'")
        ' The editor's name is set on the module in memory, not through SQL.
        m.m_PrjProperty.EditerName = "张工"   ' as the 项目属性 page holds it
        Dim cell As AxCell = Generate(m, "ReportSumGlj")
        ' 20 × 1000 ÷ 100 = 200.000 and 3 × 1000 ÷ 100 = 30.000, which fits the 100m3 unit. Labour
        ' goes on sheet 0 and materials on sheet 1.
        Assert.Equal("1|A0003|中级工|工时|5.62|200.000", Row(cell, 0, 4))
        Assert.Equal("1|C00006|柴油|kg|6.50|30.000", Row(cell, 1, 4))
        Assert.Equal("编制：张工", cell.GetCellString(1, cell.GetRows(0) - 1, 0))
    End Sub

    <Fact>
    Public Sub SandAndGravelGetsASheetPerMaterialMadeOnSite()
        ' Two materials are marked as made on site, but only C00004 is given process rows.
        Dim m As PrjModule = Project("砂石料表", "UPDATE PriceMaterial SET MasterGive = 1 WHERE GljCode IN ('C00003', 'C00004')",
            "INSERT INTO PriceSslTable (TreeCode, GljCode, UserCode, Name, Unit, Amount, Price, Total) VALUES " &
            "('0001', 'C00004', '1', '碎石原料开采', 'm3', 1.1, 12.5, 13.75), ('0002', 'C00004', '2', '碎石加工', 'm3', 1, 20, 20)")
        Dim cell As AxCell = Generate(m, "ReportSSL")
        Assert.Equal(2, cell.GetTotalSheets())
        Assert.Equal("碎石", cell.GetSheetLabel(1))
        Assert.Equal("碎石", cell.GetCellString(2, 4, 1))
        ' 1.000 × 20.00 = 20.00; amounts print with three decimals and prices with two.
        Assert.Equal("2|碎石加工|m3|1.000|20.00|20.00", Row(cell, 1, 6))
        Assert.Equal("续上表", cell.GetCellString(1, 2, 1))
    End Sub

    <Fact>
    Public Sub MoneyFlowGetsAColumnPerConstructionYear()
        ' Two construction years; the second flow row uses MoneySort 4 and fills only YP1.
        Dim m As PrjModule = Project("资金流量计算表", "UPDATE ProjTableYearSetup SET YearSum = 2",
            "INSERT INTO ProjMoneyFlowdetail (SortID, TreeID, TreeCode, MoneySort, Code, Name, TotalMoney, YP1, YP2) VALUES (1, 1, '0001', 1, '一', '主体建筑工程', 1000, 600, 400)",
            "INSERT INTO ProjMoneyFlowdetail (SortID, TreeID, TreeCode, MoneySort, Code, Name, TotalMoney, YP1) VALUES (1, 1, '0001', 4, '', '不计入', 5, 5)")
        Dim cell As AxCell = Generate(m, "ReportMoneyFlow")
        Assert.Equal("单位：元", cell.GetCellString(1, 2, 0))   ' the unit the amounts are kept in
        ' The year header row numbers the columns 1 and 2, one per year in YearSum.
        Assert.Equal("|||1|2", Row(cell, 0, 4))
        Assert.Equal("一|主体建筑工程|1000.00|600.00|400.00", Row(cell, 0, 5))
        Assert.Equal(5 + 1 + 5, cell.GetRows(0))
    End Sub

    Const Prices As String = "INSERT INTO ProjPrice (PriceID, PriceCode, Name, Unit, FeeSortID, PriceSort, UserName) VALUES " &
            "(1, 'JZ001', '一般土方开挖', '100m3', 1, 1, 'admin'), (2, 'AZ001', '水轮机安装', '台', 2, 2, 'admin')",
        Rations As String = "INSERT INTO ProjRation (RationID, RationCode, Name, Unit) VALUES (1, '10001', '一般土方开挖', '100m3'), (2, '30001', '水轮机安装', '台')",
        PriceRations As String = "INSERT INTO ProjPriceAndRation (PriceID, RationID, Amount) VALUES (1, 1, 1), (2, 2, 1)",
        Details As String = "INSERT INTO ProjRationDetail (RationID, GljCode, Unit, Price, NewAmount, GljSort) VALUES " &
            "(1, 'A0003', '工时', 5.62, 20, 1), (1, 'C00006', 'kg', 6.5, 3, 2), (2, 'A0002', '工时', 6.61, 100, 1), (2, 'C00002', 't', 4500, 0.5, 2)"

    ''' <summary>Generates a report while answering the 单价分析表设置 dialog with 确定; tells whether its 取消 was enabled.</summary>
    Private Shared Function GenerateWithOptions(ByVal m As PrjModule, ByVal report As String, ByRef made As ReportBase, ByRef cancelEnabled As Boolean?) As AxCell
        ' seen stays Nothing unless the options form appears, which lets the caller tell "not
        ' asked" apart from an enabled or disabled 取消.
        Dim seen As Boolean? = Nothing
        Dim cell As AxCell = Generate(m, report, made,
            Function(f)
                ' Only the options form is handled here; returning False leaves every other window
                ' to Answer.
                If f.GetType().Name <> "frmReportProjPrice" Then Return False
                ' The buttons are private fields of the form, reached through TheProgram.Field by
                ' field name.
                seen = TheProgram.Field(Of Button)(f, "_btnCancel").Enabled
                TheProgram.Field(Of Button)(f, "_btnOK").PerformClick()
                Return True
            End Function)
        cancelEnabled = seen
        Return cell
    End Function

    <Fact>
    Public Sub InstallationPriceAnalysisAsksItsOptionsOnceAndGivesAPagePerInstallationPrice()
        Dim m As PrjModule = Project("安装单价分析表", Prices, Rations, PriceRations, Details)
        Dim r As ReportBase = Nothing
        Dim cancel As Boolean? = Nothing
        ' In the first run on a new project, 取消 is disabled, so the options have to be chosen, and
        ' after 确定 they are stored.
        Dim cell As AxCell = GenerateWithOptions(m, "ReportProjPrice_1", r, cancel)
        Assert.False(cancel)
        Assert.NotNull(r.LoadOption())
        Assert.Equal("单价编号：AZ001", cell.GetCellString(1, 2, 0))
        Assert.Equal("定额编号：30001", cell.GetCellString(1, 3, 0))
        ' The fee row total is 100.00 × 6.61 = 661.00.
        Assert.Equal("人工费||||661.00", Row(cell, 0, 6))
        Assert.Equal("高级工|工时|100.00|6.61|661.00", Row(cell, 0, 7))
        ' One 17-row page plus row 0 for the single installation price AZ001; the building price
        ' JZ001 gets no page.
        Assert.Equal(17 + 1, cell.GetRows(0))

        cell = GenerateWithOptions(m, "ReportProjPrice_1", r, cancel)
        ' With options now stored, the second run does not show the dialog, so cancel stays
        ' Nothing.
        Assert.Null(cancel)
    End Sub

    <Fact>
    Public Sub BuildingPriceAnalysisComputesTheFeesOfEachBuildingPrice()
        Dim m As PrjModule = Project("建筑单价分析表", Prices, Rations, PriceRations, Details)
        Dim r As ReportBase = Nothing
        Dim cancel As Boolean? = Nothing
        Dim cell As AxCell = GenerateWithOptions(m, "ReportProjPrice_Fundation_1", r, cancel)
        Assert.Equal("项目名称：一般土方开挖", cell.GetCellString(3, 2, 0))
        Assert.Equal("定额单位：100m3", cell.GetCellString(3, 3, 0))
        ' 20.00 × 5.62 = 112.40.
        Assert.Equal("中级工|工时|20.00|5.62|112.40", Row(cell, 0, 7))
        ' 112.40 labour plus 3.00 × 6.50 = 19.50 diesel gives 131.90.
        Assert.Equal("基本直接费||||131.90", Row(cell, 0, 11))
        ' 2.50% of 131.90 = 3.2975, shown as 3.30.
        Assert.Equal("其他直接费|%|2.50||3.30", Row(cell, 0, 12))
        Assert.Equal(17 + 1, cell.GetRows(0))
    End Sub

    <Fact>
    Public Sub BuildingPriceAnalysisPrintsADeductedResourceAndItsNegativeFees()
        Dim m As PrjModule = Project("建筑单价分析表扣减", Prices, Rations, PriceRations, Details, "UPDATE ProjRationDetail SET NewAmount = -3 WHERE GljCode = 'C00006'")
        Dim r As ReportBase = Nothing
        Dim cancel As Boolean? = Nothing
        ' NewAmount −3 stays negative: −3.00 × 6.50 = −19.50, and the material fee row carries the
        ' same negative figure.
        Dim t As String = Text(GenerateWithOptions(m, "ReportProjPrice_Fundation_1", r, cancel))
        Assert.Contains("柴油|kg|-3.00|6.50|-19.50", t)
        Assert.Contains("材料费||||-19.50", t)
    End Sub

    <Fact>
    Public Sub SandAndGravelProcessAnalysisGivesAPagePerProcessPrice()
        ' Price 1 becomes a process price (PriceSort 8, code SSL01), so this report has one page
        ' for it.
        Dim m As PrjModule = Project("砂石料工序分析表", Prices, Rations, PriceRations, Details, "UPDATE ProjPrice SET PriceSort = 8, PriceCode = 'SSL01' WHERE PriceID = 1")
        Dim cell As AxCell = Generate(m, "ReportProjPrice_SSL_1")
        Assert.Equal("单价编号：SSL01", cell.GetCellString(1, 2, 0))
        ' 3.00 × 6.50 = 19.50; the generation here runs without answering any dialog.
        Assert.Equal("柴油|kg|3.00|6.50|19.50", Row(cell, 0, 9))
        Assert.Equal(17 + 1, cell.GetRows(0))
    End Sub

    <Fact>
    Public Sub ZhejiangInstallationAnalysisPutsTwoPricesSideBySide()
        ' A third installation price uses norm 2 at amount 2, so it sits in the column pair after
        ' AZ001.
        Dim m As PrjModule = Project("安装单价分析表浙江", Prices, Rations, PriceRations, Details,
            "INSERT INTO ProjPrice (PriceID, PriceCode, Name, Unit, FeeSortID, PriceSort, UserName) VALUES (3, 'AZ002', '水轮机安装二', '台', 2, 2, 'admin')",
            "INSERT INTO ProjPriceAndRation (PriceID, RationID, Amount) VALUES (3, 2, 2)")
        Dim r As ReportBase = Nothing
        Dim cancel As Boolean? = Nothing
        Dim cell As AxCell = GenerateWithOptions(m, "ReportProjPrice", r, cancel)
        Assert.False(cancel)
        Assert.Equal("单价编号||||AZ001||AZ002|", Row(cell, 0, 2))
        ' The second price doubles the norm: 100.00 × 2 = 200.00 hours and 200.00 × 6.61 =
        ' 1322.00.
        Assert.Equal("A0002|高级工|工时|6.61|100.00|661.00|200.00|1322.00", Row(cell, 0, 7))
        ' The fee rows that the options show follow the lines.
        Assert.Equal("1|人工费||||661.00||1322.00", Row(cell, 0, 9))
    End Sub

    <Fact>
    Public Sub ZhejiangAnalysesKeepTheLinesOfALastPriceMadeOfTwoNorms()
        ' Price 2 also gets norm 1 and price 1 also gets norm 2, so each price is made of two
        ' norms.
        Dim m As PrjModule = Project("单价分析表两定额", Prices, Rations, PriceRations, Details,
            "INSERT INTO ProjPriceAndRation (PriceID, RationID, Amount) VALUES (2, 1, 1), (1, 2, 1)")
        ' Not summed, each price's second norm gives the query's last row, which repeats the price.
        For Each name As String In {"ReportProjPrice", "ReportProjPrice_Fundation"}
            ' The same options are saved for both reports so neither asks for them.
            Report(m, name).SaveOption(New option_report.frm_option With {.report = False, .dblprice = 2})
        Next
        Assert.Contains("A0002|高级工|工时|6.61|100.00|661.00", Text(Generate(m, "ReportProjPrice")))
        Assert.Contains("C00006|柴油|kg|6.50|3.00|19.50", Text(Generate(m, "ReportProjPrice_Fundation")))
    End Sub

    <Fact>
    Public Sub ZhejiangBuildingAnalysisListsResourcesThenNumberedFees()
        Dim m As PrjModule = Project("建筑单价分析表浙江", Prices, Rations, PriceRations, Details)
        Dim r As ReportBase = Nothing
        Dim cancel As Boolean? = Nothing
        Dim cell As AxCell = GenerateWithOptions(m, "ReportProjPrice_Fundation", r, cancel)
        Assert.Equal("JZ001", cell.GetCellString(5, 2, 0))
        Assert.Equal("C00006|柴油|kg|6.50|3.00|19.50||", Row(cell, 0, 8))
        ' The same 112.40 + 19.50 = 131.90 as in the other building analysis, here numbered 4 with
        ' two empty columns after it.
        Assert.Equal("4|基本直接费||||131.90||", Row(cell, 0, 12))
    End Sub

    <Fact>
    Public Sub ZhejiangBuildingAnalysisShowsTheTeamMemberPickedAndNotTheOther()
        ' Price 3's norm has two machines in the 自卸汽车 team: J3001 in use (CalState 1, amount 9.5)
        ' and J3002 not (CalState 0, NewAmount 0).
        Dim m As PrjModule = Project("建筑单价分析表班组", Prices, Rations, PriceRations, Details,
            "INSERT INTO ProjPrice (PriceID, PriceCode, Name, Unit, FeeSortID, PriceSort, UserName) VALUES (3, 'JZ002', '土方运输', '100m3', 1, 1, 'admin')",
            "INSERT INTO ProjRation (RationID, RationCode, Name, Unit) VALUES (3, '10003', '土方运输', '100m3')",
            "INSERT INTO ProjPriceAndRation (PriceID, RationID, Amount) VALUES (3, 3, 1)",
            "INSERT INTO ProjRationDetail (RationID, GljCode, Unit, Price, OldAmount, NewAmount, GljSort, Team, CalState) VALUES " &
            "(3, 'J3001', '台时', 79.7, 9.5, 9.5, 4, '自卸汽车', 1), (3, 'J3002', '台时', 102.01, 6.5, 0, 4, '自卸汽车', 0)")
        Dim r As ReportBase = Nothing
        Dim cancel As Boolean? = Nothing
        ' 79.70 × 9.50 = 757.15.
        Dim t As String = Text(GenerateWithOptions(m, "ReportProjPrice_Fundation", r, cancel))
        ' J3001 was picked from the 自卸汽车 team; J3002, unused, is no line (merged by name, it would blank J3001's).
        Assert.Contains("J3001|自卸汽车|台时|79.70|||9.50|757.15", t)
    End Sub

    <Fact>
    Public Sub ZhejiangSandAndGravelAnalysisShowsTheProcessPrice()
        Dim m As PrjModule = Project("砂石料工序分析表浙江", Prices, Rations, PriceRations, Details, "UPDATE ProjPrice SET PriceSort = 8, PriceCode = 'SSL01' WHERE PriceID = 1")
        Dim r As ReportBase = Nothing
        Dim cancel As Boolean? = Nothing
        Dim cell As AxCell = GenerateWithOptions(m, "ReportProjPrice_SSL", r, cancel)
        ' The process price SSL01 is shown here as 01.
        Assert.Equal("01", cell.GetCellString(5, 2, 0))
        Assert.Equal("一般土方开挖", cell.GetCellString(5, 3, 0))
        ' The same 20.00 × 5.62 = 112.40 labour line as in the building analysis, with two empty
        ' columns after it.
        Assert.Equal("A0003|中级工|工时|5.62|20.00|112.40||", Row(cell, 0, 7))
    End Sub
#End Region
End Class
