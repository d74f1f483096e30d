/*
 * Drives the unit price page of a project window as a user would and checks both the grids and the
 * stored rows. Dialog handlers get each opened form and return true when they handled it, so they
 * can be chained with ||. Norms are picked through the selector held in DlgInsertDetail's private
 * static rationSelect field, read by reflection. Other rows are picked by placing the cursor on
 * them and raising the grid's double-click. Edit writes a cell and calls the grid's AfterEdit
 * handler, and Cell, RowOf and Query read the results back.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using Business;
using Business.EngineePrice;
using WaterCost.Ixtator;
using BaseGrid = WaterCost.Ixtator.BaseGrid;
using Xunit;

namespace WaterCost.Tests
{
    public class UnitPriceTests
    {
        /// <summary>A new project's window on its 工程单价 page, 建筑工程单价 tab.</summary>
        static FormItem OpenPricePage(string name)
        {
            FormItem win = TheProgram.OpenWindow(name);
            // Index 2 selects the 工程单价 page; DoEvents lets the messages queued by the switch run
            // before the test touches its grids.
            win.tabControl.SelectedIndex = 2;
            Application.DoEvents();
            return win;
        }

        static void Click(C1.Win.C1Command.C1Command cmd) { TheProgram.Click(cmd); }

        /// <summary>Picks the norm code in 选择组成's 基础定额 tab (chapter, then a double-click on the norm) and presses 确定.</summary>
        static bool PickNorm(Form f, string chapter, string code)
        {
            if (!(f is WaterCost.Ixtator.Dialog.DlgInsertDetail.DlgInsertDetail)) return false;
            // rationSelect is static, so the chapter and library chosen in one dialog are still
            // set when the next dialog opens.
            var select = (WaterCost.Ixtator.Dialog.DlgInsertDetail.FoundationRationSelect)typeof(WaterCost.Ixtator.Dialog.DlgInsertDetail.DlgInsertDetail)
                .GetField("rationSelect", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
            BaseGrid tree = select.m_TreeChapter, norms = select.m_GridDetail;
            // The chapter row is selected before the norm grid is searched for the code.
            tree.Row = tree.FindRow(chapter, tree.Rows.Fixed, tree.ColFixed + Business.Dialog.DlgInsertDetail.PrjRationChapterCols.TreeCode, false);
            norms.Row = norms.FindRow(code, norms.Rows.Fixed, norms.ColFixed + (int)Business.Dialog.DlgInsertDetail.PrjRationCols.RationCode, false);
            // Calling the selector's double-click handler directly picks the norm without placing
            // the pointer; ButtonOk then closes the dialog.
            select.funcGridDetail_DoubleClick(norms, EventArgs.Empty);
            ((Button)f.Controls.Find("ButtonOk", true)[0]).PerformClick();
            return true;
        }

        static void Edit(BaseGrid grid, int row, int col, object value)
        {
            // Row is set first so the handler sees the edited row as current. Writing a cell from
            // code raises no AfterEdit, so the handler is called directly with the same row and
            // column.
            grid.Row = row;
            grid[row, col] = value;
            grid.BaseGrid_AfterEdit(grid, new C1.Win.C1FlexGrid.RowColEventArgs(row, col));
        }

        /// <summary>
        /// col is counted from ColFixed, as the Prj…Cols constants are.
        /// </summary>
        static object Cell(BaseGrid grid, int row, int col) { return grid[row, grid.ColFixed + col]; }

        static int RowOf(BaseGrid grid, int col, string value)
        {
            // Compares the text form of each cell, so numbers match their printed value; returns
            // -1 when no row matches.
            for (int r = grid.Rows.Fixed; r < grid.Rows.Count; r++)
                if (Convert.ToString(Cell(grid, r, col)) == value) return r;
            return -1;
        }

        /// <summary>新建单价 then 选择定额 with the given norm; the change dialog is answered by change.</summary>
        static FormItem PriceWithNorm(string project, string chapter, string code, Func<Form, bool> change = null)
        {
            // The price is added first so the norm has a price to go under.
            FormItem win = OpenPricePage(project);
            Click(win.m_PrjModule.m_prjPriceFoundation.TheGrid.UIElement.COMM_ADD);
            // PickNorm takes the norm dialog and any other form goes to change when one is given;
            // DialogResult.Yes is passed for the rest.
            TheProgram.Answer(() => Click(win.m_PrjModule.m_prjPriceRationFoundation.TheGrid.UIElement.COMM_ADD),
                f => PickNorm(f, chapter, code) || (change != null && change(f)), DialogResult.Yes);
            return win;
        }

        /// <summary>Picks the rows showing the codes in 选择组成's page (ctrl: its field, grid: that page's grid) by double-clicks with the pointer on them, then 确定.</summary>
        static bool Choose(Form f, string ctrl, string grid, params string[] codes)
        {
            if (!(f is WaterCost.Ixtator.Dialog.DlgInsertDetail.DlgInsertDetail)) return false;
            object page = TheProgram.Field<object>(f, ctrl);
            PropertyInfo property = page.GetType().GetProperty(grid);
            // Some pages expose their grid as a property and others only as a field, so both are
            // tried.
            BaseGrid source = property != null ? (BaseGrid)property.GetValue(page, null) : TheProgram.Field<BaseGrid>(page, grid);
            // With no codes the loop is skipped and only ButtonOk is pressed, confirming what is
            // already picked.
            foreach (string code in codes)
            {
                // Row is reset to -1 so the loop can tell when a row is found. A match in any
                // column selects the row, and the outer loop stops at the first match.
                source.Row = -1;
                for (int r = source.Rows.Fixed; r < source.Rows.Count && source.Row < 0; r++)
                    for (int c = 0; c < source.Cols.Count; c++)
                        if (code == Convert.ToString(source[r, c])) { source.Row = r; break; }
                if (source.Row < 0) throw new InvalidOperationException(code + " is not offered");
                // The pointer is put 2 pixels into the first data cell, halfway down, because the
                // pick is taken where the pointer is. OnDoubleClick is protected, so it is invoked
                // by reflection.
                System.Drawing.Rectangle rc = source.GetCellRect(source.Row, source.ColFixed, true);
                Cursor.Position = source.PointToScreen(new System.Drawing.Point(rc.Left + 2, rc.Top + rc.Height / 2));
                source.GetType().GetMethod("OnDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(source, new object[] { EventArgs.Empty });
            }
            ((Button)f.Controls.Find("ButtonOk", true)[0]).PerformClick();
            return true;
        }

        /// <summary>The 工程单价 page's tab at index (0 建筑, 1 安装, 2 中间, 3 取费管理, 4 补充定额) shown.</summary>
        static void ShowTab(FormItem win, int index)
        {
            TheProgram.Field<Crownwood.Magic.Controls.TabControl>(win.ctrlPrjEngineerMain, "CrownEngineerMain").SelectedIndex = index;
            Application.DoEvents();
        }

        /// <summary>Clicks a grid cell with the mouse pointer over it, as the user's click raises the grid's Click.</summary>
        static void ClickCell(BaseGrid grid, int row, int col)
        {
            // Row and Col are set so the cell is current; the pointer goes 4 pixels into it, and
            // the protected OnClick is invoked by reflection.
            grid.Row = row; grid.Col = col;
            System.Drawing.Rectangle rc = grid.GetCellRect(row, col, true);
            Cursor.Position = grid.PointToScreen(new System.Drawing.Point(rc.Left + 4, rc.Top + rc.Height / 2));
            typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(grid, new object[] { EventArgs.Empty });
            Application.DoEvents();
        }

        /// <summary>Clicks the row showing text in the drop-down list that a cell opened.</summary>
        static void PickFromDropDown(string text)
        {
            // The drop-down opens as its own form, so it is looked up among the open forms. The
            // loop does not stop at a match, so the last row holding the text is the one clicked.
            foreach (Form f in Application.OpenForms)
                if (f is FlexMultiColumnDropDown.MultiColumnDropDown)
                {
                    BaseGrid list = TheProgram.Field<BaseGrid>(f, "_flex");
                    for (int r = 0; r < list.Rows.Count; r++)
                        for (int c = 0; c < list.Cols.Count; c++)
                            if (text == Convert.ToString(list[r, c])) list.Row = r;
                    typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(list, new object[] { EventArgs.Empty });
                    Application.DoEvents();
                    return;
                }
            // Reaching here means the cell click opened no list.
            throw new InvalidOperationException("no drop-down list is open");
        }

        static string Query(FormItem win, string sql)
        {
            // Convert.ToString turns a null or DBNull result into an empty string, so an empty
            // table compares as "".
            return Convert.ToString(win.m_PrjModule.ExecuteScalar(System.Data.CommandType.Text, sql));
        }

        /// <summary>选择定额 on a new unit price with norm 20001 taken from the second norm library; the
        /// 替换定额 dialog is handed to replace, and the library choice is set back to the first.</summary>
        static FormItem PriceWithOtherLibraryNorm(string project, Action<Business.Dialog.DlgInsertDetail.DlgRationReplace> replace)
        {
            FormItem win = OpenPricePage(project);
            Click(win.m_PrjModule.m_prjPriceFoundation.TheGrid.UIElement.COMM_ADD);
            ComboBox books = null;
            // The handler tells three forms apart. The first insert dialog, met while books is
            // still null, switches to the second library and picks 20001. The replace dialog is
            // handed to replace and confirmed. An insert dialog met after books is set is the
            // picker opened from the replace dialog, where J1002 is chosen on the machine page.
            TheProgram.Answer(() => Click(win.m_PrjModule.m_prjPriceRationFoundation.TheGrid.UIElement.COMM_ADD), f =>
            {
                var dlg = f as Business.Dialog.DlgInsertDetail.DlgRationReplace;
                if (dlg != null) { replace(dlg); ((Button)f.Controls.Find("buttonOK", true)[0]).PerformClick(); return true; }
                if (books != null) return Choose(f, "machineCtrl", "MachineGrid", "J1002");  // the replace dialog's picker
                books = TheProgram.Field<ComboBox>(typeof(WaterCost.Ixtator.Dialog.DlgInsertDetail.DlgInsertDetail)
                    .GetField("rationSelect", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null), "comboRationSort");
                books.SelectedIndex = 1;
                return PickNorm(f, "00010001", "20001");
            }, DialogResult.Yes);
            // The combo sits on the static selector, so leaving index 1 would make later dialogs
            // start in the second library.
            books.SelectedIndex = 0;
            return win;
        }

        static string Details(FormItem win)
        {
            // Adding 0e0 makes the amount a floating value, written without trailing zeros, e.g.
            // A0004=60; sorting by code keeps the text stable.
            return Query(win, "SELECT GROUP_CONCAT(CONCAT(GljCode, '=', NewAmount + 0e0) ORDER BY GljCode) FROM ProjRationDetail");
        }

        [Fact]
        public void SupplementaryNormsAreBuiltAndEachBringsItsOwnResourcesIntoAUnitPrice()
        {
            FormItem win = OpenPricePage("补充定额");
            ShowTab(win, 4);
            var page = TheProgram.Field<WaterCost.Ixtator.PageControls.AppendRation.PappendRationCtrl>(win.ctrlPrjEngineerMain, "PappendRationCtrl");
            BaseGrid norms = page.m_AppendRationMain, details = page.m_AppendRationDetail;
            Click(norms.UIElement.COMM_ADD);
            TheProgram.Edit(norms, norms.Rows.Fixed, norms.ColFixed + Business.AppendRation.PrjAppendrationCols.ColName, "人工清理");
            // A0003 and A0004 become the first norm's lines. Only the first line's amount is then
            // set to 10, and A0004 keeps the 1 seen in the stored rows.
            TheProgram.Answer(() => Click(details.UIElement.COMM_ADD), f => Choose(f, "manualCtrl", "GridManual", "A0003", "A0004"), DialogResult.Yes);
            TheProgram.Edit(details, details.Rows.Fixed, details.ColFixed + Business.AppendRation.PrjAppendrationDetailCols.ColAmount, "10");
            // Changing the first line's code to A0001 must throw, and the stored lines below still
            // show A0003.
            Assert.Throws<InvalidOperationException>(() => TheProgram.Edit(details, details.Rows.Fixed, details.ColFixed + Business.AppendRation.PrjAppendrationDetailCols.ColDetailCode, "A0001"));
            Click(norms.UIElement.COMM_ADD);
            TheProgram.Answer(() => Click(details.UIElement.COMM_ADD), f => Choose(f, "manualCtrl", "GridManual", "A0001"), DialogResult.Yes);
            // Codes are handed out in order as BC0001 and BC0002. The second norm has no name, so
            // IFNULL gives an empty string and leaves the trailing space.
            Assert.Equal("BC0001 人工清理,BC0002 ", Query(win, "SELECT GROUP_CONCAT(CONCAT(AppendRationCode, ' ', IFNULL(Name, '')) ORDER BY AppendRationCode) FROM AppendRation"));
            Assert.Equal("BC0001A0003=10,BC0001A0004=1,BC0002A0001=1", Query(win, "SELECT GROUP_CONCAT(CONCAT(AppendRationCode, DetailCode, '=', Amount + 0e0) ORDER BY AppendRationCode, DetailCode) FROM AppendRationDetail"));
            ShowTab(win, 0);
            Click(win.m_PrjModule.m_prjPriceFoundation.TheGrid.UIElement.COMM_ADD);
            // Both supplementary norms go into one new price on tab 0, and the query expects each
            // norm's lines copied with the same codes and amounts.
            TheProgram.Answer(() => Click(win.m_PrjModule.m_prjPriceRationFoundation.TheGrid.UIElement.COMM_ADD), f => Choose(f, "appendCtrl", "m_GridAppend", "BC0001", "BC0002"), DialogResult.Yes);
            Assert.Equal("BC0001A0003=10,BC0001A0004=1,BC0002A0001=1", Query(win, "SELECT GROUP_CONCAT(CONCAT(r.RationCode, d.GljCode, '=', d.NewAmount + 0e0) ORDER BY r.RationCode, d.GljCode) "
                + "FROM ProjRation r JOIN ProjRationDetail d ON d.RationID = r.RationID"));
        }

        [Fact]
        public void ASupplementaryNormTakesANewCodeWithItsLinesAndACodeInUseIsRefused()
        {
            FormItem win = OpenPricePage("补充定额编号");
            ShowTab(win, 4);
            var page = TheProgram.Field<WaterCost.Ixtator.PageControls.AppendRation.PappendRationCtrl>(win.ctrlPrjEngineerMain, "PappendRationCtrl");
            BaseGrid norms = page.m_AppendRationMain, details = page.m_AppendRationDetail;
            int code = norms.ColFixed + Business.AppendRation.PrjAppendrationCols.ColAppendRationCode;
            Click(norms.UIElement.COMM_ADD);
            TheProgram.Edit(norms, norms.Rows.Fixed, norms.ColFixed + Business.AppendRation.PrjAppendrationCols.ColName, "人工清理");
            Click(norms.UIElement.COMM_ADD);
            TheProgram.Answer(() => Click(details.UIElement.COMM_ADD), f => Choose(f, "manualCtrl", "GridManual", "A0001"), DialogResult.Yes);
            // BC0007 is free and is taken, and the second norm's A0001 line moves with it. BC0001
            // belongs to the first norm, so that edit is refused and the cell keeps BC0007.
            TheProgram.Edit(norms, norms.Rows.Fixed + 1, code, "BC0007");
            TheProgram.Edit(norms, norms.Rows.Fixed + 1, code, "BC0001");
            Assert.Equal("BC0001 人工清理,BC0007 ", Query(win, "SELECT GROUP_CONCAT(CONCAT(AppendRationCode, ' ', IFNULL(Name, '')) ORDER BY AppendRationCode) FROM AppendRation"));
            Assert.Equal("BC0007A0001", Query(win, "SELECT GROUP_CONCAT(CONCAT(AppendRationCode, DetailCode)) FROM AppendRationDetail"));
            Assert.Equal("BC0007", norms[norms.Rows.Fixed + 1, code]);
        }

        [Fact]
        public void ANormFromAnotherLibraryTakesTheStoredAndThePickedReplacements()
        {
            List<string> offered = new List<string>();
            FormItem win = PriceWithOtherLibraryNorm("定额替换", dlg =>
            {
                BaseGrid g = dlg.m_GridMain;
                // Records every old>new pair the replace dialog offers, before anything is
                // changed.
                for (int r = g.Rows.Fixed; r < g.Rows.Count; r++)
                    offered.Add(Cell(g, r, Business.Dialog.DlgInsertDetail.PrjRationReplaceCols.GljCode) + ">" + Cell(g, r, Business.Dialog.DlgInsertDetail.PrjRationReplaceCols.GljCodeNew));
                // The clicks on K1002's new-code cell lead to the picker that
                // PriceWithOtherLibraryNorm answers with J1002. checkBoxSave asks for the pick to
                // be stored.
                int row = RowOf(g, Business.Dialog.DlgInsertDetail.PrjRationReplaceCols.GljCode, "K1002"), col = g.ColFixed + Business.Dialog.DlgInsertDetail.PrjRationReplaceCols.GljCodeNew;
                TheProgram.Click((C1.Win.C1FlexGrid.C1FlexGrid)g, row, col, false);
                TheProgram.Click((C1.Win.C1FlexGrid.C1FlexGrid)g, row, col, true);
                dlg.checkBoxSave.Checked = true;
            });
            // The finally removes the stored K1002 replacement even when an assertion fails, so
            // later runs, and the test that leaves K1002 unreplaced, find none.
            try
            {
                Assert.Equal(new[] { "B0001>A0004", "K1002>" }, offered);  // the material C00003 is in both libraries
                Assert.Equal("A0004=60,C00003=102,J1002=2", Details(win));  // 50 h of B0001 at 1.2
                Assert.Equal("推土机摊铺砂垫层;", Cell(win.m_PrjModule.m_prjPriceFoundation.TheGrid, 1, PrjPriceCols.ConstructPlan));
                // The stored pick maps K1002 from library 2 to library 1 as J1002 with Number 1.
                Assert.Equal("J1002*1", Query(win, "SELECT CONCAT(GljCodeNew, '*', Number + 0e0) FROM GsFoundation..GljReplace WHERE OldRationSort = 2 AND RationSort = 1 AND GljCode = 'K1002'"));
            }
            finally { win.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text, "DELETE FROM GsFoundation..GljReplace WHERE GljCode = 'K1002'"); }
        }

        [Fact]
        public void AResourceOfAnotherLibraryLeftWithoutReplacementIsDropped()
        {
            // The replace dialog is confirmed untouched, so K1002 gets no new code and, unlike the
            // test above, no J1002 line appears.
            FormItem win = PriceWithOtherLibraryNorm("定额替换缺", dlg => { });
            Assert.Equal("A0004=60,C00003=102", Details(win));
        }

        [Fact]
        public void AnIntermediatePriceIsPricedAndUsedInAnInstallationPrice()
        {
            FormItem win = OpenPricePage("中间单价");
            ShowTab(win, 2);
            BaseGrid semi = win.m_PrjModule.m_prjPriceSemi.TheGrid;
            Click(semi.UIElement.COMM_ADD);
            TheProgram.Answer(() => Click(win.m_PrjModule.m_prjPriceRationSemi.TheGrid.UIElement.COMM_ADD), f => PickNorm(f, "00040001", "40001"), DialogResult.Yes);
            // Tab 2 holds intermediate prices, coded from R0001; fee class 1 gives the price that
            // the installation line must copy.
            Edit(semi, 1, semi.ColFixed + PrjPriceCols.FeeSortID, 1);
            object code = Cell(semi, 1, PrjPriceCols.PriceCode), price = Cell(semi, 1, PrjPriceCols.Price);
            Assert.Equal("R0001", code);
            ShowTab(win, 1);
            BaseGrid install = win.m_PrjModule.m_prjPriceSetup.TheGrid, details = win.m_PrjModule.m_prjRationDetailSetup.TheGrid;
            Click(install.UIElement.COMM_ADD);
            Assert.Equal(1, install.Rows.Count - install.Rows.Fixed);
            // The test expects installation price codes to start with I.
            Assert.StartsWith("I", Convert.ToString(Cell(install, 1, PrjPriceCols.PriceCode)));
            TheProgram.Answer(() => Click(win.m_PrjModule.m_prjPriceRationSetup.TheGrid.UIElement.COMM_ADD), f => PickNorm(f, "00010002", "10002"), DialogResult.Yes);
            // The intermediate price is picked by its code on the semiPriceSelect page.
            TheProgram.Answer(() => Click(details.UIElement.COMM_ADD), f => Choose(f, "semiPriceSelect", "m_GridSemiPrice", (string)code), DialogResult.Yes);
            int row = RowOf(details, PrjRationFetailCols.GljCode, "R0001");
            // The line's price must equal the intermediate price to 4 decimals, and its kind must
            // be GljType.Semi.
            Assert.Equal(Math.Round(Convert.ToDouble(price), 4), Convert.ToDouble(Cell(details, row, PrjRationFetailCols.Price)), 4);
            Assert.Equal(Business.Static.GljType.Semi, Convert.ToInt32(Cell(details, row, PrjRationFetailCols.GljSort)));
            // Only the installation price holds an R0001 line, so PriceSort 2 is checked for that
            // price; 建筑 prices are counted with PriceSort=1 elsewhere.
            Assert.Equal("2", Query(win, "SELECT PriceSort FROM ProjPrice p JOIN ProjPriceAndRation r ON r.PriceID = p.PriceID JOIN ProjRationDetail d ON d.RationID = r.RationID WHERE d.GljCode = 'R0001'"));
        }

        [Fact]
        public void ARefusedIntermediatePriceCodeMovesNoLinesAndAFreeOneTakesThemAlong()
        {
            FormItem win = OpenPricePage("中间单价改号");
            ShowTab(win, 2);
            BaseGrid semi = win.m_PrjModule.m_prjPriceSemi.TheGrid;
            // Two intermediate prices get R0001 and R0002, so renaming R0001 to R0002 hits a code
            // in use.
            Click(semi.UIElement.COMM_ADD);
            Click(semi.UIElement.COMM_ADD);
            ShowTab(win, 1);
            Click(win.m_PrjModule.m_prjPriceSetup.TheGrid.UIElement.COMM_ADD);
            TheProgram.Answer(() => Click(win.m_PrjModule.m_prjPriceRationSetup.TheGrid.UIElement.COMM_ADD), f => PickNorm(f, "00010002", "10002"), DialogResult.Yes);
            // The installation price takes R0001 as a line, which the lines query then follows.
            TheProgram.Answer(() => Click(win.m_PrjModule.m_prjRationDetailSetup.TheGrid.UIElement.COMM_ADD), f => Choose(f, "semiPriceSelect", "m_GridSemiPrice", "R0001"), DialogResult.Yes);
            ShowTab(win, 2);
            string lines = "SELECT GROUP_CONCAT(GljCode) FROM ProjRationDetail WHERE GljSort = 16";
            // The refused rename keeps both codes and leaves the line at R0001; the free R0009
            // renames the price and its line together.
            TheProgram.Edit(semi, RowOf(semi, PrjPriceCols.PriceCode, "R0001"), semi.ColFixed + PrjPriceCols.PriceCode, "R0002");
            Assert.Equal("R0001,R0002", Query(win, "SELECT GROUP_CONCAT(PriceCode ORDER BY PriceCode) FROM ProjPrice WHERE PriceCode LIKE 'R%'"));
            Assert.Equal("R0001", Query(win, lines));
            TheProgram.Edit(semi, RowOf(semi, PrjPriceCols.PriceCode, "R0001"), semi.ColFixed + PrjPriceCols.PriceCode, "R0009");
            Assert.Equal("R0009", Query(win, lines));
        }

        [Fact]
        public void ASubPriceIsCopiedOrLinkedIntoAnotherPrice()
        {
            FormItem win = PriceWithNorm("子单价", "00040001", "40001");
            BaseGrid prices = win.m_PrjModule.m_prjPriceFoundation.TheGrid, rations = win.m_PrjModule.m_prjPriceRationFoundation.TheGrid;
            // Marking the norm as a sub-price offers it, as 40001, on the subPriceSelect page of
            // later insert dialogs.
            Edit(rations, rations.Rows.Count - 1, rations.ColFixed + PrjPriceRationCols.SubPrice, true);
            Click(prices.UIElement.COMM_ADD);
            TheProgram.Answer(() => Click(rations.UIElement.COMM_ADD), f => Choose(f, "subPriceSelect", "m_GridSubprice", "40001"), DialogResult.Yes);
            Click(prices.UIElement.COMM_ADD);
            TheProgram.Answer(() => Click(rations.UIElement.COMM_ADD), f =>
            {
                // CheckBoxLink makes the third price link the norm instead of copying it.
                if (f is WaterCost.Ixtator.Dialog.DlgInsertDetail.DlgInsertDetail) TheProgram.Field<WaterCost.Ixtator.Dialog.DlgInsertDetail.SubpriceSelect>(f, "subPriceSelect").CheckBoxLink.Checked = true;
                return Choose(f, "subPriceSelect", "m_GridSubprice", "40001");
            }, DialogResult.Yes);
            // price 2 has a copy of the norm with its 8 resources; price 3 shares price 1's norm
            Assert.Equal("1:1:8,2:2:8,3:1:8", Query(win, "SELECT GROUP_CONCAT(CONCAT(pr.PriceID, ':', pr.RationID, ':', (SELECT COUNT(*) FROM ProjRationDetail d WHERE d.RationID = pr.RationID)) "
                + "ORDER BY pr.PriceID) FROM ProjPriceAndRation pr"));
        }

        [Fact]
        public void AReplacedResourceKeepsItsAmountAndTakesTheNewPrice()
        {
            FormItem win = PriceWithNorm("替换人材机", "00010001", "10001");
            BaseGrid details = win.m_PrjModule.m_prjRationDetailFoundation.TheGrid;
            // The row is made current so COMM_REPLACE acts on A0004.
            details.Row = RowOf(details, PrjRationFetailCols.GljCode, "A0004");
            TheProgram.Answer(() => Click(details.UIElement.COMM_REPLACE), f => Choose(f, "manualCtrl", "GridManual", "A0003"), DialogResult.Yes);
            int row = RowOf(details, PrjRationFetailCols.GljCode, "A0003");
            // A0003 keeps A0004's amount of 78.2 and takes its own price of 5.62.
            Assert.Equal(78.2m, Convert.ToDecimal(Cell(details, row, PrjRationFetailCols.NewAmount)));
            Assert.Equal(5.62m, Convert.ToDecimal(Cell(details, row, PrjRationFetailCols.Price)));
            Assert.Equal("A0001=1.6,A0003=78.2", Details(win));
        }

        [Fact]
        public void APickTakenBackIsNotAddedNorPickedAgainByADoubleClickOffTheList()
        {
            FormItem win = PriceWithNorm("移除组成", "00010001", "10001");
            BaseGrid details = win.m_PrjModule.m_prjRationDetailFoundation.TheGrid;
            TheProgram.Answer(() => Click(details.UIElement.COMM_ADD), f =>
            {
                // The handler picks A0003 and then takes it back; Choose with no codes at the end
                // just presses ButtonOk.
                if (!(f is WaterCost.Ixtator.Dialog.DlgInsertDetail.DlgInsertDetail)) return false;
                BaseGrid manual = TheProgram.Field<WaterCost.Ixtator.Dialog.DlgInsertDetail.ManualSelect>(f, "manualCtrl").GridManual;
                BaseGrid picked = TheProgram.Field<BaseGrid>(f, "m_SelectedGrid");
                manual.Row = RowOf(manual, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjManualCols.GljCode, "A0003");
                System.Drawing.Rectangle rc = manual.GetCellRect(manual.Row, manual.ColFixed, true);
                Cursor.Position = manual.PointToScreen(new System.Drawing.Point(rc.Left + 2, rc.Top + rc.Height / 2));
                typeof(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(manual, new object[] { EventArgs.Empty });
                // The pick is made current on its 代号 column before ButtonUnSel removes it.
                picked.Row = picked.Rows.Fixed;
                picked.Col = picked.Cols["代号"].Index;
                TheProgram.Field<Button>(f, "ButtonUnSel").PerformClick();
                // The pointer goes 4 pixels below the last row, so this double-click is off the
                // list and must pick nothing.
                System.Drawing.Rectangle last = manual.GetCellRect(manual.Rows.Count - 1, manual.ColFixed);
                Cursor.Position = manual.PointToScreen(new System.Drawing.Point(last.Left + 4, last.Bottom + 4));
                typeof(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(manual, new object[] { EventArgs.Empty });
                return Choose(f, "manualCtrl", "GridManual");
            });
            // The lines are just as they came from norm 10001, with no A0003.
            Assert.Equal("A0001=1.6,A0004=78.2", Details(win));
        }

        [Fact]
        public void FactorsScaleOnlyTheTickedKindsOfResources()
        {
            FormItem win = PriceWithNorm("系数", "00010002", "10002");
            // The first C1ToolBar in the ration-detail panel is taken, since the predicate accepts
            // any.
            var bar = TheProgram.Find<C1.Win.C1Command.C1ToolBar>(TheProgram.Field<Control>(TheProgram.Field<Control>(win.ctrlPrjEngineerMain, "PEngineePrice"), "pnlRationDetail"), b => true);
            TheProgram.Answer(() => TheProgram.Press(bar, "系数"), f =>
            {
                var dlg = (Business.Dialog.EngineePrice.RationXsSetup)f;
                // Only checkManual is ticked, so the 2 typed for machines is not applied: the J
                // lines keep their amounts while the A lines are scaled.
                dlg.checkManual.Checked = true;
                TheProgram.Field<TextBox>(dlg, "textManual").Text = "1.1";
                TheProgram.Field<TextBox>(dlg, "textMachine").Text = "2";
                ((Button)f.Controls.Find("buttonOK", true)[0]).PerformClick();
                return true;
            }, DialogResult.Yes);
            Assert.Equal("A0001=0.22,A0004=5.94,J1001=1.05,J1002=0.53", Details(win));
            // The scaling is kept on the line as the formula *1.1.
            Assert.Equal("*1.1", Query(win, "SELECT ChangeFormula FROM ProjRationDetail WHERE GljCode = 'A0004'"));
        }

        [Fact]
        public void ATeamCountsOnlyTheMemberPickedFromItsList()
        {
            FormItem win = PriceWithNorm("班组", "00010003", "10003");
            BaseGrid details = win.m_PrjModule.m_prjRationDetailFoundation.TheGrid;
            // Both team members start at 0.
            Assert.Equal("A0004=7,J1001=1,J3001=0,J3002=0", Details(win));
            // Clicking the name cell of J3001 opens the member list. Picking J3002 gives it 6.5
            // and sets its CalState, while J3001 stays at 0.
            ClickCell(details, RowOf(details, PrjRationFetailCols.GljCode, "J3001"), details.ColFixed + PrjRationFetailCols.Name);
            PickFromDropDown("J3002");
            Assert.Equal("A0004=7,J1001=1,J3001=0,J3002=6.5", Details(win));
            Assert.True((bool)Cell(details, RowOf(details, PrjRationFetailCols.GljCode, "J3002"), PrjRationFetailCols.CalState));
        }

        [Fact]
        public void FeeFormulasAreWrittenInTheFormulaEditorWhichRefusesUnknownNames()
        {
            FormItem win = OpenPricePage("取费公式");
            ShowTab(win, 3);
            object ctrl = TheProgram.Field<object>(win.ctrlPrjEngineerMain, "FetchFeeCtrl");
            BaseGrid tree = TheProgram.Field<BaseGrid>(ctrl, "m_FetchFeeTree");
            int row = RowOf(tree, Business.FetchFee.PrjFetchFeedetailCols.ColName, "利润"), col = tree.ColFixed + Business.FetchFee.PrjFetchFeedetailCols.ColCalBase;
            bool refused = false;
            // The click passed true is the one that opens the formula editor handled below.
            TheProgram.Click((C1.Win.C1FlexGrid.C1FlexGrid)tree, row, col, false);
            List<string> said = TheProgram.Answer(() => TheProgram.Click((C1.Win.C1FlexGrid.C1FlexGrid)tree, row, col, true), f =>
            {
                // 管理费 is not a known name, so OK leaves the editor visible and shows one message.
                // The handler then enters 直接费, which is accepted and stored.
                TheProgram.Field<TextBox>(f, "txtFormula").Text = "直接费+管理费";
                TheProgram.Field<Button>(f, "btnok").PerformClick();
                refused = f.Visible;
                TheProgram.Field<TextBox>(f, "txtFormula").Text = "直接费";
                TheProgram.Field<Button>(f, "btnok").PerformClick();
                return true;
            }, DialogResult.Yes);
            Assert.True(refused);
            Assert.Equal(new[] { "公式不正确，请检查！" }, said);
            Assert.Equal("直接费", Query(win, "SELECT CalBase FROM ItemFetchFee WHERE FeeSortID = 1 AND Name = '利润'"));
            // btnSetFormula opens the same editor for the class formula, which is stored in
            // ItemFetchFeeSort and echoed in txtFormual.
            TheProgram.Answer(() => TheProgram.Field<Button>(ctrl, "btnSetFormula").PerformClick(), f =>
            {
                TheProgram.Field<TextBox>(f, "txtFormula").Text = "直接费+利润+税金";
                TheProgram.Field<Button>(f, "btnok").PerformClick();
                return true;
            }, DialogResult.Yes);
            Assert.Equal("直接费+利润+税金", Query(win, "SELECT CalFormula FROM ItemFetchFeeSort WHERE FeeSortID = 1"));
            Assert.Equal("直接费+利润+税金", TheProgram.Field<TextBox>(ctrl, "txtFormual").Text);
        }

        [Fact]
        public void NewUnitPricesTakeTheNextCodeOfTheirKind()
        {
            FormItem win = OpenPricePage("新建单价");
            BaseGrid prices = win.m_PrjModule.m_prjPriceFoundation.TheGrid;
            Click(prices.UIElement.COMM_ADD);
            Click(prices.UIElement.COMM_ADD);
            // Codes follow on from C0001 in the order the prices are added.
            Assert.Equal(new object[] { "C0001", "C0002" }, new[] { Cell(prices, 1, PrjPriceCols.PriceCode), Cell(prices, 2, PrjPriceCols.PriceCode) });
            Assert.Equal(2L, Convert.ToInt64(win.m_PrjModule.ExecuteScalar(System.Data.CommandType.Text, "SELECT COUNT(*) FROM ProjPrice WHERE PriceSort=1")));
        }

        [Fact]
        public void TheTrialRefusesUnitPricesBeyondItsCap()
        {
            FormItem win = OpenPricePage("单价上限");
            BaseGrid prices = win.m_PrjModule.m_prjPriceFoundation.TheGrid;
            List<string> said = new List<string>();
            // Eleven adds go one past a cap of at most 10, and each add's messages are collected.
            for (int i = 0; i < 11; i++) said.AddRange(TheProgram.Answer(() => Click(prices.UIElement.COMM_ADD), null, DialogResult.Yes));
            // The messages, once duplicates are dropped, must be just the trial-limit text.
            Assert.Equal("试用版单价条数限制,请购买正版!", Assert.Single(new HashSet<string>(said)));
            long stored = Convert.ToInt64(win.m_PrjModule.ExecuteScalar(System.Data.CommandType.Text, "SELECT COUNT(*) FROM ProjPrice WHERE PriceSort=1"));
            // The grid and the table must agree on how many prices were kept.
            Assert.Equal(prices.Rows.Count - prices.Rows.Fixed, (int)stored);
            Assert.True(stored <= 10);
        }

        [Fact]
        public void ANormFromTheLibraryBringsItsResourcesAndChapter()
        {
            FormItem win = PriceWithNorm("插入定额", "00040001", "40001");
            BaseGrid rations = win.m_PrjModule.m_prjPriceRationFoundation.TheGrid, details = win.m_PrjModule.m_prjRationDetailFoundation.TheGrid;
            // Rows.Count - 1 is the norm just added; it brings 8 resource lines and its chapter
            // text into ConstructPlan.
            Assert.Equal("40001", Cell(rations, rations.Rows.Count - 1, PrjPriceRationCols.RationCode));
            Assert.Equal(8, details.Rows.Count - details.Rows.Fixed);
            Assert.Equal(259.3m, Convert.ToDecimal(Cell(details, RowOf(details, PrjRationFetailCols.GljCode, "A0003"), PrjRationFetailCols.NewAmount)));
            Assert.Equal("混凝土浇筑;", Cell(win.m_PrjModule.m_prjPriceFoundation.TheGrid, 1, PrjPriceCols.ConstructPlan));
        }

        [Fact]
        public void AChosenNormChangeScalesItsResources()
        {
            List<string> asked = new List<string>();
            FormItem win = PriceWithNorm("定额调整", "00010001", "10001", f =>
            {
                // Records the title of every form that PickNorm does not take.
                asked.Add(f.Text);
                if (f is Business.Dialog.DlgInsertDetail.DlgRationChangeAction)
                {
                    BaseGrid ways = ((Business.Dialog.DlgInsertDetail.DlgRationChangeAction)f).m_GridWay;
                    // Ticking the first change way and confirming leads to the quantity dialog,
                    // which is confirmed as it stands.
                    Edit(ways, ways.Rows.Fixed, ways.ColFixed + WaterCost.Ixtator.Dialog.PrjRationChangeWayCol.calISselect, true);
                    ((Button)f.Controls.Find("btnOK", true)[0]).PerformClick();
                    return true;
                }
                if (f is Business.Dialog.DlgInsertDetail.DlgRationChangeModel) { ((Button)f.Controls.Find("btnOK", true)[0]).PerformClick(); return true; }
                return false;
            });
            Assert.Equal(new[] { "定额调整 - 10001", "输入数量" }, asked);
            BaseGrid details = win.m_PrjModule.m_prjRationDetailFoundation.TheGrid;
            int labour = RowOf(details, PrjRationFetailCols.GljCode, "A0004");
            // A0004's 78.2 under the first way's factor of 1.3 gives 101.66.
            Assert.Equal(101.66, Convert.ToDouble(Cell(details, labour, PrjRationFetailCols.NewAmount)), 4);
        }

        [Fact]
        public void AQuantityBetweenTwoChangeSchemesMovesEachResourceTowardsItsOwnLineInTheOther()
        {
            TheProgram.SignIn();
            // Rows go straight into the foundation library through its own connection, after
            // SignIn.
            Func<string, int> foundation = sql => VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(VbLibrary.DataLayer.FoundationConnstr.ConnStr, System.Data.CommandType.Text, sql);
            // Way 2 adds Ⅳ类土 with Number 2 to library 1; its lines scale C00006 by 5 and A0004 by
            // 2.3.
            foundation("INSERT INTO RationChangeWay (ChangeWayID, MainID, RationSort, WayName, Number, IsSelect) VALUES (2, 1, 1, 'Ⅳ类土', 2, 0)");
            foundation("INSERT INTO RationChangeDetail (ChangeWayID, RationSort, GljCode, ChangeCode, Number) VALUES (2, 1, 'C00006', '*', 5), (2, 1, 'A0004', '*', 2.3)");
            try
            {
                FormItem win = PriceWithNorm("定额内插", "00010001", "10001", f =>
                {
                    if (f is Business.Dialog.DlgInsertDetail.DlgRationChangeAction)
                    {
                        BaseGrid ways = ((Business.Dialog.DlgInsertDetail.DlgRationChangeAction)f).m_GridWay;
                        Edit(ways, ways.Rows.Fixed, ways.ColFixed + WaterCost.Ixtator.Dialog.PrjRationChangeWayCol.calISselect, true);
                        ((Button)f.Controls.Find("btnOK", true)[0]).PerformClick();
                        return true;
                    }
                    if (!(f is Business.Dialog.DlgInsertDetail.DlgRationChangeModel)) return false;
                    // The quantity 1.5 is halfway to Ⅳ类土's Number of 2, as the expected factor of
                    // 1.8 shows.
                    f.Controls.Find("txtModel", true)[0].Text = "1.5";
                    ((Button)f.Controls.Find("btnOK", true)[0]).PerformClick();
                    return true;
                });
                BaseGrid details = win.m_PrjModule.m_prjRationDetailFoundation.TheGrid;
                // Halfway from Ⅲ类土's 1.3 to Ⅳ类土's 2.3: 78.2 × 1.8.
                Assert.Equal(140.76, Convert.ToDouble(Cell(details, RowOf(details, PrjRationFetailCols.GljCode, "A0004"), PrjRationFetailCols.NewAmount)), 4);
            }
            finally
            {
                // The added way and its lines are removed even if the test fails, so other tests
                // see the library as before.
                foundation("DELETE FROM RationChangeDetail WHERE ChangeWayID = 2");
                foundation("DELETE FROM RationChangeWay WHERE ChangeWayID = 2");
            }
        }

        [Fact]
        public void EachNormDialogShowsTheTextOfTheChapterPicked()
        {
            FormItem win = OpenPricePage("章节说明");
            Click(win.m_PrjModule.m_prjPriceFoundation.TheGrid.UIElement.COMM_ADD);
            // Each entry holds the chapter, the norm code and the text expected in TxtContext.
            foreach (string[] norm in new[] { new[] { "00010001", "10001", "人工挖土;" }, new[] { "00040001", "40001", "混凝土浇筑;" } })
            {
                string shown = null;
                TheProgram.Answer(() => Click(win.m_PrjModule.m_prjPriceRationFoundation.TheGrid.UIElement.COMM_ADD), f =>
                {
                    if (!(f is WaterCost.Ixtator.Dialog.DlgInsertDetail.DlgInsertDetail)) return false;
                    // From the first chapter, which an earlier dialog may have left selected, to the norm's.
                    BaseGrid tree = ((WaterCost.Ixtator.Dialog.DlgInsertDetail.FoundationRationSelect)typeof(WaterCost.Ixtator.Dialog.DlgInsertDetail.DlgInsertDetail)
                        .GetField("rationSelect", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null)).m_TreeChapter;
                    tree.Row = tree.FindRow("0001", tree.Rows.Fixed, tree.ColFixed + Business.Dialog.DlgInsertDetail.PrjRationChapterCols.TreeCode, false);
                    PickNorm(f, norm[0], norm[1]);
                    // The text is read after PickNorm has pressed ButtonOk.
                    shown = TheProgram.Field<TextBox>(f, "TxtContext").Text;
                    return true;
                }, DialogResult.Yes);
                Assert.Equal(norm[2], shown);
            }
        }

        [Fact]
        public void AFeeClassPricesTheUnitAndAmountsRescaleIt()
        {
            FormItem win = PriceWithNorm("取费计算", "00010001", "10001");
            BaseGrid prices = win.m_PrjModule.m_prjPriceFoundation.TheGrid, rations = win.m_PrjModule.m_prjPriceRationFoundation.TheGrid;
            // Fee class 1 prices the unit at 306.15. The formula 1+1 makes the amount 2 and
            // doubles the price to 612.30, which is also stored.
            Edit(prices, 1, prices.ColFixed + PrjPriceCols.FeeSortID, 1);
            Assert.Equal(306.15, Convert.ToDouble(Cell(prices, 1, PrjPriceCols.Price)), 2);
            Edit(rations, rations.Rows.Count - 1, rations.ColFixed + PrjPriceRationCols.ChangeFormula, "1+1");
            Assert.Equal(2m, Convert.ToDecimal(Cell(rations, rations.Rows.Count - 1, PrjPriceRationCols.Amount)));
            Assert.Equal(612.30, Convert.ToDouble(Cell(prices, 1, PrjPriceCols.Price)), 2);
            Assert.Equal(612.30, Convert.ToDouble(win.m_PrjModule.ExecuteScalar(System.Data.CommandType.Text, "SELECT Price FROM ProjPrice")), 2);
        }

        [Fact]
        public void PriceAnalysisNeedsAFeeClassThenShowsTheFees()
        {
            FormItem win = PriceWithNorm("单价分析", "00010001", "10001");
            BaseGrid prices = win.m_PrjModule.m_prjPriceFoundation.TheGrid;
            // 单价分析 is looked up by its key in the commands table.
            C1.Win.C1Command.C1Command analyse = (C1.Win.C1Command.C1Command)prices.UIElement.CommandsTable["单价分析"];
            List<string> opened = new List<string>();
            // Without a fee class no form opens, so nothing is recorded.
            TheProgram.Answer(() => Click(analyse), f => { opened.Add(f.Text); return false; }, DialogResult.Yes);
            Assert.Empty(opened);
            Edit(prices, 1, prices.ColFixed + PrjPriceCols.FeeSortID, 1);
            List<string> rows = new List<string>();
            TheProgram.Answer(() => Click(analyse), f =>
            {
                // Every non-fixed cell of the analysis grid is gathered, so the fee names can be
                // found wherever they sit.
                BaseGrid tree = TheProgram.Field<BaseGrid>(f, "m_GridAnalyseGrid");
                for (int r = tree.Rows.Fixed; r < tree.Rows.Count; r++)
                    for (int c = tree.Cols.Fixed; c < tree.Cols.Count; c++) rows.Add(Convert.ToString(tree[r, c]));
                return false;
            }, DialogResult.Yes);
            Assert.Contains("人工费", rows);
            Assert.Contains("税金", rows);
        }

        [Fact]
        public void APastedUnitPriceKeepsTheResourcesOfItsNorms()
        {
            FormItem win = PriceWithNorm("粘贴单价", "00010001", "10001");
            BaseGrid prices = win.m_PrjModule.m_prjPriceFoundation.TheGrid;
            Edit(prices, 1, prices.ColFixed + PrjPriceCols.FeeSortID, 1);
            // Row 1 is made current for COMM_COPY. The copy is stored as C0001_复制 and, after
            // CalcluteAll, has the same price as the original.
            prices.Row = 1;
            Click(prices.UIElement.COMM_COPY);
            Click(prices.UIElement.COMM_PASTE);
            win.ActivePage.CalcluteAll();
            Assert.Equal("C0001=306.15,C0001_复制=306.15", Query(win, "SELECT GROUP_CONCAT(CONCAT(PriceCode, '=', ROUND(Price, 2)) ORDER BY PriceCode) FROM ProjPrice"));
        }

        [Fact]
        public void NormsPickedTogetherEachKeepTheirChangeAndPriceTheUnit()
        {
            FormItem win = OpenPricePage("两条定额调整");
            BaseGrid prices = win.m_PrjModule.m_prjPriceFoundation.TheGrid;
            Click(prices.UIElement.COMM_ADD);
            Edit(prices, 1, prices.ColFixed + PrjPriceCols.FeeSortID, 1);
            TheProgram.Answer(() => Click(win.m_PrjModule.m_prjPriceRationFoundation.TheGrid.UIElement.COMM_ADD), f =>
            {
                // The first way is set true in 10001's dialog and false in 10002's, judged by the
                // end of the dialog title.
                var change = f as Business.Dialog.DlgInsertDetail.DlgRationChangeAction;
                if (change != null)   // Ⅲ类土 for 10001 only
                    Edit(change.m_GridWay, change.m_GridWay.Rows.Fixed, change.m_GridWay.ColFixed + WaterCost.Ixtator.Dialog.PrjRationChangeWayCol.calISselect, change.Text.EndsWith("10001"));
                if (f is Business.Dialog.DlgInsertDetail.DlgRationChangeAction || f is Business.Dialog.DlgInsertDetail.DlgRationChangeModel)
                {
                    ((Button)f.Controls.Find("btnOK", true)[0]).PerformClick();
                    return true;
                }
                if (!(f is WaterCost.Ixtator.Dialog.DlgInsertDetail.DlgInsertDetail)) return false;
                var select = (WaterCost.Ixtator.Dialog.DlgInsertDetail.FoundationRationSelect)typeof(WaterCost.Ixtator.Dialog.DlgInsertDetail.DlgInsertDetail)
                    .GetField("rationSelect", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
                BaseGrid tree = select.m_TreeChapter, norms = select.m_GridDetail;
                tree.Row = tree.FindRow("0001", tree.Rows.Fixed, tree.ColFixed + Business.Dialog.DlgInsertDetail.PrjRationChapterCols.TreeCode, false);
                // Both norms are double-clicked into one selection, so a single OK adds them
                // together and a change dialog follows for each.
                foreach (string code in new[] { "10001", "10002" })
                {
                    norms.Row = norms.FindRow(code, norms.Rows.Fixed, norms.ColFixed + (int)Business.Dialog.DlgInsertDetail.PrjRationCols.RationCode, false);
                    select.funcGridDetail_DoubleClick(norms, EventArgs.Empty);
                }
                ((Button)f.Controls.Find("ButtonOk", true)[0]).PerformClick();
                return true;
            }, DialogResult.Yes);
            // Only 10001's A0004 line carries a formula other than *1, at 78.2 × 1.3.
            Assert.Equal("10001A0004=101.66", Query(win, "SELECT GROUP_CONCAT(CONCAT(r.RationCode, d.GljCode, '=', d.NewAmount + 0e0)) FROM ProjRation r JOIN ProjRationDetail d ON d.RationID = r.RationID WHERE d.ChangeFormula <> '*1'"));
            // The grid shows 620.00 straight away, and CalcluteAll stores the same value.
            Assert.Equal(620.00, Convert.ToDouble(Cell(prices, 1, PrjPriceCols.Price)), 2);
            win.ActivePage.CalcluteAll();
            Assert.Equal("620.00", Query(win, "SELECT ROUND(Price, 2) FROM ProjPrice"));
        }

        [Fact]
        public void TheAnalysisListsAMixUnderMaterials()
        {
            FormItem win = PriceWithNorm("配合比分析", "00040001", "40001");
            BaseGrid prices = win.m_PrjModule.m_prjPriceFoundation.TheGrid;
            Edit(prices, 1, prices.ColFixed + PrjPriceCols.FeeSortID, 1);
            List<string> materials = new List<string>();
            TheProgram.Answer(() => Click((C1.Win.C1Command.C1Command)prices.UIElement.CommandsTable["单价分析"]), f =>
            {
                BaseGrid tree = TheProgram.Field<BaseGrid>(f, "m_GridAnalyseGrid");
                int row = RowOf(tree, 3, "材料费");   // AnalyseTableCols.Name
                // Rows after 材料费 belong to it while their node level is deeper; the first row back
                // at its level or above ends the list.
                for (int r = row + 1; r < tree.Rows.Count && tree.Rows[r].Node.Level > tree.Rows[row].Node.Level; r++)
                    materials.Add(Convert.ToString(Cell(tree, r, 3)));
                return false;
            });
            Assert.Equal(new[] { "水", "混凝土 C20 二级配" }, materials);
        }

        [Fact]
        public void OneCalculateAllPricesAUnitPriceWithTheMixOfTheNewMaterialPrices()
        {
            FormItem win = PriceWithNorm("配合比一次计算", "00040001", "40001");
            BaseGrid prices = win.m_PrjModule.m_prjPriceFoundation.TheGrid;
            Edit(prices, 1, prices.ColFixed + PrjPriceCols.FeeSortID, 1);
            // The material price is changed in the table only, before the single calculation.
            win.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text, "UPDATE PriceMaterial SET Price = 320 WHERE GljCode = 'C00001'");
            // ITEM_Func_All is read from the window's field and clicked once.
            Click(TheProgram.Field<C1.Win.C1Command.C1Command>(win, "ITEM_Func_All"));
            // The C20 mix at 水泥 320 is in the unit price after one pass: what a second pass gave before.
            Assert.Equal("23344.6817", Query(win, "SELECT Price FROM ProjPrice"));
        }

        [Fact]
        public void CalculatingThePageRepricesAfterAFeeRateChange()
        {
            FormItem win = PriceWithNorm("单价计算", "00010001", "10001");
            BaseGrid prices = win.m_PrjModule.m_prjPriceFoundation.TheGrid;
            Edit(prices, 1, prices.ColFixed + PrjPriceCols.FeeSortID, 1);
            // The tax of fee class 1 is set to 0 in the table only, so CalcluteAll must read it
            // from there.
            win.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text, "UPDATE ItemFetchFee SET Fee=0 WHERE FeeSortID=1 AND Name='税金'");
            win.ActivePage.CalcluteAll();
            // 306.15 less the 3.28% tax on 296.43
            Assert.Equal(296.43, Convert.ToDouble(win.m_PrjModule.ExecuteScalar(System.Data.CommandType.Text, "SELECT Price FROM ProjPrice")), 2);
        }

        [Fact]
        public void ANewFeeClassIsOfferedToUnitPrices()
        {
            FormItem win = OpenPricePage("取费类别");
            // Index 3 is 取费管理; one new class brings the stored classes to 3.
            TheProgram.Field<Crownwood.Magic.Controls.TabControl>(win.ctrlPrjEngineerMain, "CrownEngineerMain").SelectedIndex = 3;
            Application.DoEvents();
            BaseGrid classes = win.m_PrjModule.m_PrjFetchfee.TheGrid;
            int before = classes.Rows.Count;
            TheProgram.Answer(() => Click(classes.UIElement.COMM_ADD), null, DialogResult.Yes);
            Assert.Equal(before + 1, classes.Rows.Count);
            Assert.Equal(3L, Convert.ToInt64(win.m_PrjModule.ExecuteScalar(System.Data.CommandType.Text, "SELECT COUNT(*) FROM ItemFetchFeeSort")));
            Assert.Equal(4, new Business.Static.FetchFeeSort(win.m_PrjModule).dic.Count); // with the blank "none" entry
        }

        [Fact]
        public void TheUnitPricePageIsPaintedInAWindowAsLargeAsTheScreen()
        {
            System.Drawing.Rectangle was = FormMain.theMainForm.Bounds;
            // The main window is made the size of the primary screen and restored in finally so
            // later tests keep their size. The test passes if opening, painting and closing throw
            // nothing.
            FormMain.theMainForm.Bounds = Screen.PrimaryScreen.Bounds;
            try
            {
                FormItem win = OpenPricePage("整屏单价");
                win.Refresh();
                Application.DoEvents();
                win.Close();
            }
            finally { FormMain.theMainForm.Bounds = was; }
        }
    }
}
