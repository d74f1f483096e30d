/*
 * Drives the fee-item tree of fee class 1 through its tool bar commands and checks each result
 * twice. Shown reads the codes and names the grid displays, and the Saved query reads the same
 * pair from ItemFetchFee. Both give comma-joined "code name" text, so one expected string serves
 * both. Click finds a row by the text in its name column and runs a command on it. xUnit builds a
 * new instance for each test, so each test opens its own window.
 */
using System.Windows.Forms;
using Business;
using Business.FetchFee;
using WaterCost.Ixtator;
using Xunit;

namespace WaterCost.Tests
{
    /// <summary>
    /// The tree tool bar (and its right-click menu) on the fee items of 取费管理: BaseTree's commands,
    /// TreeFunction's re-coding and the saves of every node it changed.
    /// </summary>
    public class TreeTests
    {
        /// <summary>
        /// Ordering by TreeCode puts each child right after its parent, e.g. 0005, 00050001, 0006,
        /// which is the order the grid shows.
        /// </summary>
        const string Saved = "SELECT CONCAT(TreeCode, ' ', Name) FROM ItemFetchFee WHERE FeeSortID = 1 ORDER BY TreeCode";
        /// <summary>
        /// Column of the item name, counted from ColFixed like the PrjFetchFeedetailCols columns.
        /// </summary>
        const int Name = 3;

        readonly PrjModule module;
        readonly BaseTree tree;

        public TreeTests()
        {
            // The constructor leaves module and tree pointing at this window, so the grid and the
            // stored rows read below belong to the same project.
            FormItem win = TheProgram.OpenWindow("树表测试");
            module = win.m_PrjModule;
            GridPages.FetchFee(win, out tree);
        }

        string Shown()
        {
            string s = "";
            // Starts at Rows.Fixed so header rows are left out; the first item gets no separator
            // before it.
            for (int r = tree.Rows.Fixed; r < tree.Rows.Count; r++)
                s += (s == "" ? "" : ",") + tree[r, tree.ColFixed + PrjFetchFeedetailCols.ColTreeCode] + " " + tree[r, tree.ColFixed + Name];
            return s;
        }

        void Click(C1.Win.C1Command.C1Command command, string name)
        {
            GridPages.Click(tree, command, GridPages.RowOf(tree, Name, name));
        }

        [Fact]
        public void InsertedNodesTakeTheirPlaceAndTheSiblingsAfterThemAreRecodedAndSaved()
        {
            Click(tree.UIElement.COMM_TREE_INSERTSUBST, "基本直接费");
            Click(tree.UIElement.COMM_TREE_INSERTBROTHER, "材料费");
            // The new child of 基本直接费 is first coded 00040001. The brother inserted after 材料费 takes
            // 0003, which moves 基本直接费 to 0005 and its child with it to 00050001.
            string expected = "0001 人工费,0002 材料费,0003 未命名,0004 机械使用费,0005 基本直接费,00050001 未命名,0006 其他直接费,"
                + "0007 直接费,0008 间接费,0009 利润,0010 材料补差,0011 税金";
            Assert.Equal(expected, Shown());
            Assert.Equal(expected, GridPages.Column(module, Saved));
        }

        [Fact]
        public void LevelsAndMovesRecodeTheNodeWithItsSubtree()
        {
            Click(tree.UIElement.COMM_TREE_INSERTSUBST, "其他直接费");
            Click(tree.UIElement.COMM_TREE_DEGRADE, "其他直接费");
            // Degrading puts 其他直接费 under the sibling before it, so 0005 becomes 00040001 and its
            // new child becomes 000400010001. 直接费 closes up from 0006 to 0005. LIMIT 3, 4 skips
            // the first three items.
            Assert.Equal("0004 基本直接费,00040001 其他直接费,000400010001 未命名,0005 直接费",
                GridPages.Column(module, Saved + " LIMIT 3, 4"));

            Click(tree.UIElement.COMM_TREE_MOVEUP, "直接费");
            Click(tree.UIElement.COMM_TREE_MOVEDOWN, "人工费");
            Click(tree.UIElement.COMM_TREE_UPGRADE, "其他直接费");
            // Moving 直接费 up swaps it with 基本直接费, and moving 人工费 down swaps the first two.
            // Upgrading 其他直接费 places it, with its child, right after its former parent.
            string expected = "0001 材料费,0002 人工费,0003 机械使用费,0004 直接费,0005 基本直接费,0006 其他直接费,00060001 未命名,"
                + "0007 间接费,0008 利润,0009 材料补差,0010 税金";
            Assert.Equal(expected, Shown());
            Assert.Equal(expected, GridPages.Column(module, Saved));
        }

        [Fact]
        public void EdgeNodesRefuseMovesAndLevelsAndChildrenStopAtTheMaximumDepth()
        {
            // 人工费 is the first item and 税金 the last, so none of the four commands has a place to
            // go and the grid must stay as it was.
            string before = Shown();
            Click(tree.UIElement.COMM_TREE_MOVEUP, "人工费");
            Click(tree.UIElement.COMM_TREE_MOVEDOWN, "税金");
            Click(tree.UIElement.COMM_TREE_DEGRADE, "人工费");
            Click(tree.UIElement.COMM_TREE_UPGRADE, "人工费");
            Assert.Equal(before, Shown());

            tree.MaxTreeDepth = 1;
            Click(tree.UIElement.COMM_TREE_INSERTSUBST, "利润");
            // The row after 利润 is its new child; a child under that one would pass a depth of 1,
            // so the stored rows show no grandchild.
            GridPages.Click(tree, tree.UIElement.COMM_TREE_INSERTSUBST, GridPages.RowOf(tree, Name, "利润") + 1);
            Assert.Equal("0008 利润,00080001 未命名,0009 材料补差", GridPages.Column(module, Saved + " LIMIT 7, 3"));
            // The refusal is told in the main window's tip, which flashes for a while and goes away.
            Control tip = BaseForm.TheMainStatusBar;
            Assert.True(Until(() => tip.Visible && tip.Text == "超过最大层次！", 2));
            Assert.True(Until(() => !tip.Visible, 5));
        }

        /// <summary>
        /// Polls the condition every 50 ms, pumping window messages so timers and repaints run,
        /// until it holds or the seconds pass; the final call decides the result.
        /// </summary>
        static bool Until(System.Func<bool> done, int seconds)
        {
            for (System.DateTime end = System.DateTime.Now.AddSeconds(seconds); !done() && System.DateTime.Now < end; System.Threading.Thread.Sleep(50))
                Application.DoEvents();
            return done();
        }

        [Fact]
        public void DeletingANodeTakesItsSubtreeWhenConfirmedAndRecodesTheRest()
        {
            Click(tree.UIElement.COMM_TREE_INSERTSUBST, "直接费");
            TheProgram.Answer(DialogResult.No, () => Click(tree.UIElement.COMM_DELETE, "直接费"));
            // 12 rows are the fixed row, the ten seeded items and the new child, so answering No
            // left every row in place.
            Assert.Equal(12, tree.Rows.Count);

            var asked = TheProgram.Answer(DialogResult.Yes, () => Click(tree.UIElement.COMM_DELETE, "直接费"));
            // The test expects exactly this one confirmation text to have been shown.
            Assert.Equal(new[] { "确认是否删除，点击[是]删除,[否]取消" }, asked);
            string expected = "0001 人工费,0002 材料费,0003 机械使用费,0004 基本直接费,0005 其他直接费,0006 间接费,0007 利润,0008 材料补差,0009 税金";
            Assert.Equal(expected, Shown());
            Assert.Equal(expected, GridPages.Column(module, Saved));
        }

        [Fact]
        public void EditingAChildRateSumsThePercentChildrenOfOneBaseIntoTheirParent()
        {
            Click(tree.UIElement.COMM_TREE_INSERTSUBST, "间接费");
            Click(tree.UIElement.COMM_TREE_INSERTSUBST, "间接费");
            int first = GridPages.RowOf(tree, Name, "间接费") + 1;
            // Expanding the parent keeps its two new children on rows first and first + 1.
            tree.Rows[first - 1].Node.Expanded = true;
            int fee = tree.ColFixed + PrjFetchFeedetailCols.ColFee, unit = tree.ColFixed + PrjFetchFeedetailCols.ColUnit, calBase = tree.ColFixed + PrjFetchFeedetailCols.ColCalBase;
            for (int r = first; r <= first + 1; r++)
            {
                tree[r, unit, true] = "%";
                tree[r, calBase, true] = "直接费";
            }
            TheProgram.Edit(tree, first, fee, "3.5");
            TheProgram.Edit(tree, first + 1, fee, "2");
            // With unit % and base 直接费 on both children, the parent shows 3.5 + 2 = 5.5, stored as
            // 5.5000.
            Assert.Equal(5.5m, System.Convert.ToDecimal(tree[first - 1, fee]));
            Assert.Equal("5.5000", GridPages.Column(module, "SELECT Fee FROM ItemFetchFee WHERE FeeSortID = 1 AND TreeCode = '0007'"));

            tree[first + 1, calBase, true] = "间接费";
            TheProgram.Edit(tree, first, fee, "4");
            // Once the second child has a different base, the test expects editing the first child
            // to 4 to leave the parent at 5.5.
            Assert.Equal(5.5m, System.Convert.ToDecimal(tree[first - 1, fee]));
        }
    }
}
