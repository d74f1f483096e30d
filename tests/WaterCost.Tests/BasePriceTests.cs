/*
 * Checks the 基础价格 page tab by tab: labour, transport fees, materials with formula items,
 * electricity, water and air, machines and mixes, plus export and 计算全部. It also provides Open,
 * Pick and Query, which are internal static and are used by BasePriceRuleTests as well. Each test
 * opens a named project window on a sub-tab and drives its grids and dialogs through TheProgram
 * and GridPages. It then reads the stored results with SQL on the window's m_PrjModule. Data is
 * often prepared by writing to the project database or calling its stored procedures, after which
 * a sub-tab is switched away and back to reload the page. Several tests click ITEM_Func_All (计算全部)
 * and check that the command reaches the same prices as the page.
 */
using System;
using System.Data;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;
using Business;
using Business.PrjManualCal;
using C1.Win.C1Command;
using WaterCost.Ixtator;
using Xunit;

namespace WaterCost.Tests
{
    /// <summary>The 基础价格 page's sub-tabs driven as the user clicks and edits them, and 计算全部.</summary>
    public class BasePriceTests
    {
        /// <summary>A new project's window on 基础价格 with the sub-tab at index shown.</summary>
        internal static FormItem Open(string name, int index)
        {
            // OpenWindow gives the project window named name; tab 1 of tabControl is the 基础价格
            // page.
            FormItem item = TheProgram.OpenWindow(name);
            item.tabControl.SelectedIndex = 1;
            // The indices used: 0 labour, 1 transport fees, 2 materials, 3 electricity, water and
            // air, 4 machines, 6 sand and gravel, 7 mixes, 8 the SBDriveFeeControl list.
            item.ctrlBasePrice.CrownBasePrice.SelectedIndex = index;
            return item;
        }

        /// <summary>Runs action; when it opens DlgInsertDetail, double-clicks (the pointer on them) the rows of the page's grid
        /// (ctrl: manualCtrl/materialCtrl/machineCtrl, grid: its property) whose code is in codes, then 确定;
        /// message boxes are answered with answer.</summary>
        internal static void Pick(string ctrl, string grid, Action action, DialogResult answer, params string[] codes)
        {
            // With null for chosen, nothing runs between the picks and 确定.
            Pick(ctrl, grid, action, answer, null, codes);
        }

        /// <summary>As Pick, with <paramref name="chosen"/> run on the dialog after the rows are picked, before 确定.</summary>
        internal static void Pick(string ctrl, string grid, Action action, DialogResult answer, Action<Form> chosen, params string[] codes)
        {
            TheProgram.Answer(action, dlg =>
            {
                // Any window other than DlgInsertDetail returns false and is left to Answer's
                // other arguments.
                if (!(dlg is WaterCost.Ixtator.Dialog.DlgInsertDetail.DlgInsertDetail)) return false;
                // ctrl names a dialog field holding one tab page, and grid names the page property
                // that returns its list, both read by reflection.
                object page = TheProgram.Field<object>(dlg, ctrl);
                BaseGrid source = (BaseGrid)page.GetType().GetProperty(grid).GetValue(page, null);
                foreach (string code in codes)
                {
                    // Each code is matched in any column of the list. A code that is absent
                    // throws.
                    source.Row = FindRow(source, code);
                    // The pointer is put 2 pixels inside the first scrollable cell, at half its
                    // height, so the double-click finds the selected row under it.
                    System.Drawing.Rectangle rc = source.GetCellRect(source.Row, source.ColFixed, true);
                    Cursor.Position = source.PointToScreen(new System.Drawing.Point(rc.Left + 2, rc.Top + rc.Height / 2));
                    // OnDoubleClick is protected, so reflection raises it once per code, adding
                    // the codes in the order given.
                    source.GetType().GetMethod("OnDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(source, new object[] { EventArgs.Empty });
                }
                if (chosen != null) chosen(dlg);
                // ButtonOk_Click is called directly with a null sender to confirm as 确定 would.
                dlg.GetType().GetMethod("ButtonOk_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(dlg, new object[] { null, EventArgs.Empty });
                // True marks the dialog as handled.
                return true;
            }, answer, DialogResult.Cancel, false);
        }

        /// <summary>
        /// Returns the first row, from the first non-fixed one, in which any column, fixed ones
        /// included, shows text. If none does, it throws naming the text.
        /// </summary>
        static int FindRow(BaseGrid grid, string text)
        {
            for (int r = grid.Rows.Fixed; r < grid.Rows.Count; r++)
                for (int c = 0; c < grid.Cols.Count; c++)
                    if (text.Equals(Convert.ToString(grid[r, c]))) return r;
            throw new InvalidOperationException(text + " is not offered");
        }

        internal static string Query(FormItem item, string sql)
        {
            // Runs sql on the window's project module; the asserts expect a result of several rows
            // back as one comma-joined string.
            return GridPages.Column(item.m_PrjModule, sql);
        }

        [Fact]
        public void ALabourRowGetsTheNextCodeAndLosesItsBreakdownWhenItsUnitIsPercent()
        {
            FormItem item = Open("人工单价", 0);
            BaseGrid grid = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PrjManCtl, "m_GridManual");
            // The largest labour code before the add; the new row must be one past it.
            string last = Query(item, "SELECT MAX(GljCode) FROM PriceManual");
            GridPages.Click(grid, grid.UIElement.COMM_ADD, grid.Rows.Count - 1);
            // The number after the letter is padded to four digits, so a largest code of A0009
            // would give A0010.
            string code = "A" + (int.Parse(last.Substring(1)) + 1).ToString("0000");
            // A new labour row has unit 工时, AreaKind 6 and AllowDelete 1. The + 0 turns the flag
            // into a number for CONCAT_WS.
            Assert.Equal("工时,6,1", Query(item, "SELECT CONCAT_WS(',', Unit, AreaKind, AllowDelete + 0) FROM PriceManual WHERE GljCode = '" + code + "'"));
            Assert.Equal(code, grid[grid.Row, grid.ColFixed + PrjManualCols.GljCode]);
            // Inserted straight into PriceManualCAL so the row has a breakdown line for the unit
            // change to remove.
            item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "INSERT INTO PriceManualCAL (GljCode, TreeCode, Name) VALUES ('" + code + "', '0001', '基本工资')");
            TheProgram.Edit(grid, grid.Row, grid.ColFixed + PrjManualCols.Unit, "%");
            // Changing the unit to % deletes the row's breakdown lines.
            Assert.Equal("0", Query(item, "SELECT COUNT(*) FROM PriceManualCAL WHERE GljCode = '" + code + "'"));
            // It also leaves the row priced by hand, with IsByHand 1.
            Assert.Equal("%,1", Query(item, "SELECT CONCAT_WS(',', Unit, IsByHand + 0) FROM PriceManual WHERE GljCode = '" + code + "'"));
            item.Close();
        }

        [Fact]
        public void ABreakdownFormulaPricesItsLabourRow()
        {
            FormItem item = Open("人工明细", 0);
            BaseGrid grid = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PrjManCtl, "m_GridManual");
            BaseTree tree = TheProgram.Field<BaseTree>(item.ctrlBasePrice.PrjManCtl, "m_Tree");
            GridPages.Click(grid, grid.UIElement.COMM_ADD, grid.Rows.Count - 1);
            string code = Convert.ToString(grid[grid.Row, grid.ColFixed + PrjManualCols.GljCode]);
            // Add on the tree's first row gives the selected labour row a breakdown line, which
            // becomes the tree's last row.
            GridPages.Click(tree, tree.UIElement.COMM_ADD, tree.Rows.Fixed);
            int row = tree.Rows.Count - 1;
            // IsPrice is set in the cell before the formula is typed, and it is stored as 1.
            tree[row, tree.ColFixed + PrjManualCalCols.ColIsPrice] = true;
            TheProgram.Edit(tree, row, tree.ColFixed + PrjManualCalCols.ColFormula, "8*1.5");
            // 8 × 1.5 = 12 is stored as the line's price.
            Assert.Equal("8*1.5,12.0000,1", Query(item, "SELECT CONCAT_WS(',', Formula, Price, IsPrice + 0) FROM PriceManualCAL WHERE GljCode = '" + code + "'"));
            // The labour row takes the priced line's 12.
            Assert.Equal("12.0000", Query(item, "SELECT Price FROM PriceManual WHERE GljCode = '" + code + "'"));
            int copied = GridPages.RowOf(grid, PrjManualCols.GljCode, code);
            GridPages.Click(grid, grid.UIElement.COMM_COPY, copied);
            // Pasting onto the row just copied makes a copy whose code is the original with _复制
            // appended.
            GridPages.Click(grid, grid.UIElement.COMM_PASTE, copied);
            // The copy carries the breakdown formula with it.
            Assert.Equal("8*1.5", Query(item, "SELECT GROUP_CONCAT(Formula) FROM PriceManualCAL WHERE GljCode = '" + code + "_复制'"));
            item.Close();
        }

        [Fact]
        public void ElectricityParametersGiveTheCombinedPrice()
        {
            FormItem item = Open("电价计算", 3);
            var page = item.ctrlBasePrice.PDFSCalCtrl;
            BaseGrid grid = TheProgram.Field<BaseGrid>(page, "m_DPar_grid");
            // getRow on the grid's data access finds the parameter row whose spell is _baseDFee.
            int row = ((Business.PrjDfShui.PrjDParCal)grid.PrjDataAccess).getRow("_baseDFee", grid);
            TheProgram.Edit(grid, row, grid.Cols.Fixed + Business.PrjDfShui.PrjDParCalCols.ColFldEle_Num, "0.6");
            // In FldEle_ID order the three stored values are 0.6, 0.6879 and 0.6879.
            Assert.Equal("0.6000,0.6879,0.6879", Query(item, "SELECT GROUP_CONCAT(FldEle_Num ORDER BY FldEle_ID) FROM PriceMaterialDFSParMain WHERE FldEle_SPell IN ('_baseDFee', '_DnetFee', '_DFeeAll')"));
            // txtEndDnum shows the result to three places.
            Assert.Equal("0.688", TheProgram.Field<TextBox>(page, "txtEndDnum").Text);
            // The electricity row of Sort 0 and its material both store 0.688, the three-place
            // value, not 0.6879.
            Assert.Equal("0.6880,0.6880", Query(item, "SELECT CONCAT_WS(',', d.Price, m.Price) FROM PriceMaterialDFS d JOIN PriceMaterial m ON m.GljCode = d.GljCode WHERE d.Sort = 0"));
            item.Close();
        }

        /// <summary>Types value into the parameter row named by spell on a DFS parameter grid.</summary>
        static void SetParameter(BaseGrid grid, string spell, string value)
        {
            // The value column; the spell sits two columns to its right and is compared after
            // Trim.
            int col = grid.Cols.Fixed + Business.PrjDfShui.PrjDParCalCols.ColFldEle_Num;
            for (int r = grid.Rows.Fixed; r < grid.Rows.Count; r++)
                if (spell.Equals(Convert.ToString(grid[r, col + 2]).Trim())) { TheProgram.Edit(grid, r, col, value); return; }
            // Throws with the spell when no row carries it.
            throw new InvalidOperationException(spell);
        }

        [Fact]
        public void WaterParametersPriceTheWaterRow()
        {
            FormItem item = Open("水价计算", 3);
            var page = item.ctrlBasePrice.PDFSCalCtrl;
            BaseGrid tree = TheProgram.Field<BaseGrid>(page, "m_SCal_tree");
            // The first tree row is the water zone whose parameters and pumps are edited.
            tree.Row = tree.Rows.Fixed;
            SetParameter(TheProgram.Field<BaseGrid>(page, "m_SPar_grid"), "_MachineRepareFee", "0.05");
            BaseGrid pumps = TheProgram.Field<BaseGrid>(page, "m_SMachine_grid");
            // J4002 is picked as the zone's pump, and its NumberGG is then set to 22.
            Pick("machineCtrl", "MachineGrid", () => TheProgram.Click(pumps.UIElement.COMM_ADD), DialogResult.OK, "J4002");
            TheProgram.Edit(pumps, pumps.Rows.Fixed, pumps.ColFixed + Business.PrjDfShui.PrjDMachineCalCols.ColNumberGG, "22");
            // In FldEle_ID order these are 18.736, 22 and 1.2071. 18.736 ÷ (22 × 0.8) ÷ 0.92 =
            // 1.15711, and adding the 0.05 just set gives 1.2071, the expression the two-zone test
            // below writes with 0.03.
            Assert.Equal("18.7360,22.0000,1.2071", Query(item, "SELECT GROUP_CONCAT(FldEle_Num ORDER BY FldEle_ID) FROM PriceMaterialDFSParMain WHERE FldEle_SPell IN ('_BengMachineFee', '_BengNum', '_WaterFee')"));
            // The water row C110030 takes the same 1.2071.
            Assert.Equal("1.2071", Query(item, "SELECT Price FROM PriceMaterialDFS WHERE GljCode = 'C110030'"));
            item.Close();
        }

        [Fact]
        public void AirParametersPriceTheAirRow()
        {
            FormItem item = Open("风价计算", 3);
            var page = item.ctrlBasePrice.PDFSCalCtrl;
            BaseGrid tree = TheProgram.Field<BaseGrid>(page, "m_FCal_tree");
            // The first tree row is the air zone being edited.
            tree.Row = tree.Rows.Fixed;
            SetParameter(TheProgram.Field<BaseGrid>(page, "m_FPar_grid"), "_WindForCoolfee", "0.01");
            // The zone's _WindFee parameter and its DFS row both read 0.013 after _WindForCoolfee
            // is set to 0.01.
            Assert.Equal("0.0130,0.0130", Query(item, "SELECT CONCAT_WS(',', p.FldEle_Num, d.Price) FROM PriceMaterialDFSParMain p JOIN PriceMaterialDFS d ON d.GljCode = p.GljCode WHERE p.FldEle_SPell = '_WindFee'"));
            item.Close();
        }


        /// <summary>Clicks 添加 on the page's grid field, on its last row (an empty list has none to select);
        /// returns the code column of the row it selects.</summary>
        static string Add(object page, string field, int codeCol)
        {
            BaseGrid grid = TheProgram.Field<BaseGrid>(page, field);
            // GridPages.Click needs a row to click on. With only fixed rows, the add command is
            // clicked on its own.
            if (grid.Rows.Count > grid.Rows.Fixed) GridPages.Click(grid, grid.UIElement.COMM_ADD, grid.Rows.Count - 1);
            else TheProgram.Click(grid.UIElement.COMM_ADD);
            // codeCol counts from the first scrollable column of the row selected by the add.
            return Convert.ToString(grid[grid.Row, grid.ColFixed + codeCol]);
        }

        [Fact]
        public void EachListAddsARowUnderItsNextCode()
        {
            // Sub-tab 1 is the transport-fee list; the other lists are reached by setting
            // CrownBasePrice in turn.
            FormItem item = Open("添加", 1);
            var b = item.ctrlBasePrice;
            Add(b.PrjMaterialDrive, "m_Grid_DriveFee", 0);
            // The transport list's add stores one row in priceMaterialDriveSort.
            Assert.Equal("1", Query(item, "SELECT COUNT(*) FROM priceMaterialDriveSort"));
            b.CrownBasePrice.SelectedIndex = 2;
            // The codes shown by each add are CV1004 for materials, then JV0001, C06SSL001 and
            // CHNT0003 below.
            Assert.Equal("CV1004", Add(b.PMaterialCalControl, "m_Grid_Material", Business.PrjMaterialCal.PrjMaterialDetailCols.ColGLjCode));
            b.CrownBasePrice.SelectedIndex = 4;
            Assert.Equal("JV0001", Add(b.PMachineControl, "m_Machine_Main", Business.PrjMachine.PrjMachineMainCols.ColGLjCode));
            b.CrownBasePrice.SelectedIndex = 6;
            Assert.Equal("C06SSL001", Add(b.StoneCalControl, "m_Stone_maingrid", 0));
            b.CrownBasePrice.SelectedIndex = 7;
            Assert.Equal("CHNT0003", Add(b.PAssortCtrl, "m_GridMain", 0));
            b.CrownBasePrice.SelectedIndex = 8;
            // The SB list is checked by its row count only.
            Add(b.SBDriveFeeControl, "m_Grid_SBDriveFee", 0);
            // The largest stored codes equal those the lists showed, so each add stored the code
            // it displayed.
            Assert.Equal("CV1004,JV0001,C06SSL001,CHNT0003,1", Query(item, "SELECT CONCAT_WS(',', (SELECT MAX(GljCode) FROM PriceMaterial WHERE GljCode LIKE 'CV%'), "
                + "(SELECT MAX(GljCode) FROM PriceMachine), (SELECT MAX(GljCode) FROM PriceMaterial WHERE GljCode LIKE 'C06SSL%'), (SELECT MAX(AssortCode) FROM PriceAssort), (SELECT COUNT(*) FROM PriceFeeForSBDrive))"));
            item.Close();
        }

        [Fact]
        public void TransportFeeGradesAreStoredUnderTheTransportTheirCaptionNames()
        {
            FormItem item = Open("货物等级", 1);
            BaseGrid grid = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PrjMaterialDrive, "m_Grid_DriveFee");
            Add(item.ctrlBasePrice.PrjMaterialDrive, "m_Grid_DriveFee", 0);
            // Columns ColFixed + 3 to ColFixed + 5 are the three grade columns, and row 1 holds
            // their captions 火车, 汽车 and 船运.
            for (int c = grid.ColFixed + 3; c < grid.ColFixed + 6; c++)
                TheProgram.Edit(grid, grid.Row, c, "等级" + grid[1, c]);
            // 火车 lands in TranGoodGride, 汽车 in CarGoodGrid and 船运 in BoatGoodGrid.
            Assert.Equal("等级火车,等级汽车,等级船运", Query(item, "SELECT CONCAT_WS(',', TranGoodGride, CarGoodGrid, BoatGoodGrid) FROM priceMaterialDriveSort"));
            item.Close();
        }

        [Fact]
        public void AnItemLineOfTheMaterialFormulaGreysItsColumnOfTheMaterialPrices()
        {
            // OpenWindow is used instead of Open because the formula is set on the property page
            // before 基础价格 is shown.
            FormItem item = TheProgram.OpenWindow("项目公式");
            TheProgram.Answer(f =>
            {
                // The dialog adds the item 采保费率, puts OrderPrice into txtPrice and 采保费率=2 into
                // txtItems, and confirms.
                TheProgram.Field<TextBox>(f, "txtItemName").Text = "采保费率";
                TheProgram.Field<Button>(f, "btnAdd").PerformClick();
                TheProgram.Field<TextBox>(f, "txtPrice").Text = "OrderPrice";
                TheProgram.Field<TextBox>(f, "txtItems").Text = "采保费率=2";
                TheProgram.Field<Button>(f, "btnOK").PerformClick();
            }, () => TheProgram.Field<Button>(item.ctrlProperty, "BEditFormula").PerformClick());
            item.tabControl.SelectedIndex = 1;
            // Only now is the material page shown, so it is built with the formula in place.
            item.ctrlBasePrice.CrownBasePrice.SelectedIndex = 2;
            // Lets pending messages run before the column style is read.
            Application.DoEvents();
            BaseGrid grid = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMaterialCalControl, "m_Grid_Material");
            Assert.Equal(System.Drawing.Color.Gray, grid.Cols["采保费率"].Style.BackColor);
            item.Close();
        }

        [Fact]
        public void CalculateAllRepricesMachinesAndMixesAndReloadsThePage()
        {
            FormItem item = Open("计算全部", 4);
            // The mixes' total is taken first so the command can be shown to change at least one
            // mix.
            string mixes = Query(item, "SELECT SUM(Price) FROM PriceAssort");
            // A0003 and C00006 each go up by 1 before 计算全部.
            item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "UPDATE PriceManual SET Price = Price + 1 WHERE GljCode = 'A0003'");
            item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "UPDATE PriceMaterial SET Price = Price + 1 WHERE GljCode = 'C00006'");
            // ITEM_Func_All is 计算全部.
            TheProgram.Click(TheProgram.Field<C1Command>(item, "ITEM_Func_All"));
            // J1001 takes 2.7 h of A0003 and 14.9 of C00006.
            Assert.Equal("135.4240", Query(item, "SELECT Price FROM PriceMachine WHERE GljCode = 'J1001'"));
            // The mixes are repriced by the same command.
            Assert.NotEqual(mixes, Query(item, "SELECT SUM(Price) FROM PriceAssort"));
            BaseGrid grid = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_Machine_Main");
            // The first machine row shows 135.424, so the page was reloaded with the new prices.
            Assert.Equal(135.424m, Convert.ToDecimal(grid[grid.Rows.Fixed, grid.Cols.Fixed + Business.PrjMachine.PrjMachineMainCols.ColPrice]));
            item.Close();
        }

        [Fact]
        public void ALetterTypedInAReadOnlyMaterialCellRunsNoCommand()
        {
            FormItem item = Open("键入字母", 2);
            BaseGrid grid = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMaterialCalControl, "m_Grid_Material");
            grid.Row = grid.Rows.Fixed;
            // The code cell of the first material row becomes current, the cell that cannot be
            // edited.
            grid.Col = grid.ColFixed + Business.PrjMaterialCal.PrjMaterialDetailCols.ColGLjCode;
            foreach (char key in "cat")
            {
                // WM_CHAR, as the message loop hands a typed letter to the focused grid before it dispatches it
                Message m = Message.Create(grid.Handle, 0x0102, (IntPtr)key, IntPtr.Zero);
                // True would mean the grid took the letter before dispatch; each of c, a and t
                // must pass through.
                Assert.False(grid.PreProcessMessage(ref m), "'" + key + "' was taken as a mnemonic");
            }
            item.Close();
        }

        /// <summary>Gives the first labour row a breakdown line priced by formula.</summary>
        static void Breakdown(FormItem item, string formula)
        {
            BaseTree tree = TheProgram.Field<BaseTree>(item.ctrlBasePrice.PrjManCtl, "m_Tree");
            // Add on the tree's first row gives the selected labour row a line, which becomes the
            // tree's last row; IsPrice is set before the formula is typed.
            GridPages.Click(tree, tree.UIElement.COMM_ADD, tree.Rows.Fixed);
            int row = tree.Rows.Count - 1;
            tree[row, tree.ColFixed + PrjManualCalCols.ColIsPrice] = true;
            TheProgram.Edit(tree, row, tree.ColFixed + PrjManualCalCols.ColFormula, formula);
        }

        [Fact]
        public void AWageCoefficientSetInTheDialogRepricesTheLabourRows()
        {
            FormItem item = Open("设置人工系数", 0);
            // A price of 5.5 from 基本工资/100 means 基本工资 is 550 here.
            Breakdown(item, "基本工资/100");
            Assert.Equal("5.5000", Query(item, "SELECT Price FROM PriceManual WHERE GljCode = 'A0001'"));
            TheProgram.Answer(delegate(Form dlg)
            {
                // The dialog's pageBase lists the wage items, and the first row's Hinge becomes
                // 600.
                BaseGrid grid = TheProgram.Field<Business.Dialog.ManualConst.ManualBase>(dlg, "pageBase").m_GridItems;
                TheProgram.Edit(grid, grid.Rows.Fixed, grid.ColFixed + Business.Dialog.ManualConst.PrjManualBaseCols.Hinge, "600");
                TheProgram.Field<Button>(dlg, "btnClose").PerformClick();
            }, () => TheProgram.Press(item.ctrlBasePrice.PrjManCtl.m_PrjUIElement.COMM_GRIDTOOLBAR, "设置人工系数"));
            // The dialog stores 600 in row 1 of PriceManualBase.
            Assert.Equal("600.0000", Query(item, "SELECT Hinge FROM PriceManualBase WHERE ID = 1"));
            // 600 / 100 = 6, so A0001 is repriced from the new value.
            Assert.Equal("6.0000", Query(item, "SELECT Price FROM PriceManual WHERE GljCode = 'A0001'"));
            item.Close();
        }

        [Fact]
        public void OneAreaAndTypeChosenForAllLabourRowsSparesMoneyUnitsAndReprices()
        {
            FormItem item = Open("统一选择系数", 0);
            // The formula uses 地区系数, so the area chosen reaches the price.
            Breakdown(item, "基本工资*(1+地区系数/100)/100");
            BaseGrid grid = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PrjManCtl, "m_GridManual");
            // The fourth labour row gets unit 元.
            TheProgram.Edit(grid, grid.Rows.Fixed + 3, grid.ColFixed + PrjManualCols.Unit, "元");
            TheProgram.Answer(delegate(Form dlg)
            {
                // 二类区 and 引水工程及河道工程 are chosen once for all rows.
                TheProgram.Field<ComboBox>(dlg, "comboArea").SelectedItem = "二类区";
                TheProgram.Field<ComboBox>(dlg, "comboEType").SelectedItem = "引水工程及河道工程";
                TheProgram.Field<Button>(dlg, "btnOK").PerformClick();
            }, () => TheProgram.Press(item.ctrlBasePrice.PrjManCtl.m_PrjUIElement.COMM_GRIDTOOLBAR, "统一选择系数"));
            // In code order, the first three rows take 3-2, and the fourth, with unit 元, keeps
            // 1-1.
            Assert.Equal("3-2,3-2,3-2,1-1", Query(item, "SELECT CONCAT(AreaKind, '-', EngineeType) FROM PriceManual ORDER BY GljCode"));
            // 385 × 1.15 / 100
            Assert.Equal("4.4300", Query(item, "SELECT Price FROM PriceManual WHERE GljCode = 'A0001'"));
            item.Close();
        }

        /// <summary>The codes a grid shows, joined by commas.</summary>
        static string Shown(BaseGrid grid, int col)
        {
            System.Collections.Generic.List<string> codes = new System.Collections.Generic.List<string>();
            // Reads column col past the fixed columns of each non-fixed row, top to bottom.
            for (int r = grid.Rows.Fixed; r < grid.Rows.Count; r++) codes.Add(Convert.ToString(grid[r, grid.ColFixed + col]));
            return string.Join(",", codes.ToArray());
        }

        [Fact]
        public void MaterialFiltersShowACategoryWithItsSubcategoriesByTextAndUse()
        {
            FormItem item = Open("查询", 2);
            var page = item.ctrlBasePrice.PMaterialCalControl;
            BaseGrid tree = TheProgram.Field<BaseGrid>(page, "m_Grid_Tree");
            BaseGrid grid = TheProgram.Field<BaseGrid>(page, "m_Grid_Material");
            int code = Business.PrjMaterialCal.PrjMaterialDetailCols.ColGLjCode;
            // The tree moves to its second row and back, so the first row is selected by a change.
            tree.Row = tree.Rows.Fixed + 1;
            tree.Row = tree.Rows.Fixed;
            // The first tree row lists all ten materials.
            Assert.Equal("C00001,C00002,C00003,C00004,C00005,C00006,C00007,C110010,C110020,C110030", Shown(grid, code));
            // 油 keeps C00006 and C00007.
            TheProgram.Field<TextBox>(page, "txtResult").Text = "油";
            Assert.Equal("C00006,C00007", Shown(grid, code));
            // With CheckBoxSoSo off and 油 still typed, nothing is left.
            TheProgram.Field<CheckBox>(page, "CheckBoxSoSo").Checked = false;
            Assert.Equal("", Shown(grid, code));
            // QY leaves only C00007.
            TheProgram.Field<TextBox>(page, "txtResult").Text = "QY";
            Assert.Equal("C00007", Shown(grid, code));
            // A text holding * and [ matches nothing, and the filter does not throw.
            TheProgram.Field<TextBox>(page, "txtResult").Text = "C0*1[";
            Assert.Equal("", Shown(grid, code));
            TheProgram.Field<TextBox>(page, "txtResult").Text = "";
            // Used is set in the database, and the sub-tab switch away and back reloads the page.
            item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "UPDATE PriceMaterial SET Used = 1 WHERE GljCode = 'C00007'");
            item.ctrlBasePrice.CrownBasePrice.SelectedIndex = 0;
            item.ctrlBasePrice.CrownBasePrice.SelectedIndex = 2;
            // Only used materials are left: C00007.
            TheProgram.Field<CheckBox>(page, "CheckBoxOnlyUsed").Checked = true;
            Assert.Equal("C00007", Shown(grid, code));
            // With CheckBoxBig0 on as well, C00007 is still listed.
            TheProgram.Field<CheckBox>(page, "CheckBoxBig0").Checked = true;
            Assert.Equal("C00007", Shown(grid, code));
            item.Close();
        }

        [Fact]
        public void ACoefficientSetOnAMaterialColumnRepricesItsRows()
        {
            FormItem item = Open("设置系数", 0);
            foreach (string name in new[] { "原价", "系数" })
                item.m_PrjModule.ExecuteNonQuery("GS_PriceMaterialCalFormula_Insert", 0, name, "");
            // 原价 takes each current price, and 系数 takes 1.
            item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "UPDATE PriceMaterial SET 原价 = Price, 系数 = 1");
            // The formula multiplies 原价 by 系数 and adds 运杂费.
            item.m_PrjModule.m_PrjProperty.MaterialCalFormula = "原价*系数+运杂费";
            item.ctrlBasePrice.CrownBasePrice.SelectedIndex = 2;
            var page = item.ctrlBasePrice.PMaterialCalControl;
            BaseGrid grid = TheProgram.Field<BaseGrid>(page, "m_Grid_Material");
            Button setup = TheProgram.Field<Button>(page, "btnSetupXs");
            int col = grid.Cols["系数"].Index;
            // set enters value into the 系数 column through btnSetupXs; all sets the dialog's
            // checkBoxOption.
            Action<string, bool> set = delegate(string value, bool all)
            {
                // A click with the pointer on a coefficient column turns on column selection and the button, as the
                // grid's Click handler does (it reads the pointer, which Xvfb does not move); the next selects the column.
                grid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ColumnRange;
                setup.Enabled = true;
                // The click on the first row's cell, with column selection on, selects the whole
                // column.
                TheProgram.Click(grid, grid.Rows.Fixed, col, false);
                TheProgram.Answer(delegate(Form dlg)
                {
                    var input = (Business.Dialog.Common.ImputValue)dlg;
                    input.textBoxValue.Text = value;
                    input.checkBoxOption.Checked = all;
                    TheProgram.Field<Button>(dlg, "btnOk").PerformClick();
                }, setup.PerformClick);
            };
            // The column is selected whole: the shown category's materials (主要材料); 所有材料 goes through the tree's first row.
            BaseGrid tree = TheProgram.Field<BaseGrid>(page, "m_Grid_Tree");
            // The second tree row is 主要材料.
            tree.Row = tree.Rows.Fixed + 1;
            set("2", false);
            // With 2, 水泥 gives 300 × 2 = 600 and 砂 60 × 2 = 120. C00006, outside the category,
            // keeps 4.5.
            Assert.Equal("600.0000,120.0000,4.5000", Query(item, "SELECT Price FROM PriceMaterial WHERE GljCode IN ('C00001', 'C00003', 'C00006') ORDER BY GljCode"));
            set("1.5", true);
            // With all on and 1.5, the result is 300 × 1.5 = 450 and 60 × 1.5 = 90. The
            // coefficient replaces the earlier 2 rather than multiplying 600.
            Assert.Equal("450.0000,90.0000", Query(item, "SELECT Price FROM PriceMaterial WHERE GljCode IN ('C00001', 'C00003') ORDER BY GljCode"));
            // The tree keeps the row selected before the dialog.
            Assert.Equal(tree.Rows.Fixed + 1, tree.Row);
            item.Close();
        }

        [Fact]
        public void ImportedShiftCoefficientsRepriceTheMachinesTheyName()
        {
            FormItem item = Open("导入机械系数", 4);
            BaseGrid grid = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_Machine_Main");
            TheProgram.Answer(delegate(Form dlg)
            {
                // The first entry of the coefficient list is imported.
                TheProgram.Field<ListBox>(dlg, "listMachineOneNumSort").SelectedIndex = 0;
                Application.RaiseIdle(EventArgs.Empty);   // the dialog enables 导入 when the program is idle
                TheProgram.Field<Button>(dlg, "ButtonImport").PerformClick();
            }, () => TheProgram.Press(MachineBar(item), "导入系数"));
            // J1001: 35.6 × 1.1 + 82.224; J2001 is not in the table.
            Assert.Equal("1.1000,121.3840,1.0000", Query(item, "SELECT CONCAT_WS(',', (SELECT OneNum FROM PriceMachine WHERE GljCode = 'J1001'), "
                + "(SELECT Price FROM PriceMachine WHERE GljCode = 'J1001'), (SELECT OneNum FROM PriceMachine WHERE GljCode = 'J2001'))"));
            // The first list row shows the new price without a reload.
            Assert.Equal(121.384m, Convert.ToDecimal(grid[grid.Rows.Fixed, grid.Cols.Fixed + Business.PrjMachine.PrjMachineMainCols.ColPrice]));
            item.Close();
        }

        /// <summary>The machine list's tool bar.</summary>
        static ToolStrip MachineBar(FormItem item)
        {
            // The machine list's bar sits on the panel PnlMachineMain; any C1ToolBar found there
            // is taken.
            Control panel = TheProgram.Field<Control>(item.ctrlBasePrice.PMachineControl, "PnlMachineMain");
            return TheProgram.Find<C1ToolBar>(panel, b => true);
        }

        [Fact]
        public void AMachineSizeBetweenTwoNeighboursGetsInterpolatedComposition()
        {
            // Opened on sub-tab 0 so the database is changed before the machine page loads; the
            // page is shown afterwards.
            FormItem item = Open("补充机械台时费", 0);
            // J1002 gets the spec name 液压 斗容(m3) and size 2.
            item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "UPDATE PriceMachine SET GGName = '液压 斗容(m3)', GGNumeric = 2 WHERE GljCode = 'J1002'");
            // C00007 becomes a part of J1002 only.
            item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "INSERT INTO PriceMachineDetail (GljCode, DetailCode, Unit, Price, LimitPrice, OldAmount, NewAmount, Type) VALUES ('J1002', 'C00007', 'kg', 5, 5, 1, 1, 2)");
            item.ctrlBasePrice.CrownBasePrice.SelectedIndex = 4;
            BaseGrid grid = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_Machine_Main");
            // Selects the first two rows, J1001 and J1002, in column Cols.Fixed + 2.
            grid.Select(grid.GetCellRange(grid.Rows.Fixed, grid.Cols.Fixed + 2, grid.Rows.Fixed + 1, grid.Cols.Fixed + 2));
            TheProgram.Answer(delegate(Form dlg)
            {
                // 1.5 lies halfway between sizes 1 and 2.
                TheProgram.Field<TextBox>(dlg, "txtModel").Text = "1.5";
                TheProgram.Field<Button>(dlg, "btnOK").PerformClick();
            }, () => TheProgram.Press(MachineBar(item), "补充机械台时费"));
            // The new row J1002_0 is named 单斗挖掘机_1.5, with unit 台时 and size 1.5.
            Assert.Equal("单斗挖掘机_1.5,台时,1.5000", Query(item, "SELECT CONCAT_WS(',', Name, Unit, GGNumeric) FROM PriceMachine WHERE GljCode = 'J1002_0'"));
            // Amounts on the line through (1, 2.7 | 14.9 | 35.6) and (2, 2.4 | 10.6 | 19); C00007, only in J1002, is copied.
            Assert.Equal("A0003 2.5500,C00006 12.7500,C00007 1.0000,J9001 27.3000", Query(item, "SELECT CONCAT(DetailCode, ' ', OldAmount) FROM PriceMachineDetail WHERE GljCode = 'J1002_0' ORDER BY DetailCode"));
            // The selection moves to the new machine.
            Assert.Equal("J1002_0", grid[grid.Row, grid.Cols.Fixed + Business.PrjMachine.PrjMachineMainCols.ColGLjCode]);
            item.Close();
        }

        [Fact]
        public void APartAddedToAMachineAndGivenAnAmountRepricesIt()
        {
            FormItem item = Open("机械组成", 4);
            BaseGrid machines = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_Machine_Main");
            BaseGrid parts = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_machine_Detail");
            // The second machine row is J1002.
            machines.Row = machines.Rows.Fixed + 1;
            Assert.Equal("A0003,C00006,J9001", Shown(parts, Business.PrjMachine.PrjMachineDetailCols.ColDetailCode));
            Pick("materialCtrl", "MaterialGrid", () => TheProgram.Click(parts.UIElement.COMM_ADD), DialogResult.OK, "C00003");
            int row = GridPages.RowOf(parts, Business.PrjMachine.PrjMachineDetailCols.ColDetailCode, "C00003");
            // C00003 gets amount 2.
            TheProgram.Edit(parts, row, parts.ColFixed + Business.PrjMachine.PrjMachineDetailCols.ColNewAmount, "2");
            // Each fee class is summed from the parts: first class 19 + 2 × 60 (a picked part comes in the first), second class 61.188.
            Assert.Equal("2.0000,200.1880", Query(item, "SELECT CONCAT_WS(',', (SELECT NewAmount FROM PriceMachineDetail WHERE GljCode = 'J1002' AND DetailCode = 'C00003'), "
                + "(SELECT Price FROM PriceMachine WHERE GljCode = 'J1002'))"));
            item.Close();
        }

        [Fact]
        public void DeletingTheLastPartOfAMachinePricesItByThePartsLeft()
        {
            FormItem item = Open("删除机械组成", 4);
            BaseGrid machines = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_Machine_Main");
            BaseGrid parts = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_machine_Detail");
            machines.Row = machines.Rows.Fixed + 1;
            // Deletes J1002's last part row, J9001, and answers Yes.
            TheProgram.Answer(DialogResult.Yes, () => GridPages.Click(parts, parts.UIElement.COMM_DELETE, parts.Rows.Count - 1));
            // J9001 (first class 19) goes; the second class stays 2.4 × 5.62 + 10.6 × 4.5.
            Assert.Equal("0.0000,61.1880,61.1880", Query(item, "SELECT CONCAT_WS(',', OneTotol, TwoTotol, Price) FROM PriceMachine WHERE GljCode = 'J1002'"));
            // The grid shows 61.188 for the row still selected.
            Assert.Equal(61.188m, Convert.ToDecimal(machines[machines.Row, machines.ColFixed + Business.PrjMachine.PrjMachineMainCols.ColPrice]));
            item.Close();
        }

        [Fact]
        public void MixesImportedFromTheNormsLeaveOneThatIsThereAndBringBackADeletedOneWhole()
        {
            FormItem item = Open("从定额导入", 7);
            BaseGrid mixes = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PAssortCtrl, "m_GridMain");
            // Together with the next statement, CHNT0002 goes whole and CHNT0001 loses only
            // C00003.
            item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "DELETE FROM PriceAssortDetail WHERE AssortCode = 'CHNT0002' OR (AssortCode = 'CHNT0001' AND DetailCode = 'C00003')");
            item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "DELETE FROM PriceAssort WHERE AssortCode = 'CHNT0002'");
            TheProgram.Answer(delegate(Form dlg)
            {
                BaseGrid norms = ((Business.Dialog.Assort.DlgBaseRationAssort)dlg).m_GridAssortMain;
                foreach (string code in new[] { "CHNT0001", "CHNT0002" })
                    norms[GridPages.RowOf(norms, Business.Dialog.Assort.PrjPrjAssortMainCols.GljCode, code), norms.ColFixed + Business.Dialog.Assort.PrjPrjAssortMainCols.IsImport] = true;
                TheProgram.Field<Button>(dlg, "btnOK").PerformClick();
            }, () => GridPages.Click(mixes, mixes.UIElement.COMM_IMPORT_FROMBASERATION, mixes.Rows.Fixed));
            // CHNT0001, which still existed, stays without C00003. CHNT0002 comes back with all
            // four parts.
            Assert.Equal("CHNT0001 C00001 C00004 C110030,CHNT0002 C00001 C00003 C00004 C110030", Query(item, "SELECT CONCAT(AssortCode, ' ', "
                + "GROUP_CONCAT(DetailCode ORDER BY DetailCode SEPARATOR ' ')) FROM PriceAssortDetail GROUP BY AssortCode ORDER BY AssortCode"));
            item.Close();
        }

        [Fact]
        public void AMaterialPricedPerTonnePickedAsKilogramsHasBothPricesConverted()
        {
            FormItem item = Open("吨换千克", 4);
            BaseGrid machines = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_Machine_Main");
            BaseGrid parts = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_machine_Detail");
            machines.Row = machines.Rows.Fixed + 1;
            // 水泥 is picked as a part of J1002.
            Pick("materialCtrl", "MaterialGrid", () => TheProgram.Click(parts.UIElement.COMM_ADD), DialogResult.OK, "C00001");
            // 水泥 is 300 / 300 per t
            Assert.Equal("kg 0.3000 0.3000", Query(item, "SELECT CONCAT_WS(' ', Unit, Price, LimitPrice) FROM PriceMachineDetail WHERE GljCode = 'J1002' AND DetailCode = 'C00001'"));
            item.Close();
        }

        [Fact]
        public void ATransportFeeChosenForAMaterialReachesItsPriceThroughTheFormula()
        {
            FormItem item = Open("运杂费", 2);
            // The formula item 原价, with unit 元, becomes a material column.
            item.m_PrjModule.ExecuteNonQuery("GS_PriceMaterialCalFormula_Insert", 0, "原价", "元");
            item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "UPDATE PriceMaterial SET 原价 = Price");
            // Adds the transport fee 水泥运费 at 12.3 per t.
            item.m_PrjModule.ExecuteNonQuery("GS_MaterialDriveFee_Insert", "水泥运费", "t", 1, 12.3m, "", "", "", "", 0, 0, 0, 0, 0, 0);
            item.m_PrjModule.m_PrjProperty.MaterialCalFormula = "[原价]+[运杂费]";
            item.ctrlBasePrice.CrownBasePrice.SelectedIndex = 0;
            // Switching away and back reloads the page with the formula and fee.
            item.ctrlBasePrice.CrownBasePrice.SelectedIndex = 2;
            BaseGrid grid = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMaterialCalControl, "m_Grid_Material");
            int row = GridPages.RowOf(grid, Business.PrjMaterialCal.PrjMaterialDetailCols.ColGLjCode, "C00001");
            int fee = grid.ColFixed + Business.PrjMaterialCal.PrjMaterialDetailCols.ColDriveSortFeeName;
            TheProgram.Click(grid, row, fee, false);
            // After the second call, the one with true, the fee cell's drop-down is open.
            TheProgram.Click(grid, row, fee, true);
            Form list = null;
            foreach (Form f in Application.OpenForms)
                if (f is FlexMultiColumnDropDown.MultiColumnDropDown) list = f;
            BaseGrid fees = TheProgram.Field<BaseGrid>(list, "_flex");
            fees.Row = FindRow(fees, "水泥运费");
            // Raises the protected OnClick to choose 水泥运费, as a click on the list would.
            typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(fees, new object[] { EventArgs.Empty });
            // 300 + 12.3 = 312.3. The fee's ID, amount and name are stored on 水泥.
            Assert.Equal("1,12.3000,水泥运费,312.3000", Query(item, "SELECT CONCAT_WS(',', driveSortID, driveSortFee, driveSortFeename, Price) FROM PriceMaterial WHERE GljCode = 'C00001'"));
            item.Close();
        }

        [Fact]
        public void WaterZonesInsertedUnderTheRootAreStoredAndWeighedByTheirShares()
        {
            FormItem item = Open("水价分区", 3);
            BaseTree tree = item.ctrlBasePrice.PDFSCalCtrl.m_SCal_tree;
            // One zone goes under the root, then a second under it, so the leaf is the third row.
            GridPages.Click(tree, tree.UIElement.COMM_TREE_INSERTSUBST, tree.Rows.Fixed);
            GridPages.Click(tree, tree.UIElement.COMM_TREE_INSERTSUBST, tree.Rows.Fixed + 1);
            int leaf = tree.Rows.Fixed + 2, col = tree.ColFixed;
            // Marked as priced by hand before its price of 2 is typed.
            tree[leaf, col + Business.PrjDfShui.PrjSTreeCalCols.ColIsByHand] = true;
            TheProgram.Edit(tree, leaf, col + Business.PrjDfShui.PrjSTreeCalCols.Colprice, "2");
            TheProgram.Edit(tree, leaf, col + Business.PrjDfShui.PrjSTreeCalCols.ColSJPercent, "60");
            // The middle zone's share is 50 %.
            TheProgram.Edit(tree, tree.Rows.Fixed + 1, col + Business.PrjDfShui.PrjSTreeCalCols.ColSJPercent, "50");
            // The leaf shows 2, the middle 2 × 0.6 = 1.2 and the root 1.2 × 0.5 = 0.6.
            Assert.Equal("0001 0.6000,00010001 1.2000,000100010001 2.0000", Query(item, "SELECT CONCAT(TreeCode, ' ', baseAndPrice) FROM PriceMaterialDFS WHERE Sort = 2 ORDER BY TreeCode"));
            // A second place takes the first one's total as its base price from the 取水基价 list.
            GridPages.Click(tree, tree.UIElement.COMM_TREE_INSERTSUBST, tree.Rows.Fixed + 1);
            int baseCol = col + Business.PrjDfShui.PrjSTreeCalCols.ColBaseprice;
            // The second click, with true, opens the base-price drop-down of the new place.
            TheProgram.Click(tree, leaf + 1, baseCol, false);
            TheProgram.Click(tree, leaf + 1, baseCol, true);
            foreach (Form f in Application.OpenForms)
                if (f is FlexMultiColumnDropDown.MultiColumnDropDown)
                {
                    BaseGrid places = TheProgram.Field<BaseGrid>(f, "_flex");
                    // Chooses the first place by its tree code.
                    places.Row = FindRow(places, "000100010001");
                    typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(places, new object[] { EventArgs.Empty });
                    break;
                }
            // The new place's base price and total are the first place's 2, and BasePriceNumber
            // holds that place's TreeID.
            Assert.Equal("2.0000,2.0000,1", Query(item, "SELECT CONCAT_WS(',', b.BasePrice, b.baseAndPrice, b.BasePriceNumber = a.TreeID) FROM PriceMaterialDFS a, PriceMaterialDFS b "
                + "WHERE a.TreeCode = '000100010001' AND b.TreeCode = '000100010002'"));
            TheProgram.Click(TheProgram.Field<C1Command>(item, "ITEM_Func_All"));
            // 计算全部 gives C110030 the same 0.6 as the page.
            Assert.Equal("0.6000", Query(item, "SELECT Price FROM PriceMaterial WHERE GljCode = 'C110030'"));
            item.Close();
        }

        [Fact]
        public void WaterZonesWithTheirOwnPumpsPriceTheWaterMaterialOnThePageAndInCalculateAll()
        {
            FormItem item = Open("水价两区", 3);
            BaseTree tree = item.ctrlBasePrice.PDFSCalCtrl.m_SCal_tree;
            BaseGrid pumps = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PDFSCalCtrl, "m_SMachine_grid");
            // Each zone is a pump size and a share in percent.
            foreach (string[] zone in new[] { new[] { "22", "60" }, new[] { "44", "40" } })
            {
                GridPages.Click(tree, tree.UIElement.COMM_TREE_INSERTSUBST, tree.Rows.Fixed);
                // The new zone is selected so the pump picked next belongs to it.
                tree.Row = tree.Rows.Count - 1;
                Pick("machineCtrl", "MachineGrid", () => TheProgram.Click(pumps.UIElement.COMM_ADD), DialogResult.OK, "J4002");
                TheProgram.Edit(pumps, pumps.Rows.Fixed, pumps.ColFixed + Business.PrjDfShui.PrjDMachineCalCols.ColNumberGG, zone[0]);
                TheProgram.Edit(tree, tree.Row, tree.ColFixed + Business.PrjDfShui.PrjSTreeCalCols.ColSJPercent, zone[1]);
            }
            // The zones 1.1871 and 0.6085 (18.736 ÷ (22 or 44 × 0.8) ÷ 0.92 + 0.03, cut to four places) at 60 % and 40 %.
            string water = "SELECT CONCAT_WS(',', d.baseAndPrice, m.Price) FROM PriceMaterialDFS d JOIN PriceMaterial m ON m.GljCode = d.GljCode WHERE d.GljCode = 'C110030'";
            // 1.1871 × 0.6 = 0.71226 and 0.6085 × 0.4 = 0.2434 make 0.95566. The DFS total and the
            // material price agree.
            Assert.Equal("0.9556,0.9556", Query(item, water));
            TheProgram.Click(TheProgram.Field<C1Command>(item, "ITEM_Func_All"));
            // The computed electricity prices the pump at 19.2921: zones 1.2215 and 0.6257.
            Assert.Equal("0.9832,0.9832", Query(item, water));
            item.Close();
        }

        [Fact]
        public void ADeletedWaterZoneTakesItsPumpsAndParametersAndTheNextZoneStartsFresh()
        {
            FormItem item = Open("水价删区", 3);
            BaseTree tree = item.ctrlBasePrice.PDFSCalCtrl.m_SCal_tree;
            BaseGrid pumps = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PDFSCalCtrl, "m_SMachine_grid");
            int code = tree.ColFixed + Business.PrjDfShui.PrjSTreeCalCols.ColMaterialCode;
            GridPages.Click(tree, tree.UIElement.COMM_TREE_INSERTSUBST, tree.Rows.Fixed);
            tree.Row = tree.Rows.Count - 1;
            // The zone's own material code, used to find its pumps and parameters.
            string zone = Convert.ToString(tree[tree.Row, code]);
            Pick("machineCtrl", "MachineGrid", () => TheProgram.Click(pumps.UIElement.COMM_ADD), DialogResult.OK, "J4002");
            TheProgram.Edit(pumps, pumps.Rows.Fixed, pumps.ColFixed + Business.PrjDfShui.PrjDMachineCalCols.ColNumberGG, "40");
            // Filled with a code: that zone's parameter values in FldEle_ID order.
            string parameters = "SELECT GROUP_CONCAT(FldEle_Num ORDER BY FldEle_ID) FROM PriceMaterialDFSParMain WHERE GljCode = '{0}'";
            // Deletes the selected zone and answers Yes.
            TheProgram.Answer(DialogResult.Yes, () => GridPages.Click(tree, tree.UIElement.COMM_DELETE, tree.Row));
            // Neither pumps nor parameters remain under the zone's code.
            Assert.Equal("", Query(item, "SELECT GljCode FROM PriceMaterialDFSMachine WHERE GljCode = '" + zone + "' UNION SELECT GljCode FROM PriceMaterialDFSParMain WHERE GljCode = '" + zone + "'"));
            GridPages.Click(tree, tree.UIElement.COMM_TREE_INSERTSUBST, tree.Rows.Fixed);
            tree.Row = tree.Rows.Count - 1;
            // The next zone reuses the freed code.
            Assert.Equal(zone, Convert.ToString(tree[tree.Row, code]));
            // It starts without pumps.
            Assert.Equal(pumps.Rows.Fixed, pumps.Rows.Count);
            // Its parameters equal C110030's, not the values left by the deleted zone.
            Assert.Equal(Query(item, string.Format(parameters, "C110030")), Query(item, string.Format(parameters, zone)));
            item.Close();
        }

        [Fact]
        public void CalculateAllPricesByTheFormulaOnlyTheMaterialsGivenItems()
        {
            FormItem item = Open("材料公式计算", 2);
            foreach (string name in new[] { "原价", "采保费率" })
                item.m_PrjModule.ExecuteNonQuery("GS_PriceMaterialCalFormula_Insert", 0, name, "");
            // Only 水泥 gets a 原价.
            item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "UPDATE PriceMaterial SET 原价 = Price WHERE GljCode = 'C00001'");
            // The text after the comma sets 采保费率 to 2.
            item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "UPDATE ItemSetup SET MaterialCalFormula = '原价*(1+采保费率/100),采保费率=2'");
            TheProgram.Click(TheProgram.Field<C1Command>(item, "ITEM_Func_All"));
            // 水泥 300 × 1.02; 砂, never given items, keeps its price.
            Assert.Equal("306.0000 2.0000,60.0000 0.0000", Query(item, "SELECT CONCAT(Price, ' ', 采保费率) FROM PriceMaterial WHERE GljCode IN ('C00001', 'C00003') ORDER BY GljCode"));
            item.Close();
        }

        [Fact]
        public void CalculateAllPricesElectricityWaterAndAirFromTheirParametersAndMachines()
        {
            FormItem item = Open("电风水计算", 3);
            // The pump J4002 at size 50 is given to C110030, and J4001 at size 20 to C110020.
            item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "INSERT INTO PriceMaterialDFSMachine (GljCode, MachineCode, NumberGG, Number, Sort) VALUES ('C110030', 'J4002', 50, 1, 1), ('C110020', 'J4001', 20, 1, 2)");
            TheProgram.Click(TheProgram.Field<C1Command>(item, "ITEM_Func_All"));
            // 电 0.55 ÷ (0.95 × 0.96) + 0.03 prices J4001 (46.8 kW·h) at 46.2551 and the pump J4002 (16.8) at 19.2921;
            // 风 46.2551 ÷ (20 × 60 × 0.75) ÷ 0.9 + 0.005 + 0.003; 水 19.2921 ÷ (50 × 0.8) ÷ 0.92 + 0.03.
            Assert.Equal("0.6331,0.0651,0.5542,46.2551", Query(item, "SELECT Price FROM PriceMaterial WHERE GljCode LIKE 'C1100_0' UNION ALL SELECT Price FROM PriceMachine WHERE GljCode = 'J4001'"));
            item.Close();
        }

        [Fact]
        public void AMaterialExportHoldsEveryMaterial()
        {
            FormItem item = Open("材料导出", 2);
            BaseGrid grid = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMaterialCalControl, "m_Grid_Material");
            // A unique name in the temp folder with the .Material extension.
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".Material");
            TheProgram.Answer(delegate(Form dlg)
            {
                // The shown window's non-public owner field holds the FileDialog, whose file-name
                // box is filled before save is pressed.
                FileDialog save = (FileDialog)dlg.GetType().GetField("owner", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(dlg);
                TheProgram.Field<ComboBox>(save, "fileNameComboBox").Text = file;
                TheProgram.Field<Button>(save, "openSaveButton").PerformClick();
            }, () => TheProgram.Click(grid.UIElement.COMM_EXPORT));
            DataSet exported;
            using (FileStream s = File.OpenRead(file))
            {
                s.Position = 8;   // the norm library and version come first
                // After the skipped header, the rest deserializes as one DataSet.
                exported = (DataSet)new BinaryFormatter().Deserialize(s);
            }
            // The file is deleted once it has been read.
            File.Delete(file);
            System.Collections.Generic.List<string> codes = new System.Collections.Generic.List<string>();
            // Table 2 of the export holds the materials.
            foreach (DataRow r in exported.Tables[2].Rows) codes.Add(Convert.ToString(r["GljCode"]));
            // Every material code is present, in the same order.
            Assert.Equal(Query(item, "SELECT GljCode FROM PriceMaterial ORDER BY GljCode"), string.Join(",", codes.ToArray()));
            item.Close();
        }

        [Fact]
        public void AMaterialEditedAfterAnotherProjectWithFormulaItemsIsStoredInItsOwnColumns()
        {
            FormItem first = Open("公式项目", 2);
            // The first project gets the two formula items, and the reload builds their columns
            // before the window closes.
            foreach (string name in new[] { "原价", "系数" })
                first.m_PrjModule.ExecuteNonQuery("GS_PriceMaterialCalFormula_Insert", 0, name, "");
            first.ctrlBasePrice.CrownBasePrice.SelectedIndex = 0;
            first.ctrlBasePrice.CrownBasePrice.SelectedIndex = 2;
            first.Close();
            // A second project that has no formula items.
            FormItem item = Open("无公式项目", 2);
            BaseGrid grid = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMaterialCalControl, "m_Grid_Material");
            int row = GridPages.RowOf(grid, Business.PrjMaterialCal.PrjMaterialDetailCols.ColGLjCode, "C00001");
            TheProgram.Edit(grid, row, grid.ColFixed + Business.PrjMaterialCal.PrjMaterialDetailCols.ColPrice, "320");
            // Moving to the next row ends the edit on C00001.
            grid.Row = row + 1;
            // Price 320, LimitPrice 300, fee 0 and no memo all land in this project's own columns.
            Assert.Equal("320.0000,300.0000,0.0000,", Query(item, "SELECT CONCAT_WS(',', Price, LimitPrice, driveSortFee, IFNULL(Memo, '')) FROM PriceMaterial WHERE GljCode = 'C00001'"));
            item.Close();
        }
    }
}
