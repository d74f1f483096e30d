/*
 * Drives the material-detail grid of a project's material price list. It builds the
 * stored-procedure commands for select, insert, update and delete, and sets the grid's captions,
 * editing rules, cell drawing and row filter from the selected sort-tree row and the search
 * controls. The grid caption is built from the PriceMaterialCalFormula item names and cached in
 * FormulaCaption until an import clears it. The project's MaterialCalFormula string is split on
 * commas: the first part is selected from PriceMaterial as the price, and the later parts each
 * name a grid column that is greyed, locked and filled from the database. Import and export move
 * formula items, the formula string and material rows together as three tables.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System.Windows.Forms;
using VbLibrary;
using WaterCost.Ixtator;
using Business.Function;
using Business.Static;
using Business.Dialog.Common;
using Business.Dialog.Special;
using C1.Win.C1FlexGrid;

namespace Business.PrjMaterialCal
{
    /// <summary>
    /// Detail side of a parent/child pair: the parent grid lists material sorts
    /// (PrjMaterialSortCols) and this class reloads and filters its own grid whenever the parent
    /// selection changes.
    /// </summary>
    public class PrjMaterialDetail : PrjDataAccess
    {
        /// <summary>
        /// Pipe-separated column captions; "###|" is a placeholder that GridCaption replaces with
        /// the formula item names, each already ending in '|'.
        /// </summary>
        string innerCaption
         = "AllowDelete|TreeId|代号|名称|Spell|单位|###|DriveSortID|DriveFee|运杂费|价格|基价|是否主材|砂石料|NotAdjust|原价依据|OrderPrice|isused";

        /// <summary>
        /// Null means the formula item names have not been read yet; once read it holds them joined
        /// as "A|B|", or "" when the table is empty.
        /// </summary>
        public string FormulaCaption = null;

        public override int DataColFrozen
        {
            get { return 4; }//行前四项固定，不可左右滚动
        }

        public override System.String GridCaption
        {
            get
            {
                try
                {
                    string caption = null;
                    // Runs the query only while the cache is null, so an empty formula table
                    // yields "" and is not queried again. With items A and B, the caption becomes
                    // "...|A|B|DriveSortID|...".
                    if (FormulaCaption == null)
                    {
                        //没有附加项目
                        string strSql = "select ItemName from PriceMaterialCalFormula order by SmallOrder";
                        DataSet _set = TheModule.ExecuteDataset(CommandType.Text, strSql);
                        DataTable _tbl = _set.Tables[0];
                        FormulaCaption = "";
                        for (int i = 0; i < _tbl.Rows.Count; i++)
                            FormulaCaption += _tbl.Rows[i][0].ToString().Trim() + "|";
                    }

                    if (FormulaCaption != null)
                        caption = innerCaption.Replace("###|", FormulaCaption);
                    else
                        caption = innerCaption.Replace("###|", "");

                    return caption;
                }
                catch (Exception ex)
                {
                    FormulaCaption = null;//为空，读取网格时将到数据库进行读取判断。
                    ExceptionFinction.HandleOtherExption(ex, this);
                    // On a failed read the caption falls back to the base class caption, and the
                    // cache is left null so the next read tries the database again.
                    return base.GridCaption;
                }
            }
        }

        public override PrjModule TheModule
        {
            set
            {
                // The shared column map gets the same module and is flagged for refresh, so its
                // column indexes follow the new project.
                base.TheModule = value;
                PrjMaterialDetailCols.TheModule = value;
                PrjMaterialDetailCols.NeedRefresh = true;
            }
        }

        /// <summary>
        /// Reused by FilterRows; its length is reset to zero on each call before the new filter is
        /// appended.
        /// </summary>
        StringBuilder m_Filter = new StringBuilder();

        public PrjMaterialDetail()
        {
        }

        /// <summary>
        /// The parameters come from ParameterDefine for the given row, and the command runs on this
        /// object's m_Connection.
        /// </summary>
        public override SqlCommand Get_SelectCommand(Object row)
        {
            if (TheModule == null)
                PrjMaterialDetailCols.TheModule = TheModule;
            SqlCommand com = new SqlCommand();
            com.Connection = m_Connection;
            com.CommandType = CommandType.StoredProcedure;
            com.CommandText = "GS_Material_select";
            SqlParameter[] daParams = ParameterDefine.get_SELECT_MATERIAL(row);
            for (int i = 0; i < daParams.Length; i++)
                com.Parameters.Add(daParams[i]);

            return com;
        }
        public override SqlCommand Get_DeleteCommand(Object row)
        {
            SqlCommand com = new SqlCommand();
            com.Connection = m_Connection;
            com.CommandType = CommandType.StoredProcedure;
            com.CommandText = "GS_Material_delete";
            SqlParameter[] daParams = ParameterDefine.get_DELETE_MATERIAL(row);
            for (int i = 0; i < daParams.Length; i++)
                com.Parameters.Add(daParams[i]);

            return com;
        }
        public override SqlCommand Get_UpdateCommand(Object row)
        {
            SqlCommand com = new SqlCommand();

            com.Connection = m_Connection;
            com.CommandType = CommandType.StoredProcedure;
            com.CommandText = "GS_Material_update";

            // The update parameter builder takes its inputs packed in this order: module, row,
            // formula column index, and the grid's fixed-column count.
            object[] UserData = new object[4];
            UserData[0] = this.TheModule;
            UserData[1] = row;
            UserData[2] = PrjMaterialDetailCols.ColItemFromFormula;
            UserData[3] = TheGrid.ColFixed;
            SqlParameter[] daParams = ParameterDefine.get_UPDATE_MATERIAL(UserData);
            for (int i = 0; i < daParams.Length; i++)
                com.Parameters.Add(daParams[i]);

            return com;
        }
        public override SqlCommand Get_InsertCommand(Object row)
        {
            SqlCommand com = new SqlCommand();

            com.Connection = m_Connection;
            com.CommandType = CommandType.StoredProcedure;
            com.CommandText = "GS_Material_Insert";
            SqlParameter[] daParams = ParameterDefine.get_INSERT_MATERIAL(row);
            for (int i = 0; i < daParams.Length; i++)
                com.Parameters.Add(daParams[i]);

            return com;
        }

        #region 网格事件
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            // A ComboList of "..." makes the drive-fee name cell show an ellipsis button, which
            // OnCellButtonClick answers with the fee dropdown.
            grid.Cols[grid.ColFixed + PrjMaterialDetailCols.ColUnit].ComboList
                = "|元|%|根|吨|t|㎡|个|条";
            grid.Cols[grid.ColFixed + PrjMaterialDetailCols.ColDriveSortFeeName].ComboList
                = "...";

            string temps = TheModule.m_PrjProperty.MaterialCalFormula;
            // The bracketed form is replaced first; replacing the bare word first would leave
            // "[driveSortFee]", which would match no column name.
            temps = temps.Replace("[运杂费]","driveSortFee").Replace("运杂费","driveSortFee");

            string[] parCol = temps.Split(',');
            // Only the parts after the first comma name columns, so a formula with no comma greys
            // nothing.
            if (parCol.Length > 1)
            {
                for (int i = 1; i < parCol.Length; i++)
                {
                    string[] Icol = parCol[i].Split('=');
                    // Only data columns up to ColUsed are searched, and the first column whose
                    // name matches the left side of '=' is greyed.
                    for (int j = grid.ColFixed; j < grid.ColFixed+PrjMaterialDetailCols.ColUsed; j++)
                        if (grid.Cols[j].Name.Equals(Icol[0]))
                        {
                            grid.Cols[j].Style.BackColor = System.Drawing.Color.Gray; break;
                        }
                }
            }


        }
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                base.OnDrawOwnerCell(grid, e);

                base.OnDrawOwnerCell(grid, e);

                // Fixed header rows and out-of-range cells are left as the base class drew them.
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count)
                    return;

                int whichCol = e.Col - grid.ColFixed;
                #region 重绘数据
                // whichCol is -1 for the last fixed column, the row header, where deletable rows
                // are marked with a blue asterisk.
                if (-1 == whichCol)
                {
                    bool AllowDelete = false;
                    try
                    {
                        AllowDelete = (bool)grid[e.Row, grid.ColFixed + PrjMaterialDetailCols.ColAllowDelete];
                    }
                    catch (Exception ex)
                    {
                        ExceptionFinction.HandleOtherExption(ex, null);
                        // A value that cannot be cast to bool is treated as deletable, so the
                        // marker is drawn.
                        AllowDelete = true;
                    }
                    if (AllowDelete)
                    {
                        e.Text = "*";
                        e.Style = grid.Styles.Add("new");
                        e.Style.ForeColor = System.Drawing.Color.Blue;
                    }
                }
                // Covers the formula and fee columns after the unit up to the drive fee, plus the
                // limit price and price columns.
                if ((whichCol > PrjMaterialDetailCols.ColUnit && whichCol <= PrjMaterialDetailCols.ColDriveFee)
                    || whichCol == PrjMaterialDetailCols.ColLimitPrice
                    || whichCol == PrjMaterialDetailCols.ColPrice)
                {
                    double dTemp = 0;
                    try
                    {
                        dTemp = Double.Parse(grid[e.Row, e.Col].ToString());
                    }
                    catch (System.Exception ex) { /*错误*/}
                    // Values within 1e-7 of zero are drawn blank; unparsable text leaves dTemp at
                    // 0 and is blanked too.
                    if (Math.Abs(dTemp) < 0.0000001)
                        e.Text = "";
                }
                //无运杂费对应代号
               
                if (whichCol == PrjMaterialDetailCols.ColDriveSortFeeName)
                {
                    // The marker text for no drive fee is hidden. Otherwise the cell shows the fee
                    // amount instead of the fee name.
                    string sTemp = grid[e.Row, e.Col].ToString().Trim();
                    if (sTemp.Equals("不取运杂费"))
                        e.Text = "";
                    else
                    {
                        string fee = grid[e.Row,PrjMaterialDetailCols.ColDriveFee+TheGrid.ColFixed].ToString().Trim();
                        // The check is on text, so a fee stored as "0.0000" still shows, while
                        // only an exact "0" keeps the name.
                        if(!fee.Equals("0"))
                            e.Text = fee;
                    }
                }
                #endregion
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleBaseGridExption(grid, ex);
            }
        }
        private string getAutoGljCode()
        {
            // Takes characters 3 to 6 of each GljCode and keeps the greatest one in the '0000' to
            // '9999' range; the comparison is between strings.
            string sSql = @"SELECT max(RIGHT(LEFT(GljCode, 6), 4)) AS num 
                            FROM PriceMaterial 
                            WHERE RIGHT(LEFT(GljCode, 6),4) BETWEEN '0000' and '9999'";
            Object o = TheModule.ExecuteScalar(CommandType.Text, sSql);
            
            int temp = 0;
            try
            {
                // When no code matches, the query returns a null value whose text does not parse,
                // so temp stays 0 and the first code is "CV0001".
                temp = Int32.Parse(o.ToString());
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, null);
            }

            // The leading zero placeholder pads to four digits: a maximum of "0041" gives
            // "CV0042". Past 9999, the number grows to five digits.
            return "CV" + ((temp + 1).ToString("0###"));
            
        }
        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            if (grid == null) return;
            // Header rows and an empty selection are ignored.
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
                return;

            Row row = grid.Rows[grid.Row];

            try
            {
                // Reloads the detail rows for the selected sort's tree code, then reapplies the
                // search filter on top of the new data.
                TheGrid.UpdateData(true, row[grid.ColFixed + PrjMaterialSortCols.ColTreeCode], null);
                FilterRows(TheGrid);
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, null);
            }
        }
        public override void OnBeforeInsertFromUI(DataRow dRow, 
                                                Row _gridRow, int colFixed, 
                                                Row parentGridRow, int parentColFixed, object UserData)
        {
            // Every new row gets a fresh auto code and the parent sort's tree id.
            string TempCode = getAutoGljCode();
            object varRow = parentGridRow[parentColFixed + PrjMaterialSortCols.ColTreeID];

            // Either the data row or the grid row may be null, so each one is filled on its own
            // with the same defaults.
            if (dRow != null)
            {
                dRow[PrjMaterialDetailCols.ColGLjCode] = TempCode;
                dRow[PrjMaterialDetailCols.ColTreeId] = varRow;
                dRow[PrjMaterialDetailCols.ColIsMainMaterial] = 0;
                dRow[PrjMaterialDetailCols.ColAllowDelete] = 1;
                // Starts with no drive fee (-1), the state in which OnBeforeEdit lets the fee
                // cells be edited.
                dRow[PrjMaterialDetailCols.ColDriveSortID] = -1;//-1表示没有运杂费
            }

            if (_gridRow != null)
            {
                _gridRow[colFixed + PrjMaterialDetailCols.ColGLjCode] = TempCode;
                _gridRow[colFixed + PrjMaterialDetailCols.ColAllowDelete] = 1;
                _gridRow[colFixed + PrjMaterialDetailCols.ColTreeId] = varRow;
                _gridRow[colFixed + PrjMaterialDetailCols.ColDriveSortID] = -1;

                _gridRow[colFixed + PrjMaterialDetailCols.ColIsMainMaterial] = 0;
            }
        }
        
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);
            // Header rows and out-of-range cells are left as the base class decided.
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                return;

            if (e.Col < 0 || e.Col >= grid.Cols.Count)
                return;

            // First pass: every column outside this list is locked. The steps below run in order,
            // and each later one can override the earlier ones.
            if (e.Col != grid.ColFixed + PrjMaterialDetailCols.ColIsMainMaterial
                && e.Col != grid.ColFixed + PrjMaterialDetailCols.ColMemo
                && e.Col != grid.ColFixed + PrjMaterialDetailCols.ColPrice
                && e.Col != grid.ColFixed + PrjMaterialDetailCols.ColLimitPrice
                && e.Col != grid.ColFixed + PrjMaterialDetailCols.ColName
                && e.Col != grid.ColFixed + PrjMaterialDetailCols.ColUnit
                && e.Col != grid.ColFixed + PrjMaterialDetailCols.ColDriveSortFeeName
                && e.Col != grid.ColFixed + PrjMaterialDetailCols.NotAdjust
                && e.Col != grid.ColFixed + PrjMaterialDetailCols.MasterGive
                && e.Col != grid.ColFixed + PrjMaterialDetailCols.ColMemo)
                e.Cancel = true;

            #region  //不许手调项目
            // The formula and fee columns between the unit and DriveSortID are opened again for
            // editing.
            if (e.Col > grid.ColFixed + PrjMaterialDetailCols.ColUnit
                && e.Col <= grid.ColFixed + PrjMaterialDetailCols.ColDriveSortID)
                e.Cancel = false;

            //运杂费是否能允许编辑
            try
            {
                // When the row has no drive fee (-1), the fee and fee-name cells stay editable; an
                // unparsable id leaves e.Cancel unchanged.
                int iTemp = Int32.Parse(grid[e.Row, grid.ColFixed + PrjMaterialDetailCols.ColDriveSortID].ToString());
                if (e.Col == grid.ColFixed + PrjMaterialDetailCols.ColDriveFee
                    || e.Col == grid.ColFixed + PrjMaterialDetailCols.ColDriveSortFeeName)
                    if (iTemp == -1)
                        e.Cancel = false;
            }
            catch(Exception ex) { }

            string temps = TheModule.m_PrjProperty.MaterialCalFormula;
            temps = temps.Replace("[运杂费]", "driveSortFee").Replace("运杂费", "driveSortFee");

            string[] parCol = temps.Split(',');
            if (parCol.Length > 1)
            {
                for (int i = 1; i < parCol.Length; i++)
                {
                    string[] Icol=parCol[i].Split('=');
                    // Columns that are targets of the formula are filled by calcluteItemFormula,
                    // so they are locked even if an earlier step opened them.
                    if (TheGrid.Cols[e.Col].Name.Equals(Icol[0]))
                        e.Cancel = true;
                }
            }
            // For the sort that isDFS picks out, only the limit price stays editable; this runs
            // last, so it overrides every step above.
            if (isDFS() && e.Col != grid.ColFixed + PrjMaterialDetailCols.ColLimitPrice)
                e.Cancel = true;
            #endregion
        }

        //计算项目计算公式中的运杂费
        public void calcluteItemFormula(int row)
        {
            // The values come from the stored PriceMaterial row for this code, not from the grid
            // cells, so they reflect what the database holds.
            try
            {
                //从数据库找对应材料的对应名称的项目
                BaseGrid grid = this.TheGrid;

                // Single quotes are doubled because the code is spliced into a SQL string literal.
                string material_ljCode = grid[row, grid.ColFixed + PrjMaterialDetailCols.ColGLjCode].ToString().Replace("'", "''");

                string temps = TheModule.m_PrjProperty.MaterialCalFormula;
                temps = temps.Replace("[运杂费]", "driveSortFee").Replace("运杂费", "driveSortFee");

                // With no formula, the price and formula columns are left untouched.
                if (temps == null || temps.Trim().Length == 0)
                    return;//为空直接返回

                object HalfSql = null;

                string sSql = "select {0} from [DBO].[PriceMaterial] where [GljCode]='{1}'";
                string[] parCol = temps.Split(',');
                if (parCol.Length > 1)
                {
                    for (int i = 1; i < parCol.Length; i++)
                    {
                        string[] Icol = parCol[i].Split('=');
                        // For each later part, the first data column whose name matches the text
                        // before '=' receives the result of the query built from that part.
                        for (int j = grid.ColFixed; j < grid.ColFixed + PrjMaterialDetailCols.ColUsed; j++)
                            if (grid.Cols[j].Name.Equals(Icol[0]))
                            {
                                int iIndex = parCol[i].IndexOf(Icol[0], 0);
                                sSql = "select {0} from [DBO].[PriceMaterial] where [GljCode]='{1}'";
                                sSql = string.Format(sSql, parCol[i].Substring(iIndex + 1, parCol[i].Length - iIndex - 1), material_ljCode);
                                try
                                {
                                    HalfSql = this.TheModule.ExecuteScalar(CommandType.Text, sSql);
                                    // Any failure for one column, such as a null result or a
                                    // failed query, is swallowed, and that column keeps its old
                                    // value.
                                    grid[row, j, true] = decimal.Parse(HalfSql.ToString()).ToString("0.0000"); break;
                                }
                                catch (Exception ex) { }
                            }
                    }
                }
                sSql = "select {0} from [DBO].[PriceMaterial] where [GljCode]='{1}'";
                // The first part is used as a select expression as it stands: for a first part E,
                // this runs "select E from PriceMaterial where GljCode = code" and writes the
                // result to the price.
                sSql = string.Format(sSql, parCol[0], material_ljCode);
                HalfSql = this.TheModule.ExecuteScalar(CommandType.Text, sSql);

                // A null result fails to parse and goes to the grid's exception handler, so the
                // price is not written.
                grid[row, grid.ColFixed + PrjMaterialDetailCols.ColPrice, true] = decimal.Parse(HalfSql.ToString()).ToString("0.0000");
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleBaseGridExption(this.TheGrid, ex);
            }
        }
        
        //清除公式项目中hahafrommaterial中的值，置为0   如果改价格则清除掉Grid上的信息
        private void clearItemFormula(BaseGrid grid, RowColEventArgs e)
        {
            try
            {
                // Reads the grid's current row, not e.Row; a zero price returns early, leaving the
                // formula items as they are.
                double price = Double.Parse(grid[grid.Row, grid.ColFixed + PrjMaterialDetailCols.ColPrice].ToString());
                if (Math.Abs(price) < 0.0000001)
                    return;
                // Zeros the columns after the unit up to, but not including, DriveSortID.
                for (int i = grid.ColFixed + PrjMaterialDetailCols.ColUnit + 1; i < grid.ColFixed + PrjMaterialDetailCols.ColDriveSortID; i++)
                    grid[grid.Row, i, true] = 0;
               
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleBaseGridExption(this.TheGrid, ex);
            }
        }
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            // Editing a formula or fee column recalculates the whole row from the database.
            if (e.Col > grid.ColFixed + PrjMaterialDetailCols.ColUnit
                && e.Col <= grid.ColFixed + PrjMaterialDetailCols.ColDriveSortID)
                calcluteItemFormula(e.Row);

            // A typed price clears the formula item columns, unless that price is zero.
            if (e.Col == grid.ColFixed + PrjMaterialDetailCols.ColPrice)
                clearItemFormula(grid, e);
            // When MasterGive becomes true, the row is removed from the grid; text that does not
            // parse counts as false.
            if (e.Col == grid.ColFixed + PrjMaterialDetailCols.MasterGive)
            {
                bool temp = false;
                try
                {
                    temp = Boolean.Parse(grid[e.Row, e.Col].ToString());
                }
                catch (Exception ex) { temp = false; }
                if(temp)
                 grid.RemoveItem(e.Row);
            }
        }
        /// <summary>
        /// Puts a row back in the no-fee state: items are zeroed, DriveSortID is -1 and the fee
        /// name is empty. The fee cell is written last, with the extra true argument.
        /// </summary>
        public void ClearFormulaItem(int row)
        {
            for (int i = PrjMaterialDetailCols.ColUnit + 1; i < PrjMaterialDetailCols.ColDriveSortID; i++)
                TheGrid[row, TheGrid.ColFixed + i] = 0;
            TheGrid[row, TheGrid.ColFixed + PrjMaterialDetailCols.ColDriveSortID] = -1;
            TheGrid[row, TheGrid.ColFixed + PrjMaterialDetailCols.ColDriveSortFeeName] = "";
            TheGrid[row, TheGrid.ColFixed + PrjMaterialDetailCols.ColDriveFee, true] = 0;
            
        }
        public override void OnCellButtonClick(BaseGrid grid, RowColEventArgs e)
        {
            base.OnCellButtonClick(grid, e);
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                return;

            if (e.Col < 0 || e.Col >= grid.Cols.Count)
                return;

            // The fee list is loaded from the database on every click; an empty list opens no
            // dropdown.
            DataTable dtSource = TheModule.ExecuteDataset(CommandType.Text, "dbo.GS_MaterialDriveFee_SelectTOMaterial").Tables[0];
            if (dtSource.Rows.Count <= 0)
                return;

            int c1 = grid.ColFixed + PrjMaterialDetailCols.ColDriveSortID;
            int c2 = grid.ColFixed + PrjMaterialDetailCols.ColDriveSortFeeName;
            int c3 = 0;
            
                //大于等于0  总显示，-1 只有不允许编辑时才显示  -2 点了才显示
            FlexMultiColumnDropDown.MultiColumnDropDown win = new FlexMultiColumnDropDown.MultiColumnDropDown(grid, dtSource, e.Row, c2, c1, c3, 10);
            win.ReservePar = grid;
            win.TheWhenClosed = new FlexMultiColumnDropDown.WhenClosed(this.DoWhenClosed);
            win.Show();
        }
        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            base.OnBeforeDelete(grid, row, ref canDelete);
            bool AllowDelete = false;
            int dataCol = grid.ColFixed + PrjMaterialDetailCols.ColAllowDelete;
            try
            {
                // A value that cannot be cast to bool leaves canDelete as the base class set it,
                // after the handler reports the error.
                AllowDelete = (bool)grid[row, dataCol];
                if (!AllowDelete)
                    Resource.ShowWarning("WAR_CANNOT_DELETE");
                canDelete = AllowDelete;
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, null);
            }
        }
        private void DoWhenClosed(object par, FlexMultiColumnDropDown.MultiColumnDropDown win)
        {
            BaseGrid grid = (BaseGrid)par;
            // A null grid on the dropdown means no choice was made, and the row is left unchanged.
            if (win.grid == null) return;
            
            // The chosen row's price, code and name columns go into the fee, sort-id and name
            // cells of the grid's current row.
            grid[grid.Row, grid.ColFixed + PrjMaterialDetailCols.ColDriveFee, true] = win.grid["价格"];
            grid[grid.Row, grid.ColFixed + PrjMaterialDetailCols.ColDriveSortID, true] = win.grid["代号"];
            grid[grid.Row, grid.ColFixed + PrjMaterialDetailCols.ColDriveSortFeeName, true] = win.grid["运杂费名称"];
        }
        public override void OnCellChanged(BaseGrid grid, int row, int col)
        {
            // A drive-fee change recalculates the row's price and formula items.
            if(col == grid.Cols.Fixed+PrjMaterialDetailCols.ColDriveFee)
                calcluteItemFormula(row);
        }
        #endregion

        #region 过滤

        private void FilterRows(BaseGrid grid)
        {
            // The price condition is used only when the "bigger than 0" box is checked; otherwise
            // only m_Filter becomes the row filter.
            string sFilter = "(Price>0) ";

            m_Filter.Length = 0;

            // UserData must hold these five controls in this order: combo, only-used box, search
            // text, fuzzy-search box, price box.
            Control[] Controls = (Control[])TheGrid.UserData;
            ComboBox cbType = (ComboBox)Controls[0];
            CheckBox cbOnlyUsed = (CheckBox)Controls[1];
            TextBox txtResult = (TextBox)Controls[2];
            CheckBox cbSoSo = (CheckBox)Controls[3];
            CheckBox cbBigger0 = (CheckBox)Controls[4];

            if (grid.ParentGrid.Row >= grid.ParentGrid.Rows.Fixed
                && grid.ParentGrid.Row < grid.ParentGrid.Rows.Count)
            {
                // Walks down last children to the deepest last descendant, so the rows from the
                // selected sort to that node cover the sort and all its descendants.
                Node pNode = grid.ParentGrid.Rows[grid.ParentGrid.Row].Node;
                while (pNode.Children > 0) pNode = pNode.GetNode(NodeTypeEnum.LastChild);

                // With the selected sort and its descendants holding ids 5, 6 and 7, this builds "
                // TreeId in ('5', '5', '6', '7') ".
                m_Filter.Append(" TreeId in ('" + grid.ParentGrid[grid.ParentGrid.Row,
                    grid.ParentGrid.Cols.Fixed + PrjMaterialSortCols.ColTreeID].ToString() + "'");
                for (int i = grid.ParentGrid.Row; i <= pNode.Row.Index; i++)
                    m_Filter.Append(", '" + grid.ParentGrid[i,
                        grid.ParentGrid.Cols.Fixed + PrjMaterialSortCols.ColTreeID].ToString() + "'");
                m_Filter.Append(") ");
            }

            if (txtResult.Text.Trim().Length > 0)
            {
                string temp = txtResult.Text.Trim();
                // % and ' are removed, and *, [ and ] are bracketed so the DataView LIKE matches
                // them as plain text: "a*b" becomes "a[*]b".
                temp = temp.Replace("%", "").Replace("'","");
                temp = System.Text.RegularExpressions.Regex.Replace(temp, @"[\*\[\]]", "[$0]");
                // Without the fuzzy box, the text must match Spell, GljCode or Name exactly.
                if (cbSoSo.Checked) temp = "%" + temp + "%";

                m_Filter.Append((m_Filter.Length > 0 ? " AND" : "") + " ( Spell LIKE '" + temp + "' OR GljCode LIKE '" + temp + "' OR Name LIKE '" + temp + "' )");
            }

            if (cbOnlyUsed.Checked) m_Filter.Append((m_Filter.Length > 0 ? " AND" : "") + " isused=1");
            if (cbBigger0.Checked)
            {
                // With an empty m_Filter, the filter is just "(Price>0) "; otherwise the result
                // has the form "(Price>0) AND (...)".
                if (m_Filter.Length > 0) sFilter += "AND (" + m_Filter.ToString() + ")";

                _set.Tables[0].DefaultView.RowFilter = sFilter;
            }
            else
                _set.Tables[0].DefaultView.RowFilter = m_Filter.ToString();

        }

        /// <summary>
        /// Each control handler below rebuilds the whole filter from the current state of all the
        /// controls.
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

        /// <summary>
        /// 返回需要复制的原始数据
        /// </summary>
        /// <param name="copyToData">需要复制的源数据DataSet</param>
        public override void CopyTo(ref Object copyToData)
        {
            // The copied rows are imported into a clone of the table's schema, from the top to the
            // bottom row of the current selection.
            base.CopyTo(ref copyToData);
            DataSet dt = new DataSet();
            //clone original table
            DataTable table1 = TheDataTable.Clone();

            //gather all copyed data
            for (int row = TheGrid.Selection.TopRow; row <= TheGrid.Selection.BottomRow; row++)
            {
                DataRowView _dr = ((DataRowView)(TheGrid.Rows[row].DataSource));

                table1.ImportRow(_dr.Row);
            }

            // With no rows selected, copyToData keeps whatever the base class put there.
            if (table1.Rows.Count <= 0)
                return;

            dt.Tables.Add(table1);

            copyToData = dt;
        }

        public override void PasteFrom(DataSet dt)
        {
            base.PasteFrom(dt);
            // An empty DataSet or an empty first table pastes nothing.
            if (dt.Tables.Count < 1) return;
            if (dt.Tables[0].Rows.Count <= 0) return;



            foreach (DataRow rd in dt.Tables[0].Rows)
            {
                // A suffix is added to each pasted code so it differs from the copied one, and
                // pasted rows are always deletable.
                rd[PrjMaterialDetailCols.ColGLjCode] = rd[PrjMaterialDetailCols.ColGLjCode] + "_复制";
                rd[PrjMaterialDetailCols.ColAllowDelete] = true;

                // Each row is saved as added, then accepted, then saved again as modified, so one
                // insert and one update are issued for it.
                UpdateData(true, rd, DataRowState.Added);
                rd.AcceptChanges();
                UpdateData(true, rd, DataRowState.Modified);
            }
        }

        #region export & import50W数据
        /// <summary>
        /// Expects three tables: 0 holds the formula items, 1 the project formula string, and 2 the
        /// material rows.
        /// </summary>
        public override bool ImportFile(int RationSort, int VerInfo, DataSet dt, int ImportOption)
        {
            #region importing
            string insertTemp = "INSERT INTO [PriceMaterialCalFormula]([ItemName], [Unit], [Smallorder]) VALUES(@ItemName,@Unit,@Smallorder)";
            string updateTemp = "UPDATE [PriceMaterialCalFormula] SET [Unit]=@Unit, [Smallorder]=@Smallorder WHERE [ItemName]=@ItemName";
            string del = "delete FROM PriceMaterialCalFormula";
            // All formula items are deleted first, so each imported item goes through ImportRecord
            // against an empty table.
            TheModule.ExecuteNonQuery(CommandType.Text, del);

            SqlCommand cmInsert = new SqlCommand();
            cmInsert.CommandType = CommandType.Text;
            cmInsert.Connection = TheModule.Connection;

            SqlCommand cmInsert2 = new SqlCommand();
            cmInsert2.CommandType = CommandType.Text;
            cmInsert2.Connection = TheModule.Connection;

            object lastInsertedId = null;//不作主键返回
            foreach (DataRow drSource in dt.Tables[0].Rows)
            {
                cmInsert2.CommandText = insertTemp;
                SetFormulaParameters(cmInsert2, drSource);
                cmInsert.CommandText = updateTemp;
                SetFormulaParameters(cmInsert, drSource);
                ImportExportFunction.ImportRecord(cmInsert2, cmInsert, null, ref ImportOption, ref lastInsertedId);
            }

            // The caption cache and the column map are reset, so the reload rebuilds the columns
            // from the new formula items.
            PrjMaterialDetailCols.NeedRefresh = true;
            FormulaCaption = null;
            TheGrid.UpdateData(true, null, null);

            TheGrid.ColNumChanged(PrjMaterialDetailCols.ColUnit);//反映到页面列名
            #endregion

           
            #region  import PriceMaterialCalFormula
            del = "update ItemSetup set MaterialCalFormula='{0}'";
            // Only the first row of table 1 is used, and its quotes are doubled because it is
            // spliced into the SQL text.
            del = string.Format(del, dt.Tables[1].Rows[0]["MaterialCalFormula"].ToString().Replace("'", "''"));
            TheModule.ExecuteNonQuery(CommandType.Text, del);
            #endregion

            #region 材料数据导入到PriceMaterial

            DialogResult onlyPriced = MessageBox.Show("是否只导入单价大于0的材料？", "询问", MessageBoxButtons.YesNo, MessageBoxIcon.Question);

            Cursor.Current = Cursors.WaitCursor;

            Business.Dialog.Special.ProgressBar win1 = new Business.Dialog.Special.ProgressBar();
            win1.SetTotal(dt.Tables[2].Rows.Count);
            win1.Show();
            Application.DoEvents();
            foreach (DataRow drSource in dt.Tables[2].Rows)
            {
                win1.IncreasePos(1);
                //no price return;
                double d = Double.Parse(drSource[PrjMaterialDetailCols.ColPrice].ToString());
                if (onlyPriced == DialogResult.Yes && Math.Abs(d) < 0.000001)
                    continue;

                // The insert and first update commands are built before the code is replaced, so
                // they carry the imported code; the third command carries a new auto code.
                cmInsert2 = Get_InsertCommand(drSource);
                cmInsert = Get_UpdateCommand(drSource);
                drSource[PrjMaterialDetailCols.ColGLjCode] = getAutoGljCode();
                SqlCommand cmMaterialGysRowUpdate = Get_UpdateCommand(drSource);
                // The insert sends only the code and tree: an inserted material then takes its values.
                int action = ImportExportFunction.ImportRecord(cmInsert2, cmInsert, Get_InsertCommand(drSource), ref ImportOption, ref lastInsertedId);
                // The first update runs after an Insert result, and the update with the new code
                // runs after a New result.
                if (action == ImportAction.Insert) cmInsert.ExecuteNonQuery();
                if (action == ImportAction.New) cmMaterialGysRowUpdate.ExecuteNonQuery();
            }
            win1.Close();
            Cursor.Current = Cursors.Default;
            #endregion

            return true;
        }

        private static void SetFormulaParameters(SqlCommand cmd, DataRow drSource)
        {
            // Cleared first because the same two commands are reused for every row.
            cmd.Parameters.Clear();
            cmd.Parameters.AddWithValue("@ItemName", drSource["ItemName"]);
            cmd.Parameters.AddWithValue("@Unit", drSource["Unit"]);
            cmd.Parameters.AddWithValue("@Smallorder", drSource["Smallorder"]);
        }

        /// <summary>
        /// 导出材料计算公式项目、项目配置中的材料计算公式以及材料数据
        /// </summary>
        /// <param name="exportDb">导出数据使用的数据库，为空时使用当前连接的数据库</param>
        /// <returns>返回供导出的dataSet</returns>
        public override DataSet ExportFile(string exportDb)
        {
            try
            {
                // Three result sets, in the table order that ImportFile reads; the procedure is
                // called with the argument '0002'.
                string sSql = "SELECT [ItemID], [ItemName], [Unit], [Smallorder] FROM {0}.[dbo].[PriceMaterialCalFormula];SELECT MaterialCalFormula FROM {0}.[dbo].ItemSetup;exec {0}.[DBO].[GS_Material_Select] '0002'";
                string ConnString = "";
                // A blank database name falls back to the database of the current connection.
                if (exportDb != null && exportDb.Trim().Length > 0)
                    ConnString = exportDb;
                else
                    ConnString = TheModule.Connection.Database;
                sSql = string.Format(sSql, ConnString);
                DataSet _set = TheModule.ExecuteDataset(CommandType.Text, sSql);


                return _set;
            }
            finally
            {

            }
        }

        #endregion

        public bool isDFS()
        {
            try
            {
                // True only when the tree id of the parent grid's selected row parses to 81; any
                // failure reading it gives false.
                int TreeId = Int32.Parse(TheGrid.ParentGrid[TheGrid.ParentGrid.Row, TheGrid.ParentGrid.ColFixed + PrjMaterialSortCols.ColTreeID].ToString());
                if (TreeId == 81)
                    return true;
                else
                    return false;
            }
            catch (Exception ex)
            {
                return false;
            }
        }
        public override void UpdateCommandsStatus()
        {
            base.UpdateCommandsStatus();
            // While isDFS holds, delete, fee, copy, paste, import, export and add are all
            // disabled.
            bool temp = isDFS();
            TheGrid.UIElement.COMM_DELETE.Enabled = !temp;
            TheGrid.UIElement.COMM_INSTFEE.Enabled = !temp;
            TheGrid.UIElement.COMM_COPY.Enabled = !temp;
            TheGrid.UIElement.COMM_PASTE.Enabled = !temp;
            TheGrid.UIElement.COMM_IMPORT.Enabled = !temp;
            TheGrid.UIElement.COMM_EXPORT.Enabled = !temp;
            TheGrid.UIElement.COMM_IMPORTOTHER.Enabled = !temp;
            TheGrid.UIElement.COMM_ADD.Enabled = !temp;


        }
    }
}
