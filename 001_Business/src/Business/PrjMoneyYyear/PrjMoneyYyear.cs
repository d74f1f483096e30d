/*
 * Spreads each cost row's investment total over up to 25 years in a tree grid, with a percentage
 * column (Y) and an amount column (YP) for each year. The build button, wired once in
 * OnBeforeShowGrid, compares the level and year spinners with the stored setup, runs stored
 * procedures to regenerate rows, saves the settings and reloads TheGrid. ComputeAllPercent turns
 * leaf percentages into amounts, corrects rounding, and rolls each year up to the roots and into
 * the SortID 90 summary row. TheGrid's UserData slots carry the button, the level spinner, the
 * year spinner and the colour checkbox.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;
using System.Text.RegularExpressions;
using C1.Win.C1FlexGrid;
using CommonCSharp;
using VbLibrary;
using UI;
using WaterCost.Ixtator;
using Business.Function;
using Business.Static;
using AxCELL50Lib;

namespace Business.PrjMoneyYyear
{
    #region Grid Cols Class
    /// <summary>
    /// 费用按年分配cols，与分摊表结构一样
    /// </summary>
    public class PrjMoneyYyearCols
    {
        /// <summary>
        /// Zero-based data column positions; the grid code adds grid.ColFixed to each before
        /// indexing, so these are offsets past the fixed columns.
        /// </summary>
        public static int colSortID = 0;
        public static int colTreeID = 1;
        public static int colTreecode = 2;
        public static int colcode = 3;
        public static int colname = 4;
        public static int coltotalMoney = 5;

        /// <summary>
        /// Each year n owns two adjacent columns: Y n at 4 + 2n holds the percentage the user
        /// enters, and YP n at 5 + 2n holds the computed amount, so Y3 is 10 and YP3 is 11. Loops
        /// step by 2 from YP1 to YP25 and read the percentage at k - 1, so this pairing must stay
        /// intact.
        /// </summary>
        public static int colY1 = 6;
        public static int colYP1 = 7;
        public static int colY2 = 8;
        public static int colYP2 = 9;
        public static int colY3 = 10;
        public static int colYP3 = 11;
        public static int colY4 = 12;
        public static int colYP4 = 13;
        public static int colY5 = 14;
        public static int colYP5 = 15;

        public static int colY6 = 16;
        public static int colYP6 = 17;
        public static int colY7 = 18;
        public static int colYP7 = 19;
        public static int colY8 = 20;
        public static int colYP8 = 21;
        public static int colY9 = 22;
        public static int colYP9 = 23;
        public static int colY10 = 24;
        public static int colYP10 = 25;

        public static int colY11 = 26;
        public static int colYP11 = 27;
        public static int colY12 = 28;
        public static int colYP12 = 29;
        public static int colY13 = 30;
        public static int colYP13 = 31;
        public static int colY14 = 32;
        public static int colYP14 = 33;
        public static int colY15 = 34;
        public static int colYP15 = 35;

        public static int colY16 = 36;
        public static int colYP16 = 37;
        public static int colY17 = 38;
        public static int colYP17 = 39;
        public static int colY18 = 40;
        public static int colYP18 = 41;
        public static int colY19 = 42;
        public static int colYP19 = 43;
        public static int colY20 = 44;
        public static int colYP20 = 45;

        public static int colY21 = 46;
        public static int colYP21 = 47;
        public static int colY22 = 48;
        public static int colYP22 = 49;
        public static int colY23 = 50;
        public static int colYP23 = 51;
        public static int colY24 = 52;
        public static int colYP24 = 53;
        public static int colY25 = 54;
        public static int colYP25 = 55;

        /// <summary>
        /// Memo column, placed after the last year pair; OnBeforeEdit keeps it editable on parent
        /// rows.
        /// </summary>
        public static int colMemeo = 56;
    }
    #endregion

    public class PrjMoneyYyear : PrjDataAccess
    {
        /// <summary>
        /// Guards OnBeforeShowGrid so the build-button and row-change handlers are attached only
        /// once per instance; without it, each show would add another subscription and the build or
        /// warning would run repeatedly.
        /// </summary>
        private bool IsAdvised = false;
        public PrjMoneyYyear()
        {
            // Records the tree-code column offset (2) in m_ColIdex.
            m_ColIdex = new ColIdexs();
            m_ColIdex.TreeCode = PrjMoneyYyearCols.colTreecode;
        }
        #region 抽象类方法
        /// <summary>
        /// 本分摊[投资合计]中文列名
        /// </summary>
        public override string GridCaption
        {
            get
            {
                // Captions follow the PrjMoneyYyearCols order; {0} in the total caption is filled
                // below with an empty string or 万, depending on the calculation unit.
                string caption = "SortID|TreeID|TreeCode|编号|工程或费用名称|投资合计({0})|Y1|YP1|Y2|YP2|Y3|YP3|Y4|YP4|Y5|YP5|Y6|YP6|Y7|YP7|Y8|YP8|Y9|YP9|Y10|YP10|Y11|YP11|Y12|YP12|Y13|YP13|Y14|YP14|Y15|YP15|Y16|YP16|Y17|YP17|Y18|YP18|Y19|YP19|Y20|YP20|Y21|YP21|Y22|YP22|Y23|YP23|Y24|YP24|Y25|YP25|备注";
                if (Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - 1) < 0.00001M) //计算单位是元，显示单位必须是元
                    caption = string.Format(caption, "");
                else
                    caption = string.Format(caption, "万");

                // When the colour box is checked, the first n Y captions become 第1年…第n年, where n
                // is the year spinner value; otherwise the first n YP captions are renamed
                // instead.
                NumericUpDown spYears = (NumericUpDown)TheGrid.UserData3;
                int years = (int)spYears.Value;
                CheckBox chbColor = (CheckBox)TheGrid.UserData4;
                if (chbColor.Checked) //彩色
                    return getCaption(years, caption);
                else
                    return getCaptionMoneyShow(years, caption);
            }
        }

        /// <summary>
        /// 本分摊表的投资合计列（PrjMoneyYyearCols.coltotalMoney）
        /// </summary>
        public override int DataColFrozen
        {
            get
            {
                return PrjMoneyYyearCols.coltotalMoney;
            }
        }

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand selectCommand = new SqlCommand();
            selectCommand.Connection = m_Connection;
            selectCommand.CommandType = CommandType.StoredProcedure;
            // The selection procedure takes no parameters, and the row argument is ignored.
            selectCommand.CommandText = "GS_MoneyYear_selectBegin";
            return selectCommand;
        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand updateCommand = new SqlCommand();
            updateCommand.Connection = m_Connection;
            updateCommand.CommandType = CommandType.StoredProcedure;
            updateCommand.CommandText = "GS_MoneyYear_Update";
            // Parameters are built by ParameterDefine from the row being saved and added in array
            // order; the delete command below works the same way.
            SqlParameter[] parameter = ParameterDefine.get_UPDATE_MoneyYear(row);
            for (int i = 0; i < parameter.Length; i++)
                updateCommand.Parameters.Add(parameter[i]);
            return updateCommand;
        }
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand deleteCommand = new SqlCommand();
            deleteCommand.Connection = m_Connection;
            deleteCommand.CommandType = CommandType.StoredProcedure;
            deleteCommand.CommandText = "GS_MoneyYear_Delete";
            SqlParameter[] parameter = ParameterDefine.get_DELETE_MoneyYear(row);
            for (int i = 0; i < parameter.Length; i++)
                deleteCommand.Parameters.Add(parameter[i]);
            return deleteCommand;
        }
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            if (!IsAdvised)
            {
                // UserData carries the build button; the row-change handler is attached to TheGrid
                // rather than to the grid argument.
                Button btnBuild = (Button)grid.UserData;
                btnBuild.Click += new EventHandler(btnBuild_Click);
                ((C1FlexGridBase)TheGrid).BeforeRowColChange += new C1.Win.C1FlexGrid.RangeEventHandler(TheGrid_BeforeRowColChange);
                IsAdvised = true;
            }
        }
        private void btnBuild_Click(object sender, EventArgs e)
        {
            // Regenerates the allocation rows for the level and year counts shown on the spinners.
            // There are three paths: a non-empty grid whose settings differ from the stored ones
            // (after confirmation), a non-empty grid with unchanged settings, and an empty grid
            // (no confirmation).
            Cursor.Current = Cursors.WaitCursor;
            bool isDiff = true;
            bool yearChanged = true; //是否只改变层次
            bool nullGrid = false;
            NumericUpDown spLevels = (NumericUpDown)TheGrid.UserData2;
            NumericUpDown spYears = (NumericUpDown)TheGrid.UserData3;
            int Levels = (int)spLevels.Value;
            int Years = (int)spYears.Value;

            // These defaults make the cancel path below restore the current spinner values if the
            // stored setup cannot be read.
            int oldYear = Years;
            int oldLevel = Levels;
            try
            {
                // Only the first row of projtableYearSetup is read; a missing row or a null or
                // non-int value throws into the catch, which treats the settings as changed.
                string securitySql = "Select top 1 yearSum,Nodelevel from projtableYearSetup";
                DataTable dt = TheModule.ExecuteDataset(CommandType.Text, securitySql).Tables[0];
                oldYear = (int)dt.Rows[0].ItemArray[0];
                oldLevel = (int)dt.Rows[0].ItemArray[1];

                if (oldYear == Years && oldLevel == Levels) isDiff = false;
                if (oldYear == Years) yearChanged = false;
            }
            catch (Exception)
            {
                isDiff = true;
                yearChanged = true;
            }

            // A grid with no rows beyond the fixed header rows counts as empty and is rebuilt
            // without confirmation.
            if (TheGrid.Rows.Count <= TheGrid.Rows.Fixed) nullGrid = true;

            if (!nullGrid)
            {
                if (isDiff)
                {
                    // Changing the levels or years discards earlier entries, so the user must
                    // confirm first.
                    if (DialogResult.OK == MessageBox.Show("生成级别会导致以前输入无效，是否继续？", "提示！", MessageBoxButtons.OKCancel))
                    {

                        // Percentages are reset to zero before rows are regenerated for the new
                        // level.
                        TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyYear_UpdatePercentToZero");

                        SqlParameter[] para = new SqlParameter[1];
                        para[0] = new SqlParameter("@level", SqlDbType.Int, 4, ParameterDirection.Input, true, ((System.Byte)(0)), ((System.Byte)(0)), "", DataRowVersion.Proposed, Levels);
                        TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "GS_MoneyYear_insert", para);

                        // The chosen year and level counts are saved on the m_PrjMoneyYearInfo row
                        // before the grid is reloaded.
                        DataRow dr = TheModule.m_PrjMoneyYearInfo.m_Row;
                        dr["yearsum"] = Years;
                        dr["nodelevel"] = Levels;
                        TheModule.m_PrjMoneyYearInfo.UpdateData(true, dr, DataRowState.Modified);

                        if (Years == 1) TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyYear_oneYear100");
                        // Only this path runs the money-flow detail procedure and the total-column
                        // rollup after reloading.
                        TheModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFLow_detail_delete]");

                        // Reads the new rows, then rolls totals up from leaves to roots and into the
                        // SortID 90 summary row.
                        TheGrid.UpdateData(true, null, null);
                        computeALLTOTALFee(TheGrid, TheGrid.ColFixed + PrjMoneyYyearCols.coltotalMoney);
                        SumToOneYear(TheGrid, TheGrid.ColFixed + PrjMoneyYyearCols.coltotalMoney);
                    }
                    else
                    {
                        // Cancel puts the spinners back to the stored values so that the screen
                        // matches the data.
                        spLevels.Value = oldLevel;
                        spYears.Value = oldYear;
                    }
                }
                else
                {
                    // With the settings unchanged, rows are regenerated for the same level without
                    // resetting percentages. The year-end computation is then attempted, and its
                    // failure is ignored so that the grid still reloads.
                    SqlParameter[] para = new SqlParameter[1];
                    para[0] = new SqlParameter("@level", SqlDbType.Int, 4, ParameterDirection.Input, true, ((System.Byte)(0)), ((System.Byte)(0)), "", DataRowVersion.Proposed, Levels);
                    TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "GS_MoneyYear_insert", para);
                    try
                    {
                        TheModule.ExecuteNonQuery(CommandType.Text, "[DBO].[Gs_Compute_TableYear_End]");
                    }
                    catch (Exception) { }
                    TheGrid.UpdateData(true, null, null);
                }
            }
            else
            {
                // With an empty grid nothing can be lost, so rows are generated and settings saved
                // without asking, and no rollup is run.
                SqlParameter[] para = new SqlParameter[1];
                para[0] = new SqlParameter("@level", SqlDbType.Int, 4, ParameterDirection.Input, true, ((System.Byte)(0)), ((System.Byte)(0)), "", DataRowVersion.Proposed, Levels);
                TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "GS_MoneyYear_insert", para);

                DataRow dr = TheModule.m_PrjMoneyYearInfo.m_Row;
                dr["yearsum"] = Years;
                dr["nodelevel"] = Levels;
                TheModule.m_PrjMoneyYearInfo.UpdateData(true, dr, DataRowState.Modified);

                if (Years == 1) TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyYear_oneYear100");
                TheGrid.UpdateData(true, null, null);
            }
            Cursor.Current = Cursors.Default;
        }
        /// <summary>
        /// 有年数更改该列头
        /// </summary>
        /// <param name="year"></param>
        /// <param name="oldCaption"></param>
        /// <returns></returns>
        private string getCaption(int year, string oldCaption)
        {
            // Matches Y followed by digits; YP tokens do not match because P is not a digit, so
            // only the 25 Y captions are found. Replacement runs from the last wanted match
            // backward so that earlier match indexes stay valid while the string changes length.
            // For example, year = 3 turns Y3, Y2 and Y1 into 第3年, 第2年 and 第1年, while Y4 onward
            // keep their codes. A year count above the match count uses only the existing matches.
            string p = "Y[0-9]+";
            Regex r = new Regex(p, RegexOptions.Compiled | RegexOptions.IgnoreCase);
            MatchCollection mc1 = r.Matches(oldCaption);
            for (int i = ((mc1.Count < year) ? mc1.Count : year) - 1; i >= 0; i--)
            {
                string str = "第" + (i + 1) + "年";
                oldCaption = CommonCSharp.Function.ReplaceStringRange(oldCaption, str, mc1[i].Index, mc1[i].Length);
            }
            return oldCaption;
        }

        private string getCaptionMoneyShow(int year, string oldCaption)
        {
            // Works the same way as getCaption, but matches YP followed by digits, so the amount
            // columns receive the year labels.
            string p = "YP[0-9]+";
            Regex r = new Regex(p, RegexOptions.Compiled | RegexOptions.IgnoreCase);
            MatchCollection mc1 = r.Matches(oldCaption);
            for (int i = ((mc1.Count < year) ? mc1.Count : year) - 1; i >= 0; i--)
            {
                string str = "第" + (i + 1) + "年";
                oldCaption = CommonCSharp.Function.ReplaceStringRange(oldCaption, str, mc1[i].Index, mc1[i].Length);
            }
            return oldCaption;
        }
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            // There are three independent checks, and each can only set Cancel. The total column
            // is never editable, parent rows allow only memo, name and code, and every YP amount
            // column is read-only because amounts are computed from the percentages.
            bool isLeaf = TreeFunction.NodeIsLeaf(grid.Rows[e.Row].Node);
            int f = grid.ColFixed;
            if (e.Col == f + PrjMoneyYyearCols.coltotalMoney)
                e.Cancel = true;

            if (!isLeaf && e.Col != f + PrjMoneyYyearCols.colMemeo && e.Col != f + PrjMoneyYyearCols.colname
                && e.Col != f + PrjMoneyYyearCols.colcode)
                e.Cancel = true;
            for (int i = f + PrjMoneyYyearCols.colYP1; i <= f + PrjMoneyYyearCols.colYP25; i += 2)
                if (e.Col == i)
                    e.Cancel = true;
        }
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
        }
        public void ComputeAllPercent(BaseGrid grid)
        {
            // Amounts are first recomputed from percentages for every leaf. Then each leaf whose
            // percentages total 100 has its rounding gap added to its last nonzero amount.
            // Example: a total of 10 with 33.33, 33.33 and 33.34 gives amounts of 3.33, 3.33 and
            // 3.33 after 0.00 formatting, a gap of 0.01, so YP3 becomes 3.34.
            computeALLRowFee(grid);
            for (int i = grid.Rows.Fixed; i < grid.Rows.Count; i++)
            {
                bool myIsLeaf = TreeFunction.NodeIsLeaf(grid.Rows[i].Node);
                if (myIsLeaf)
                {
                    decimal percentFee = GetRowSumPercent(grid, i);
                    // Leaves whose percentages do not total 100 keep their plain rounded amounts.
                    if (Math.Abs(100M - percentFee) <= 0.00001M)//按全部年计算
                    {
                        int lastBigZeroCol = getColLastBig0(grid, i);
                        decimal diff = GetrowSumFeeDiff(grid, i);
                        decimal originD = decimal.Parse(grid[i, lastBigZeroCol].ToString());
                        grid[i,lastBigZeroCol, true] = originD + diff;//分摊金额不等于投资合计进行差值处理
                    }
                }
            }
            // Each YP column is then rolled up from the leaves to every root and summed into the
            // SortID 90 row; this runs after the leaf adjustments so that rounding corrections
            // reach the totals.
            for (int j = grid.ColFixed + PrjMoneyYyearCols.colYP1; j <= grid.ColFixed + PrjMoneyYyearCols.colYP25; j += 2)
            {
                computeALLTOTALFee(grid, j);//只为级别1计算
                SumToOneYear(grid, j);//分年汇总
            }
        }
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                // All drawing adjustments sit in one try whose catch ignores every exception. A
                // cell that isn't a boxed decimal, or a summary row with a zero total, simply
                // keeps its default text.
                int customColFiexd = grid.ColFixed;

                //把分年分配小于0.00001的取消显示年数额
                if (e.Col >= customColFiexd + PrjMoneyYyearCols.colY1 && e.Col <= customColFiexd + PrjMoneyYyearCols.colY25)
                    if (Math.Abs((decimal)grid[e.Row, e.Col]) < 0.00001M)
                        e.Text = "";

                //合计行加上百分比显示
                for (int k = customColFiexd + PrjMoneyYyearCols.colY1; k <= customColFiexd + PrjMoneyYyearCols.colY25; k += 2)
                    if (e.Col == k)
                    {
                        int sortID;
                        sortID = int.Parse(grid[e.Row, customColFiexd + PrjMoneyYyearCols.colTreeID].ToString());
                        if (sortID == -900) //合计行
                        {
                            decimal totalFee;
                            decimal thisYearFee;
                            totalFee = decimal.Parse(grid[e.Row, customColFiexd + PrjMoneyYyearCols.coltotalMoney].ToString());
                            thisYearFee = decimal.Parse(grid[e.Row, e.Col + 1].ToString());
                            decimal percent = 100 * thisYearFee / totalFee;
                            percent = Decimal.Round(percent, 2);
                            e.Text = string.Format(percent.ToString(), 0.00);
                        }
                    }
                // The SortID 90 summary row gets an icon in its code cell.
                if (e.Col == customColFiexd + PrjMoneyYyearCols.colcode && int.Parse(grid[e.Row, customColFiexd + PrjMoneyYyearCols.colSortID].ToString()) == 90)
                    e.Image = UIResource.ImageList.Images[UIResourceIndex.zz_icon7];
            }
            catch (Exception) { }
        }
        #endregion
        private void TheGrid_BeforeRowColChange(object sender, C1.Win.C1FlexGrid.RangeEventArgs e)
        {
            // Only moves to a different row are checked; column moves within a row pass. A leaf
            // row being left must have percentages that sum to 0 (nothing allocated yet) or to
            // 100, within 0.00001. For example, 30 plus 50 totals 80, so the move is cancelled
            // with a warning. Unparseable percentages make GetRowSumPercent return 0, which
            // passes.
            if (!TheGrid.IsSelectionValid()) return;
            if (e.NewRange.r1 == e.OldRange.r1) return;
            if (TreeFunction.NodeIsLeaf(TheGrid.Rows[e.OldRange.r1].Node) && Math.Abs(100 - GetRowSumPercent(TheGrid, e.OldRange.r1)) > 0.00001M && Math.Abs(GetRowSumPercent(TheGrid, e.OldRange.r1)) > 0.00001M)
            {
                MessageBox.Show("百分比之和不为100%！", "警告！", MessageBoxButtons.OK);
                e.Cancel = true;
            }
        }

        private void RemoveAllBrother(BaseGrid grid, int row)
        {
            Node nodeRow = grid.Rows[row].Node;
            Node node = nodeRow.GetNode(NodeTypeEnum.LastSibling);
            while (true)
            {
                grid.RemoveItem(node.Row.Index);
                node = node.GetNode(NodeTypeEnum.NextSibling);
                if (node == null) return;
            }
        }

        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            // After the base deletion handling, the grid is reloaded.
            base.OnAfterDeleteRows(grid, row);
            TheGrid.UpdateData(true, null, null);
        }

        private void computeAllEndFee(BaseGrid grid)
        {
            int customColFiexd = grid.ColFixed;
            Node node;
            node = TreeFunction.GetTopMostParent(grid.Rows[grid.Row].Node);
            ArrayList leafArr = new ArrayList();
            for (int k = customColFiexd + PrjMoneyYyearCols.colYP1; k <= customColFiexd + PrjMoneyYyearCols.colYP25; k = k + 2)
                TreeFunction.AggreteNode(grid, node, k, 0, true, Function.AggreteFunctionDefine.Sum, ref leafArr);
        }
        private void computeOneEndFee(BaseGrid grid, int col)
        {
            int customColFiexd = grid.ColFixed;
            Node node;
            node = TreeFunction.GetTopMostParent(grid.Rows[grid.Row].Node);
            ArrayList leafArr = new ArrayList();
            TreeFunction.AggreteNode(grid, node, col, 0, true, Function.AggreteFunctionDefine.Sum, ref leafArr);
        }
        /// <summary>
        /// 按所有根节点汇总指定列
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="col"></param>
        private void computeALLTOTALFee(BaseGrid grid, int col)
        {
            // Each root returned by GetAllRootNode is aggregated on col with the Sum function,
            // using a fresh leaf list per root.
            int customColFiexd = grid.ColFixed;
            ArrayList rootArr = TreeFunction.GetAllRootNode(grid);
            Node rowNode;
            ArrayList leafArr;
            foreach (Row row in rootArr)
            {
                rowNode = row.Node;
                leafArr = new ArrayList();
                TreeFunction.AggreteNode(grid, rowNode, col, 0, true, Function.AggreteFunctionDefine.Sum, ref leafArr);
            }
        }

        private void computeALLRowFee(BaseGrid grid)
        {
            int customColFiexd = grid.ColFixed;
            int headBegin = grid.Rows.Fixed;
            decimal endFee = 0;
            decimal percent = 0;
            decimal totalFee = 0;
            bool myIsLeaf = false;
            // For each leaf, every YP amount is total × percentage / 100, written as a 0.00
            // string; a total of 200 with Y1 = 25 gives YP1 = 50.00. Rows whose leaf test or total
            // parse fails are skipped as non-leaves, but a non-numeric percentage cell throws to
            // the caller.
            for (int i = headBegin; i < grid.Rows.Count; i++)
            {
                try
                {
                    myIsLeaf = TreeFunction.NodeIsLeaf(grid.Rows[i].Node);
                    totalFee = decimal.Parse(grid[i, customColFiexd + PrjMoneyYyearCols.coltotalMoney].ToString());
                }
                catch (Exception)
                {
                    myIsLeaf = false;
                    totalFee = 0;
                }
                if (myIsLeaf)
                {

                    for (int k = customColFiexd + PrjMoneyYyearCols.colYP1; k <= customColFiexd + PrjMoneyYyearCols.colYP25; k += 2)
                    {
                        percent = decimal.Parse(grid[i, k - 1].ToString());
                        endFee = totalFee * percent / 100;
                        grid[i, k, true] = endFee.ToString("0.00");
                    }
                }
            }
        }
        private void computeRowFee(BaseGrid grid, int row)
        {
            int customColFiexd = grid.ColFixed;
            decimal endFee = 0;
            decimal percent = 0;
            decimal totalFee = 0;
            try
            {
                totalFee = decimal.Parse(grid[row, customColFiexd + PrjMoneyYyearCols.coltotalMoney].ToString());
            }
            catch (Exception)
            {
                totalFee = 0;
            }

            for (int k = customColFiexd + PrjMoneyYyearCols.colYP1; k <= customColFiexd + PrjMoneyYyearCols.colYP25; k += 2)
            {
                percent = decimal.Parse(grid[row, k - 1].ToString());
                endFee = totalFee * percent / 100;
                grid[row, k, true] = endFee;
            }
        }

        /// <summary>
        /// Scans the YP amounts from year 25 backward and returns the first nonzero column, which
        /// is the last year with an amount. If all amounts are zero, the loop ends on YP1 and
        /// returns it. The variable named percent holds amounts here.
        /// </summary>
        private int getColLastBig0(BaseGrid grid, int row)
        {
            int customColFiexd = grid.ColFixed;
            int colLast = customColFiexd + PrjMoneyYyearCols.colYP1;
            decimal percent = 0;
            for (int k = customColFiexd + PrjMoneyYyearCols.colYP25; k >= customColFiexd + PrjMoneyYyearCols.colYP1; k -= 2)
            {
                percent = decimal.Parse(grid[row, k].ToString());
                colLast = k;
                if (Math.Abs(percent) > 0)
                {
                    break;
                }
            }
            return colLast;
        }
        private decimal GetrowSumFeeDiff(BaseGrid grid, int row)//方法返回当前分年分配金额之和不等于投资合计之间的差额
        {
            int customColFiexd = grid.ColFixed;
            decimal percentFee = 0;
            decimal sumFee = 0;
            // Returns the total minus the sum of the YP amounts, which is positive when the
            // amounts fall short; a total of 10 with three amounts of 3.33 gives 0.01. Unlike
            // GetRowSumPercent, it has no catch, so a non-numeric cell throws to the caller.
            decimal tototalMoney = decimal.Parse(grid[row, customColFiexd + PrjMoneyYyearCols.coltotalMoney].ToString());
            for (int k = customColFiexd + PrjMoneyYyearCols.colYP1; k <= customColFiexd + PrjMoneyYyearCols.colYP25; k += 2)
                sumFee = sumFee + decimal.Parse(grid[row, k].ToString());
            percentFee = tototalMoney - sumFee;
            return percentFee;
        }
        private decimal GetRowSumPercent(BaseGrid grid, int row)
        {
            int customColFiexd = grid.ColFixed;
            decimal percentFee = 0;
            // Sums the Y percentage columns (k - 1 for each YP). Any parse failure makes the whole
            // result 0, even if earlier columns were already summed.
            try
            {
                for (int k = customColFiexd + PrjMoneyYyearCols.colYP1; k <= customColFiexd + PrjMoneyYyearCols.colYP25; k += 2)
                    percentFee = percentFee + decimal.Parse(grid[row, k - 1].ToString());
            }
            catch (Exception)
            {
                percentFee = 0;
            }
            return percentFee;
        }
        public void SumToOneYear(BaseGrid grid, int col)
        {
            int customColFixed = grid.ColFixed;
            // The row at index Rows.Count - Rows.Fixed must carry SortID 90; with one fixed row
            // and 12 rows this is row 11, the last one. Otherwise nothing is summed.
            int sumRowMax = grid.Rows.Count - grid.Rows.Fixed;
            int sortID;
            sortID = int.Parse(grid[sumRowMax, customColFixed + PrjMoneyYyearCols.colSortID].ToString());
            if (sortID != 90)
                return;
            ArrayList rootArr = TreeFunction.GetAllRootNode(grid);
            decimal endFee = 0;
            decimal oneEndFee = 0;
            // The col value of every root row other than the summary is added, with unparseable
            // cells counted as 0. The result overwrites the summary cell, so only root-level
            // values reach it and repeated calls don't accumulate.
            for (int i = 0; i < rootArr.Count; i++)
            {
                Row row = (Row)rootArr[i];
                int rowSortId = int.Parse(row[customColFixed + PrjMoneyYyearCols.colSortID].ToString());
                if (rowSortId == 90)
                    continue;
                try
                {
                    endFee = decimal.Parse(row[col].ToString());
                }
                catch (Exception)
                {
                    endFee = 0;
                }
                oneEndFee = oneEndFee + endFee;
            }
            grid[sumRowMax, col, true] = oneEndFee;
        }

        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            // The base may already have vetoed the delete; this step can only add a veto, never
            // lift one, and it blocks deletion of the SortID 90 summary row.
            base.OnBeforeDelete(grid, row, ref canDelete);
            int sortID;
            sortID = int.Parse(grid[row, grid.ColFixed + PrjMoneyYyearCols.colSortID].ToString());
            if (sortID == 90)
                canDelete = false;
        }
    }
}
