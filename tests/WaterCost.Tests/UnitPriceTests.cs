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
            win.tabControl.SelectedIndex = 2;
            Application.DoEvents();
            return win;
        }

        static void Click(C1.Win.C1Command.C1Command cmd) { TheProgram.Click(cmd); }

        /// <summary>Runs action; each dialog it opens is handed to handler after the opening tick (so that a dialog the
        /// handler opens is seen too) and closed if the handler does not take it; message boxes are answered Yes.</summary>
        static List<string> Answering(Action action, Func<Form, bool> handler = null)
        {
            return TheProgram.Answer(delegate(Form f)
            {
                if (f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance) != null) f.DialogResult = DialogResult.Yes;
                else f.BeginInvoke((Action)delegate { if (handler == null || !handler(f)) f.Close(); });
            }, action);
        }

        /// <summary>Picks the norm code in 选择组成's 基础定额 tab (chapter, then a double-click on the norm) and presses 确定.</summary>
        static bool PickNorm(Form f, string chapter, string code)
        {
            if (!(f is WaterCost.Ixtator.Dialog.DlgInsertDetail.DlgInsertDetail)) return false;
            var select = (WaterCost.Ixtator.Dialog.DlgInsertDetail.FoundationRationSelect)typeof(WaterCost.Ixtator.Dialog.DlgInsertDetail.DlgInsertDetail)
                .GetField("rationSelect", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
            BaseGrid tree = select.m_TreeChapter, norms = select.m_GridDetail;
            tree.Row = tree.FindRow(chapter, tree.Rows.Fixed, tree.ColFixed + Business.Dialog.DlgInsertDetail.PrjRationChapterCols.TreeCode, false);
            norms.Row = norms.FindRow(code, norms.Rows.Fixed, norms.ColFixed + (int)Business.Dialog.DlgInsertDetail.PrjRationCols.RationCode, false);
            select.funcGridDetail_DoubleClick(norms, EventArgs.Empty);
            ((Button)f.Controls.Find("ButtonOk", true)[0]).PerformClick();
            return true;
        }

        static void Edit(BaseGrid grid, int row, int col, object value)
        {
            grid.Row = row;
            grid[row, col] = value;
            grid.BaseGrid_AfterEdit(grid, new C1.Win.C1FlexGrid.RowColEventArgs(row, col));
        }

        static object Cell(BaseGrid grid, int row, int col) { return grid[row, grid.ColFixed + col]; }

        static int RowOf(BaseGrid grid, int col, string value)
        {
            for (int r = grid.Rows.Fixed; r < grid.Rows.Count; r++)
                if (Convert.ToString(Cell(grid, r, col)) == value) return r;
            return -1;
        }

        /// <summary>新建单价 then 选择定额 with the given norm; the change dialog is answered by change.</summary>
        static FormItem PriceWithNorm(string project, string chapter, string code, Func<Form, bool> change = null)
        {
            FormItem win = OpenPricePage(project);
            Click(win.m_PrjModule.m_prjPriceFoundation.TheGrid.UIElement.COMM_ADD);
            Answering(() => Click(win.m_PrjModule.m_prjPriceRationFoundation.TheGrid.UIElement.COMM_ADD),
                f => PickNorm(f, chapter, code) || (change != null && change(f)));
            return win;
        }

        [Fact]
        public void NewUnitPricesTakeTheNextCodeOfTheirKind()
        {
            FormItem win = OpenPricePage("新建单价");
            BaseGrid prices = win.m_PrjModule.m_prjPriceFoundation.TheGrid;
            Click(prices.UIElement.COMM_ADD);
            Click(prices.UIElement.COMM_ADD);
            Assert.Equal(new object[] { "C0001", "C0002" }, new[] { Cell(prices, 1, PrjPriceCols.PriceCode), Cell(prices, 2, PrjPriceCols.PriceCode) });
            Assert.Equal(2L, Convert.ToInt64(win.m_PrjModule.ExecuteScalar(System.Data.CommandType.Text, "SELECT COUNT(*) FROM ProjPrice WHERE PriceSort=1")));
        }

        [Fact]
        public void TheTrialRefusesUnitPricesBeyondItsCap()
        {
            FormItem win = OpenPricePage("单价上限");
            BaseGrid prices = win.m_PrjModule.m_prjPriceFoundation.TheGrid;
            List<string> said = new List<string>();
            for (int i = 0; i < 11; i++) said.AddRange(Answering(() => Click(prices.UIElement.COMM_ADD)));
            Assert.Equal("试用版单价条数限制,请购买正版!", Assert.Single(new HashSet<string>(said)));
            long stored = Convert.ToInt64(win.m_PrjModule.ExecuteScalar(System.Data.CommandType.Text, "SELECT COUNT(*) FROM ProjPrice WHERE PriceSort=1"));
            Assert.Equal(prices.Rows.Count - prices.Rows.Fixed, (int)stored);
            Assert.True(stored <= 10);
        }

        [Fact]
        public void ANormFromTheLibraryBringsItsResourcesAndChapter()
        {
            FormItem win = PriceWithNorm("插入定额", "00040001", "40001");
            BaseGrid rations = win.m_PrjModule.m_prjPriceRationFoundation.TheGrid, details = win.m_PrjModule.m_prjRationDetailFoundation.TheGrid;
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
                asked.Add(f.Text);
                if (f is Business.Dialog.DlgInsertDetail.DlgRationChangeAction)
                {
                    BaseGrid ways = ((Business.Dialog.DlgInsertDetail.DlgRationChangeAction)f).m_GridWay;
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
            Assert.Equal(101.66, Convert.ToDouble(Cell(details, labour, PrjRationFetailCols.NewAmount)), 4);
        }

        [Fact]
        public void AFeeClassPricesTheUnitAndAmountsRescaleIt()
        {
            FormItem win = PriceWithNorm("取费计算", "00010001", "10001");
            BaseGrid prices = win.m_PrjModule.m_prjPriceFoundation.TheGrid, rations = win.m_PrjModule.m_prjPriceRationFoundation.TheGrid;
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
            C1.Win.C1Command.C1Command analyse = (C1.Win.C1Command.C1Command)prices.UIElement.CommandsTable["单价分析"];
            List<string> opened = new List<string>();
            Answering(() => Click(analyse), f => { opened.Add(f.Text); return false; });
            Assert.Empty(opened);
            Edit(prices, 1, prices.ColFixed + PrjPriceCols.FeeSortID, 1);
            List<string> rows = new List<string>();
            Answering(() => Click(analyse), f =>
            {
                BaseGrid tree = TheProgram.Field<BaseGrid>(f, "m_GridAnalyseGrid");
                for (int r = tree.Rows.Fixed; r < tree.Rows.Count; r++)
                    for (int c = tree.Cols.Fixed; c < tree.Cols.Count; c++) rows.Add(Convert.ToString(tree[r, c]));
                return false;
            });
            Assert.Contains("人工费", rows);
            Assert.Contains("税金", rows);
        }

        [Fact]
        public void CalculatingThePageRepricesAfterAFeeRateChange()
        {
            FormItem win = PriceWithNorm("单价计算", "00010001", "10001");
            BaseGrid prices = win.m_PrjModule.m_prjPriceFoundation.TheGrid;
            Edit(prices, 1, prices.ColFixed + PrjPriceCols.FeeSortID, 1);
            win.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text, "UPDATE ItemFetchFee SET Fee=0 WHERE FeeSortID=1 AND Name='税金'");
            win.ActivePage.CalcluteAll();
            // 306.15 less the 3.28% tax on 296.43
            Assert.Equal(296.43, Convert.ToDouble(win.m_PrjModule.ExecuteScalar(System.Data.CommandType.Text, "SELECT Price FROM ProjPrice")), 2);
        }

        [Fact]
        public void ANewFeeClassIsOfferedToUnitPrices()
        {
            FormItem win = OpenPricePage("取费类别");
            TheProgram.Field<Crownwood.Magic.Controls.TabControl>(win.ctrlPrjEngineerMain, "CrownEngineerMain").SelectedIndex = 3;
            Application.DoEvents();
            BaseGrid classes = win.m_PrjModule.m_PrjFetchfee.TheGrid;
            int before = classes.Rows.Count;
            Answering(() => Click(classes.UIElement.COMM_ADD));
            Assert.Equal(before + 1, classes.Rows.Count);
            Assert.Equal(3L, Convert.ToInt64(win.m_PrjModule.ExecuteScalar(System.Data.CommandType.Text, "SELECT COUNT(*) FROM ItemFetchFeeSort")));
            Assert.Equal(4, new Business.Static.FetchFeeSort(win.m_PrjModule).dic.Count); // with the blank "none" entry
        }
    }
}
