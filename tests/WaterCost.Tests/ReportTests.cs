using System;
using System.Data;
using System.Windows.Forms;
using AxCELL50Lib;
using Business;
using Business.DataAccess.PrjReport.ReportClass;
using Xunit;

namespace WaterCost.Tests
{
    /// <summary>The 概算附件附表 reports 3.01–3.13, generated as the report page does: template opened, WriteWorkSheet over the project's data.</summary>
    public class ReportTests
    {
        /// <summary>A new project with the given rows added, as the base price pages would have saved them.</summary>
        static PrjModule Project(string name, params string[] sql)
        {
            PrjModule module = TheProgram.OpenProject(name);
            foreach (string s in sql) module.ExecuteNonQuery(CommandType.Text, s);
            module.m_PrjProperty.UpdateData(false, null, null);   // as the 项目属性 page loads it when the project window opens
            return module;
        }

        /// <summary>ReportControl.LoadReport's rebuild: the report found in Reports\ by its class, its template opened and filled.</summary>
        static AxCell Generate(PrjModule module, string report)
        {
            ReportCollection list = ReportUtility.GetReportList(Application.StartupPath + "\\Reports", module);
            for (int i = 0; i < list.Count; i++)
            {
                if (list[i].GetType().Name != report) continue;
                AxCell cell = new AxCell();
                Assert.True(cell.OpenFile(list[i].TempletFileFullName, "") >= 0);
                Assert.True(list[i].WriteWorkSheet(cell, 0, cell.GetTotalSheets() - 1));
                return cell;
            }
            throw new InvalidOperationException(report + " is not in Reports");
        }

        static string Row(AxCell cell, int sheet, int row)
        {
            string[] texts = new string[cell.GetCols(sheet) - 1];
            for (int c = 1; c < cell.GetCols(sheet); c++) texts[c - 1] = cell.GetCellString(c, row, sheet);
            return string.Join("|", texts);
        }

        [Fact]
        public void LabourPricesGetASheetEachWithTheirCalculationRows()
        {
            PrjModule m = Project("人工单价表", "INSERT INTO PriceManualCAL (TreeCode, GLjCode, UserCode, Name, CalBase, Price) VALUES " +
                "('0002', 'A0001', '2', '辅助工资', '550×15%', 4.5), ('0001', 'A0001', '1', '基本工资', '550×12÷251', 26.29)");
            AxCell cell = Generate(m, "ReportManul");
            Assert.Equal(4, cell.GetTotalSheets());
            Assert.Equal("工长", cell.GetSheetLabel(0));
            Assert.Equal("工长人工预算单价计算表", cell.GetCellString(1, 1, 0));
            Assert.Equal("一般地区", cell.GetCellString(3, 3, 0));
            Assert.Equal("1|基本工资||550×12÷251||26.29", Row(cell, 0, 5));
            Assert.Equal("2|辅助工资||550×15%||4.50", Row(cell, 0, 6));
            Assert.Equal("续上表", cell.GetCellString(1, 2, 1));
            Assert.Equal("高级工人工预算单价计算表", cell.GetCellString(1, 1, 1));
        }

        const string DriveSort = "INSERT INTO priceMaterialDriveSort (driveSortID, driveSortName, driveunit, TranGoodNum, CarGoodNum, Price) VALUES (1, '水泥', 't', 30, 70, 45.6)",
            DriveMain = "INSERT INTO priceMaterialDriveMain (driveSortID, ConditionID, `Condition`, ConditionAdress, ConditionPercent, ConditionNum) VALUES " +
                "(1, 1, '厂家', '某水泥厂', 60, 40), (1, 2, '中转站', '某火车站', 40, 53.9)",
            DriveDetail = "INSERT INTO priceMaterialDriveDetail (driveSortID, ConditionID, DriveFeeSortName, DriveBEAdress, DriveLenght, DriveFeeFormula, DriveFeeSUM) VALUES " +
                "(1, 1, '汽车运费', '水泥厂-工地', 30, '0.5×30+1.2', 16.2), (1, 2, '火车运费', '车站-工地', 120, '0.2×120', 24)";

        [Fact]
        public void MaterialTransportListsEachDeliveryConditionInItsOwnBlock()
        {
            PrjModule m = Project("运输费用表", DriveSort, DriveMain, DriveDetail);
            AxCell one = Generate(m, "ReportPriceMaterialDriveFee_1");
            Assert.Equal("水泥", one.GetSheetLabel(0));
            Assert.Equal("水泥", one.GetCellString(9, 2, 0));
            Assert.Equal("中转站", one.GetCellString(4, 3, 0));
            Assert.Equal("1|汽车运费||||水泥厂-工地||30.0000||0.5×30+1.2||16.2000", Row(one, 0, 7));
            Assert.Equal("2|火车运费||||车站-工地||120.0000||0.2×120||24.0000", Row(one, 0, 12));
            Assert.Equal("53.9000", one.GetCellString(12, 16, 0));
            Assert.Equal("45.6000", one.GetCellString(10, one.GetRows(0) - 1, 0));

            AxCell two = Generate(m, "ReportPriceMaterialDriveFee");
            Assert.Equal("某火车站", two.GetCellString(3, 15, 0));
            Assert.Equal("火车运费", two.GetCellString(4, 13, 0));
            Assert.Equal("每t运杂费(元)", two.GetCellString(1, two.GetRows(0) - 1, 0));
            Assert.Equal("45.6000", two.GetCellString(12, two.GetRows(0) - 1, 0));
        }

        [Fact]
        public void MixesShowAPairOfColumnsPerMaterial()
        {
            AxCell cell = Generate(Project("配合比表"), "ReportAssort");
            Assert.Equal("水泥", cell.GetCellString(4, 3, 0));
            Assert.Equal("数量(t)", cell.GetCellString(4, 4, 0));
            Assert.Equal("混凝土 C20 二级配", cell.GetCellString(2, 5, 0));
            Assert.Equal(0.261, cell.GetCellDouble(4, 5, 0), 3);
            Assert.Equal("混凝土 C25 二级配", cell.GetCellString(2, 6, 0));
        }

        [Fact]
        public void EquipmentTransportRatesNameTheOrigin()
        {
            PrjModule m = Project("设备运杂费表", "INSERT INTO PriceFeeForSBDrive (SBUserCode, SBName, SBType, SBFrom, SBTrainlength, SBAllFee) VALUES " +
                "('1', '水轮发电机组', '主要设备', '1', 500, 5.23), ('2', '桥式起重机', '主要设备', '2', 0, 3.1)");
            AxCell cell = Generate(m, "ReportSBDriveFee");
            Assert.Equal("1|水轮发电机组|主要设备|国产|500.00||||5.23", Row(cell, 0, 4));
            Assert.Equal("2|桥式起重机|主要设备|进口|||||3.10", Row(cell, 0, 5));
        }

        [Fact]
        public void ElectricityPriceShowsTheGridFormulaAndLeavesTheEngineOneBlankWithoutEngines()
        {
            AxCell cell = Generate(Project("施工用电表"), "ReportDFee");
            Assert.Equal("0.55", cell.GetCellString(2, 4, 0));
            Assert.Equal("0.55÷((1-5%)×(1-4%))+0.03", cell.GetCellString(2, 11, 0));
            Assert.Equal("", cell.GetCellString(2, 12, 0));
            Assert.Equal("0×100% +0×0%", cell.GetCellString(2, 13, 0));
        }

        const string Water = "INSERT INTO PriceMaterialDFS (TreeCode, GljCode, Sort, Name, SJPercent, BasePrice, Price, baseAndPrice) VALUES " +
            "('00010001', 'SW1', 2, '一级供水', 100, 0, 0.8, 0.86), ('000100010001', 'SW11', 2, '取水泵站', 60, 0.1, 0.8, 0.85), ('000100010002', 'SW12', 2, '加压泵站', 40, 0, 0.9, 0.9)",
            WaterPars = "INSERT INTO PriceMaterialDFSParMain (GljCode, FldEle_ID, FldEle_Num, FldEle_SPell, sort) VALUES ('SW11', 1, 120, '_BengMachineFee', 2), " +
            "('SW11', 2, 200, '_BengNum', 2), ('SW11', 3, 0.8, '_K', 2), ('SW11', 4, 8, '_WaterLostNum', 2), ('SW11', 5, 0.03, '_MachineRepareFee', 2), ('SW12', 1, 90, '_BengMachineFee', 2)";

        [Fact]
        public void WaterPriceGetsOneBlockPerSubsystemAndTheWeightedSum()
        {
            AxCell cell = Generate(Project("施工用水表", Water, WaterPars), "ReportSFee");
            Assert.Equal("SW1|名称|一级供水|", Row(cell, 0, 3));
            Assert.Equal(" 取水泵站:60.0000%", cell.GetCellString(2, 4, 0));
            Assert.Equal("120.00", cell.GetCellString(2, 5, 0));
            Assert.Equal("(120÷(200×0.8))÷(1-8%)+0.03+0.1", cell.GetCellString(2, 8, 0));
            Assert.Equal(" 加压泵站:40.0000%", cell.GetCellString(2, 11, 0));
            Assert.Equal("90.00", cell.GetCellString(2, 12, 0));
            Assert.Equal("0.85×60.0000% +0.9×40.0000% ", cell.GetCellString(2, cell.GetRows(0) - 1, 0));
            Assert.Equal("0.86", cell.GetCellString(4, cell.GetRows(0) - 1, 0));
        }

        [Fact]
        public void AirPriceFillsItsSubsystemFromTheParameters()
        {
            PrjModule m = Project("施工用风表", "INSERT INTO PriceMaterialDFS (TreeCode, GljCode, Sort, Name, SJPercent, Price, baseAndPrice) VALUES " +
                "('00010001', 'FW1', 3, '固定式空压站', 100, 0.12, 0.12), ('000100010001', 'FW11', 3, '一号空压站', 100, 0.12, 0.12)",
                "INSERT INTO PriceMaterialDFSParMain (GljCode, FldEle_ID, FldEle_Num, FldEle_SPell, sort) VALUES ('FW11', 1, 300, '_WindMachinefee', 3), " +
                "('FW11', 2, 20, '_WindWaterMachineFee', 3), ('FW11', 3, 40, '_WindMachineNum', 3), ('FW11', 4, 0.75, '_K', 3), ('FW11', 5, 10, '_WindLost', 3), " +
                "('FW11', 6, 0.005, '_WindForCoolfee', 3), ('FW11', 7, 0.003, '_WindmachineRepare', 3), ('FW11', 8, 0.2, '_WindFee', 3)");
            AxCell cell = Generate(m, "ReportFFee");
            Assert.Equal("FW1 ", cell.GetCellString(1, 3, 0));
            Assert.Equal("((300+20)÷(40×60×0.75))÷(1-10%)+0.005+0.003", cell.GetCellString(2, 9, 0));
            Assert.Equal("0.2×100.0000% ", cell.GetCellString(2, cell.GetRows(0) - 1, 0));
        }

        [Fact]
        public void ResourceSummarySortsLabourAndMainMaterialsOntoTheirSheets()
        {
            PrjModule m = Project("人材机汇总表",
                "INSERT INTO ProjPrice (PriceID, PriceCode, Name, Unit, FeeSortID, UserName) VALUES (1, 'JZ001', '一般土方开挖', '100m3', 1, 'admin')",
                "INSERT INTO ProjRation (RationID, RationCode, Name, Unit) VALUES (1, '10001', '一般土方开挖', '100m3')",
                "INSERT INTO ProjPriceAndRation (PriceID, RationID, Amount) VALUES (1, 1, 1)",
                "INSERT INTO ProjRationDetail (RationID, GljCode, Unit, Price, NewAmount, GljSort) VALUES (1, 'A0003', '工时', 5.62, 20, 1), (1, 'C00006', 'kg', 6.5, 3, 2)",
                "UPDATE ProjTable SET PriceID = 1, Amount = 1000 WHERE SortID = 1 AND TreeCode = '0001'",
                "UPDATE ItemSetup SET EditerName = '张工'");
            AxCell cell = Generate(m, "ReportSumGlj");
            Assert.Equal("1|A0003|中级工|工时|5.62|200.000", Row(cell, 0, 4));
            Assert.Equal("1|C00006|柴油|kg|6.50|30.000", Row(cell, 1, 4));
            Assert.Equal("编制：张工", cell.GetCellString(1, cell.GetRows(0) - 1, 0));
        }

        [Fact]
        public void SandAndGravelGetsASheetPerMaterialMadeOnSite()
        {
            PrjModule m = Project("砂石料表", "UPDATE PriceMaterial SET MasterGive = 1 WHERE GljCode IN ('C00003', 'C00004')",
                "INSERT INTO PriceSslTable (TreeCode, GljCode, UserCode, Name, Unit, Amount, Price, Total) VALUES " +
                "('0001', 'C00004', '1', '碎石原料开采', 'm3', 1.1, 12.5, 13.75), ('0002', 'C00004', '2', '碎石加工', 'm3', 1, 20, 20)");
            AxCell cell = Generate(m, "ReportSSL");
            Assert.Equal(2, cell.GetTotalSheets());
            Assert.Equal("碎石", cell.GetSheetLabel(1));
            Assert.Equal("碎石", cell.GetCellString(2, 4, 1));
            Assert.Equal("2|碎石加工|m3|1.000|20.00|20.00", Row(cell, 1, 6));
            Assert.Equal("续上表", cell.GetCellString(1, 2, 1));
        }

        [Fact]
        public void MoneyFlowGetsAColumnPerConstructionYear()
        {
            PrjModule m = Project("资金流量计算表", "UPDATE ProjTableYearSetup SET YearSum = 2",
                "INSERT INTO ProjMoneyFlowdetail (SortID, TreeID, TreeCode, MoneySort, Code, Name, TotalMoney, YP1, YP2) VALUES (1, 1, '0001', 1, '一', '主体建筑工程', 1000, 600, 400)",
                "INSERT INTO ProjMoneyFlowdetail (SortID, TreeID, TreeCode, MoneySort, Code, Name, TotalMoney, YP1) VALUES (1, 1, '0001', 4, '', '不计入', 5, 5)");
            AxCell cell = Generate(m, "ReportMoneyFlow");
            Assert.Equal("|||1|2", Row(cell, 0, 4));
            Assert.Equal("一|主体建筑工程|1000.00|600.00|400.00", Row(cell, 0, 5));
            Assert.Equal(5 + 1 + 5, cell.GetRows(0));
        }
    }
}
