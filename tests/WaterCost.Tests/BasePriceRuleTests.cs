/*
 * Drives the machine, sand-and-gravel and mix sub-tabs of the 基础价格 page, then checks the prices
 * stored in the project database. It also checks them again after 计算当前 recomputes them. Each test
 * opens a named project window through BasePriceTests.Open, which comes in by using static along
 * with Pick and Query. It finds rows by the text they show, edits cells, presses tool-bar buttons
 * or answers dialogs, and reads results back with SQL on the window's m_PrjModule. Many tests run
 * the same query before and after CalculateCurrent, so the page's own recomputation and the
 * command's must agree to four places. Rows added to the shared gsfoundation tables are removed in
 * a finally block.
 */
using System;
using System.Data;
using System.Windows.Forms;
using Business.PrjMachine;
using C1.Win.C1Command;
using WaterCost.Ixtator;
using Xunit;
using static WaterCost.Tests.BasePriceTests;

namespace WaterCost.Tests
{
    /// <summary>基础价格's machines, sand and gravel and mixes: what the pages compute and what 计算当前 computes agree.</summary>
    public class BasePriceRuleTests
    {
        /// <summary>
        /// Clicks 计算当前 through the command read by name from the window's ITEM_Func_Current field.
        /// Tests call it after page edits and repeat their query, so a price the page stored must
        /// survive the command's recomputation unchanged.
        /// </summary>
        static void CalculateCurrent(FormItem item)
        {
            TheProgram.Click(TheProgram.Field<C1Command>(item, "ITEM_Func_Current"));
        }

        /// <summary>The row whose column col (after the fixed columns; -1: any column) shows text.</summary>
        static int Row(BaseGrid grid, int col, string text)
        {
            // The scan starts at the first non-fixed row and walks every column. With col below
            // zero, the first row holding text in any column wins, fixed columns included. With
            // col zero or more, only column ColFixed + col is compared, so col counts from the
            // first scrollable column. Cells go through Convert.ToString, so a null cell reads as
            // an empty string.
            for (int r = grid.Rows.Fixed; r < grid.Rows.Count; r++)
                for (int c = 0; c < grid.Cols.Count; c++)
                    if ((col < 0 || c == grid.ColFixed + col) && text.Equals(Convert.ToString(grid[r, c]))) return r;
            // Throwing makes a missing code fail at the lookup itself instead of later selecting a
            // row that is not there.
            throw new InvalidOperationException(text + " is not shown");
        }

        /// <summary>The tool bar of the panel that holds the grid.</summary>
        static ToolStrip Bar(BaseGrid grid)
        {
            // The predicate accepts every tool bar, so whichever one TheProgram.Find returns under
            // the grid's parent is taken. Callers rely on that parent holding the bar whose
            // buttons they press.
            return TheProgram.Find<C1ToolBar>(grid.Parent, b => true);
        }

        /// <summary>The machine list with the machines of the named tree node shown.</summary>
        static BaseGrid Machines(FormItem item, string node)
        {
            BaseGrid tree = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_Machine_Tree");
            // Matches the node's text in any tree column. Setting Row is the selection change to
            // which the machine list answers.
            tree.Row = Row(tree, -1, node);
            // The list is read only after the tree row is set, so the caller gets the grid holding
            // that class's machines.
            return TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_Machine_Main");
        }

        [Fact]
        public void MachineClassesAreScaledOnceAndSummedByTheirParts()
        {
            // Sub-tab 4 is the machine page, with the class tree, the machine list m_Machine_Main
            // and the parts grid m_machine_Detail.
            FormItem item = Open("机械系数", 4);
            BaseGrid machines = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_Machine_Main");
            // Selecting J1001 by its code column makes it the row the next edit goes to.
            machines.Row = Row(machines, PrjMachineMainCols.ColGLjCode, "J1001");
            // With OneNum at 1.1 only the first class is scaled: 35.6 × 1.1 = 39.16. The second
            // class stays 15.174 + 67.05 = 82.224, so the price is 121.384.
            TheProgram.Edit(machines, machines.Row, machines.ColFixed + PrjMachineMainCols.ColOneNum, "1.1");
            // J1001: first class 35.6 × 1.1, second class 2.7 × 5.62 + 14.9 × 4.5.
            Assert.Equal("39.1600,82.2240,121.3840", Query(item, "SELECT CONCAT_WS(',', OneTotol, TwoTotol, Price) FROM PriceMachine WHERE GljCode = 'J1001'"));
            CalculateCurrent(item);
            // The same result after 计算当前 shows OneNum is applied once. Scaling the stored 39.16
            // again would give 43.076 and a price of 125.300.
            Assert.Equal("39.1600,82.2240,121.3840", Query(item, "SELECT CONCAT_WS(',', OneTotol, TwoTotol, Price) FROM PriceMachine WHERE GljCode = 'J1001'"));
            // J1001's row is looked up again rather than trusting machines.Row, so the check reads
            // the row that now holds it.
            machines.Row = Row(machines, PrjMachineMainCols.ColGLjCode, "J1001");
            // Compared as a decimal, so 121.3840 in the database and the grid's own text form
            // compare equal.
            Assert.Equal(121.384m, Convert.ToDecimal(machines[machines.Row, machines.ColFixed + PrjMachineMainCols.ColPrice]));
            item.Close();
        }
        [Fact]
        public void PartsAddedToANewMachinePriceItInTheirClass()
        {
            FormItem item = Open("机械组成类别", 4);
            BaseGrid machines = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_Machine_Main");
            BaseGrid parts = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_machine_Detail");
            // Add on the list's last row creates a machine and selects it. Its code is read back
            // from that row because the add picks it.
            GridPages.Click(machines, machines.UIElement.COMM_ADD, machines.Rows.Count - 1);
            string code = Convert.ToString(machines[machines.Row, machines.ColFixed + PrjMachineMainCols.ColGLjCode]);
            // Parts picked from the dialog come one each, in the first class.
            Pick("manualCtrl", "GridManual", () => TheProgram.Click(parts.UIElement.COMM_ADD), DialogResult.OK, "A0002");
            // With the labour part A0002 alone, first class and price are both 6.61, so a picked
            // part enters at amount one in the first class.
            Assert.Equal("6.6100,6.6100", Query(item, "SELECT CONCAT_WS(',', OneTotol, Price) FROM PriceMachine WHERE GljCode = '" + code + "'"));
            Pick("materialCtrl", "MaterialGrid", () => TheProgram.Click(parts.UIElement.COMM_ADD), DialogResult.OK, "C00006");
            // Adding the material C00006 raises both to 11.11, a step of 11.11 − 6.61 = 4.50 for
            // one unit of it.
            Assert.Equal("11.1100,11.1100", Query(item, "SELECT CONCAT_WS(',', OneTotol, Price) FROM PriceMachine WHERE GljCode = '" + code + "'"));
            CalculateCurrent(item);
            // After 计算当前 the second class is 0 and the first keeps 11.11, so the command leaves
            // both parts in the class the page gave them.
            Assert.Equal("11.1100,0.0000,11.1100", Query(item, "SELECT CONCAT_WS(',', OneTotol, TwoTotol, Price) FROM PriceMachine WHERE GljCode = '" + code + "'"));
            item.Close();
        }
        [Fact]
        public void APartsFormulaStartingWithMinusTakesFromItsAmount()
        {
            FormItem item = Open("机械组成扣减", 4);
            // The 土石方机械 class must be shown for J1001 to be listed. Once J1001 is selected, the
            // parts grid shows its parts.
            BaseGrid machines = Machines(item, "土石方机械");
            BaseGrid parts = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_machine_Detail");
            machines.Row = Row(machines, PrjMachineMainCols.ColGLjCode, "J1001");
            // J1001 takes 2.7 of A0003; the formula typed for that part is -0.7.
            TheProgram.Edit(parts, Row(parts, PrjMachineDetailCols.ColDetailCode, "A0003"), parts.ColFixed + PrjMachineDetailCols.ColChangeFormula, "-0.7");
            // 2.7 − 0.7 = 2: a formula starting with a minus takes from the current amount instead
            // of setting the amount to −0.7.
            Assert.Equal("2.0000", Query(item, "SELECT NewAmount FROM PriceMachineDetail WHERE GljCode = 'J1001' AND DetailCode = 'A0003'"));
            item.Close();
        }
        [Fact]
        public void TheMachineSearchTypedWithNoClassSelectedFiltersTheClassPickedNext()
        {
            FormItem item = Open("机械无分类过滤", 4);
            BaseGrid tree = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_Machine_Tree");
            BaseGrid machines = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_Machine_Main");
            // Row -1 leaves no class selected, the state in which the search text is typed.
            tree.Row = -1;
            ((TextBox)((Control[])machines.UserData)[2]).Text = "J1001";
            // Picking a class through Machines is what applies the search typed earlier. The list
            // is read again afterwards.
            machines = Machines(item, "土石方机械");
            // Only J1001 is left among the class's non-fixed rows.
            Assert.Equal(1, machines.Rows.Count - machines.Rows.Fixed);
            item.Close();
        }
        [Fact]
        public void APickedPartsQuantityStaysEditableAtZero()
        {
            FormItem item = Open("机械组成数量", 4);
            BaseGrid machines = Machines(item, "土石方机械");
            BaseGrid parts = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_machine_Detail");
            machines.Row = Row(machines, PrjMachineMainCols.ColGLjCode, "J1001");
            Pick("manualCtrl", "GridManual", () => TheProgram.Click(parts.UIElement.COMM_ADD), DialogResult.OK, dlg =>
            {
                // m_SelectedGrid lists what has been picked; its first non-fixed row is A0002, the
                // only pick.
                BaseGrid chosen = TheProgram.Field<BaseGrid>(dlg, "m_SelectedGrid");
                // Zero goes in first. The second edit, to 2, lands only if the cell still takes
                // input once it holds zero.
                TheProgram.Edit(chosen, chosen.Rows.Fixed, chosen.Cols["数量"].Index, "0");
                TheProgram.Edit(chosen, chosen.Rows.Fixed, chosen.Cols["数量"].Index, "2");
            }, "A0002");
            // The stored amount is the 2 typed after the zero.
            Assert.Equal("2.0000", Query(item, "SELECT NewAmount FROM PriceMachineDetail WHERE GljCode = 'J1001' AND DetailCode = 'A0002'"));
            item.Close();
        }
        [Fact]
        public void TheMixMaterialDialogShowsPricesButNoQuantityTypeOrCapacity()
        {
            // Sub-tab 7 is the mix page. Adding on its details grid m_GridDetail opens
            // DlgInsertDetail.
            FormItem item = Open("配合比选材料", 7);
            BaseGrid details = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PAssortCtrl, "m_GridDetail");
            // Stays null if no DlgInsertDetail appears, so the final check fails instead of
            // passing on nothing.
            string widths = null;
            TheProgram.Answer(() => TheProgram.Click(details.UIElement.COMM_ADD), dlg =>
            {
                // Any other window is left to Answer's other arguments.
                if (!(dlg is WaterCost.Ixtator.Dialog.DlgInsertDetail.DlgInsertDetail)) return false;
                BaseGrid chosen = TheProgram.Field<BaseGrid>(dlg, "m_SelectedGrid");
                // The columns are looked up by caption, and a column counts as hidden only at
                // width 0.
                widths = string.Join(",", Array.ConvertAll(new[] { "预算单价", "基价", "数量", "类型", "额定容量" }, c => chosen.Cols[c].Width == 0 ? "hidden" : "shown"));
                // Nothing is picked or confirmed; the callback only records the widths.
                return false;
            }, DialogResult.OK, DialogResult.Cancel, false);
            // In the order of the captions above: both price columns shown, and quantity, type and
            // rated capacity hidden.
            Assert.Equal("shown,shown,hidden,hidden,hidden", widths);
            item.Close();
        }
        [Fact]
        public void AnInterpolatedMachineSizeIsPricedByCalculateCurrent()
        {
            FormItem item = Open("补充台时费单价", 4);
            // J3001 and the row after it in the 运输机械 list are the two sizes used below.
            BaseGrid machines = Machines(item, "运输机械");
            int row = Row(machines, PrjMachineMainCols.ColGLjCode, "J3001");
            // Selects J3001 and the next row in column Cols.Fixed + 2, the pair of neighbouring
            // sizes the new size is placed between.
            machines.Select(machines.GetCellRange(row, machines.Cols.Fixed + 2, row + 1, machines.Cols.Fixed + 2));
            TheProgram.Answer(delegate(Form dlg)
            {
                // 10 is the new size, halfway between the selected pair.
                TheProgram.Field<TextBox>(dlg, "txtModel").Text = "10";
                TheProgram.Field<Button>(dlg, "btnOK").PerformClick();
            }, () => TheProgram.Press(Bar(machines), "补充机械台时费"));
            // The new machine gets its price from 计算当前 here.
            CalculateCurrent(item);
            // Halfway between 8 t and 12 t: first class 26.545, second 1.3 × 5.62 + 12.4 × 4.5, third 1.2.
            Assert.Equal("26.5450,63.1060,1.2000,90.8510", Query(item, "SELECT CONCAT_WS(',', OneTotol, TwoTotol, ThreeTotol, Price) FROM PriceMachine WHERE GljCode = 'J3002_0'"));
            item.Close();
        }

        [Fact]
        public void AnInterpolatedSizeAfterTenOthersOfItsModelTakesTheNextFreeCode()
        {
            FormItem item = Open("补充台时费编号", 4);
            // i runs 0 through 10, so eleven codes, J3002_0 to J3002_10, are taken. Each copies
            // J3002's class, name, unit and spec name, with sizes 13 to 23.
            for (int i = 0; i <= 10; i++)
                item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "INSERT INTO PriceMachine (TreeID, GljCode, Name, Unit, GGName, GGNumeric) "
                    + "SELECT TreeID, 'J3002_" + i + "', Name, Unit, GGName, 13 + " + i + " FROM PriceMachine WHERE GljCode = 'J3002'");
            BaseGrid machines = Machines(item, "运输机械");
            int row = Row(machines, PrjMachineMainCols.ColGLjCode, "J3001");
            machines.Select(machines.GetCellRange(row, machines.Cols.Fixed + 2, row + 1, machines.Cols.Fixed + 2));
            TheProgram.Answer(delegate(Form dlg)
            {
                TheProgram.Field<TextBox>(dlg, "txtModel").Text = "10";
                TheProgram.Field<Button>(dlg, "btnOK").PerformClick();
            }, () => TheProgram.Press(Bar(machines), "补充机械台时费"));
            // The size-10 row lands at J3002_11, the first free suffix, so the code search must go
            // past two-digit suffixes.
            Assert.Equal("10.0000", Query(item, "SELECT GGNumeric FROM PriceMachine WHERE GljCode = 'J3002_11'"));
            item.Close();
        }

        [Fact]
        public void AMachinePartExpandsIntoItsPartsTimesItsAmountAndMergesThem()
        {
            FormItem item = Open("替换机械明细", 4);
            BaseGrid machines = Machines(item, "动力机械");
            BaseGrid parts = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_machine_Detail");
            machines.Row = Row(machines, PrjMachineMainCols.ColGLjCode, "J4001");
            // J4002 is picked from the dialog's machine tab as a part of J4001.
            Pick("machineCtrl", "MachineGrid", () => TheProgram.Click(parts.UIElement.COMM_ADD), DialogResult.OK, "J4002");
            int row = Row(parts, PrjMachineDetailCols.ColDetailCode, "J4002");
            // Amount 2 is the factor by which J4002's own parts are multiplied when it is
            // expanded.
            TheProgram.Edit(parts, row, parts.ColFixed + PrjMachineDetailCols.ColNewAmount, "2");
            parts.Row = Row(parts, PrjMachineDetailCols.ColDetailCode, "J4002");
            // 替换机械明细 acts on the selected part row, and its question is answered Yes.
            TheProgram.Answer(DialogResult.Yes, () => TheProgram.Press(Bar(parts), "替换机械明细"));
            // J4001 takes 1.3 h, 46.8 kW·h and 9.32 first class; J4002, twice, 1.3 h, 16.8 kW·h and 1.35.
            Assert.Equal("A0003 3.9000,C110010 80.4000,J9001 12.0200", Query(item, "SELECT CONCAT(DetailCode, ' ', NewAmount) FROM PriceMachineDetail WHERE GljCode = 'J4001' ORDER BY DetailCode"));
            item.Close();
        }
        [Fact]
        public void AReplacedMachinePartIsPricedByCalculateCurrent()
        {
            FormItem item = Open("替换机械组成", 4);
            BaseGrid machines = Machines(item, "土石方机械");
            BaseGrid parts = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_machine_Detail");
            machines.Row = Row(machines, PrjMachineMainCols.ColGLjCode, "J1001");
            // A0003 is the part to be replaced.
            parts.Row = Row(parts, PrjMachineDetailCols.ColDetailCode, "A0003");
            // 替换 picks A0001 from the labour tab, and the message box that follows is answered No.
            Pick("manualCtrl", "GridManual", () => TheProgram.Press(Bar(parts), "替换"), DialogResult.No, "A0001");
            // A0001 has taken A0003's place, and the other two parts stay.
            Assert.Equal("A0001,C00006,J9001", Query(item, "SELECT DetailCode FROM PriceMachineDetail WHERE GljCode = 'J1001' ORDER BY DetailCode"));
            CalculateCurrent(item);
            // The replacement comes in the first class: 35.6 + 2.7 × 7.11, second class 14.9 × 4.5.
            Assert.Equal("54.7970,67.0500,121.8470", Query(item, "SELECT CONCAT_WS(',', OneTotol, TwoTotol, Price) FROM PriceMachine WHERE GljCode = 'J1001'"));
            item.Close();
        }
        [Fact]
        public void AMixOfKilogramsAndCubicMetresIsPricedPerKilogramAndAReplacementByCalculateCurrent()
        {
            FormItem item = Open("配合比公斤", 7);
            BaseGrid mixes = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PAssortCtrl, "m_GridMain");
            BaseGrid parts = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PAssortCtrl, "m_GridDetail");
            // C00003 is the 砂 detail of the mix shown.
            parts.Row = Row(parts, Business.PrjAssort.PrjAssortDetailCols.DetailCode, "C00003");
            // The page's replace command swaps it for C00005, and the question that follows is
            // answered No.
            Pick("materialCtrl", "MaterialGrid", () => TheProgram.Click(parts.UIElement.COMM_REPLACE), DialogResult.No, "C00005");
            CalculateCurrent(item);
            // CHNT0001: 0.5 m3 of 砂 at 60 becomes 块石 at 50.
            Assert.Equal("147.9550", Query(item, "SELECT Price FROM PriceAssort WHERE AssortCode = 'CHNT0001'"));
            // A new mix on the list's last row; later queries find it as CHNT0003.
            GridPages.Click(mixes, mixes.UIElement.COMM_ADD, mixes.Rows.Count - 1);
            // Both materials are picked in one dialog.
            Pick("materialCtrl", "MaterialGrid", () => TheProgram.Click(parts.UIElement.COMM_ADD), DialogResult.OK, "C00001", "C00004");
            TheProgram.Edit(parts, Row(parts, Business.PrjAssort.PrjAssortDetailCols.DetailCode, "C00001"), parts.ColFixed + Business.PrjAssort.PrjAssortDetailCols.NewAmount, "350");
            TheProgram.Edit(parts, Row(parts, Business.PrjAssort.PrjAssortDetailCols.DetailCode, "C00004"), parts.ColFixed + Business.PrjAssort.PrjAssortDetailCols.NewAmount, "0.9");
            // 350 kg of 水泥 at 300 per t, 0.9 m3 of 碎石 at 55.
            Assert.Equal("kg 0.3000,154.5000", Query(item, "SELECT CONCAT(d.Unit, ' ', d.Price) FROM PriceAssortDetail d WHERE d.AssortCode = 'CHNT0003' AND d.DetailCode = 'C00001' "
                + "UNION ALL SELECT Price FROM PriceAssort WHERE AssortCode = 'CHNT0003'"));
            item.Close();
        }

        [Fact]
        public void AMixSchemeScalesItsMaterialAndSwapsCodesInEveryMix()
        {
            FormItem item = Open("配合比调整", 7);
            BaseGrid mixes = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PAssortCtrl, "m_GridMain");
            ToolStrip bar = Bar(mixes);
            // adjust opens 配合比调整 from the mix list's bar and ticks the way whose CalID is way. It
            // sets ckbChangeAll to all, which decides whether every mix changes, and confirms.
            Action<int, bool> adjust = (way, all) => TheProgram.Answer(delegate(Form dlg)
            {
                BaseGrid ways = ((Business.Dialog.DlgInsertDetail.AssortChange.AssortChange)dlg).m_Grid_ChangeMain;
                ways[Row(ways, WaterCost.Ixtator.Dialog.PrjAssortChangeCol.CalID, way.ToString()), ways.ColFixed + WaterCost.Ixtator.Dialog.PrjAssortChangeCol.CalisSelect] = true;
                TheProgram.Field<CheckBox>(dlg, "ckbChangeAll").Checked = all;
                TheProgram.Field<Button>(dlg, "btnOK").PerformClick();
            }, () => TheProgram.Press(bar, "配合比调整"));
            // Way 2 goes into the shared gsfoundation tables for this test only, which is why the
            // finally block removes it.
            item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "INSERT INTO gsfoundation.GljAssortChange (ChangeWayID, RationSort, WayName, isSelect) VALUES (2, 1, '砂换块石', 0)");
            // Its detail row names C00003 and C00005, the swap checked further down.
            item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "INSERT INTO gsfoundation.GljAssortChangeDetail (ChangeWayID, GljCode, ChangeCode, Number) VALUES (2, 'C00003#C00005', '#', 0)");
            try
            {
                // 二级配改三级配 takes 0.9 of the 水泥 of the mix shown.
                adjust(1, false);
                // Only CHNT0001, the mix shown, gets the formula *0.9000: 0.261 × 0.9 = 0.2349.
                // CHNT0002 keeps no formula and 0.306 because ckbChangeAll was off.
                Assert.Equal("*0.9000 0.2349,NULL 0.3060", Query(item, "SELECT CONCAT(IFNULL(ChangeFormula, 'NULL'), ' ', NewAmount) FROM PriceAssortDetail WHERE DetailCode = 'C00001' ORDER BY AssortCode"));
                // The code swap reaches a mix that has 砂 while the mix shown has none.
                item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "DELETE FROM PriceAssortDetail WHERE AssortCode = 'CHNT0002' AND DetailCode = 'C00003'");
                mixes.Row = Row(mixes, Business.PrjAssort.PrjAssortMainCols.GljCode, "CHNT0002");
                // With ckbChangeAll on, the swap must still reach CHNT0001.
                adjust(2, true);
                // CHNT0001 now holds C00005 and no longer C00003.
                Assert.Equal("C00005", Query(item, "SELECT GROUP_CONCAT(DetailCode) FROM PriceAssortDetail WHERE AssortCode = 'CHNT0001' AND DetailCode IN ('C00003', 'C00005')"));
            }
            finally
            {
                item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "DELETE FROM gsfoundation.GljAssortChangeDetail WHERE ChangeWayID = 2");
                item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "DELETE FROM gsfoundation.GljAssortChange WHERE ChangeWayID = 2");
                // Clears isSelect on every way, way 1 included, so no tick stays in the shared
                // table for later windows.
                item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "UPDATE gsfoundation.GljAssortChange SET isSelect = 0");
            }
            item.Close();
        }
        [Fact]
        public void CalculateCurrentKeepsTheSandAndGravelPriceItsTreeGives()
        {
            FormItem item = Open("砂石料单价", 6);
            // m_Stone_maingrid lists the sand and gravel materials, and m_Stone_tree the process
            // steps of the selected one.
            BaseGrid stones = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.StoneCalControl, "m_Stone_maingrid");
            BaseGrid tree = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.StoneCalControl, "m_Stone_tree");
            // Math.Max keeps the clicked row at Rows.Fixed or more when the list is empty.
            GridPages.Click(stones, stones.UIElement.COMM_ADD, Math.Max(stones.Rows.Fixed, stones.Rows.Count - 1));
            string code = Convert.ToString(stones[stones.Row, stones.ColFixed + Business.PrjStone.PrjStoneMainCols.ColGljCode]);
            // Each step gives a name, a unit price and a share in percent.
            foreach (string[] step in new[] { new[] { "Crush", "42", "60" }, new[] { "Wash", "50", "40" } })
            {
                // The step just added is the tree's last row.
                GridPages.Click(tree, tree.UIElement.COMM_ADD, Math.Max(tree.Rows.Fixed, tree.Rows.Count - 1));
                int row = tree.Rows.Count - 1;
                TheProgram.Edit(tree, row, tree.ColFixed + Business.PrjStone.PrjStoneTreeCols.ColName, step[0]);
                TheProgram.Edit(tree, row, tree.ColFixed + Business.PrjStone.PrjStoneTreeCols.ColPrice, step[1]);
                TheProgram.Edit(tree, row, tree.ColFixed + Business.PrjStone.PrjStoneTreeCols.Coltotalpercent, step[2]);
            }
            // 42 × 60 % + 50 × 40 %
            Assert.Equal("45.2000", Query(item, "SELECT Price FROM PriceMaterial WHERE GljCode = '" + code + "'"));
            CalculateCurrent(item);
            // Unchanged after 计算当前, so the command keeps the price the tree gives.
            Assert.Equal("45.2000", Query(item, "SELECT Price FROM PriceMaterial WHERE GljCode = '" + code + "'"));
            item.Close();
        }
        [Fact]
        public void ProcessPricesPickedForASandAndGravelRowPriceItPerUnitAsCalculateCurrentDoes()
        {
            FormItem item = Open("砂石料套价", 6);
            // Two process prices, both per 100m3 with PriceSort 8, for the drop-downs below.
            item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "INSERT INTO ProjPrice (PriceCode, Name, Unit, Price, PriceSort, UserName) "
                + "VALUES ('SS001', '碎石加工', '100m3', 2500, 8, 'admin'), ('SS002', '弃料运输', '100m3', 800, 8, 'admin')");
            BaseGrid stones = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.StoneCalControl, "m_Stone_maingrid");
            BaseGrid tree = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.StoneCalControl, "m_Stone_tree");
            GridPages.Click(stones, stones.UIElement.COMM_ADD, Math.Max(stones.Rows.Fixed, stones.Rows.Count - 1));
            string code = Convert.ToString(stones[stones.Row, stones.ColFixed + Business.PrjStone.PrjStoneMainCols.ColGljCode]);
            GridPages.Click(tree, tree.UIElement.COMM_ADD, Math.Max(tree.Rows.Fixed, tree.Rows.Count - 1));
            int row = tree.Rows.Count - 1;
            // ColpriceQLNum 10 is the waste share used in the total.
            TheProgram.Edit(tree, row, tree.ColFixed + Business.PrjStone.PrjStoneTreeCols.ColpriceQLNum, "10");
            // Each pair is a step column with a drop-down list and the price code to choose in it.
            foreach (var pick in new[] { Tuple.Create(Business.PrjStone.PrjStoneTreeCols.ColPriceCode, "SS001"), Tuple.Create(Business.PrjStone.PrjStoneTreeCols.ColPriceQlcode, "SS002") })
            {
                TheProgram.Click(tree, row, tree.ColFixed + pick.Item1, false);
                // After the second call, the one with true, the cell's drop-down is open, and the
                // loop finds it among Application.OpenForms.
                TheProgram.Click(tree, row, tree.ColFixed + pick.Item1, true);
                foreach (Form f in Application.OpenForms)
                    if (f is FlexMultiColumnDropDown.MultiColumnDropDown)
                    {
                        BaseGrid prices = TheProgram.Field<BaseGrid>(f, "_flex");
                        // The code is matched in any column of the drop-down's list.
                        prices.Row = Row(prices, -1, pick.Item2);
                        // OnClick is protected, so it is raised through reflection to choose the
                        // selected row as a click on the list would.
                        typeof(Control).GetMethod("OnClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(prices, new object[] { EventArgs.Empty });
                        // Only the first drop-down found is used.
                        break;
                    }
            }
            // Per m3: 2500 / 100 over 100 % + 10 %, and 10 % of 800 / 100 of waste.
            string sql = "SELECT CONCAT_WS(',', s.Price, s.PriceQl, s.Total, m.Price) FROM PriceSslTable s JOIN PriceMaterial m ON m.GljCode = s.GljCode WHERE s.GljCode = '" + code + "'";
            // 2500 / 100 = 25 and 800 / 100 = 8 per m3. The total is 25 × 1.1 + 0.1 × 8 = 27.5 +
            // 0.8 = 28.3, and the material price matches it.
            Assert.Equal("25.0000,8.0000,28.3000,28.3000", Query(item, sql));
            CalculateCurrent(item);
            // 计算当前 arrives at the same four values.
            Assert.Equal("25.0000,8.0000,28.3000,28.3000", Query(item, sql));
            item.Close();
        }
    }
}
