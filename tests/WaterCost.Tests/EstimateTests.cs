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
            win.tabControl.SelectedIndex = 3;
            Application.DoEvents();
            return (BaseTree)win.m_PrjModule.m_PrjStepFundation.TheGrid;
        }

        static object Scalar(FormItem win, string sql)
        {
            return win.m_PrjModule.ExecuteScalar(System.Data.CommandType.Text, sql);
        }

        [Fact]
        public void AListRowIsInsertedUnderAnItemEditedAndSaved()
        {
            FormItem win = TheProgram.OpenWindow("清单");
            try
            {
                BaseTree grid = Fundation(win);
                int c = grid.ColFixed;
                grid.Row = grid.Rows.Fixed;
                Assert.Empty(TheProgram.Answer(DialogResult.OK, () => TheProgram.Press((ToolStrip)grid.UserData4, "下级插入")));
                int row = grid.Row;
                TheProgram.Type(grid, row, c + PrjStepGysCols.colName, "土方开挖");
                TheProgram.Type(grid, row, c + PrjStepGysCols.colUnit, "m3");
                TheProgram.Type(grid, row, c + PrjStepGysCols.colCalBase, "120");
                Assert.Equal("00010001", grid[row, c + PrjStepGysCols.colTreeCode]);
                Assert.Equal(120m, Scalar(win, "SELECT Amount FROM ProjTable WHERE Name = '土方开挖' AND SortID = 1 AND TreeCode = '00010001'"));
            }
            finally { win.Close(); }
        }
    }
}
