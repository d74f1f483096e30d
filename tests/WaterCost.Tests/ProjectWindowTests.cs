/*
 * Checks the project window's page behaviour. Entering a page takes its edit right and leaving it
 * gives the right back, as a second PrjModule on the same database sees. The 计算当前 and 刷新 commands
 * reload the active page from changed rows. Showing pages and adding rows raises no tip. The
 * property page saves a field when it is left.
 */
using System;
using System.Data;
using System.Windows.Forms;
using Business;
using C1.Win.C1Command;
using VbLibrary;
using WaterCost.Ixtator;
using Xunit;

namespace WaterCost.Tests
{
    public class ProjectWindowTests
    {
        /// <summary>
        /// One scalar query on the window's own project.
        /// </summary>
        static object Scalar(FormItem item, string sql)
        {
            return item.m_PrjModule.ExecuteScalar(CommandType.Text, sql);
        }

        [Fact]
        public void EachPageTakesTheEditRightAndGivesItBackWhenLeft()
        {
            FormItem item = TheProgram.OpenWindow("页面权限");
            item.tabControl.SelectedIndex = 1;
            // Tab 1 makes the SBDriveFee control the active page, with edit rights and the
            // read-only label hidden.
            Assert.IsType<WaterCost.Ixtator.PageControls.SBDriveFee.SBDriveFeeControl>(item.ActivePage);
            Assert.True(item.ActivePage.CanDo);
            Assert.False(item.labelReadOnly.Visible);
            // A second session on the project finds this page taken and the one left free.
            PrjModule other = new PrjModule(item.m_PrjModule.Connection.Database, (int)CanDoEnum.SAAllDo);
            Assert.False(other.EnableCando(item.ActivePage.CandoFlag, false));
            // Moving to another base-price tab frees eCanSBDriveFee, so the second session gets
            // it, and then hands it back.
            item.ctrlBasePrice.CrownBasePrice.SelectedIndex = 0;
            Assert.True(other.EnableCando(CanDoEnum.eCanSBDriveFee, false));
            other.DisableCanDo(CanDoEnum.eCanSBDriveFee, false);
            // The close command disposes the window.
            TheProgram.Click(TheProgram.Field<C1Command>(item, "ITEM_PRJ_Close"));
            Assert.True(item.IsDisposed);
        }

        [Fact]
        public void CalculateCurrentAndRefreshReloadTheActivePage()
        {
            FormItem item = TheProgram.OpenWindow("计算当前");
            item.tabControl.SelectedIndex = 1;
            item.ctrlBasePrice.CrownBasePrice.SelectedIndex = 4;
            // The machine rows are changed behind the page's back, so only a recalculation can
            // bring the grid up to the new prices.
            item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "UPDATE PriceMachine SET OneTotol = OneTotol + 100");
            TheProgram.Click(TheProgram.Field<C1Command>(item, "ITEM_Func_Current"));
            BaseGrid grid = TheProgram.Field<BaseGrid>(item.ctrlBasePrice.PMachineControl, "m_Machine_Main");
            // The first grid row is compared with the first machine by GljCode in the database.
            decimal price = Convert.ToDecimal(Scalar(item, "SELECT Price FROM PriceMachine ORDER BY GljCode LIMIT 1"));
            Assert.Equal(price, Convert.ToDecimal(grid[grid.Rows.Fixed, grid.Cols.Fixed + Business.PrjMachine.PrjMachineMainCols.ColPrice]));
            // Refresh alone must bring in the new names.
            item.m_PrjModule.ExecuteNonQuery(CommandType.Text, "UPDATE PriceMachine SET Name = '刷新后' ");
            TheProgram.Click(TheProgram.Field<C1Command>(item, "Item_Func_Refresh"));
            Assert.Equal("刷新后", grid[grid.Rows.Fixed, grid.Cols.Fixed + Business.PrjMachine.PrjMachineMainCols.ColName]);
            item.Close();
        }

        /// <summary>The main window's tip tells a refusal; showing the pages, a tree without a selected row
        /// left idle, adding an equipment row and a water zone refuse nothing.</summary>
        [Fact]
        public void PagesShownLeftIdleAndAddedToShowNoWarning()
        {
            FormItem item = TheProgram.OpenWindow("无警告");
            // TipsShown counts the tips raised during the action, and no step may raise one.
            Assert.Equal(0, TheProgram.TipsShown(() =>
            {
                // Pumps messages 20 times with a 10 ms sleep, about 200 ms, so the program's idle
                // work runs between steps.
                Action idle = () => { for (int i = 0; i < 20; i++) { Application.DoEvents(); System.Threading.Thread.Sleep(10); } };
                BaseTree fees;
                GridPages.FetchFee(item, out fees);
                idle();
                // Leaves the fee tree with no selected row before its command state is updated.
                fees.Row = -1;
                fees.PrjDataAccess.UpdateCommandsStatus();  // what the program's idle runs for each grid
                item.tabControl.SelectedIndex = 5;
                idle();
                item.tabControl.SelectedIndex = 1;
                item.ctrlBasePrice.CrownBasePrice.SelectedIndex = 8;
                // Adds an equipment row on sub-tab 8 and a sub-zone under the first row of the
                // water zone tree on sub-tab 3.
                TheProgram.Click(TheProgram.Field<BaseGrid>(item.ctrlBasePrice.SBDriveFeeControl, "m_Grid_SBDriveFee").UIElement.COMM_ADD);
                item.ctrlBasePrice.CrownBasePrice.SelectedIndex = 3;
                BaseTree zones = item.ctrlBasePrice.PDFSCalCtrl.m_SCal_tree;
                GridPages.Click(zones, zones.UIElement.COMM_TREE_INSERTSUBST, zones.Rows.Fixed);
                Application.DoEvents();
            }));
            item.Close();
        }

        [Fact]
        public void ProjectPropertiesAreSavedWhenTheFieldIsLeft()
        {
            FormItem item = TheProgram.OpenWindow("属性测试");
            // Moves off the property tab and back to it before editing.
            item.tabControl.SelectedIndex = 1;
            item.tabControl.SelectedIndex = 0;
            TheProgram.Field<TextBox>(item.ctrlProperty, "TItemName").Text = "改名后的工程";
            // Calls the private TextBox_Leave handler directly, with a null sender, in place of
            // focus leaving the field.
            typeof(WaterCost.Ixtator.PageControls.PPropertyCtrl).GetMethod("TextBox_Leave", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                .Invoke(item.ctrlProperty, new object[] { null, EventArgs.Empty });
            // The new name must already be in ItemSetup.
            Assert.Equal("改名后的工程", Scalar(item, "SELECT ItemName FROM ItemSetup"));
            item.Close();
        }
    }
}
