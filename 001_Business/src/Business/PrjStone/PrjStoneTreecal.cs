/*
 * Drives a detail tree grid of stone pricing items that sits under a main stone grid. It maps
 * reads and writes to the GS_SSLPriceTree stored procedures and reloads the tree whenever the main
 * grid's selection moves. It also decides which cells of leaf and non-leaf rows may be edited or
 * show their values. When a price is picked or a value edited, the row total is recomputed in SQL
 * from dbo.PriceSslTable and rolled up the tree with a percent sum. The share-weighted sum of root
 * totals is then written into the main grid's price column. Insert, delete, upgrade and degrade
 * repeat the roll-up, and GetAllPrice runs the whole chain over every leaf when the window opens.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using C1.Win.C1FlexGrid.Util;
using C1.Win.C1Command;
using WaterCost.Ixtator;
using FlexMultiColumnDropDown;
using Business.Function;
using Business.Static;

namespace Business.PrjStone
{
    /// <summary>
    /// 石方计价表
    /// </summary>
    public class PrjStoneTreecal : PrjDataAccess
    {

        #region  Constructor and Override

        /// <summary>
        /// Sets two caption rows, each '|' field naming one column in order: the first row repeats
        /// a group title over several columns and the second names each sub-column. It also tells
        /// the base class which columns hold the tree id and the tree code.
        /// </summary>
        public PrjStoneTreecal()
        {
            base.GridCaption =
"treeid|treecode|gljcode|编号|项目名称|单位|amount|priceId|项目单价|项目单价|项目单价|清除率(%)|QLID|弃料单价|弃料单价|弃料率(%)|折算系数|比例(%)|合计|备注\n" +
"treeid|treecode|gljcode|编号|项目名称|单位|amount|priceId|单价    |单位换算系数|编号    |清除率(%)|QLID|单价    |编号    |弃料率(%)|折算系数|比例(%)|合计|备注";
            m_ColIdex = new ColIdexs();
            m_ColIdex.ID = PrjStoneTreeCols.ColTreeId;
            m_ColIdex.TreeCode = PrjStoneTreeCols.ColTreeCode;
        }

        public override int DataColFrozen
        {
            get { return 4; }
        }

        /// <summary>
        /// The four command builders share one pattern: a stored-procedure command on m_Connection,
        /// with parameters built by ParameterDefine from the row, returned without being executed.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_SSLPriceTree_Select";
            // The parameters ParameterDefine returns must match the stored procedure's signature,
            // or execution fails.
            SqlParameter[] para = ParameterDefine.get_SELECT_StoneTree(row);
            for (int i = 0; i < para.Length; i++)
                cmd.Parameters.Add(para[i]);
            return cmd;
        }
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_SSLPriceTree_Delete";
            SqlParameter[] para = ParameterDefine.get_DELETE_StoneTree(row);
            for (int i = 0; i < para.Length; i++)
                cmd.Parameters.Add(para[i]);
            return cmd;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_SSLPriceTree_Update";

            SqlParameter[] para = ParameterDefine.get_UPDATE_StoneTree(row);
            for (int i = 0; i < para.Length; i++)
                cmd.Parameters.Add(para[i]);

            return cmd;
        }

        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_SSLPriceTree_Insert";

            SqlParameter[] para = ParameterDefine.get_INSERT_StoneTree(row);
            for (int i = 0; i < para.Length; i++)
                cmd.Parameters.Add(para[i]);

            return cmd;
        }

        /// <summary>
        /// Rows outside the data range of the main grid are ignored. Otherwise this tree is
        /// reloaded using the selected main row's gljcode as its key, so the detail grid always
        /// shows the items of the current main row.
        /// </summary>
        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {

            if (grid == null)
                return;

            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
                return;

            Row row = grid.Rows[grid.Row];

            try
            {
                //置本表为空，并刷新。
                TheGrid.UpdateData(true, row[grid.ColFixed + PrjStoneMainCols.ColGljCode], null);

            }
            catch (Exception ExcHand)
            {
                Function.ExceptionFinction.HandleOtherExption(ExcHand, null);
            }
        }

        /// <summary>
        /// Sets a new row's defaults. Both price ids start at -1, meaning nothing has been picked:
        /// OnBeforeEdit unlocks the price cells and OnBeforeNodeInsertChild lets children be added.
        /// Multipliers start at 1, prices and the discard rate at 0, and the clear rate and share
        /// at 100. Through getPrice's formula this gives (0×1×(100+0)/100 + 0×0/100)×1 = 0, and the
        /// share counts in full.
        /// </summary>
        public override void OnBeforeInsertFromUI(DataRow dRow, Row gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
        {
            if (dRow == null)
                return;
            // Any values already typed in the grid row are copied first; the defaults below then
            // overwrite the priced fields.
            if (gridRow != null)
                MapC1Row2DataRow(gridRow, dRow, colFixed);

            //父节点的gljcode
            dRow[PrjStoneTreeCols.ColGljCode] = parentGridRow[parentColFixed + PrjStoneMainCols.ColGljCode];
            dRow[PrjStoneTreeCols.ColPriceID] = -1;
            dRow[PrjStoneTreeCols.ColPriceQlID] = -1;
            dRow[PrjStoneTreeCols.ColPriceZSNum] = 1;
            dRow[PrjStoneTreeCols.ColPrice] =  0;
            dRow[PrjStoneTreeCols.ColPricenum] = 1;
            dRow[PrjStoneTreeCols.ColPriceQl] = 0;
            dRow[PrjStoneTreeCols.ColpriceQLNum] = 0; ;
            dRow[PrjStoneTreeCols.ColQcNum] = 100;

            dRow[PrjStoneTreeCols.ColTotal] = 0;

            dRow[PrjStoneTreeCols.Coltotalpercent] = 100;

            // The grid row gets the same defaults, so what is shown matches the data row without a
            // reload.
            if (gridRow == null)
                return;
            gridRow[colFixed + PrjStoneTreeCols.ColPriceID] = -1;
            gridRow[colFixed + PrjStoneTreeCols.ColPriceQlID] = -1;
            gridRow[colFixed + PrjStoneTreeCols.ColPrice] = 0;
            gridRow[colFixed + PrjStoneTreeCols.ColPricenum] = 1;
            gridRow[colFixed + PrjStoneTreeCols.ColPriceQl] = 0;
            gridRow[colFixed + PrjStoneTreeCols.ColpriceQLNum] = 0;
            gridRow[colFixed + PrjStoneTreeCols.ColQcNum] = 100;
            gridRow[colFixed + PrjStoneTreeCols.ColPriceZSNum] = 1;
            gridRow[colFixed + PrjStoneTreeCols.ColTotal] = 0;
            gridRow[colFixed + PrjStoneTreeCols.Coltotalpercent] = 100;
            gridRow[colFixed + PrjStoneTreeCols.ColGljCode] = parentGridRow[parentColFixed + PrjStoneMainCols.ColGljCode];
        }

        /// <summary>
        /// Decides per cell whether editing may start; setting e.Cancel blocks it. Leaf rows get a
        /// name drop-down and picker buttons on both price-code columns. Their price cells lock
        /// once a positive id links them to a picked price. Non-leaf rows lock every price input,
        /// because their figures come from the roll-up. The total column is never editable.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            try
            {
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count)
                    return;

                int col = e.Col - grid.ColFixed;

                //叶节点可编辑所有列
                if (TreeFunction.NodeIsLeaf(grid.Rows[e.Row].Node))
                {

                    //编号显示为下拉菜单
                    if (e.Col == grid.ColFixed + PrjStoneTreeCols.ColName)
                    {
                        // Builds a C1FlexGrid combo list from the non-blank names of ProjPrice
                        // rows whose PriceSort is 8. For example, names A and B give '|||A|B||'.
                        // If no usable name is found the list stays empty.
                        string ss = "";

                        string cmds =
@"SELECT name FROM dbo.ProjPrice WHERE PriceSort = 8 ";

                        DataTable dt = TheModule.ExecuteDataset(CommandType.Text, cmds).Tables[0];


                        if (dt == null || dt.Rows.Count <= 0) ss = "";
                        else
                        {
                            for (int iRow = 0; iRow < dt.Rows.Count; iRow++)
                            {
                                if (dt.Rows[iRow][0].ToString().Trim().Length <= 0)
                                    continue;
                                ss += dt.Rows[iRow][0].ToString() + "|";

                            }
                            if (ss != "")
                                ss = "|||" + ss + "|";
                            if (ss.Equals("||||")) ss = "";
                        }
                        grid.GetCellRange(e.Row, e.Col).StyleNew.ComboList = ss;
                    }
                    //添加弹出式菜单


                    if ((PrjStoneTreeCols.ColPriceQlcode == col) || (PrjStoneTreeCols.ColPriceCode == col))
                        grid.GetCellRange(e.Row, e.Col).StyleNew.ComboList = "...";

                    // Both id cells must hold integers; if parsing throws, the catch below returns
                    // with the edit still allowed.
                    int iPriceID = int.Parse(grid[e.Row, grid.ColFixed + PrjStoneTreeCols.ColPriceID].ToString());
                    int iPriceQlID = int.Parse(grid[e.Row, grid.ColFixed + PrjStoneTreeCols.ColPriceQlID].ToString());

                    // A positive id means the price came from the picker, so the cell is
                    // read-only; the -1 default leaves it open for typing.
                    if (PrjStoneTreeCols.ColPrice == col && iPriceID > 0)
                        e.Cancel = true;
                    if (PrjStoneTreeCols.ColPriceQl == col && iPriceQlID > 0)
                        e.Cancel = true;


                }
                else
                {
                    // On parent rows every price input is locked, because AggreteNode overwrites
                    // their totals from the children.
                    if ((PrjStoneTreeCols.ColPrice == col) ||
                        (PrjStoneTreeCols.ColPriceQl == col) || (PrjStoneTreeCols.ColpriceQLNum == col) || (PrjStoneTreeCols.ColQcNum == col)
                        || (PrjStoneTreeCols.ColPriceQlcode == col) || (PrjStoneTreeCols.ColPriceCode == col) || (PrjStoneTreeCols.ColPricenum == col))
                        e.Cancel = true;


                }
                // The total is only ever set by getPrice or by the tree roll-up.
                if (PrjStoneTreeCols.ColTotal == col)
                    e.Cancel = true;
            }
            catch (System.Exception ex)
            {
            }
        }
        /// <summary>
        /// Blanks cells that hold their default value, so only meaningful figures show. On leaves
        /// it blanks zero prices, discard rate, total and conversion factor, a clear rate of 100
        /// and a price multiplier of 1. On parent rows it blanks all price inputs whatever their
        /// value, and on any row a share of 100. Values are compared within 1e-7, so 99.99999999
        /// still counts as 100. Text that cannot be parsed stops the checks and is shown unchanged.
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                return;

            if (e.Col < 0 || e.Col >= grid.Cols.Count)
                return;

            bool isLeaf = TreeFunction.NodeIsLeaf(grid.Rows[e.Row].Node);
            int col = e.Col - grid.ColFixed;

            //对于子节点的某些行进行处理
            try
            {
                if (isLeaf)
                {
                    if ((PrjStoneTreeCols.ColPrice == col) ||
                        (PrjStoneTreeCols.ColPriceQl == col) || (PrjStoneTreeCols.ColpriceQLNum == col) || (PrjStoneTreeCols.ColTotal == col) || (PrjStoneTreeCols.ColPriceZSNum == col))
                    {
                        double dc = double.Parse(grid[e.Row, e.Col].ToString());
                        if (Math.Abs(dc) < 0.0000001) e.Text = "";
                    }
                    if (PrjStoneTreeCols.ColQcNum == col)
                    {
                        double dc = double.Parse(grid[e.Row, e.Col].ToString());
                        if (Math.Abs(dc - 100) < 0.0000001) e.Text = "";
                    }
                    if (PrjStoneTreeCols.ColPricenum == col)
                    {
                        double dc = double.Parse(grid[e.Row, e.Col].ToString());
                        if (Math.Abs(dc - 1) < 0.0000001) e.Text = "";
                    }

                }
                else
                {
                    if ((PrjStoneTreeCols.ColPrice == col) ||
                        (PrjStoneTreeCols.ColPriceQl == col) || (PrjStoneTreeCols.ColpriceQLNum == col) || (PrjStoneTreeCols.ColQcNum == col) ||
                        (PrjStoneTreeCols.ColPricenum == col))
                    {
                        try
                        {
                            e.Text = "";
                        }
                        catch (Exception exc)
                        {
                        }

                    }

                }
                if (PrjStoneTreeCols.Coltotalpercent == col)
                {
                    double dc = double.Parse(grid[e.Row, e.Col].ToString());
                    if (Math.Abs(dc - 100) < 0.0000001) e.Text = "";
                }
            }
            catch (Exception ex)
            {
            }


        }

        /// <summary>
        /// Loads the priced items from GS_Get_StonePriceInEgineerPrice and opens a multi-column
        /// picker over them. The discard-code column is handled by DoWhenClosed and the price-code
        /// column by DoWhenClosedprice. If the query returns no rows, no picker opens.
        /// </summary>
        public override void OnCellButtonClick(BaseGrid grid, RowColEventArgs e)
        {
            base.OnCellButtonClick(grid, e);
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                return;
            if (e.Col < 0 || e.Col >= grid.Cols.Count)
                return;

            //查询ProjPrice
            DataTable dTable;

            dTable = TheModule.ExecuteDataset(CommandType.Text,
                "dbo.GS_Get_StonePriceInEgineerPrice").Tables[0];

            if (dTable.Rows.Count <= 0)
                return;

            if ((e.Col == grid.ColFixed + PrjStoneTreeCols.ColPriceQlcode))
            {

                //查询消耗量标和编号
                int colWhoParIN, colWhoParOut;
                colWhoParIN = grid.ColFixed + PrjStoneTreeCols.ColPriceQlID;
                colWhoParOut = grid.ColFixed + PrjStoneTreeCols.ColPriceQlcode;

                int Default;
                Default = 0;

                // ReservePar carries the grid to the close callback, which receives it as par and
                // casts it back to BaseGrid.
                MultiColumnDropDown MultiColumn = new MultiColumnDropDown(grid, dTable, e.Row, colWhoParOut, colWhoParIN, Default, 10);
                MultiColumn.ReservePar = grid;
                MultiColumn.TheWhenClosed = new WhenClosed(DoWhenClosed);

                MultiColumn.Show();
            }
            else if (e.Col == grid.ColFixed + PrjStoneTreeCols.ColPriceCode)
            {
                //查询消耗量标和编号
                int colWhoParIN, colWhoParOut;
                colWhoParIN = grid.ColFixed + PrjStoneTreeCols.ColPriceID;
                colWhoParOut = grid.ColFixed + PrjStoneTreeCols.ColPriceCode;

                int Default;
                Default = 0;

                MultiColumnDropDown MultiColumn = new MultiColumnDropDown(grid, dTable, e.Row, colWhoParOut, colWhoParIN, Default, 10);
                MultiColumn.ReservePar = grid;
                MultiColumn.TheWhenClosed = new WhenClosed(DoWhenClosedprice);

                MultiColumn.Show();

            }

        }

        /// <summary>
        /// A null win.grid means the picker closed without a choice, and nothing changes. Otherwise
        /// the chosen row's price, id and code go into the discard cells of the current row. The
        /// three steps then run in this order because each reads what the previous one wrote: row
        /// total, tree roll-up, main price.
        /// </summary>
        private void DoWhenClosed(System.Object par, MultiColumnDropDown win)
        {
            BaseGrid frm = (BaseGrid)par;
            if (win.grid == null) //表示没有取得任何值
                return;
            //填写大料的计价编号，不读入有关人材机的信息
            frm[frm.Row, frm.ColFixed + PrjStoneTreeCols.ColPriceQl, true] = win.grid["单价"];
            frm[frm.Row, frm.ColFixed + PrjStoneTreeCols.ColPriceQlID, true] = win.grid["代号"];
            frm[frm.Row, frm.ColFixed + PrjStoneTreeCols.ColPriceQlcode, true] = win.grid["单价编号"];

            //计算单价
            getPrice(frm);
            //计算单项工料机总价
            getSumpriceNode(frm);
            //调用计算主表项目价格
            getSumPriceToMain(frm);
        }
        /// <summary>
        /// Works like DoWhenClosed, but for the main price, and also copies the unit. Once the
        /// stored id is above 0, OnBeforeEdit locks the price cell.
        /// </summary>
        private void DoWhenClosedprice(System.Object par, MultiColumnDropDown win)
        {
            BaseGrid frm = (BaseGrid)par;
            if (win.grid == null) //表示没有取得任何值
                return;

            //填写定额子目表
            frm[frm.Row, frm.ColFixed + PrjStoneTreeCols.ColPrice, true] = win.grid["单价"];

            frm[frm.Row, frm.ColFixed + PrjStoneTreeCols.ColPriceID, true] = win.grid["代号"];
            frm[frm.Row, frm.ColFixed + PrjStoneTreeCols.ColPriceCode, true] = win.grid["单价编号"];
            frm[frm.Row, frm.ColFixed + PrjStoneTreeCols.ColUnit, true] = win.grid["单位"];

            //计算单价
            getPrice(frm);
            //计算单项工料机总价
            getSumpriceNode(frm);
            //调用计算主表项目价格
            getSumPriceToMain(frm);
        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);

            // Totals are shown with two decimals; the stored value keeps its full precision.
            grid.Cols[grid.ColFixed + PrjStoneTreeCols.ColTotal].Format = "0.00"; //合计

        }

        /// <summary>
        /// Unit, user code, memo and name do not feed any price, so only edits to other columns run
        /// the recalculation chain.
        /// </summary>
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            //是否单位、编号、注释、项目名称
            if (e.Col != grid.Cols.Fixed + PrjStoneTreeCols.ColUnit &&
              e.Col != grid.Cols.Fixed + PrjStoneTreeCols.ColUserCode &&
              e.Col != grid.Cols.Fixed + PrjStoneTreeCols.ColMemo &&
              e.Col != grid.Cols.Fixed + PrjStoneTreeCols.ColName)
            {
                //计算单价
                getPrice(grid);
                //计算单项工料机总价
                getSumpriceNode(grid);
                //调用计算主表项目价格
                getSumPriceToMain(grid);
            }
        }

        /// <summary>
        /// After a row is deleted the remaining trees are rolled up again and the main price is
        /// recomputed; leaf totals are left as stored.
        /// </summary>
        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {

            //计算单项工料机总价
            getSumpriceNode(grid);
            //调用计算主表项目价格
            getSumPriceToMain(grid);
        }


        /// <summary>
        /// These Before handlers run ahead of the tree change, so the sums reflect the tree before
        /// the move, and canDo is never changed.
        /// </summary>
        public override void OnBeforeNodeDegrade(BaseGrid grid, ClickEventArgs e, ref bool canDo)
        {
            getSumpriceNode(grid);
            //调用计算主表项目价格
            getSumPriceToMain(grid);
        }

        /// <summary>
        /// A newly inserted row's zero total and 100% share take part in the roll-up right away.
        /// </summary>
        public override void OnAfterInsertRow(BaseGrid grid, DataRow row)
        {
            //计算单项工料机总价
            getSumpriceNode(grid);
            //调用计算主表项目价格
            getSumPriceToMain(grid);
        }

        public override void OnBeforeNodeInsertBrother(BaseGrid grid, ClickEventArgs e, ref bool canDo)
        {
            getSumpriceNode(grid);
            //调用计算主表项目价格
            getSumPriceToMain(grid);
        }

        public override void OnBeforeNodeUpgrade(BaseGrid grid, ClickEventArgs e, ref bool canDo)
        {
            getSumpriceNode(grid);
            //调用计算主表项目价格
            getSumPriceToMain(grid);
        }

        public override void OnCellChanged(BaseGrid grid, int row, int col)
        {
        }
        /// <summary>
        /// Blocks adding a child under a row that already carries a price. An id of 0 or more in
        /// either price column marks the row as priced, while new rows start at -1.
        /// </summary>
        public override void OnBeforeNodeInsertChild(BaseGrid grid, ClickEventArgs e, ref bool canDo)
        {

            if (grid.Row > grid.Rows.Count || grid.Row < grid.Rows.Fixed)
                return;
            int PriceID = int.Parse(grid[grid.Row, grid.ColFixed + PrjStoneTreeCols.ColPriceID].ToString());
            int PriceQlID = int.Parse(grid[grid.Row, grid.ColFixed + PrjStoneTreeCols.ColPriceQlID].ToString());
            if (PriceID >= 0 || PriceQlID >= 0)
            {
                canDo = false;
                MessageBox.Show("不能在套价节点插入子节点！",
                    "提示！", MessageBoxButtons.OK);
                return;
            }

        }

        #endregion
        #region 计算子目明细表各节点的价格
        //根据内容计算单价
        /// <summary>
        /// 计算单价合计
        /// </summary>
        /// <param name="grid"></param>
        private void getPrice(BaseGrid grid)
        {
            // Computes the current row's total in SQL from its dbo.PriceSslTable record, matched
            // by tree id. It reads the stored columns, not the grid cells. The formula is
            // (price×pricenum×(QcNum+priceQlnum)/100 + priceQl×priceQlnum/100)×priceZSNum. For
            // example, price 50, pricenum 1, QcNum 100, priceQlnum 10, priceQl 20 and priceZSNum 1
            // give 55 + 2 = 57. If no record is found or parsing fails, the catch leaves the total
            // as it was.
            try
            {
                int Priceiid = int.Parse(grid[grid.Row, grid.ColFixed + PrjStoneTreeCols.ColTreeId].ToString());
                string sql;
                sql = "SELECT (([price] * [pricenum] *([QcNum]+[priceQlnum]) / 100+[priceQl] *[priceQlnum] / 100)*[priceZSNum]) AS num " +
                      " FROM {0} where treeid=" + Priceiid + "";
                sql = String.Format(sql, "dbo.PriceSslTable");

                object obje = TheModule.ExecuteScalar(CommandType.Text, sql);

                decimal dTotal = decimal.Parse(obje.ToString());
                grid[grid.Row, grid.ColFixed + PrjStoneTreeCols.ColTotal, true] = dTotal;

            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// 计算单独某项的工料机总价格
        /// </summary>
        /// <param name="grid">计价明细表</param>
        public void getSumpriceNode(BaseGrid grid)
        {
            //定义合计列（pricenum*unitprice）
            int colTotalpri = grid.Cols.Fixed + PrjStoneTreeCols.ColTotal;
            int coltotalpercentpri = grid.Cols.Fixed + PrjStoneTreeCols.Coltotalpercent;

            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
                return;
            // Climbs from the current row to its top-most ancestor. AggreteNode then fills each
            // parent's total from its children using PercentSum over the total and share columns.
            // Only the tree holding the selected row is recalculated.
            Node nParent = TreeFunction.GetTopMostParent(grid.Rows[grid.Row].Node);

            System.Collections.ArrayList nod = new System.Collections.ArrayList();

            TreeFunction.AggreteNode(grid, nParent, colTotalpri, coltotalpercentpri, true,
                        AggreteFunctionDefine.PercentSum, ref nod);
        }

        /// <summary>
        /// 计算单独某项的工料机总价格
        /// </summary>
        /// <param name="grid">计价明细表</param>
        /// <param name="Row">计算哪个子目下的工料机总价</param>
        public void getSumpriceNode(BaseGrid grid, int Row)
        {
            //定义合计列（pricenum*unitprice）
            int colTotalpri = grid.Cols.Fixed + PrjStoneTreeCols.ColTotal;
            int coltotalpercentpri = grid.Cols.Fixed + PrjStoneTreeCols.Coltotalpercent;

            // Overload used by GetAllPrice that takes an explicit row instead of grid.Row. The
            // caller must keep the row within the data range.
            Node nParent = TreeFunction.GetTopMostParent(grid.Rows[Row].Node);

            System.Collections.ArrayList nod = new System.Collections.ArrayList();

            TreeFunction.AggreteNode(grid, nParent, colTotalpri, coltotalpercentpri, true,
                        AggreteFunctionDefine.PercentSum, ref nod);
        }

        /// <summary>
        /// 调用计算主表项目价格
        /// </summary>
        /// <param name="grid"></param>
        public void getSumPriceToMain(BaseGrid grid)
        {
            int colTotalpri = grid.Cols.Fixed + PrjStoneTreeCols.ColTotal;
            int coltotalpercentpri = grid.Cols.Fixed + PrjStoneTreeCols.Coltotalpercent;
            // Sums each root row's total weighted by its share. For example, roots of 200 at 100%
            // and 80 at 50% give 200 + 40 = 240. Roots whose values do not parse are skipped.
            decimal sum = 0;
            System.Collections.ArrayList al = TreeFunction.GetAllRootNode(grid);
            if (al == null)
                return;
            for (int i = 0; i < al.Count; i++)
            {
                Row row = (Row)al[i];
                try
                {
                    decimal dPrice = decimal.Parse(row[colTotalpri].ToString());
                    decimal dPercent = decimal.Parse(row[coltotalpercentpri].ToString());

                    sum = sum + dPrice*dPercent/100;
                }
                catch (System.Exception ex)
                {
                }
            }
            // Writes into whichever main-grid row is selected; OnParentGrid_SelChange keeps that
            // row tied to the tree shown here.
            grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjStoneMainCols.ColPrice, true] = sum;
        }
        #endregion
        #region 打开窗口初始化

        public void GetAllPrice(BaseGrid grid)
        {

            for (int row = grid.Rows.Fixed; row < grid.Rows.Count; row++)
            {

                // The selection is moved because getPrice only works on grid.Row. Parent rows are
                // skipped, since the roll-up gives them their totals. Each leaf rolls up its whole
                // tree again, so a tree is aggregated once per leaf, and the main price is written
                // once at the end.
                grid.Row = row;

                if (!TreeFunction.NodeIsLeaf(grid.Rows[row].Node))
                {
                    continue;
                }
                //计算单价
                getPrice(grid);

                //计算单项工料机总价
                getSumpriceNode(grid, row);
            }
            //调用计算主表项目价格
            getSumPriceToMain(grid);
        }

        #endregion
    }
}
