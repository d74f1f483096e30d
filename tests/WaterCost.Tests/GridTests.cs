using System.Data;
using System.Windows.Forms;
using Business;
using Business.FetchFee;
using Business.Function;
using WaterCost.Ixtator;
using Xunit;

namespace WaterCost.Tests
{
    /// <summary>The grid tool bar (and its right-click menu) on 取费管理's fee classes: add, delete and its "used" refusal, copy and paste.</summary>
    public class GridTests
    {
        const string Classes = "SELECT FeeSort FROM ItemFetchFeeSort ORDER BY FeeSortID";

        [Fact]
        public void AClassInUseIsRefusedAndAnUnusedOneGoesWithItsItems()
        {
            PrjModule module = GridPages.Open("删除测试");
            BaseTree tree;
            BaseGrid grid = GridPages.FetchFee(module, out tree);
            module.ExecuteNonQuery(CommandType.Text, "INSERT INTO ProjPrice (PriceCode, Name, FeeSortID, UserName) VALUES ('JZ001', '土方开挖', 1, 'admin')");

            var told = GridPages.Answering(DialogResult.Yes, () => GridPages.Click(grid, grid.UIElement.COMM_DELETE, grid.Rows.Fixed));
            Assert.Equal(new[] { "确认是否删除，点击[是]删除,[否]取消", "该记录在项目中已经被使用，无法删除!" }, told);
            Assert.Equal("建筑工程,安装工程", GridPages.Column(module, Classes));

            GridPages.Answering(DialogResult.Yes, () => GridPages.Click(grid, grid.UIElement.COMM_DELETE, grid.Rows.Fixed + 1));
            Assert.Equal("建筑工程", GridPages.Column(module, Classes));
            Assert.Equal("0", GridPages.Column(module, "SELECT COUNT(*) FROM ItemFetchFee WHERE FeeSortID = 2"));
            Assert.Equal(grid.Rows.Fixed + 1, grid.Rows.Count);
        }

        [Fact]
        public void ACopiedClassIsPastedWithItsItemsOnlyIntoItsOwnProject()
        {
            PrjModule module = GridPages.Open("复制测试");
            BaseTree tree;
            BaseGrid grid = GridPages.FetchFee(module, out tree);
            Assert.False(grid.UIElement.COMM_PASTE.Enabled);
            GridPages.Click(grid, grid.UIElement.COMM_COPY, grid.Rows.Fixed + 1);
            Assert.True(grid.UIElement.COMM_PASTE.Enabled);

            PrjModule other = GridPages.Open("复制测试2");
            BaseTree otherTree;
            BaseGrid otherGrid = GridPages.FetchFee(other, out otherTree);
            ClipboardFunction.Paste(otherGrid);
            ClipboardFunction.Paste(tree);
            Assert.Equal("建筑工程,安装工程", GridPages.Column(other, Classes));

            GridPages.Click(grid, grid.UIElement.COMM_PASTE, grid.Rows.Fixed);
            Assert.Equal("建筑工程,安装工程,安装工程_复制", GridPages.Column(module, Classes));
            Assert.Equal(GridPages.Column(module, "SELECT CONCAT(TreeCode, Name, Fee) FROM ItemFetchFee WHERE FeeSortID = 2 ORDER BY TreeCode"),
                GridPages.Column(module, "SELECT CONCAT(TreeCode, Name, Fee) FROM ItemFetchFee WHERE FeeSortID = 3 ORDER BY TreeCode"));
            Assert.Equal("安装工程_复制", grid[grid.Rows.Count - 1, grid.ColFixed + PrjFetchFeeCols.ColFeeSort]);
        }

        [Fact]
        public void AnAddedClassIsSavedAndShownLast()
        {
            PrjModule module = GridPages.Open("添加测试");
            BaseTree tree;
            BaseGrid grid = GridPages.FetchFee(module, out tree);
            GridPages.Click(grid, grid.UIElement.COMM_ADD, grid.Rows.Fixed);
            Assert.Equal(3, GridPages.Column(module, Classes).Split(',').Length);
            Assert.Equal(grid.Rows.Count - 1, grid.Row);
        }
    }
}
