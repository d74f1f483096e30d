/*
 * Drives the 分部概算 page through its real window and checks both the grid cells and the project
 * database. Each test opens a named project window, switches to the list tab, and works the grids
 * and tool bars as a user would, then reads the results back with SQL. The helpers are meant to be
 * used in order. Fundation must run first so the list grid exists and is shown. AddLeaf then
 * selects a parent, inserts a child and types into it, PickPrice selects a unit price, and Suit
 * presses the bind button. Message boxes are answered through TheProgram.Answer, which returns
 * their texts, so an empty list means a step ran without any prompt.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using Business;
using Business.PrjStepGys;
using WaterCost.Ixtator;
using Xunit;

namespace WaterCost.Tests
{
    /// <summary>Page 分部概算: the estimate lists of the five parts.</summary>
    public class EstimateTests
    {
        static BaseTree Fundation(FormItem win)
        {
            // Index 3 of the window's tabs is this page; pumping messages lets its controls be
            // built before the first part's grid is read. Tests on another part still call this
            // first and then switch the inner tab.
            win.tabControl.SelectedIndex = 3;
            Application.DoEvents();
            return (BaseTree)win.m_PrjModule.m_PrjStepFundation.TheGrid;
        }

        static object Scalar(FormItem win, string sql)
        {
            // Runs on the window's own project connection, so the tests read what the page wrote.
            // The raw provider object is returned, which is why callers compare it with 120m or -1
            // or convert it first.
            return win.m_PrjModule.ExecuteScalar(System.Data.CommandType.Text, sql);
        }

        static void Sql(FormItem win, string sql)
        {
            // Seeds prices, fees and totals straight into the tables before or between UI steps.
            win.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text, sql);
        }

        /// <summary>Adds a leaf under the list's top row, or under the item named <paramref name="under"/>, and types its name, unit and quantity.</summary>
        static int AddLeaf(FormItem win, BaseTree grid, string name, string unit, string quantity, string under = null)
        {
            // PrjStepGysCols indexes are relative to the first data column, so each is offset by
            // the fixed columns.
            int c = grid.ColFixed;
            // With no name, the top data row becomes the parent; otherwise FindRow searches the
            // name column from the first data row.
            Pick(grid, under == null ? grid.Rows.Fixed : grid.FindRow(under, grid.Rows.Fixed, c + PrjStepGysCols.colName, false));
            // The insert must show no message. The new row becomes the grid's current row, which
            // is read next.
            Assert.Empty(TheProgram.Answer(DialogResult.OK, () => TheProgram.Press((ToolStrip)grid.UserData4, "下级插入")));
            int row = grid.Row;
            TheProgram.Edit(grid, row, c + PrjStepGysCols.colName, name);
            TheProgram.Edit(grid, row, c + PrjStepGysCols.colUnit, unit);
            TheProgram.Edit(grid, row, c + PrjStepGysCols.colCalBase, quantity);
            // Reselecting through Pick runs an idle pass, so the tool bar reflects the new leaf
            // before the caller presses anything.
            Pick(grid, row);
            return row;
        }

        /// <summary>Selects a row as a click does; the tool bar follows when the program is idle.</summary>
        static void Pick(BaseGrid grid, int row)
        {
            grid.Row = row;
            // The tool bar state is refreshed from the Idle event; without this call its buttons
            // would still match the previous row.
            Application.RaiseIdle(System.EventArgs.Empty);
        }

        static List<string> Suit(FormItem win)
        {
            // Searches one level below ctrlStepGYS for the 套价(&T) button; if several match, the
            // last one is kept.
            Button suit = null;
            foreach (Control c in win.ctrlStepGYS.Controls)
                foreach (Control b in c.Controls)
                    if (b is Button && b.Text == "套价(&T)") suit = (Button)b;
            // Returns the texts of any messages the bind shows, each answered OK. Tests expect an
            // empty list on a leaf and a refusal text on a parent.
            return TheProgram.Answer(DialogResult.OK, () => suit.PerformClick());
        }

        /// <summary>Selects the row of the unit-price list that shows the code.</summary>
        static void PickPrice(FormItem win, string code)
        {
            // The price list belongs to the project module, and the bind uses whichever of its
            // rows is current.
            BaseGrid prices = win.m_PrjModule.m_PrjLstPrice.TheGrid;
            // Every row whose code cell equals the code is picked in turn. With duplicates the
            // last stays selected; with no match the selection is left as it was.
            for (int r = prices.Rows.Fixed; r < prices.Rows.Count; r++)
                if (code.Equals(prices[r, prices.ColFixed + Business.EngineePrice.PrjPriceCols.PriceCode]))
                    Pick(prices, r);
        }

        [Fact]
        public void AListRowIsInsertedUnderAnItemEditedAndSaved()
        {
            FormItem win = TheProgram.OpenWindow("清单");
            try
            {
                BaseTree grid = Fundation(win);
                int c = grid.ColFixed;
                // The top data row is the part's root, so the insert below makes the new item its
                // child.
                Pick(grid, grid.Rows.Fixed);
                Assert.Empty(TheProgram.Answer(DialogResult.OK, () => TheProgram.Press((ToolStrip)grid.UserData4, "下级插入")));
                int row = grid.Row;
                TheProgram.Edit(grid, row, c + PrjStepGysCols.colName, "土方开挖");
                TheProgram.Edit(grid, row, c + PrjStepGysCols.colUnit, "m3");
                TheProgram.Edit(grid, row, c + PrjStepGysCols.colCalBase, "120");
                // The child's tree code extends the root's '0001' by a four-character segment,
                // here '0005'.
                Assert.Equal("00010005", grid[row, c + PrjStepGysCols.colTreeCode]);
                // The quantity typed into the base column is expected as the Amount of that row in
                // part 1 (SortID 1).
                Assert.Equal(120m, Scalar(win, "SELECT Amount FROM ProjTable WHERE Name = '土方开挖' AND SortID = 1 AND TreeCode = '00010005'"));
                // The client's unit glyph for m3 is stored and read back as it is.
                Assert.Equal("\uE000", Scalar(win, "SELECT Unit FROM ProjTable WHERE Name = '土方开挖' AND SortID = 1 AND TreeCode = '00010005'"));
            }
            finally { win.Close(); }
        }

        [Fact]
        public void TheTrialVersionStopsTheListBeforeItsThirtiethGridRow()
        {
            FormItem win = TheProgram.OpenWindow("清单条数");
            try
            {
                BaseTree grid = Fundation(win);
                ToolStrip bar = (ToolStrip)grid.UserData4;
                // Starting from the last row, sibling inserts repeat until the grid holds 29 rows,
                // fixed rows included; each must pass without a message.
                Pick(grid, grid.Rows.Count - 1);
                while (grid.Rows.Count < 29)
                    Assert.Empty(TheProgram.Answer(DialogResult.OK, () => TheProgram.Press(bar, "同级插入")));
                // The insert that would make the thirtieth row is refused with the trial text, and
                // the row count stays at 29.
                Assert.Equal(new[] { "试用版清单条数限制,请购买正版!" }, TheProgram.Answer(DialogResult.OK, () => TheProgram.Press(bar, "同级插入")));
                Assert.Equal(29, grid.Rows.Count);
            }
            finally { win.Close(); }
        }

        [Fact]
        public void ANewUnitPriceIsMadeForALeafAndBoundToIt()
        {
            FormItem win = TheProgram.OpenWindow("新建单价");
            try
            {
                BaseTree grid = Fundation(win);
                int row = AddLeaf(win, grid, "混凝土浇筑", "m3", "10");
                Assert.Empty(TheProgram.Answer(DialogResult.OK, () => TheProgram.Press((ToolStrip)grid.UserData4, "新建单价")));
                // The first price made in an empty price list gets code C0001, written into the
                // row's code cell.
                Assert.Equal("C0001", grid[row, grid.ColFixed + PrjStepGysCols.colPriceCode]);
                Assert.Equal("混凝土浇筑", Scalar(win, "SELECT Name FROM ProjPrice WHERE PriceCode = 'C0001' AND PriceSort = 1"));
                // The binding is by id: the row's PriceID must equal the new price's PriceID.
                Assert.Equal(Scalar(win, "SELECT PriceID FROM ProjPrice WHERE PriceCode = 'C0001'"),
                    Scalar(win, "SELECT PriceID FROM ProjTable WHERE Name = '混凝土浇筑'"));
            }
            finally { win.Close(); }
        }

        [Fact]
        public void NewUnitPricesAreRefusedOnParentsAndPastTheTrialLimit()
        {
            FormItem win = TheProgram.OpenWindow("单价限制");
            try
            {
                BaseTree grid = Fundation(win);
                int leaf = AddLeaf(win, grid, "钢筋制安", "t", "2");
                ToolStrip bar = (ToolStrip)grid.UserData4;
                Pick(grid, leaf);
                // Inserting under the leaf turns it into a parent, with its new child at leaf + 1.
                TheProgram.Press(bar, "下级插入");
                Pick(grid, leaf);
                Assert.Equal(new[] { "父节点不允许直接新建单价" }, TheProgram.Answer(DialogResult.OK, () => TheProgram.Press(bar, "新建单价")));
                // Ten prices, C9001 to C9010, are written directly to fill the list to the trial
                // cap.
                for (int i = 1; i <= 10; i++)
                    Sql(win, "INSERT INTO ProjPrice (PriceCode, Name, PriceSort) VALUES ('C90" + i.ToString("00") + "', '单价', 1)");
                Pick(grid, leaf + 1);
                // The child is a leaf, so this refusal comes from the count limit, and the count
                // below stays at ten.
                Assert.Equal(new[] { "试用版单价条数限制,请购买正版!" }, TheProgram.Answer(DialogResult.OK, () => TheProgram.Press(bar, "新建单价")));
                Assert.Equal(10L, System.Convert.ToInt64(Scalar(win, "SELECT COUNT(*) FROM ProjPrice")));
            }
            finally { win.Close(); }
        }

        [Fact]
        public void AUnitPriceAppliedPerBatchUnitGivesTheItemsPriceAndTotal()
        {
            FormItem win = TheProgram.OpenWindow("套价");
            try
            {
                // The price is given per '100m3' while the item is measured in 'm3'.
                Sql(win, "INSERT INTO ProjPrice (PriceCode, Name, Unit, Price, PriceSort) VALUES ('C0001', '土方开挖', '100m3', 500, 1)");
                BaseTree grid = Fundation(win);
                int row = AddLeaf(win, grid, "土方开挖", "m3", "120");
                PickPrice(win, "C0001");
                Assert.Empty(Suit(win));
                int c = grid.ColFixed;
                // 500 per 100 m3 becomes 5 per m3 on the row, and 120 m3 × 5 gives the total of
                // 600.
                Assert.Equal(5m, System.Convert.ToDecimal(grid[row, c + PrjStepGysCols.colPrice]));
                Assert.Equal(600m, System.Convert.ToDecimal(grid[row, c + PrjStepGysCols.colTotal]));
                Assert.Equal("C0001", Scalar(win, "SELECT PriceCode FROM ProjTable WHERE Name = '土方开挖'"));
                // Binding is tried again on the root, which is a parent, and must be refused.
                Pick(grid, grid.Rows.Fixed);
                PickPrice(win, "C0001");
                Assert.Equal(new[] { "父节点不能套价！" }, Suit(win));
            }
            finally { win.Close(); }
        }

        [Fact]
        public void ComputingTheListTotalsItsItemsAndPart()
        {
            FormItem win = TheProgram.OpenWindow("计算清单");
            try
            {
                // The leaves are bound at 8 per m3; the price is raised to 10 before computing, so
                // the totals below show the new price.
                Sql(win, "INSERT INTO ProjPrice (PriceCode, Name, Unit, Price, PriceSort) VALUES ('C0001', '土方开挖', 'm3', 8, 1)");
                BaseTree grid = Fundation(win);
                AddLeaf(win, grid, "土方开挖", "m3", "100", "主体建筑工程");
                PickPrice(win, "C0001");
                Assert.Empty(Suit(win));
                AddLeaf(win, grid, "石方开挖", "m3", "50", "交通工程");
                PickPrice(win, "C0001");
                Assert.Empty(Suit(win));
                Sql(win, "UPDATE ProjPrice SET Price = 10");
                // The compute command reprices the bound rows: 100 × 10 = 1000 and 50 × 10 = 500.
                // The 1500 sum is expected on the root row and in the part total.
                TheProgram.Press(FormMain.theMainForm.c1ToolBar, "计算当前(&C)");
                Assert.Equal(1000m, Scalar(win, "SELECT Total FROM ProjTable WHERE Name = '土方开挖'"));
                Assert.Equal(500m, Scalar(win, "SELECT Total FROM ProjTable WHERE Name = '交通工程'"));
                Assert.Equal(1500m, Scalar(win, "SELECT Total FROM ProjTable WHERE SortID = 1 AND TreeCode = '0001'"));
                Assert.Equal(1500m, Scalar(win, "SELECT SortTotal FROM ProjTableSort WHERE SortID = 1"));
            }
            finally { win.Close(); }
        }

        [Fact]
        public void ComputingAShownListWithoutLimitPricesTotalsItAtTheNewPrices()
        {
            FormItem win = TheProgram.OpenWindow("不限价计算");
            try
            {
                // With limit prices off, computing should use the price list's current value
                // rather than the value bound earlier.
                win.m_PrjModule.m_PrjProperty.LimitPrice = false;
                Sql(win, "INSERT INTO ProjPrice (PriceCode, Name, Unit, Price, PriceSort) VALUES ('C0001', '水轮机安装', '台', 400, 2)");
                Fundation(win);
                // The m_PrjStepMachineFix grid sits on index 1 of the first inner tab control
                // found in ctrlStepGYS.
                TheProgram.Find<Crownwood.Magic.Controls.TabControl>(win.ctrlStepGYS, x => true).SelectedIndex = 1;
                Application.DoEvents();
                AddLeaf(win, (BaseTree)win.m_PrjModule.m_PrjStepMachineFix.TheGrid, "水轮机", "台", "2");
                PickPrice(win, "C0001");
                Assert.Empty(Suit(win));
                Sql(win, "UPDATE ProjPrice SET Price = 500");
                TheProgram.Press(FormMain.theMainForm.c1ToolBar, "计算当前(&C)");
                // 2 units at the new 500 gives 1000, not the 800 of the bound 400.
                Assert.Equal(1000m, Scalar(win, "SELECT Total FROM ProjTable WHERE Name = '水轮机'"));
            }
            finally { win.Close(); }
        }

        [Fact]
        public void ComputingAllTotalsTheOtherFeesWhoseTabWasNeverShown()
        {
            FormItem win = TheProgram.OpenWindow("独立费用");
            try
            {
                // The fee row of part 5 gets a base of 2 at 1500 without its tab ever being shown.
                Sql(win, "UPDATE ProjTable SET CalBase = '2', Price = 1500 WHERE SortID = 5 AND TreeCode = '00010001'");
                // ITEM_Func_All is reached through a non-public field and clicked; no tip may
                // appear.
                Assert.Equal(0, TheProgram.TipsShown(() => TheProgram.Click(TheProgram.Field<C1.Win.C1Command.C1Command>(win, "ITEM_Func_All"))));
                // 2 × 1500 = 3000 is expected as part 5's sum.
                Assert.Equal(3000m, Scalar(win, "SELECT SortTotal FROM ProjTableSort WHERE SortID = 5"));
            }
            finally { win.Close(); }
        }

        [Fact]
        public void ASumRowIsMarkedOnALeafOnlyAndLosesItsPrice()
        {
            FormItem win = TheProgram.OpenWindow("汇总行");
            try
            {
                BaseTree grid = Fundation(win);
                int row = AddLeaf(win, grid, "小计", "m3", "5");
                // Marking the leaf as a sum row sets IsSum and clears its Amount to zero.
                TheProgram.Press((ToolStrip)grid.UserData4, "汇总");
                Assert.Equal(1L, System.Convert.ToInt64(Scalar(win, "SELECT COUNT(*) FROM ProjTable WHERE Name = '小计' AND IsSum = 1")));
                Assert.Equal(0m, Scalar(win, "SELECT Amount FROM ProjTable WHERE Name = '小计'"));
                Pick(grid, grid.Rows.Fixed);
                // On the root, which is a parent, the same command must leave IsSum unset.
                TheProgram.Press((ToolStrip)grid.UserData4, "汇总");
                Assert.Equal(0L, System.Convert.ToInt64(Scalar(win, "SELECT COUNT(*) FROM ProjTable WHERE IsSum = 1 AND TreeCode = '0001'")));
            }
            finally { win.Close(); }
        }

        [Fact]
        public void AListImportedFromExcelIsAddedUnderTheFirstItem()
        {
            FormItem win = TheProgram.OpenWindow("导入清单");
            // A unique temp name keeps runs apart; the file is deleted in finally even when an
            // assertion fails.
            string xls = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.Guid.NewGuid().ToString("N") + ".xls");
            try
            {
                BaseTree grid = Fundation(win);
                AxCELL50Lib.AxCell book = new AxCELL50Lib.AxCell();
                // The sheet holds two rows, each with a code and a name.
                book.SetCellString(1, 1, 0, "1");
                book.SetCellString(2, 1, 0, "基础开挖");
                book.SetCellString(1, 2, 0, "2");
                book.SetCellString(2, 2, 0, "基础回填");
                // The assert requires a return of 1 from the export before the import starts.
                Assert.Equal(1, book.ExportExcelFile(xls));
                Business.Dialog.StepGys.ImportExcelDlg dlg = new Business.Dialog.StepGys.ImportExcelDlg();
                dlg.ImportFile = xls;
                dlg.TheStepGys = win.m_PrjModule.m_PrjStepFundation;
                // Each dialog that opens goes through this callback. On the import dialog it
                // selects the block from (1,1) to (2,2) and presses 下一步; on any other form it
                // presses 确定. Returning true marks the form as handled.
                List<string> texts = TheProgram.Answer(() => dlg.ShowDialog(), form =>
                {
                    string next = form is Business.Dialog.StepGys.ImportExcelDlg ? "下一步" : "确定";
                    if (next == "下一步")
                        TheProgram.Select(TheProgram.Find<AxCELL50Lib.AxCell>(form, x => true), 1, 1, 2, 2);
                    TheProgram.Find<Button>(form, b => b.Text == next).PerformClick();
                    return true;
                });
                Assert.Empty(texts);
                // The grid is reloaded from the database before its rows are counted.
                grid.UpdateData(true, null, null);
                // Both names must appear in tree-code order as children exactly one level (four
                // characters) below '0001'.
                Assert.Equal("基础开挖,基础回填", Scalar(win, "SELECT GROUP_CONCAT(Name ORDER BY TreeCode) FROM ProjTable WHERE SortID = 1 AND TreeCode LIKE '0001____' AND Code IN ('1', '2')"));
                Assert.Equal(8, grid.Rows.Count);
            }
            finally { win.Close(); System.IO.File.Delete(xls); }
        }

        [Fact]
        public void ATransportFeeRowTakesItsClassRateOnTheEquipmentAboveIt()
        {
            FormItem win = TheProgram.OpenWindow("运杂费");
            try
            {
                // One transport class with a rate of 5 is seeded; it becomes the first entry of
                // the 运杂费 drop-down.
                Sql(win, "INSERT INTO PriceFeeForSBDrive (SBUserCode, SBName, SBAllFee) VALUES ('1', '铁路运输', 5)");
                Fundation(win);
                TheProgram.Find<Crownwood.Magic.Controls.TabControl>(win.ctrlStepGYS, x => true).SelectedIndex = 1;
                Application.DoEvents();
                BaseTree grid = (BaseTree)win.m_PrjModule.m_PrjStepMachineFix.TheGrid;
                ToolStrip bar = (ToolStrip)grid.UserData4;
                // Real-time calculation recomputes after each edit, so no compute command is
                // pressed in this test.
                win.ctrlStepGYS.checkBoxRealTime.Checked = true;   // 实时计算
                int row = AddLeaf(win, grid, "水轮机", "台", "2");
                TheProgram.Edit(grid, row, grid.ColFixed + PrjStepGysCols.colFixturePrice, "1000");
                // The fee row is inserted as a sibling below the equipment row.
                TheProgram.Press(bar, "同级插入");
                ToolStripDropDownItem fees = null;
                foreach (ToolStripItem item in bar.Items)
                    if (item.Text == "运杂费") fees = (ToolStripDropDownItem)item;
                fees.DropDownItems[0].PerformClick();
                Assert.Equal("铁路运输", fees.DropDownItems[0].Text);
                Assert.Equal("%", Scalar(win, "SELECT Unit FROM ProjTable WHERE SortID = 2 AND Name = '运杂费'"));
                // The fee row takes as its Amount the fixture total above it, 2 × 1000 = 2000, and
                // the class rate 5 as its price in '%'. Adding 2000 × 5% = 100 gives the root a
                // fixture total of 2100.
                Assert.Equal(2000m, Scalar(win, "SELECT Amount FROM ProjTable WHERE SortID = 2 AND Name = '运杂费'"));
                Assert.Equal(5m, Scalar(win, "SELECT FixturePrice FROM ProjTable WHERE SortID = 2 AND Name = '运杂费'"));
                Assert.Equal(2100m, Scalar(win, "SELECT FixtureTotal FROM ProjTable WHERE SortID = 2 AND TreeCode = '0001'"));
                // The fee row must keep the id of the chosen class.
                Assert.Equal(Scalar(win, "SELECT SBDriveID FROM PriceFeeForSBDrive"), Scalar(win, "SELECT SBdriveID FROM ProjTable WHERE Name = '运杂费'"));
            }
            finally { win.Close(); }
        }

        [Fact]
        public void APriceBoundInTenThousandsGivesBothTotalsInTenThousands()
        {
            FormItem win = TheProgram.OpenWindow("万元套价");
            try
            {
                // With 10000 as the calculation unit, totals are shown in ten-thousands.
                win.m_PrjModule.m_PrjProperty.CalcluteUnit = 10000;
                Sql(win, "INSERT INTO ProjPrice (PriceCode, Name, Unit, Price, PriceSort) VALUES ('C0001', '水轮机安装', '台', 400, 2)");
                Fundation(win);
                TheProgram.Find<Crownwood.Magic.Controls.TabControl>(win.ctrlStepGYS, x => true).SelectedIndex = 1;
                Application.DoEvents();
                BaseTree grid = (BaseTree)win.m_PrjModule.m_PrjStepMachineFix.TheGrid;
                int row = AddLeaf(win, grid, "水轮机", "台", "2");
                TheProgram.Edit(grid, row, grid.ColFixed + PrjStepGysCols.colFixturePrice, "1000");
                PickPrice(win, "C0001");
                Suit(win);
                // 2 × 400 = 800 shows as 0.08 and 2 × 1000 = 2000 as 0.2. The {0} format expects
                // the cells to hold exactly those values.
                Assert.Equal("0.08,0.2", string.Format("{0},{1}", grid[row, grid.ColFixed + PrjStepGysCols.colTotal], grid[row, grid.ColFixed + PrjStepGysCols.colFixtureTotal]));
            }
            finally { win.Close(); }
        }

        [Fact]
        public void APriceBindingIsCancelledFromItsCodeCellAfterConfirmation()
        {
            FormItem win = TheProgram.OpenWindow("取消套价");
            try
            {
                Sql(win, "INSERT INTO ProjPrice (PriceCode, Name, Unit, Price, PriceSort) VALUES ('C0001', '土方开挖', 'm3', 8, 1)");
                BaseTree grid = Fundation(win);
                int row = AddLeaf(win, grid, "土方开挖", "m3", "100");
                PickPrice(win, "C0001");
                Suit(win);
                int code = grid.ColFixed + PrjStepGysCols.colPriceCode;
                // The code cell is clicked once without the flag, then clicked with it, which
                // brings up the confirmation.
                TheProgram.Click(grid, row, code, false);
                // Cancel keeps the binding and the price of 8.
                Assert.Equal(new[] { "是否确定要取消单价绑定？" }, TheProgram.Answer(DialogResult.Cancel, () => TheProgram.Click(grid, row, code, true)));
                Assert.Equal(8m, Scalar(win, "SELECT Price FROM ProjTable WHERE Name = '土方开挖'"));
                TheProgram.Answer(DialogResult.OK, () => TheProgram.Click(grid, row, code, true));
                // OK unbinds: PriceID becomes -1 and the price 0.
                Assert.Equal(-1, Scalar(win, "SELECT PriceID FROM ProjTable WHERE Name = '土方开挖'"));
                Assert.Equal(0m, Scalar(win, "SELECT Price FROM ProjTable WHERE Name = '土方开挖'"));
            }
            finally { win.Close(); }
        }

        [Fact]
        public void ANewPriceTypeIsAddedFromTheTypeColumnAndGivenToTheRow()
        {
            FormItem win = TheProgram.OpenWindow("工程类别");
            try
            {
                BaseTree grid = Fundation(win);
                int row = AddLeaf(win, grid, "围堰填筑", "m3", "10");
                // Typing "..." into the type column opens the type dialog. The callback presses
                // 新建, names the new last row in column index 3, selects that row and closes with
                // 确定.
                TheProgram.Answer(() => TheProgram.Edit(grid, row, grid.ColFixed + PrjStepGysCols.colTypeName, "..."), form =>
                {
                    C1.Win.C1FlexGrid.C1FlexGrid types = TheProgram.Find<C1.Win.C1FlexGrid.C1FlexGrid>(form, x => true);
                    TheProgram.Find<Button>(form, b => b.Text == "新建").PerformClick();
                    TheProgram.Edit(types, types.Rows.Count - 1, 3, "围堰工程m3");
                    types.Row = types.Rows.Count - 1;
                    TheProgram.Find<Button>(form, b => b.Text == "确定").PerformClick();
                    return true;
                });
                // The new type takes order 6 and is looked up with its unit written as ㎥ rather
                // than the typed m3.
                Assert.Equal(6m, System.Convert.ToDecimal(Scalar(win, "SELECT SmallOrder FROM PriceType WHERE TypeName = '围堰工程㎥'")));
                // The row's TypeName column holds the type's order number 6, not its name.
                Assert.Equal(6, Scalar(win, "SELECT TypeName FROM ProjTable WHERE Name = '围堰填筑'"));
            }
            finally { win.Close(); }
        }

        [Fact]
        public void TheTopRowOfAListIsGivenNoSibling()
        {
            FormItem win = TheProgram.OpenWindow("首行同级");
            try
            {
                BaseTree grid = Fundation(win);
                Pick(grid, grid.Rows.Fixed);
                // A sibling of the root is refused: any message is answered OK, and no row with
                // code '0002' may exist.
                TheProgram.Answer(DialogResult.OK, () => TheProgram.Press((ToolStrip)grid.UserData4, "同级插入"));
                Assert.Equal(0L, System.Convert.ToInt64(Scalar(win, "SELECT COUNT(*) FROM ProjTable WHERE SortID = 1 AND TreeCode = '0002'")));
            }
            finally { win.Close(); }
        }

        [Fact]
        public void ACommandSwitchedOffAndOnInOneIdlePassRedrawsNoToolBar()
        {
            FormItem win = TheProgram.OpenWindow("空闲重画");
            BaseTree grid = Fundation(win);
            Pick(grid, grid.Rows.Fixed);
            Application.RaiseIdle(System.EventArgs.Empty);   // the bars show the top row's commands
            // The counter only sees invalidations raised after the handler is attached.
            int redraws = 0;
            ((ToolStrip)grid.UserData4).Invalidated += delegate { redraws++; };
            // A second idle pass on the same row must not invalidate the bar; commands switched
            // off and on again within one pass should cause no redraw.
            Application.RaiseIdle(System.EventArgs.Empty);
            Assert.Equal(0, redraws);
            win.Close();
        }
    }
}
