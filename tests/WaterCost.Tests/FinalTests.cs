/*
 * Drives the 概算汇总 page: annual plan, money flow, resettlement and total estimate. Open seeds the
 * first building item with a total of 1000 before switching to the page and one of its inner tabs.
 * Build sets the plan period and presses generate, Plan types a 30/50/20 split, and the main tool
 * bar's compute command turns percentages into amounts. Results are read back by SQL, with Years
 * joining several year columns of the first item into one string. Later tabs rely on the plan
 * being built and the money flow refreshed and computed first, the order that OpenFinal follows.
 */
using System;
using System.Windows.Forms;
using Business.PrjMoneyYyear;
using WaterCost.Ixtator;
using Xunit;

namespace WaterCost.Tests
{
    /// <summary>Page 概算汇总: annual investment, money flow, resettlement and the total estimate.</summary>
    public class FinalTests
    {
        /// <summary>
        /// Subquery text giving the tree id of part 1's root row; it is pasted into the WHERE
        /// clauses below.
        /// </summary>
        const string FirstItem = "(SELECT TreeID FROM ProjTable WHERE SortID = 1 AND TreeCode = '0001')";

        /// <summary>Opens a project whose first building item totals 1000, on a tab of 概算汇总.</summary>
        static FormItem Open(string name, int tab)
        {
            FormItem win = TheProgram.OpenWindow(name);
            // The total is written before the page opens, so a plan built afterwards starts from
            // 1000.
            Sql(win, "UPDATE ProjTable SET Total = 1000 WHERE SortID = 1 AND TreeCode = '0001'");
            // Index 4 of the window's tabs is 概算汇总. Inner tab 0 is the annual plan, 1 the money
            // flow, 2 resettlement and 3 the total estimate.
            win.tabControl.SelectedIndex = 4;
            Application.DoEvents();
            Tab(win, tab);
            return win;
        }

        static void Tab(FormItem win, int tab)
        {
            ((Crownwood.Magic.Controls.TabControl)win.ctrlPrjFinalGYS.Controls[0]).SelectedIndex = tab;
            Application.DoEvents();
        }

        static void Sql(FormItem win, string sql)
        {
            win.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text, sql);
        }

        static decimal Scalar(FormItem win, string sql)
        {
            // Results are converted to decimal, so counts and sums compare directly with decimal
            // literals.
            return Convert.ToDecimal(win.m_PrjModule.ExecuteScalar(System.Data.CommandType.Text, sql));
        }

        /// <summary>生成 on 分年度投资 with the given period; returns the messages it shows.</summary>
        static System.Collections.Generic.List<string> Build(FormItem win, int years, DialogResult answer)
        {
            BaseGrid grid = win.m_PrjModule.m_PrjMoneyYyear.TheGrid;
            ((NumericUpDown)grid.UserData3).Value = years;
            // The given answer goes to each message generate shows; Cancel keeps the old plan.
            return TheProgram.Answer(answer, () => ((Button)grid.UserData).PerformClick());
        }

        static void Press(string button)
        {
            TheProgram.Press(FormMain.theMainForm.c1ToolBar, button);
        }

        /// <summary>Types 30/50/20 % into the first item's three years on 分年度投资 and computes the plan.</summary>
        static void Plan(FormItem win)
        {
            BaseGrid grid = win.m_PrjModule.m_PrjMoneyYyear.TheGrid;
            string[] percents = { "30", "50", "20" };
            for (int i = 0; i < 3; i++)
                TheProgram.Edit(grid, grid.Rows.Fixed, grid.ColFixed + PrjMoneyYyearCols.colY1 + 2 * i, percents[i]);
            Press("计算当前(&C)");
        }

        static string Years(FormItem win, string table, string columns, string where)
        {
            // CONCAT joins the listed columns. where is appended after the FirstItem filter, so it
            // must be empty or start with AND.
            return Convert.ToString(win.m_PrjModule.ExecuteScalar(System.Data.CommandType.Text,
                "SELECT CONCAT(" + columns + ") FROM " + table + " WHERE TreeID = " + FirstItem + where));
        }

        [Fact]
        public void TheAnnualPlanPutsTheWholeInvestmentInItsOnlyYear()
        {
            FormItem win = Open("分年度投资", 0);
            try
            {
                Assert.Empty(Build(win, 1, DialogResult.OK));
                BaseGrid grid = win.m_PrjModule.m_PrjMoneyYyear.TheGrid;
                Assert.Equal(5, grid.Rows.Count - grid.Rows.Fixed);
                // With a one-year period, the single year takes 100% and the full 1000.
                Assert.Equal(100m, Scalar(win, "SELECT Y1 FROM ProjTableYear WHERE TreeID = " + FirstItem));
                Assert.Equal(1000m, Scalar(win, "SELECT YP1 FROM ProjTableYear WHERE TreeID = " + FirstItem));
            }
            finally { win.Close(); }
        }

        [Fact]
        public void ANewPeriodIsConfirmedFirstAndThenClearsThePercentages()
        {
            FormItem win = Open("建设工期", 0);
            try
            {
                Build(win, 1, DialogResult.OK);
                NumericUpDown years = (NumericUpDown)win.m_PrjModule.m_PrjMoneyYyear.TheGrid.UserData3;
                // Changing the period asks first; on Cancel both the period of 1 and the 100%
                // stay.
                Assert.Equal(new[] { "生成级别会导致以前输入无效，是否继续？" }, Build(win, 3, DialogResult.Cancel));
                Assert.Equal(1m, years.Value);
                Assert.Equal(100m, Scalar(win, "SELECT Y1 FROM ProjTableYear WHERE TreeID = " + FirstItem));
                Build(win, 3, DialogResult.OK);
                Assert.Equal(3m, Scalar(win, "SELECT YearSum FROM ProjTableYearSetup"));
                // Confirming stores 3 years and zeroes every Y1.
                Assert.Equal(0m, Scalar(win, "SELECT SUM(Y1) FROM ProjTableYear"));
                Plan(win);
                // 30/50/20 % of 1000 gives 300/500/200.
                Assert.Equal("30.0000,50.0000,20.0000|300.0000,500.0000,200.0000", Years(win, "ProjTableYear", "Y1, ',', Y2, ',', Y3, '|', YP1, ',', YP2, ',', YP3", ""));
            }
            finally { win.Close(); }
        }

        [Fact]
        public void APartSumsTheYearsOfItsItemsAndABuildBackToOneLevelPutsAllInYearOne()
        {
            FormItem win = Open("二级分年", 0);
            try
            {
                // Part 1's root totals 201600, its children 186000 and 15600, and every other row
                // of the part is zeroed.
                Sql(win, "UPDATE ProjTable SET Total = CASE TreeCode WHEN '0001' THEN 201600 WHEN '00010001' THEN 186000 WHEN '00010002' THEN 15600 ELSE 0 END WHERE SortID = 1");
                BaseGrid grid = win.m_PrjModule.m_PrjMoneyYyear.TheGrid;
                ((NumericUpDown)grid.UserData2).Value = 2;
                Build(win, 3, DialogResult.OK);
                int main = GridPages.RowOf(grid, PrjMoneyYyearCols.colname, "主体建筑工程");
                string[] percents = { "40", "40", "20" };
                // 主体建筑工程 is split 40/40/20 and 交通工程 puts 100% in year one. The root then sums
                // 74400 + 15600 = 90000, 74400 and 37200, as asserted.
                for (int i = 0; i < 3; i++)
                    TheProgram.Edit(grid, main, grid.ColFixed + PrjMoneyYyearCols.colY1 + 2 * i, percents[i]);
                TheProgram.Edit(grid, GridPages.RowOf(grid, PrjMoneyYyearCols.colname, "交通工程"), grid.ColFixed + PrjMoneyYyearCols.colY1, "100");
                Press("计算当前(&C)");
                Assert.Equal("90000.0000,74400.0000,37200.0000", Years(win, "ProjTableYear", "YP1, ',', YP2, ',', YP3", ""));
                ((NumericUpDown)grid.UserData2).Value = 1;
                Build(win, 1, DialogResult.OK);
                // Rebuilding at level 1 over one year must leave every row at 100%, with its
                // year-one amount equal to its TotalMoney (201600 on the top row).
                Assert.Equal(0m, Scalar(win, "SELECT COUNT(*) FROM ProjTableYear WHERE Y1 <> 100 OR YP1 <> TotalMoney"));
                Assert.Equal(201600m, Convert.ToDecimal(grid[grid.Rows.Fixed, grid.ColFixed + PrjMoneyYyearCols.colYP1]));
            }
            finally { win.Close(); }
        }

        [Fact]
        public void TheMoneyFlowTakesItsYearsFromTheAnnualPlan()
        {
            FormItem win = Open("资金流量", 0);
            try
            {
                Build(win, 3, DialogResult.OK);
                Plan(win);
                Tab(win, 1);
                // The money flow is refreshed and then computed so it takes the plan's years.
                Press("刷新");
                Press("计算当前(&C)");
                BaseGrid tree = win.m_PrjModule.m_PrjmoneyFlow.TheGrid;
                Assert.Equal(5, tree.Rows.Count - tree.Rows.Fixed);
                Assert.Equal(1000m, Convert.ToDecimal(tree[tree.Rows.Fixed, tree.ColFixed + PrjMoneyFlowCols.coltotalMoney]));
                // The MoneySort 1 rows carry the plan's 300/500/200.
                Assert.Equal("300.0000,500.0000,200.0000", Years(win, "ProjMoneyFlowdetail", "YP1, ',', YP2, ',', YP3", " AND MoneySort = 1"));
                BaseGrid detail = win.m_PrjModule.m_PrjMoneyFlowDetail.TheGrid;
                int r = detail.Rows.Fixed, c = detail.ColFixed;
                // The first detail row's code, name and year-one amount are joined into one string
                // for a single check.
                Assert.Equal("一|建筑工程|300", detail[r, c + PrjMoneyFlowDetailCols.colcode] + "|" + detail[r, c + PrjMoneyFlowDetailCols.colname] + "|"
                    + Convert.ToDecimal(detail[r, c + PrjMoneyFlowDetailCols.colYP1]).ToString("0"));
            }
            finally { win.Close(); }
        }

        [Fact]
        public void AResettlementItemTotalsAmountTimesPriceUpToItsParent()
        {
            FormItem win = Open("移民环境", 2);
            try
            {
                BaseGrid grid = win.m_PrjModule.m_prjMoneyPeopleMove.TheGrid;
                grid.Row = grid.Rows.Fixed;
                Application.RaiseIdle(EventArgs.Empty);
                // The resettlement grid's tool bar is reached through UIElement.COMM_TREETOOLBAR.
                TheProgram.Answer(DialogResult.OK, () => TheProgram.Press(grid.UIElement.COMM_TREETOOLBAR, "下级插入"));
                int row = grid.Row;
                TheProgram.Edit(grid, row, grid.ColFixed + PrjMoneyPeopleMoveCols.Colname, "房屋补偿");
                TheProgram.Edit(grid, row, grid.ColFixed + PrjMoneyPeopleMoveCols.Colamount, "3");
                TheProgram.Edit(grid, row, grid.ColFixed + PrjMoneyPeopleMoveCols.Colprice, "12.5");
                // 3 × 12.5 = 37.5 on the item, and the same total rolls up to the root '0001'.
                Assert.Equal(37.5m, Scalar(win, "SELECT Totol FROM ProjMoneyPeopleMove WHERE Name = '房屋补偿'"));
                Assert.Equal(37.5m, Scalar(win, "SELECT Totol FROM ProjMoneyPeopleMove WHERE TreeCode = '0001'"));
            }
            finally { win.Close(); }
        }

        [Fact]
        public void TheFirstResettlementItemGivenChildrenKeepsOnlyTheirTotal()
        {
            FormItem win = Open("移民首行", 2);
            try
            {
                BaseGrid grid = win.m_PrjModule.m_prjMoneyPeopleMove.TheGrid;
                grid.Row = grid.Rows.Fixed;
                Application.RaiseIdle(EventArgs.Empty);
                TheProgram.Answer(DialogResult.OK, () => TheProgram.Press(grid.UIElement.COMM_TREETOOLBAR, "同级插入"));
                int row = grid.Row;
                TheProgram.Edit(grid, row, grid.ColFixed + PrjMoneyPeopleMoveCols.Colname, "自建");
                TheProgram.Edit(grid, row, grid.ColFixed + PrjMoneyPeopleMoveCols.Colamount, "2");
                TheProgram.Edit(grid, row, grid.ColFixed + PrjMoneyPeopleMoveCols.Colprice, "10");
                grid.Row = row;
                Application.RaiseIdle(EventArgs.Empty);
                // The new sibling is moved up so it becomes the first row, and the child is then
                // inserted under it.
                TheProgram.Answer(DialogResult.OK, () => TheProgram.Press(grid.UIElement.COMM_TREETOOLBAR, "上移"));
                grid.Row = grid.Rows.Fixed;
                Application.RaiseIdle(EventArgs.Empty);
                TheProgram.Answer(DialogResult.OK, () => TheProgram.Press(grid.UIElement.COMM_TREETOOLBAR, "下级插入"));
                row = grid.Row;
                TheProgram.Edit(grid, row, grid.ColFixed + PrjMoneyPeopleMoveCols.Colamount, "3");
                TheProgram.Edit(grid, row, grid.ColFixed + PrjMoneyPeopleMoveCols.Colprice, "12.5");
                // Once it has a child, 自建 loses its own amount and price and keeps only the
                // child's 37.5 as its total.
                Assert.Equal("0.0000 0.0000 37.5000", Convert.ToString(win.m_PrjModule.ExecuteScalar(System.Data.CommandType.Text,
                    "SELECT CONCAT_WS(' ', Amount, Price, Totol) FROM ProjMoneyPeopleMove WHERE Name = '自建'")));
            }
            finally { win.Close(); }
        }

        /// <summary>A project with a planned and computed money flow, on 工程总概算 with rates 6% loan interest,
        /// 20% capital, 10% basic contingency and a 5% price index.</summary>
        static FormItem OpenFinal(string name)
        {
            FormItem win = Open(name, 0);
            // A one-year plan puts all 1000 into year one, which the money flow and the estimate
            // build on.
            Build(win, 1, DialogResult.OK);
            Tab(win, 1);
            Press("刷新");
            Press("计算当前(&C)");
            Tab(win, 3);
            // UserData4 holds the estimate inputs: index 0 is the hand-interest check box and 1 to
            // 4 are the rate boxes.
            Control[] boxes = (Control[])win.m_PrjModule.m_prjMoneyFinal.TheGrid.UserData4;
            boxes[1].Text = "6";    // 建设期贷款利率
            boxes[2].Text = "20";   // 资本金比例
            boxes[3].Text = "10";   // 基本预备费率
            boxes[4].Text = "5";    // 年物价指数
            return win;
        }

        static decimal Total(BaseGrid grid, int row)
        {
            // row counts from the first data row.
            return Convert.ToDecimal(grid[grid.Rows.Fixed + row, grid.ColFixed + PrjMoneyFinalCol.coltotalMoney]);
        }

        [Fact]
        public void TheTotalEstimateAddsContingenciesAndInterestToTheInvestment()
        {
            FormItem win = OpenFinal("工程总概算");
            try
            {
                Press("计算当前(&C)");
                BaseGrid grid = win.m_PrjModule.m_prjMoneyFinal.TheGrid;
                // The expected figures agree with: 10% of 1000 = 100; 5% of 1100 = 55; 6% for half
                // a year on the 80% loan share of 1155 (924) = 27.72. The sum is 1000 + 0 + 100 +
                // 55 + 27.72 = 1182.72.
                decimal[] expected = { 1000m, 0m, 100m, 55m, 27.72m, 1182.72m };
                for (int i = 0; i < 6; i++)
                    Assert.Equal(expected[i], Total(grid, i));
            }
            finally { win.Close(); }
        }

        [Fact]
        public void InterestTypedByHandIsKeptWhenTheEstimateIsComputed()
        {
            FormItem win = OpenFinal("手填利息");
            try
            {
                ((CheckBox)((Control[])win.m_PrjModule.m_prjMoneyFinal.TheGrid.UserData4)[0]).Checked = true;
                BaseGrid grid = win.m_PrjModule.m_prjMoneyFinal.TheGrid;
                // With the check box on, 50 typed in year one of data row 4 replaces the computed
                // interest, giving 1000 + 0 + 100 + 55 + 50 = 1205.
                TheProgram.Edit(grid, grid.Rows.Fixed + 4, grid.ColFixed + PrjMoneyFinalCol.colYP1, "50");
                Press("计算当前(&C)");
                Assert.Equal(50m, Total(grid, 4));
                Assert.Equal(1205m, Total(grid, 5));
            }
            finally { win.Close(); }
        }
    }
}
