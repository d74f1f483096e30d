/*
 * Keeps the machine price list in a grid under a tree of categories, builds its stored-procedure
 * commands and reacts to the grid's events. Selecting a tree row reloads the grid. FilterRows then
 * narrows the table's default view to that node's subtree, the quick-search text and the used
 * flag, reading them from the control array held in TheGrid.UserData. Edits to cost columns
 * recompute the row's price, and a new model between two selected rows of one model name is
 * inserted by SQL, with detail amounts interpolated from both rows. Copy, paste, import and export
 * all move a DataSet whose table 0 holds main rows and table 1 their detail rows, matched by
 * GljCode.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using Business.PrjMaterialCal;
using WaterCost.Ixtator;
using Business.Function;
using Business.Dialog;
using Business.Dialog.Machine;
using Business.Static;
using Business.Dialog.DlgInsertDetail;
using Business.Dialog.Special;

namespace Business.PrjMachine
{
    public class PrjMachineMain
        : PrjDataAccess
	{
        /// <summary>
        /// Shared by every FilterRows call and emptied at its start, so each call builds the filter
        /// from scratch rather than appending to the last one.
        /// </summary>
        private System.Text.StringBuilder m_Filter = new System.Text.StringBuilder();

        /// <summary>
		/// 构造函数
		/// </summary>
		public PrjMachineMain()
		{
            // Two header rows split by "\n", each with 22 "|"-separated entries; the first row
            // repeats 一类费用 three times above the second row's 费用, 系数 and OneLimit columns.
            GridCaption = "TreeId|AllowDelete|代号|名称|Spell|单位|ColGGName|ColGGNumeric|一类费用|一类费用|一类费用|二类费用|TwoNum|TwoLimit|三类费用|threenum|ThreeLimit|单价|基价|备注|高程调整|used" +
                "\nTreeId|AllowDelete|代号|名称|Spell|单位|ColGGName|ColGGNumeric|费用|系数|OneLimit|二类费用|TwoNum|TwoLimit|三类费用|threenum|ThreeLimit|单价|基价|备注|高程调整|used";
		}


        #region SqlCommand
        public override int DataColFrozen
        {
            get
            {
                return 4;
            }
        }

        public override string GridCaption
        {
            get
            {
                return base.GridCaption;
            }
            set
            {
                base.GridCaption = value;
            }
        }

		/// <summary>
		/// 查询选择指令
		/// </summary>
		/// <returns></returns>
		public override SqlCommand Get_SelectCommand(object row)
		{
			// All four command builders follow this pattern: a stored-procedure command on
			// m_Connection, with parameters taken from ParameterDefine for the given row, returned
			// without being executed.
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_Machine_Select";
		    SqlParameter[] paras = ParameterDefine.get_SELECT_MACHINEMAIN(row);
			foreach(SqlParameter para in paras){
				cmd.Parameters.Add(para);
			}
			return cmd;
		}

		
		/// <summary>
		/// 删除指令
		/// </summary>
		/// <returns></returns>
		public override SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_Machine_Delete";
            SqlParameter[] paras = ParameterDefine.get_DELETE_MACHINEMAIN(row);
			foreach(SqlParameter para in paras){
				cmd.Parameters.Add(para);
			}
			return cmd;
		}


		/// <summary>
		/// 更新指令
		/// </summary>
		/// <returns></returns>
		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_Machine_Update";
            SqlParameter[] paras = ParameterDefine.get_UPDATE_MACHINEMAIN(row);
			foreach(SqlParameter para in paras){
				cmd.Parameters.Add(para);
			}
			return cmd;
		}

		/// <summary>
		/// 插入指令
		/// </summary>
		/// <returns></returns>
		public override SqlCommand Get_InsertCommand(object row)
		{
			// ImportFile builds two of these for each main row: one with the row's code from the
			// file and one after that code is replaced by a fresh JV code.
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_Machine_Insert";
            SqlParameter[] paras = ParameterDefine.get_INSERT_MACHINEMAIN(row);
			foreach(SqlParameter para in paras){
				cmd.Parameters.Add(para);
			}
			return cmd;
		}
        #endregion

        #region 事件处理过程

        /// <summary>
        /// 父接口点击事件：
        /// </summary>
        /// <param name="grid"></param>
        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            // Nothing happens when there is no grid, or when its current row is a fixed header row
            // or out of range, so the machine grid keeps its content.
            if (grid == null) return;
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count) return;
            Row row = grid.Rows[grid.Row];
            try
            {
                // Reloads the machine grid with the selected tree row's code, then FilterRows
                // reapplies the subtree, search and used clauses to the reloaded table; any
                // exception goes to the shared handler.
                TheGrid.UpdateData(true, row[grid.ColFixed + PrjMachineTreeCols.ColTreeCode], null);
                FilterRows(TheGrid);
            }
            catch (Exception err)
            {
                ExceptionFinction.HandleOtherExption(err, null);
            }
        }
        #endregion


        #region Insert库
        private static string SqlText(object value)
        {
            // Doubles each single quote so the value can sit inside a '...' SQL literal, e.g. a'b
            // becomes a''b; a null value gives an empty string.
            return Convert.ToString(value).Replace("'", "''");
        }

        /// <summary>
        /// Next "JV" code: takes the largest four characters at positions 3 to 6 among codes
        /// starting with JV, adds one and keeps four digits, e.g. JV0012 gives JV0013. If the
        /// result does not parse, for instance because there are no JV codes yet, num stays 0 and
        /// the code is JV0001.
        /// </summary>
        private string getAutoGljCode()
        {
            //定额编码
            string sql = "SELECT max(RIGHT(LEFT(GljCode, 6), 4)) AS num  FROM PriceMachine  WHERE RIGHT(LEFT(GljCode, 6),4) BETWEEN '0000' and '9999' AND (GljCode LIKE 'JV%')";
            object result = TheModule.ExecuteScalar(CommandType.Text, sql);

            int num = 0;
            try
            {
                num = int.Parse(result.ToString());
            }
            catch (Exception ee)
            {
                ExceptionFinction.HandleOtherExption(ee, null);
            }
            return "JV" + (num + 1).ToString("0###");
        }

        /// <summary>
        /// Next code within one model name: take the longest existing code, the largest of those,
        /// so that "_10" counts after "_9", and add one to the number after its first underscore.
        /// For example "JV0012_3" becomes "JV0012_4". A code without an underscore gets "_0". If
        /// the suffix does not parse, the number stays 0.
        /// </summary>
        private string getAutoGljCode(string strNum)
        {
            //定额编码
            string sql = "SELECT TOP 1 gljcode  FROM PriceMachine  WHERE ggname='" + SqlText(strNum) + "' ORDER BY LEN(gljcode) DESC, gljcode DESC";
            object result = TheModule.ExecuteScalar(CommandType.Text, sql);
            string code = result.ToString().Trim();
            int position = code.IndexOfAny("_".ToCharArray());
            int num = 0;
            if (position >= 0)
            {
                try
                {
                    num = int.Parse(code.Substring(position + 1, code.Length - position - 1)) + 1;
                }
                catch (Exception e)
                {
                    ExceptionFinction.HandleOtherExption(e, null);
                }

                return code.Substring(0, position) + "_" + num.ToString("#0");
            }
            return code + "_" + num.ToString("#0");
        }

        /// <summary>
        /// Seeds a newly inserted row with a fresh JV code, the selected tree row's id, the
        /// deletable flag and all three multipliers at 1. parentGridRow is read before any null
        /// check, so it must be supplied. The data row is indexed by bare column numbers while the
        /// grid row adds colFixed, and both receive the same values.
        /// </summary>
        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
        {
            string gljCode = getAutoGljCode();
            object treeId = parentGridRow[parentColFixed + PrjMachineTreeCols.ColTreeID];
            if (dRow != null)
            {
                dRow[PrjMaterialDetailCols.ColAllowDelete] = 1;
                dRow[PrjMachineMainCols.ColGLjCode] = gljCode;
                dRow[PrjMachineMainCols.ColTreeID] = treeId;
                dRow[PrjMachineMainCols.ColOneNum] = 1;
                dRow[PrjMachineMainCols.ColTwoNum] = 1;
                dRow[PrjMachineMainCols.ColThreeNum] = 1;
            }
            if (_gridRow != null)
            {
                _gridRow[colFixed + PrjMachineMainCols.ColGLjCode] = gljCode;
                _gridRow[colFixed + PrjMaterialDetailCols.ColAllowDelete] = 1;
                _gridRow[colFixed + PrjMachineMainCols.ColTreeID] = treeId;
                _gridRow[colFixed + PrjMachineMainCols.ColOneNum] = 1;
                _gridRow[colFixed + PrjMachineMainCols.ColTwoNum] = 1;
                _gridRow[colFixed + PrjMachineMainCols.ColThreeNum] = 1;
            }
        }

        /// <summary>
        /// 编辑之前
        /// </summary>
        /// <param name="e"></param>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            // Header rows and out-of-range rows return without touching e.Cancel.
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;
            int colFixed = grid.ColFixed;
            // Ids, code, spelling, the three cost totals, the three limits, the print column and
            // the price are locked here; the next step may reopen the totals.
            if (e.Col == colFixed + PrjMachineMainCols.ColTreeID ||
                e.Col == colFixed + PrjMachineMainCols.ColAllowDelete ||
                e.Col == colFixed + PrjMachineMainCols.ColGLjCode ||
                e.Col == colFixed + PrjMachineMainCols.ColSpell ||
                e.Col == colFixed + PrjMachineMainCols.ColOneTotolLimit ||
                e.Col == colFixed + PrjMachineMainCols.ColTwoTotolLimit ||
                e.Col == colFixed + PrjMachineMainCols.ColThreeTotolLimit ||
                e.Col == colFixed + PrjMachineMainCols.ColOneTotol ||
                e.Col == colFixed + PrjMachineMainCols.ColTwoTotol ||
                e.Col == colFixed + PrjMachineMainCols.ColThreeTotol ||
                e.Col == colFixed + PrjMachineMainCols.ColToPrinter ||
                e.Col == colFixed + PrjMachineMainCols.ColPrice) e.Cancel = true;
            try
            {
                // Rows whose unit is 元 or % get their three cost totals back as editable after the
                // lock above. The unit is read for every column, so a unit cell holding null
                // throws here and shows the missing-unit tip on any edit attempt in that row.
                string unit = grid[e.Row, grid.ColFixed + PrjMachineMainCols.ColUnit].ToString();
                if (unit.Trim().Equals("元") || unit.Trim().Equals("%"))
                    if (e.Col == colFixed + PrjMachineMainCols.ColOneTotol ||
                        e.Col == colFixed + PrjMachineMainCols.ColTwoTotol ||
                        e.Col == colFixed + PrjMachineMainCols.ColThreeTotol)
                        e.Cancel = false;
            }
            catch (Exception)
            {
                BaseForm.ShowGridTip(grid, "没有单位，如何计算？", EnumStatusMode.Warring);
            }
        }

        //重新计算当前行
        private void CalcluateRow(BaseGrid grid, int row)
        {//重新计算单价
            // Price is the sum of the three cost totals and the price limit is the sum of the
            // three limits, e.g. 10.5 + 2 + 0 gives 12.5. An empty or non-numeric cell throws from
            // decimal.Parse, and AfterEdit catches it and shows a tip.
            decimal price1 = decimal.Parse(grid[row, grid.ColFixed + PrjMachineMainCols.ColOneTotol].ToString());
            decimal price2 = decimal.Parse(grid[row, grid.ColFixed + PrjMachineMainCols.ColTwoTotol].ToString());
            decimal price3 = decimal.Parse(grid[row, grid.ColFixed + PrjMachineMainCols.ColThreeTotol].ToString());
            decimal plimit1 = decimal.Parse(grid[row, grid.ColFixed + PrjMachineMainCols.ColOneTotolLimit].ToString());
            decimal plimit2 = decimal.Parse(grid[row, grid.ColFixed + PrjMachineMainCols.ColTwoTotolLimit].ToString());
            decimal plimit3 = decimal.Parse(grid[row, grid.ColFixed + PrjMachineMainCols.ColThreeTotolLimit].ToString());

            grid[row, grid.ColFixed + PrjMachineMainCols.ColPrice] = price1 + price2 + price3;
            grid[row, grid.ColFixed + PrjMachineMainCols.ColPriceLimit] = plimit1 + plimit2 + plimit3;
        }

        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            try
            {
                int colFixed = grid.ColFixed;
                // Editing any cost total or the third-class limit recomputes this row's price and
                // limit through CalcluateRow.
                if (e.Col == colFixed + PrjMachineMainCols.ColOneTotol || 
                    e.Col == colFixed + PrjMachineMainCols.ColTwoTotol ||
                    e.Col == colFixed + PrjMachineMainCols.ColThreeTotol ||
                    e.Col == colFixed + PrjMachineMainCols.ColThreeTotolLimit ||
                    e.Col == colFixed + PrjMachineMainCols.ColThreeTotolLimit || 
                    e.Col == colFixed + PrjMachineMainCols.ColThreeTotolLimit)
                    CalcluateRow(grid, e.Row);

                // Changing a multiplier does not go through CalcluateRow; recomputation goes to
                // the detail module's ComputeMachineSum over the detail grid.
                if (e.Col == colFixed + PrjMachineMainCols.ColOneNum ||
                    e.Col == colFixed + PrjMachineMainCols.ColTwoNum ||
                    e.Col == colFixed + PrjMachineMainCols.ColThreeNum)
                TheModule.m_PrjMachineDetail.ComputeMachineSum(TheModule.m_PrjMachineDetail.TheGrid);
            }
            catch (Exception)
            {
                BaseForm.ShowGridTip(grid, "修改后无法计算出单价", EnumStatusMode.Warring);
            }
        }

        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count) return;

                // col is relative to the first data column, so -1 is the last fixed column just
                // before the data.
                int col = e.Col - grid.ColFixed;
                if (col == -1)
                {
                    bool bool111 = true;
                    try
                    {
                        // The row-header cell shows a blue "*" on rows with AllowDelete set. A
                        // value that is not a bool fails the cast and is rethrown to the outer
                        // handler.
                        bool111 = (bool)grid[e.Row, grid.ColFixed + PrjMachineMainCols.ColAllowDelete];
                    }
                    catch (Exception ee)
                    {
                        bool111 = true;
                        throw (ee);
                        
                    }
                    if (bool111)
                    {
                        e.Text = "*";
                        e.Style = grid.Styles.Add("new");
                        e.Style.ForeColor = System.Drawing.Color.Blue;
                    }
                }
                if (e.Col == grid.ColFixed + PrjMachineMainCols.ColOneNum ||
                    e.Col == grid.ColFixed + PrjMachineMainCols.ColTwoNum ||
                    e.Col == grid.ColFixed + PrjMachineMainCols.ColThreeNum)
                {
                    try {
                        string sText = grid[e.Row, e.Col].ToString();
                        double data = double.Parse(sText);
                        // Multipliers equal to 1, within 1e-8, are drawn blank, so only values
                        // other than the default 1 set by OnBeforeInsertFromUI show.
                        if (Math.Abs(1 - data) < 0.00000001) e.Text = "";
                    }
                    catch (Exception ee) { throw (ee); }
                }
                if(e.Col == grid.ColFixed + PrjMachineMainCols.ColOneTotol ||
                    e.Col == grid.ColFixed + PrjMachineMainCols.ColTwoTotol ||
                    e.Col == grid.ColFixed + PrjMachineMainCols.ColThreeTotol ||
                    e.Col == grid.ColFixed + PrjMachineMainCols.ColOneTotolLimit ||
                    e.Col == grid.ColFixed + PrjMachineMainCols.ColTwoTotolLimit ||
                    e.Col == grid.ColFixed + PrjMachineMainCols.ColThreeTotolLimit)
                {
                    try {
                        string sText = grid[e.Row, e.Col].ToString();
                        double data = double.Parse(sText);
                        // Zero totals and limits are drawn blank. A parse failure is rethrown to
                        // the outer catch, which passes it to the exception handler together with
                        // this object.
                        if (Math.Abs(data) < 0.00000001) e.Text = "";
                    }
                    catch (Exception ee) { throw(ee); }
                }
            }
            catch (Exception err)
            {
                ExceptionFinction.HandleOtherExption(err,this);
            }
        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            int colIndex = grid.ColFixed + PrjMachineMainCols.ColUnit;
            // Unit choices for the combo; 元 and % are the two units for which OnBeforeEdit allows
            // cost totals to be typed directly.
            grid.Cols[colIndex].ComboList = "台时|台班|组时|组班|元|%";
            // Every price, multiplier, total and limit column is displayed with two decimals.
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColPrice].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColOneNum].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColOneTotol].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColOneTotolLimit].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColPriceLimit].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColThreeNum].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColThreeTotolLimit].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColThreeTotol].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColTwoNum].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColTwoTotol].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColTwoTotolLimit].Format = "0.00";
        }

        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            // The base runs first, then canDelete is replaced by the row's AllowDelete flag, with
            // a warning tip when it is false. If the cell is not a bool, the cast throws and
            // canDelete keeps the value the base gave it.
            base.OnBeforeDelete(grid, row, ref canDelete);
            bool allowdelete = false;
            try
            {
                allowdelete = (bool)grid[row, grid.ColFixed + PrjMachineMainCols.ColAllowDelete];
                if (!allowdelete)
                {
                    string message = VbLibrary.Resource.Items["WAR_CANNOT_DELETE"];
                    BaseForm.ShowGridTip(grid, message, EnumStatusMode.Warring);
                }
                canDelete = allowdelete;
            }
            catch (System.Exception ee)
            {
                ee.ToString();
            }
        }

        public override DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd, ref string GljCode)
        {
            // With no valid tree row selected, batchAdd is set and null is returned instead of
            // calling the base.
            if (grid.ParentGrid.Row < grid.ParentGrid.Rows.Fixed || grid.ParentGrid.Row >= grid.ParentGrid.Rows.Count)
            {
                batchAdd = true;
                return null;
            }
            return base.OnAfterAddButtonClicked(grid, ref batchAdd, ref GljCode);
        }
        #endregion

        #region 过滤行
        private void FilterRows(BaseGrid grid)
        {
            // Controls come from TheGrid.UserData in fixed order: ComboBoxType, CheckBoxBig0,
            // txtResult and CheckBoxSoSo at indexes 0 to 3. The finished string becomes the
            // RowFilter of table 0 of _set.
            m_Filter.Length = 0;
            Control[] userData = (Control[])TheGrid.UserData;
            ComboBox ComboBoxType = (ComboBox)userData[0];
            CheckBox CheckBoxBig0 = (CheckBox)userData[1];
            TextBox txtResult = (TextBox)userData[2];
            CheckBox CheckBoxSoSo = (CheckBox)userData[3];

            if (grid.ParentGrid.Row >= grid.ParentGrid.Rows.Fixed && grid.ParentGrid.Row < grid.ParentGrid.Rows.Count)
            {
                Node node = grid.ParentGrid.Rows[grid.ParentGrid.Row].Node;
                while (node.Children > 0) node = node.GetNode(NodeTypeEnum.LastChild);

                // Tree ids are read from the parent grid's ColTreeID column for every row in that
                // range and joined into one IN list.
                m_Filter.Append("TreeId in ('" + grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColTreeID] + "'");
                for (int i = grid.ParentGrid.Row; i <= node.Row.Index; i++)
                {
                    m_Filter.Append(", '" + grid.ParentGrid[i, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColTreeID] + "'");
                }
                m_Filter.Append(") ");
            }

            // When no tree node is selected, the filter has no node clause, so the next clause
            // is written without its " AND".
            if (txtResult.Text.Trim().Length > 0)//快速过滤
            {

                string Item = txtResult.Text.Trim();
                // % and ' are removed, and *, [ and ] are wrapped in brackets so DataView LIKE
                // matches them literally, e.g. "a*b" becomes "a[*]b".
                Item = Item.Replace("%", "").Replace("'", "");
                Item = System.Text.RegularExpressions.Regex.Replace(Item, @"[\*\[\]]", "[$0]");
                // Without the contains box the pattern has no wildcard, so spelling, code or name
                // must match it whole; with the box checked, "ab" becomes "%ab%".
                if (CheckBoxSoSo.Checked) Item = "%" + Item + "%";
                m_Filter.Append((m_Filter.Length > 0 ? " AND" : "") + " ( Spell LIKE '" + Item + "' OR GljCode LIKE '" + Item + "' OR "
                    + "Name LIKE '" + Item + "')");
            }


            // The used box adds isused=1, joined with AND only when an earlier clause exists.
            if (CheckBoxBig0.Checked) m_Filter.Append((m_Filter.Length > 0 ? " AND" : "") + " isused=1");

            // An empty filter string removes filtering, so the view shows every row.
            _set.Tables[0].DefaultView.RowFilter = m_Filter.ToString();
        }

        /// <summary>
        /// Each control handler rebuilds the full filter from the current state of all controls, so
        /// they need no order among themselves.
        /// </summary>
        public void CheckBoxBig0_CheckedChanged(object sender, EventArgs e)
        {
            FilterRows(TheGrid);
        }

        public void ComboBoxType_SelectedIndexChanged(object sender, EventArgs e)
        {
            FilterRows(TheGrid);
        }

        public void CheckBoxSoSo_CheckedChanged(object sender, EventArgs e)
        {
            FilterRows(TheGrid);
        }

        public void txtResult_TextChanged(object sender, EventArgs e)
        {
            FilterRows(TheGrid);
        }

        public void CheckBoxOnlyUsed_CheckedChanged(object sender, EventArgs e)
        {
            FilterRows(TheGrid);
        }

        #endregion

        public override void CopyTo(ref object copyToData)
        {
            base.CopyTo(ref copyToData);
            // Table 0 is filled with copies of the selected grid rows, and table 1 with each row's
            // detail rows fetched by GljCode through GS_MachineDetail_SelectAllWMachineCodeLogic.
            DataSet ds = new DataSet();
            DataTable dt = TheModule.m_PrjMachineMain.TheDataTable.Clone();
            ArrayList arrayList = new ArrayList();
            for (int i = TheGrid.Selection.TopRow; i <= TheGrid.Selection.BottomRow; i++)
            {
                DataRowView dr = (DataRowView)TheGrid.Rows[i].DataSource;
                dt.ImportRow(dr.Row);
            }
            // When the selection yields no rows, the method returns after the base call and
            // copyToData keeps whatever the base set.
            if (dt.Rows.Count <= 0) return;
            ds.Tables.Add(dt);
            DataTable dt1 = null;
            foreach (DataRow dr in dt.Rows)
            {
                object ggGljCode = dr[PrjMachineMainCols.ColGLjCode];
                SqlParameter[] cmdParms = { 
				    new SqlParameter("@GljCode",        SqlDbType.VarChar,    20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,ggGljCode)};
                DataSet dsGg = TheModule.ExecuteDataset("GS_MachineDetail_SelectAllWMachineCodeLogic", cmdParms);
                if (dsGg.Tables.Count <= 0) continue;
                // The detail table takes its schema from the first query that returns a table, and
                // the rows of every later result are imported into it.
                if (dt1 == null) dt1 = dsGg.Tables[0].Clone();
                if (dsGg.Tables[0].Rows.Count <= 0) continue;
                foreach (DataRow drgg in dsGg.Tables[0].Rows) dt1.ImportRow(drgg);
            }
            ds.Tables.Add(dt1);
            copyToData = ds;
        }

        public override void PasteFrom(DataSet dt)
        {
            base.PasteFrom(dt);
            // Each pasted main row and detail row gets "_复制" appended to its code, e.g. JV0012
            // becomes JV0012_复制 in both tables, so the details still belong to their copied main
            // row. Main rows are also marked deletable, and both kinds are added as new rows
            // through UpdateData.
            foreach (DataRow dr in dt.Tables[0].Rows)
            {
                dr[PrjMachineMainCols.ColAllowDelete] = true;
                dr[PrjMachineMainCols.ColGLjCode] = dr[PrjMachineMainCols.ColGLjCode] + "_复制";
                UpdateData(true, dr, DataRowState.Added);
            }

            foreach (DataRow dr in dt.Tables[1].Rows)
            {
                dr[PrjMachineDetailCols.ColGLjCode] = dr[PrjMachineDetailCols.ColGLjCode] + "_复制";
                TheModule.m_PrjMachineDetail.UpdateData(true, dr, DataRowState.Added);
            }
        }

        public void GetMachineCode_DFSused()
        {
            try
            {
                // The all-price recompute runs before each of the D, S and F steps, and
                // GS_Machine_ComputeAllPrice closes the sequence; an exception at any step skips
                // the steps after it.
                TheModule.ExecuteNonQuery(CommandType.Text, "dbo.GS_Machine_DFS_ComputeAllPrice");
                TheModule.ExecuteNonQuery(CommandType.Text, "dbo.GS_ComputeDFS_D");
                TheModule.ExecuteNonQuery(CommandType.Text, "dbo.GS_Machine_DFS_ComputeAllPrice");
                TheModule.ExecuteNonQuery(CommandType.Text, "dbo.GS_ComputeDFS_S");
                TheModule.ExecuteNonQuery(CommandType.Text, "dbo.GS_Machine_DFS_ComputeAllPrice");
                TheModule.ExecuteNonQuery(CommandType.Text, "dbo.GS_ComputeDFS_F");
                TheModule.ExecuteNonQuery(CommandType.Text, "dbo.GS_Machine_ComputeAllPrice");
                      
            }
            catch (Exception)
            {
            	
            }
        }
        #region 导入施料机械台班消耗量定额

        public void COMM_IMPORT_MACHINE_NUM_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            ImportMachineOneNum importMachineOneNum = new ImportMachineOneNum();
            importMachineOneNum.TheModule = TheModule;

            if (DialogResult.OK == importMachineOneNum.ShowDialog())
            {
                // The NumSortID chosen in the dialog is the only parameter for
                // GS_PriceMachine_ImportNum, and the grid is reloaded afterwards. Nothing runs
                // unless the dialog returns OK.
                SqlParameter paraNumSortID = new SqlParameter("@NumSortID",
                                    SqlDbType.Int, 20, ParameterDirection.Input,
                                    true, 20, 0, "",
                                    DataRowVersion.Proposed, importMachineOneNum.NumSortID);

                SqlParameter[] cmdParms ={ paraNumSortID
			             			   };
                TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "[DBO].[GS_PriceMachine_ImportNum]", cmdParms);
                TheGrid.UpdateData(true, null, null);
            }
        }
        #endregion

        public void AddMachineInterup(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // Model name, model number, unit and name come from the current row; gljCode0 holds
            // the unit cell and is passed to ComputeNum as its unit.
            string ggname = TheGrid[TheGrid.Row, TheGrid.Cols.Fixed + PrjMachineMainCols.ColGGName].ToString().Trim();
            double ggnum = CommonCSharp.Function.ToDouble(TheGrid[TheGrid.Row, TheGrid.Cols.Fixed + PrjMachineMainCols.ColGGNumeric], 0);
            string gljCode0 = TheGrid[TheGrid.Row, TheGrid.Cols.Fixed+PrjMachineMainCols.ColUnit].ToString()+"";
            string name0 = TheGrid[TheGrid.Row, TheGrid.Cols.Fixed+PrjMachineMainCols.ColName].ToString()+"";

            int row1 = -1, row2 = -1;
            CellRange cr = TheGrid.Selection;
            row1 = cr.TopRow;
            row2 = cr.BottomRow;

            // The model numbers and codes of the selection's top and bottom rows are the two
            // points to interpolate between. IsCanAdd keeps this command enabled only for two
            // adjacent rows that share a model name and have nonzero numbers.
            double ggnum1 = CommonCSharp.Function.ToDouble(TheGrid[row1, TheGrid.Cols.Fixed + PrjMachineMainCols.ColGGNumeric], 0);
            double ggnum2 = CommonCSharp.Function.ToDouble(TheGrid[row2, TheGrid.Cols.Fixed + PrjMachineMainCols.ColGGNumeric], 0);
            string gljCode1 = TheGrid[row1, TheGrid.Cols.Fixed + PrjMachineMainCols.ColGLjCode]+"";
            string gljCode2 = TheGrid[row2, TheGrid.Cols.Fixed + PrjMachineMainCols.ColGLjCode] + ""; 
           
            // The new code is taken before the dialog opens, and nothing is written if the dialog
            // is cancelled.
            string gljCode = getAutoGljCode(ggname);
            string content = "输入 " + ggname + " 规格型号：";
            // The dialog opens with the current row's model number as its starting value.
            DlgRationChangeModel legRationChangeModel = new DlgRationChangeModel(ggnum, content);
            legRationChangeModel.Text = "补充机械台时";
            legRationChangeModel.ShowDialog();
            if (legRationChangeModel.DialogResult == DialogResult.OK)
            {
                double ggnuminput = legRationChangeModel.Model;
                ComputeNum(ggname, gljCode, gljCode0, name0, ggnuminput, gljCode1, gljCode2, ggnum1, ggnum2);
                TheGrid.UpdateData(true, null, null);
                // After the reload, the grid moves to the row that carries the new code.
                TheGrid.Row = TheGrid.FindRow(gljCode, TheGrid.Rows.Fixed, TheGrid.ColFixed+PrjMachineMainCols.ColGLjCode, false);
            }
        }

        public override void UpdateCommandsStatus()
        {
            base.UpdateCommandsStatus();
            // The command stored in TheGrid.UserData2 is enabled only while IsCanAdd holds for the
            // current selection.
            C1.Win.C1Command.C1Command cmd = (C1.Win.C1Command.C1Command)TheGrid.UserData2;
            cmd.Enabled = IsCanAdd(TheGrid); 
        }

        private bool IsCanAdd(BaseGrid grid)
        {
            int row1 = -1, row2 = -1;
            CellRange cr = TheGrid.Selection;
            row1 = cr.TopRow;
            row2 = cr.BottomRow;
            // Exactly two consecutive rows must be selected, a row distance of 1 in either
            // direction.
            int iRes = Math.Abs(row2 - row1);
            if (iRes != 1) return false;

            string ggname1 = grid[row1, grid.Cols.Fixed + PrjMachineMainCols.ColGGName].ToString().Trim();
            string ggname2 = grid[row2, grid.Cols.Fixed + PrjMachineMainCols.ColGGName].ToString().Trim();
            
            if (!ggname1.Equals(ggname2)) return false;

            double ggnum1 = CommonCSharp.Function.ToDouble(grid[row1, grid.Cols.Fixed + PrjMachineMainCols.ColGGNumeric], 0);
            double ggnum2 = CommonCSharp.Function.ToDouble(grid[row2, grid.Cols.Fixed + PrjMachineMainCols.ColGGNumeric], 0);

            // A model number of 0 on either row disables the command.
            if (ggnum1 == 0 || ggnum2 == 0) return false;
            
            return true;

        }
        public void ComputeNum(string ggname, string gljcode, string unit, string name, double number, string gljcode1, string gljcode2,double number1, double number2)
        {
            double num;
            // The new name is the source name plus the entered number, e.g. "X" and 15 give
            // "X_15". The tree id comes from the parent grid's selected row, with -1 as the
            // default.
            string gljcode22 = name + "_" + number.ToString();
            int tid = CommonCSharp.Function.ToInt(TheGrid.ParentGrid[TheGrid.ParentGrid.Row, TheGrid.ParentGrid.ColFixed + PrjMachineTreeCols.ColTreeID],-1);
            string sql1 = "insert into dbo.PriceMachine (treeid,gljcode,name,unit,ggname,GGNumeric) values(" + tid + ",'" + SqlText(gljcode) + "','" + SqlText(gljcode22) + "','" + SqlText(unit) + "','" + SqlText(ggname) + "'," + number + ")";
            TheModule.ExecuteNonQuery(CommandType.Text, sql1);
            DataTable dt1 = DtgetDetail(gljcode1);
            DataTable dt2 = DtgetDetail(gljcode2);
            for (int i = 0; i < dt1.Rows.Count; i++)
            {
                
                string dCode = dt1.Rows[i]["DetailCode"].ToString();
                double num1 = CommonCSharp.Function.ToDouble(dt1.Rows[i]["OldAmount"], 0);

                for (int j = 0; j < dt2.Rows.Count; j++)
                {
                    if (dCode.Trim().Equals(dt2.Rows[j]["DetailCode"].ToString().Trim()))
                    {
                        double num2 = CommonCSharp.Function.ToDouble(dt2.Rows[j]["OldAmount"], 0);
                        // Linear interpolation by model number for a detail code present in both
                        // rows: with number1=10 at amount 4 and number2=20 at amount 6, entering
                        // 15 gives 4 + (4-6)*(15-10)/(10-20) = 5. Numbers outside the pair
                        // extrapolate along the same line.
                        num = num1 + ((num1 - num2) * (number - number1) / (number1 - number2));
                        string sql = "insert into dbo.PriceMachineDetail (gljCode,DetailCode,Unit,Price,LimitPrice,OldAmount,NewAmount,ChangeFormula,type) values('{0}','{1}','{2}',{3},{4},{5},{6},'{7}',{8})";
                        // Unit, price, limit and type come from the first row's detail. Old and
                        // new amount both get the interpolated value, with formula "*1", and only
                        // the first matching code in the second table is used.
                        sql = string.Format(sql, SqlText(gljcode), SqlText(dCode), SqlText(dt1.Rows[i]["unit"].ToString()+""), dt1.Rows[i]["Price"],
                            dt1.Rows[i]["LimitPrice"], num, num, "*1",dt1.Rows[i]["type"]);
                        TheModule.ExecuteNonQuery(CommandType.Text, sql);
                        break;
                    }
                }
            }

            // Detail codes found in only one of the two rows are copied unchanged: gg takes the
            // ones only in the second row, gg2 the ones only in the first.
            string gg = "insert into dbo.PriceMachineDetail (gljCode,DetailCode,Unit,Price,LimitPrice,OldAmount,NewAmount,ChangeFormula,type) select  '" + SqlText(gljcode) + "',DetailCode,Unit,Price,LimitPrice,OldAmount,NewAmount,ChangeFormula,type from  dbo.PriceMachineDetail where gljcode ='" + SqlText(gljcode2) +
                "' AND DetailCode not in (select detailcode from  dbo.PriceMachineDetail where gljcode ='" + SqlText(gljcode1) + "')";
            string gg2 = "insert into dbo.PriceMachineDetail (gljCode,DetailCode,Unit,Price,LimitPrice,OldAmount,NewAmount,ChangeFormula,type) select  '" + SqlText(gljcode) + "',DetailCode,Unit,Price,LimitPrice,OldAmount,NewAmount,ChangeFormula,type from  dbo.PriceMachineDetail where gljcode ='" + SqlText(gljcode1) +
               "' AND DetailCode not in (select detailcode from  dbo.PriceMachineDetail where gljcode ='" + SqlText(gljcode2) + "')";
            
            TheModule.ExecuteNonQuery(CommandType.Text, gg);
            TheModule.ExecuteNonQuery(CommandType.Text, gg2);
        }
        public DataTable DtgetDetail(string gljcode)
        {
            // Returns the first table of detail rows for one code; ComputeNum calls it once for
            // each source row.
            string sql = "select gljCode,DetailCode,Unit,Price,LimitPrice,OldAmount,NewAmount,ChangeFormula,type from dbo.PriceMachineDetail where gljCode='" + SqlText(gljcode) + "'";
            return TheModule.ExecuteDataset(CommandType.Text, sql).Tables[0];
        }
        #region 导入导出

        public override bool ImportFile(int RationSort,int VerInfo, DataSet dt, int ImportOption)
        {
            // Answering Yes skips rows whose price is within 1e-6 of zero.
            DialogResult bj = MessageBox.Show("是否只导入单价大于0的材料？", "询问", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
            Business.Dialog.Special.ProgressBar p = new Business.Dialog.Special.ProgressBar();
            p.SetTotal(dt.Tables[0].Rows.Count);
            p.Show();
            Application.DoEvents();
            foreach (DataRow dr in dt.Tables[0].Rows)
            {
                p.IncreasePos(1);
                double val = double.Parse(dr[PrjMachineMainCols.ColPrice].ToString());
                if (bj == DialogResult.Yes && Math.Abs(val) < 0.000001)
                {
                    continue;
                }
                // Works on a copy of each source row, so its code can be swapped while dr keeps
                // the file's code for finding its detail rows.
                DataRow drnews = dt.Tables[0].NewRow();
                for (int i = 0; i < dr.ItemArray.Length; i++)
                    drnews[i] = dr[i];
            	// cmdInsert and cmdUpdate are built while drnews still has the file's code, and
            	// cmdInsertTemp after the code is replaced. ImportRecord chooses among them by
            	// ImportOption and returns the action taken, which then decides how the detail
            	// rows are handled.
            	SqlCommand cmdInsert = this.Get_InsertCommand(drnews);
            	SqlCommand cmdUpdate = this.Get_UpdateCommand(drnews);
                string GljCode = getAutoGljCode();
                drnews[PrjMachineMainCols.ColGLjCode] = GljCode;
                SqlCommand cmdInsertTemp = this.Get_InsertCommand(drnews);
            	object iNSERTresult = null;
            	int iINSERT = ImportExportFunction.ImportRecord(cmdInsert, cmdUpdate, cmdInsertTemp, ref ImportOption, ref iNSERTresult);
            	// Detail rows are matched by the source code in dr, not by the fresh code.
            	DataRow[] dtAll = dt.Tables[1].Select("GljCode='" + SqlText(dr[PrjMachineMainCols.ColGLjCode].ToString()) + "'");
            	foreach (DataRow drDetail in dtAll)
            	{
            		// Insert adds every detail row as it is.
            		if (iINSERT == ImportAction.Insert)
            		{
            			cmdInsert = TheModule.m_PrjMachineDetail.Get_InsertCommand(drDetail);
            			ImportExportFunction.ImportRecord(cmdInsert, null, null, ref ImportOption, ref iNSERTresult);
            		}
            		// Replace uses a count query on code and detail code: detail rows not in the
            		// database are inserted, existing ones are updated.
            		if (iINSERT == ImportAction.Replace)
            		{
            			cmdInsert = TheModule.m_PrjMachineDetail.Get_InsertCommand(drDetail);
            			string sqlC = "select count(*) from [dbo].[PriceMachineDetail] where GljCode='{0}' and DetailCode='{1}'";
            			sqlC = string.Format(sqlC, SqlText(dr[PrjMachineMainCols.ColGLjCode]), SqlText(drDetail[PrjMachineDetailCols.ColDetailCode]));
            			int iCount = (int)TheModule.ExecuteScalar(CommandType.Text, sqlC);
            			if (iCount == 0)
            				ImportExportFunction.ImportRecord(cmdInsert, null, null, ref ImportOption, ref iNSERTresult);
            			if (iCount > 0)
            			{
            				cmdUpdate = TheModule.m_PrjMachineDetail.Get_UpdateCommand(drDetail);
            				ImportExportFunction.ImportRecord(cmdUpdate, null, null, ref ImportOption, ref iNSERTresult);
            			}
            		}
            		// New rewrites each detail row's code to the fresh JV code before inserting
            		// it, so the details follow the main row's new code.
            		if (iINSERT == ImportAction.New)
            		{
            			drDetail[PrjMachineDetailCols.ColGLjCode] = GljCode;
            			cmdInsert = TheModule.m_PrjMachineDetail.Get_InsertCommand(drDetail);
            			ImportExportFunction.ImportRecord(cmdInsert, null, null, ref ImportOption, ref iNSERTresult);
            		}
            	}
            	//删除dtAll
            	foreach (DataRow dritem in dtAll)
            		dt.Tables[1].Rows.Remove(dritem);
            }
            p.Close();
            return true;
        }

        /// <summary>
        /// 导出Excel
        /// </summary>
        /// <returns></returns>
        public override DataSet ExportFile(string exportDb)
        {
            string currentDB = TheModule.Connection.Database;

            try
            {
                // Two result sets in one batch, both from database {0}: main rows from
                // GS_Machine_Select with an empty argument, then all detail rows with a blank
                // Name. They come back as tables 0 and 1, the layout ImportFile reads.
                string sql = @"exec {0}.dbo.GS_Machine_Select '';SELECT M.[GljCode],M.[DetailCode],'' as Name,M.[Unit],M.[Price],M.[LimitPrice],M.[OldAmount],M.[ChangeFormula],M.[NewAmount],M.[Type] FROM {0}.[dbo].[PriceMachineDetail] AS M";

                string db = "";
                // A null or blank exportDb falls back to the connection's current database.
                if (exportDb != null && exportDb.Trim().Length > 0)
                    db = exportDb;
                else
                    db = TheModule.Connection.Database;

                sql = string.Format(sql, db);
                DataSet ds = TheModule.ExecuteDataset(CommandType.Text, sql);
                return ds;
            }
            finally
            {
            }
        }
        #endregion

	}
}
