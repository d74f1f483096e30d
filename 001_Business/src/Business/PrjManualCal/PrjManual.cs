/*
 * Provides the data access and grid behaviour for the PriceManual price items, each identified by
 * a GljCode. The CRUD commands wrap stored procedures whose parameters come from ParameterDefine.
 * The grid hooks set defaults on insert, blank zero prices, guard deletion and editing, and keep a
 * per-row constant table in UserData in step with the row's grade, area and engineering type.
 * Edits that change those settings re-run FormulaChanged over the module's m_PrjManualCal tree.
 * Copy, paste, import and export move each item together with its PriceManualCAL detail lines,
 * matched by GljCode.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Data;
using System.Data.SqlClient;
using WaterCost.Ixtator;
using Business.Function;
using Business.Dialog.ManualConst;
using C1.Win.C1FlexGrid;
using C1.Win.C1Command;
using System.Collections.Generic;
using System.Collections;
using System.Text;

using Business.Static;

namespace Business.PrjManualCal
{
    #region 水污染手算
    //summary 手算
    public  class PrjManual:PrjDataAccess
    {
        public PrjManual()
        {
        }

        /// <summary>
        /// Makes OnBeforeShowGrid attach the RowColChange handler to TheGrid only on its first
        /// call, however often the grid is shown.
        /// </summary>
        private bool IsAtatched = false;


        /// <summary>
        /// The base class keeps three data columns frozen.
        /// </summary>
        public override int DataColFrozen
        {
            get { return 3; }
        }


        public override string GridCaption
        {
            get
            {
                // One header per data column, separated by |.
                string caption = "allowEdit|编号|名称|Spell|地区系数|工程类别|级别|单位|预算单价|基价|是否手算|备注";
                return caption;
            }
        }

        #region CRUD

        /// <summary>
        /// The select procedure takes no parameters, so row is not used; the command is only built
        /// here on m_Connection, not executed.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_Manual_Select";

            return cmd;
        }

        /// <summary>
        /// Parameters are produced from row by ParameterDefine and added in the order it returns
        /// them; the command is built on m_Connection but not run here.
        /// </summary>
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_Manual_Update]".Trim();
            SqlParameter[] paras = ParameterDefine.get_UPDATE_MANUAL(row);
            for (int i = 0; i < paras.Length; i++)
                cmd.Parameters.Add(paras[i]);

            return cmd;
        }

        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_Manual_Delete]";
            SqlParameter[] paras = ParameterDefine.get_DELETE_MANUAL(row);
            for (int i = 0; i < paras.Length; i++)
                cmd.Parameters.Add(paras[i]);

            return cmd;
        }


        /// <summary>
        /// ImportFile calls this twice for one imported row: once with the row as read, and once
        /// after giving it a fresh automatic GljCode.
        /// </summary>
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_Manual_Insert]";
            SqlParameter[] paras = ParameterDefine.get_INSERT_MANUAL(row);
            for (int i = 0; i < paras.Length; i++)
                cmd.Parameters.Add(paras[i]);

            return cmd;
        }

        /// <summary>
        /// Takes characters 2–5 of each PriceManual GljCode, keeps the greatest string in the
        /// '0000'–'9999' range, adds one and prefixes A, zero-padded to four digits. Example: a
        /// largest value of '0041' gives 41 + 1 = 42, formatted as A0042. If no code matches, the
        /// scalar cannot be parsed; the exception goes to ExceptionFinction and numbering starts
        /// again at A0001.
        /// </summary>
        private string getAutoGljCode()
        {
            object maxGljCode = TheModule.ExecuteScalar(CommandType.Text, "SELECT max(RIGHT(LEFT(GljCode, 5), 4)) AS num  FROM PriceManual  WHERE RIGHT(LEFT(GljCode, 5),4) BETWEEN '0000' and '9999'");
            int retCode = 0;
            try { retCode = int.Parse(maxGljCode.ToString()); }
            catch (Exception ex) { ExceptionFinction.HandleOtherExption(ex, null); }
            return "A" + (retCode+1).ToString("0###");
       
        }

        /// <summary>
        /// Doubles each single quote so the value can sit inside a '...' literal in the hand-built
        /// SQL and DataTable.Select filters. Convert.ToString turns null into an empty string.
        /// </summary>
        private static string QuoteSql(object value)
        {
            return Convert.ToString(value).Replace("'", "''");
        }

        //证在这里设置数据，那么更新时必须保存这里设置的数据。
        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
        {
            // The code is generated once so that the grid row and the DataRow receive the same
            // value.
            string autoGljCode = getAutoGljCode();
            // Either target may be null; each non-null one gets identical defaults, indexed with
            // the colFixed offset in the grid but directly in the DataRow.
            if (_gridRow != null)
            {
                // New rows are flagged deletable, which also gives them the blue * marker drawn in
                // OnDrawOwnerCell.
                _gridRow[colFixed + PrjManualCols.AllowDelete] = true;
                _gridRow[colFixed + PrjManualCols.GljCode] = autoGljCode;
                // With isbyhand false, OnBeforeEdit keeps Price read-only until hand entry is
                // switched on.
                _gridRow[colFixed + PrjManualCols.isbyhand] = false; 
                _gridRow[colFixed + PrjManualCols.LimitPrice] = 0;
                _gridRow[colFixed + PrjManualCols.Price] = 0;
                //地区
                _gridRow[colFixed + PrjManualCols.AreaKind] = 6;
                //工程类别
                _gridRow[colFixed + PrjManualCols.EngineeType] = 0;
                //级别
                _gridRow[colFixed + PrjManualCols.Grade] = 0;
                _gridRow[colFixed + PrjManualCols.Unit] = "工时";
                
            }

            if (dRow != null)
            {
                dRow[PrjManualCols.isbyhand] =false;
                dRow[PrjManualCols.AllowDelete] = true;
                dRow[PrjManualCols.GljCode] = autoGljCode;
                dRow[PrjManualCols.LimitPrice] = 0;
                dRow[PrjManualCols.Price] = 0;
                dRow[PrjManualCols.AreaKind] = 6;
                dRow[PrjManualCols.EngineeType] = 0;
                dRow[PrjManualCols.Grade] = 0;
                dRow[PrjManualCols.Unit] = "工时";
            }
        }
        #endregion CRUD

        /// <summary>
        /// Draws after the base class. Any exception raised while drawing a cell is caught and
        /// ignored.
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            decimal a = 0;
            try
            {
                base.OnDrawOwnerCell(grid, e);
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count)
                    return;
                // col is the data-column index. At -1, the column just left of the data, rows
                // flagged AllowDelete show a blue *.
                int col = e.Col - grid.ColFixed;
                if (col == -1)  //添加了KEY列之后grid.Cols.Fixed不需要-1
                    if ((bool)grid[e.Row, grid.ColFixed + PrjManualCols.AllowDelete])
                    {
                        e.Text = "*";
                        e.Style = grid.Styles.Add("new");
                        e.Style.ForeColor = Color.Blue;
                    }
                // A price whose absolute value is below 0.0001, or that fails to parse (an empty
                // or null cell counts as 0), is drawn as blank text. The stored value stays as it
                // is.
                if (col == PrjManualCols.Price || col == PrjManualCols.LimitPrice)
                {
                    try
                    {
                        a = decimal.Parse(grid[e.Row, e.Col].ToString());
                    }
                    catch (Exception exp)
                    {
                        a = 0;
                    }
                    if (Math.Abs(a)<0.0001M   )
			        {
				        e.Text="";
			        }
                }

            }
            catch (Exception exp)
            {
            }
        }

        /// <summary>
        /// Rows whose AllowDelete cell is false trigger a warning and are kept. If that cell is not
        /// a bool, the cast throws, the exception is ignored, and canDelete keeps the value the
        /// caller passed in.
        /// </summary>
        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            bool allowDel = false; ;
            try
            {
                allowDel = (bool)grid[row, grid.ColFixed + PrjManualCols.AllowDelete];
                if (!allowDel)
                    VbLibrary.Resource.ShowWarning("WAR_CANNOT_DELETE");
                canDelete = allowDel;
            }
            catch (Exception exp)
            {
            }
        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            // The unit column offers a fixed list of units, and both price columns show two
            // decimals.
            grid.Cols[grid.ColFixed + PrjManualCols.Unit].ComboList = "工日|工时|组班|组日|%|元|元/人年";
            grid.Cols[grid.ColFixed + PrjManualCols.LimitPrice].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjManualCols.Price].Format = "0.00";

            // The area and grade lookups are built from the project's RationSortID, so their
            // choices follow the current project's ration sort.
            ManualAreaDic areaDic = new ManualAreaDic(TheModule, TheModule.m_PrjProperty.RationSortID);
            grid.Cols[grid.ColFixed + PrjManualCols.AreaKind].DataMap = areaDic.dic;
            grid.Cols[grid.ColFixed + PrjManualCols.AreaKind].TextAlign = TextAlignEnum.CenterCenter;
            ManualGradeDic gradeDic = new ManualGradeDic(TheModule, TheModule.m_PrjProperty.RationSortID);
            grid.Cols[grid.ColFixed + PrjManualCols.Grade].DataMap=gradeDic.dic;
            grid.Cols[grid.ColFixed + PrjManualCols.Grade].TextAlign = TextAlignEnum.CenterCenter;
            EngineeType etype = new EngineeType();
            grid.Cols[grid.ColFixed + PrjManualCols.EngineeType].DataMap =etype.dic;
            grid.Cols[grid.ColFixed + PrjManualCols.EngineeType].TextAlign = TextAlignEnum.CenterCenter;

            if (!IsAtatched)
            {
                // Moving to another row rebuilds that row's constant table through
                // RefreshManualOption.
                this.TheGrid.RowColChange +=new EventHandler(TheGrid_RowColChange);
                IsAtatched = true;
            }
        }

        //编码不可改
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {

            int colFixed = grid.Cols.Fixed;
            // AllowDelete, GljCode and Spell are never editable. Price is editable only while
            // isbyhand is true. Area, engineering type, grade and unit are locked on rows whose
            // unit is % or 元, or whose code is A5000.
            if (e.Col == colFixed + PrjManualCols.AllowDelete || e.Col == colFixed + PrjManualCols.GljCode || e.Col == colFixed + PrjManualCols.Spell)
                e.Cancel = true;
            else
                if (e.Col == colFixed + PrjManualCols.GljCode && !(bool)grid[e.Row, colFixed + PrjManualCols.AllowDelete])
                    e.Cancel = true;
                else
                {
                    if (e.Col == colFixed + PrjManualCols.Price && !(bool)grid[e.Row, colFixed + PrjManualCols.isbyhand])
                    {
                        e.Cancel = true;
                        return;
                    }
                    if (e.Col == colFixed + PrjManualCols.AreaKind ||
                         e.Col == colFixed + PrjManualCols.EngineeType ||
                          e.Col == colFixed + PrjManualCols.Grade ||
                            e.Col == colFixed + PrjManualCols.Unit)
                    if ("%".Equals(grid[e.Row, colFixed + PrjManualCols.Unit]) || "元".Equals(grid[e.Row, colFixed + PrjManualCols.Unit])
                        || "A5000".Equals(grid[e.Row, colFixed + PrjManualCols.GljCode]))
                        e.Cancel = true;
                }
        }

        /// <summary>
        /// Handles an edited cell in a fixed order. First it resyncs Price when isbyhand is
        /// cleared. Then it resets a row switched to unit %. Next it rebuilds the row's constant
        /// table. Last, it re-runs all calculation formulas when area, type or grade changed.
        /// </summary>
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            int colFixed = grid.Cols.Fixed;
            decimal price = 0;
            bool b = true;
            if (e.Col == colFixed + PrjManualCols.isbyhand)
            {
                try
                {
                    // A value that cannot be parsed counts as true, so nothing is copied into
                    // Price.
                    b = bool.Parse(grid[e.Row, e.Col].ToString());
                }
                catch (Exception ex)
                {
                    b = true;
                }
                if (!b)	//false 则更新
                {
                    // When hand entry is turned off, Price is copied from the price line of the
                    // calculation grid. If that grid has no data rows, or the value cannot be
                    // parsed, Price becomes 0.
                    BaseGrid manualCalGrid = TheModule.m_PrjManualCal.TheGrid;
                    if (0 >= manualCalGrid.Rows.Count - manualCalGrid.Rows.Fixed)
                        price = 0;
                    else
                    {
                        try
                        {
                            price = decimal.Parse(manualCalGrid[getselectRow(manualCalGrid), manualCalGrid.Cols.Fixed + PrjManualCalCols.ColPrice].ToString());
                        }
                        catch (Exception ex)
                        {
                            price = 0;
                        }
                    }
                    grid[e.Row, colFixed + PrjManualCols.Price, true] = price;
                }
            }
            if (e.Col == colFixed + PrjManualCols.Unit)
            {
                object unitVal = grid[e.Row, colFixed + PrjManualCols.Unit];
                object gljCodeVal = grid[e.Row, colFixed + PrjManualCols.GljCode];
                // Switching the unit to % deletes every PriceManualCAL line for this code. It
                // marks the row as hand-entered with Price 0, then reloads the calculation grid's
                // data.
                if ("%".Equals(unitVal))
                {
                    StringBuilder builder = new StringBuilder();
                    builder.Append("delete PriceManualCAL where GljCode='{0}'");
                    string sql = string.Format(builder.ToString(), QuoteSql(gljCodeVal));
                    grid[e.Row, colFixed + PrjManualCols.isbyhand, true] = 1;
                    grid[e.Row, colFixed + PrjManualCols.Price, true] = 0;
                    TheModule.ExecuteNonQuery(CommandType.Text, sql);
                    TheModule.m_PrjManualCal.TheGrid.UpdateData(true, null, null);
                }
            }
            // This runs after every edit, so the constant table reflects the row's current grade,
            // area and type before the formula refresh below.
            RefreshManualOption();
            //修改处理
            if (
                e.Col == colFixed + PrjManualCols.AreaKind ||
                         e.Col == colFixed + PrjManualCols.EngineeType ||
                          e.Col == colFixed + PrjManualCols.Grade)
            { 
            //手算所有的计算项目刷新。
                BaseTree manualCalGrid =(BaseTree) TheModule.m_PrjManualCal.TheGrid;
                // Each row of the calculation tree, from its first non-fixed row to the end, goes
                // through FormulaChanged.
                int rootRow = manualCalGrid.Rows.Fixed;
                for (int i = rootRow; i < manualCalGrid.Rows.Count; i++)
                {
                    manualCalGrid.PrjDataAccess.TheModule.m_PrjManualCal.FormulaChanged(manualCalGrid, i);
                }
            }

        }


        /// <summary>
        /// Scans from row index 1 and returns the first row whose ColIsPrice cell parses as true.
        /// If none does, it returns 1; if a cell fails to parse, the scan stops and also returns 1.
        /// Example: false at rows 1 and 2 and true at row 3 gives 3, while a null cell at row 2
        /// gives 1.
        /// </summary>
        private int getselectRow(BaseGrid grid)
        { 
             int row = 1; //根结点一定是第二行[0], [1] (0-based)
            bool b=false;
            for (int i = 1; i < grid.Rows.Count; i++)
            {
                try
                {
                    b = bool.Parse(grid[i, grid.Cols.Fixed + PrjManualCalCols.ColIsPrice].ToString());
                }
                catch (Exception ex)
                {
                    return 1;//根行作缺省返回值
                }
                if (b)
                {
                    row = i;
                    break;
                }
            }
            return row;
        }

        private void TheGrid_RowColChange(object sender, EventArgs e)
        {
            RefreshManualOption();
        }

        /// <summary>
        /// Parses grade, area and engineering type from the current row, builds a ManualConst from
        /// them, and stores its ConstTable in that row's UserData. Any failure, such as an empty
        /// cell, is swallowed and leaves UserData as it was.
        /// </summary>
        private void RefreshManualOption()
        {
            try
            {   //修改时未保存，此时UserData为null,抛出异常
                int grade = int.Parse(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjManualCols.Grade].ToString());
                int area = int.Parse(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjManualCols.AreaKind].ToString());
                int etype = int.Parse(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjManualCols.EngineeType].ToString());
                ManualConst constTable = new ManualConst(TheModule, grade, area, etype);
                TheGrid.Rows[TheGrid.Row].UserData = constTable.ConstTable;
            }
            catch (Exception ex)
            {
            }
            finally
            {
            }
        }

        /// <summary>
        /// After the base insert, makes current the first grid row whose GljCode equals the
        /// inserted row's code. Equals on the boxed strings compares their text.
        /// </summary>
        public override void OnAfterInsertRow(BaseGrid grid, DataRow row)
        {
            base.OnAfterInsertRow(grid, row);
            object gljCode = row[PrjManualCols.GljCode];
            foreach (Row gRow in TheGrid.Rows)
            {
                object val = gRow[TheGrid.ColFixed + PrjManualCols.GljCode];
                if (gljCode.Equals(val))
                {
                    TheGrid.Row = gRow.Index;
                    break;
                }
            }
        }

        /// <summary>
        /// Makes each grid row current in turn, starting at index 0, and for each one re-runs
        /// FormulaChanged on every data row of the calculation tree. The cost multiplies: 5 rows
        /// here and 20 calculation rows give 100 calls.
        /// </summary>
        public void CalaclateAllPrice()
        {
            for(int i=0;i<this.TheGrid.Rows.Count;i++)
            {
                TheGrid.Row=i;
                BaseTree manualCalGrid = (BaseTree)TheModule.m_PrjManualCal.TheGrid;
                int rootRow = manualCalGrid.Rows.Fixed;
                for (int j = rootRow; j < manualCalGrid.Rows.Count; j++)
                {
                    manualCalGrid.PrjDataAccess.TheModule.m_PrjManualCal.FormulaChanged(manualCalGrid, j);
                }
            }
        }

        /// <summary>
        /// Opens ManualSelectType and returns unchanged on cancel. On OK, it writes the chosen area
        /// and engineering type into each data row except rows with unit 元, % or 元/人年, or with code
        /// A5000. It then recalculates everything. If an exception occurs in the loop, for example
        /// from a null cell, the remaining rows are skipped, but the recalculation still runs.
        /// </summary>
        public void setTypArea_Click(object sender, ClickEventArgs e)
        {
            ManualSelectType typAreaForm = new ManualSelectType(TheModule);

            typAreaForm.ShowDialog();
            if (!typAreaForm._isOK)
            {
                return;
            }
            try
            {
                for (int i = this.TheGrid.Rows.Fixed; i < TheGrid.Rows.Count; i++)
                {
                    string sUnit = TheGrid[i, TheGrid.ColFixed + PrjManualCols.Unit].ToString().Trim();
                    string sGljCode = TheGrid[i, TheGrid.ColFixed + PrjManualCols.GljCode].ToString().Trim();

                    if (!sUnit.Equals("元") && !sUnit.Equals("%") &&!sUnit.Equals("元/人年") && !sGljCode.Equals("A5000"))
                    {
                        TheGrid[i, TheGrid.ColFixed + PrjManualCols.AreaKind, true] = typAreaForm._areaType;
                        TheGrid[i, TheGrid.ColFixed + PrjManualCols.EngineeType, true] = typAreaForm._Etype;                        
                    }
                }                
            }
            catch (Exception ex)
            {
            }

            CalaclateAllPrice();
        }
        #region 复制和粘贴
        #region 水污染手算
        /// <summary>
        /// Packs the selection into a DataSet. Table 0 holds copies of the selected item rows, and
        /// table 1 holds the PriceManualCAL lines whose GLjCode matches any of them. If no rows
        /// were copied, copyToData keeps whatever the base call set.
        /// </summary>
        public override void CopyTo(ref object copyToData)
        {
            base.CopyTo(ref copyToData);
            DataSet ds = new DataSet();
            DataTable modifiedTable = TheDataTable.Clone();
            ArrayList rows = new ArrayList();
            for (int i = TheGrid.Selection.TopRow; i <= TheGrid.Selection.BottomRow; i++)
            {
                DataRowView rowView = (DataRowView)TheGrid.Rows[i].DataSource;
                modifiedTable.ImportRow(rowView.Row);
            }
            if (modifiedTable.Rows.Count <= 0)
                return;
            StringBuilder builder = new StringBuilder();
            builder.Append("SELECT TreeID, TreeCode, GLjCode, UserCode, Name, Unit, Formula,CalBase,Price,IsPrice,Memo FROM PriceManualCAL ");
            // 'Unknown' starts the IN list so that each code can be appended with a leading comma.
            // Example: codes A0001 and A0002 give in('Unknown','A0001','A0002').
            builder.Append("where GLjCode in('Unknown'");
            foreach (DataRow row in modifiedTable.Rows)
            {
                object a = row[PrjManualCols.GljCode];
                builder.Append(",'" + QuoteSql(a) + "'");
            }
            builder.Append(")");
            string sql = builder.ToString();
            DataSet dsManualcal = null;
            dsManualcal = TheModule.ExecuteDataset(CommandType.Text, sql);
            // ImportRow keeps each source row's state; AcceptChanges resets the copies to
            // Unchanged.
            modifiedTable.AcceptChanges();
            ds.Tables.Add(modifiedTable);
            if (dsManualcal.Tables.Count > 0)
            {
                DataTable tmp = dsManualcal.Tables[0];
                // A DataTable can belong to only one DataSet, so it is removed from the query
                // result before being added to ds.
                dsManualcal.Tables.Remove(tmp);
                ds.Tables.Add(tmp);
            }
            copyToData = ds;
        }

        /// <summary>
        /// Expects the layout built by CopyTo: items in table 0 and detail lines in table 1. It
        /// does nothing if there are fewer than two tables or no item rows.
        /// </summary>
        public override void PasteFrom(DataSet dt)
        {
            base.PasteFrom(dt);
            if (dt.Tables.Count < 2)
                return;
            if (dt.Tables[0].Rows.Count <= 0)
                return;
            foreach (DataRow row in dt.Tables[0].Rows)
            {
                object oldCode = row[PrjManualCols.GljCode];
                // Each pasted item keeps its code with _复制 appended, so A0042 becomes A0042_复制. It
                // is saved as an added, deletable row.
                row[PrjManualCols.GljCode] = row[PrjManualCols.GljCode] + "_复制";
                row[PrjManualCols.AllowDelete] = true;
                UpdateData(true, row, DataRowState.Added);
                // The copied calculation details are written under the pasted row's new code.
                DataRow[] mcdrs = dt.Tables[1].Select("GLjCode='" + QuoteSql(oldCode) + "'");
                foreach (DataRow rx in mcdrs)
                {
                    rx[PrjManualCalCols.ColGLjCode] = row[PrjManualCols.GljCode];
                    SqlCommand insertCmd = TheModule.m_PrjManualCal.Get_InsertCommand(rx);
                    // Each detail line is inserted at once, one command per line.
                    insertCmd.ExecuteNonQuery();
                }
            }
        }
        #endregion

        #endregion
        /// <summary>
        /// Shows ImportPre. For each ticked option, it writes DataSet tables 2–7 to the base, area,
        /// auxiliary, append, other and foundation tables, in the order ExportFile produces them,
        /// and then table 0 with its table 1 details to the item list. It returns true whether or
        /// not the dialog was confirmed.
        /// </summary>
        public override bool ImportFile(int RationSort, int VerInfo, DataSet dt, int ImportOption)
        {
            ImportPre pre = new ImportPre();
            if (pre.ShowDialog() == DialogResult.OK)
            {
                #region ManualBase
                string format = "UPDATE [PriceManualBase] SET [Name] = @Name, [Unit] = @Unit, [Hinge] = @Hinge, [WaterAndRiver] = @WaterAndRiver WHERE [GljCode] = @GljCode";
                object errMsg = null;
                
                if (pre.CheckManualBase.Checked)
                {
                    SqlCommand cmd = new SqlCommand();
                    cmd.CommandType = CommandType.Text;
                    cmd.Connection = TheModule.Connection;
                    cmd.CommandText = format;
                    // One command is reused for all rows, with its parameters cleared each time.
                    // It is passed in all three ImportRecord slots, and ImportOption and errMsg
                    // carry over from row to row by reference.
                    foreach (DataRow r in dt.Tables[2].Rows)
                    {
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@GljCode", Convert.ToString(r["GljCode"]));
                        cmd.Parameters.AddWithValue("@Name", Convert.ToString(r["Name"]));
                        cmd.Parameters.AddWithValue("@Unit", Convert.ToString(r["Unit"]));
                        cmd.Parameters.AddWithValue("@Hinge", r["Hinge"]);
                        cmd.Parameters.AddWithValue("@WaterAndRiver", r["WaterAndRiver"]);
                        ImportExportFunction.ImportRecord(cmd, cmd, cmd, ref ImportOption, ref errMsg);
                    }
                }
                #endregion

                // Area rows are matched by AreaName, and only AreaQuotiety is written.
                format = "UPDATE [PriceManualArea] SET [AreaQuotiety]=@AreaQuotiety WHERE [AreaName]=@AreaName";
                if (pre.CheckManualArea.Checked)
                {
                    SqlCommand cmd = new SqlCommand();
                    cmd.CommandType = CommandType.Text;
                    cmd.Connection = TheModule.Connection;
                    cmd.CommandText = format;
                    foreach (DataRow r in dt.Tables[3].Rows)
                    {
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@AreaName", Convert.ToString(r["AreaName"]));
                        cmd.Parameters.AddWithValue("@AreaQuotiety", r["AreaQuotiety"]);
                        ImportExportFunction.ImportRecord(cmd, cmd, cmd, ref ImportOption, ref errMsg);
                    }
                }

                // Auxiliary rows are matched by Item.
                format = "UPDATE [PriceManualAuxiliary] SET [Hinge]=@Hinge, [WaterAndRiver]=@WaterAndRiver WHERE [Item]=@Item";
                if (pre.CheckManualAuxiliary.Checked)
                {
                    SqlCommand cmd = new SqlCommand();
                    cmd.CommandType = CommandType.Text;
                    cmd.Connection = TheModule.Connection;
                    cmd.CommandText = format;
                    foreach (DataRow r in dt.Tables[4].Rows)
                    {
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Item", Convert.ToString(r["Item"]));
                        cmd.Parameters.AddWithValue("@Hinge", r["Hinge"]);
                        cmd.Parameters.AddWithValue("@WaterAndRiver", r["WaterAndRiver"]);
                        ImportExportFunction.ImportRecord(cmd, cmd, cmd, ref ImportOption, ref errMsg);
                    }
                }

                // Append rows are matched by Item and take GzAndAdvance and Cj.
                format = "UPDATE [PriceManualAppend] SET [GzAndAdvance]=@GzAndAdvance, [Cj]=@Cj WHERE [Item]=@Item";
                if (pre.CheckManualAuxiliary.Checked)
                {
                    SqlCommand cmd = new SqlCommand();
                    cmd.CommandType = CommandType.Text;
                    cmd.Connection = TheModule.Connection;
                    cmd.CommandText = format;
                    foreach (DataRow r in dt.Tables[5].Rows)
                    {
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Item", Convert.ToString(r["Item"]));
                        cmd.Parameters.AddWithValue("@GzAndAdvance", r["GzAndAdvance"]);
                        cmd.Parameters.AddWithValue("@Cj", r["Cj"]);
                        ImportExportFunction.ImportRecord(cmd, cmd, cmd, ref ImportOption, ref errMsg);
                    }
                }

                // Other rows are matched by Name and take value.
                format = "UPDATE [PriceManualOther] SET [value]=@value WHERE [Name]=@Name";
                if (pre.CheckManualAuxiliary.Checked)
                {
                    SqlCommand cmd = new SqlCommand();
                    cmd.CommandType = CommandType.Text;
                    cmd.Connection = TheModule.Connection;
                    cmd.CommandText = format;
                    foreach (DataRow r in dt.Tables[6].Rows)
                    {
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Name", Convert.ToString(r["Name"]));
                        cmd.Parameters.AddWithValue("@value", r["value"]);
                        ImportExportFunction.ImportRecord(cmd, cmd, cmd, ref ImportOption, ref errMsg);
                    }
                }

                format = "INSERT INTO [PriceManulCalFoundation] ([TreeCode], [GLjCode], [UserCode], [Name], [Unit], [Formula], [Price], [IsPrice], [Memo]) VALUES  (@TreeCode,@GLjCode,@UserCode,@Name,@Unit,@Formula,@Price,@IsPrice,@Memo)";
                if (pre.CheckManualAuxiliary.Checked)
                {
                    SqlCommand cmd = new SqlCommand();
                    cmd.CommandType = CommandType.Text;
                    cmd.Connection = TheModule.Connection;
                    // The foundation table is emptied first, then refilled from table 7, with only
                    // an insert command given to ImportRecord.
                    cmd.CommandText = "DELETE FROM [PriceManulCalFoundation]";
                    cmd.ExecuteNonQuery();
                    cmd.CommandText = format;
                    foreach (DataRow r in dt.Tables[7].Rows)
                    {
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@TreeCode", Convert.ToString(r["TreeCode"]));
                        cmd.Parameters.AddWithValue("@GLjCode", Convert.ToString(r["GLjCode"]));
                        cmd.Parameters.AddWithValue("@UserCode", Convert.ToString(r["UserCode"]));
                        cmd.Parameters.AddWithValue("@Name", Convert.ToString(r["Name"]));
                        cmd.Parameters.AddWithValue("@Unit", Convert.ToString(r["Unit"]));
                        cmd.Parameters.AddWithValue("@Formula", Convert.ToString(r["Formula"]));
                        cmd.Parameters.AddWithValue("@Price", r["Price"]);
                        // IsPrice becomes 0 only when the value is the boolean false. Anything
                        // else, including DBNull or the integer 0, becomes 1.
                        cmd.Parameters.AddWithValue("@IsPrice", r["IsPrice"].Equals(false) ? 0 : 1);
                        cmd.Parameters.AddWithValue("@Memo", Convert.ToString(r["Memo"]));
                        ImportExportFunction.ImportRecord(cmd, null, null, ref ImportOption, ref errMsg);
                    }
                }

                if (pre.CheckManual.Checked)
                {
                    DataTable mTable = dt.Tables[0];
                    foreach (DataRow r in mTable.Rows)
                    {
                        //以防止修改了原表
                        DataRow insertRow = mTable.NewRow();
                        for (int i = 0; i < r.ItemArray.Length; i++)
                            insertRow[i] = r[i];

                        // Update and insert commands are built from the row as read. The row then
                        // gets a fresh automatic code and AllowDelete, and a third insert is built
                        // for the new-record case.
                        SqlCommand updateCmd = Get_UpdateCommand(insertRow);
                        SqlCommand insertCmd = Get_InsertCommand(insertRow);
                        insertRow[PrjManualCols.GljCode] = getAutoGljCode();
                        insertRow[PrjManualCols.AllowDelete] = 1;
                        SqlCommand insertNewCmd = Get_InsertCommand(insertRow);
                        // result records which action ImportRecord took, and the detail handling
                        // below depends on it.
                        int result = ImportExportFunction.ImportRecord(insertCmd, updateCmd, insertNewCmd, ref ImportOption, ref errMsg);
                        if (pre.CheckManualCal.Checked)
                        {
                            // Skipped items keep their existing detail lines untouched.
                            if (result == ImportAction.Skip)
                            {
                                continue;
                            }
                            else
                            {
                                string delSql = "delete PriceManualCAL where GljCode='{0}'";
                                object val = null;
                                // Details go under the new code when the item was added as new,
                                // otherwise under its original code. Existing lines under that
                                // code are deleted first.
                                if (result == ImportAction.New)
                                    val = insertRow[PrjManualCols.GljCode];
                                else
                                    val = r[PrjManualCols.GljCode];
                                delSql = string.Format(delSql, QuoteSql(val));
                                TheModule.ExecuteNonQuery(CommandType.Text, delSql);

                                // Details are looked up in table 1 by the original code. Each is
                                // copied into a detached row, retargeted to the chosen code, and
                                // passed to ImportRecord without a delete command.
                                DataRow[] mcdrs = dt.Tables[1].Select("GLjCode='" + QuoteSql(r[PrjManualCols.GljCode]) + "'");
                                foreach (DataRow rx in mcdrs)
                                {
                                    //以防止修改了原表
                                    DataRow xrow = dt.Tables[1].NewRow();
                                    for (int i = 0; i < rx.ItemArray.Length; i++)
                                        xrow[i] = rx[i];
                                    xrow[PrjManualCalCols.ColGLjCode] = val;
                                    updateCmd = TheModule.m_PrjManualCal.Get_UpdateCommand(xrow);
                                    insertCmd = TheModule.m_PrjManualCal.Get_InsertCommand(xrow);
                                    SqlCommand deleteCmd = null;
                                    ImportExportFunction.ImportRecord(insertCmd, updateCmd, deleteCmd, ref ImportOption);
                                }
                                // mcdrs is a separate array, so the handled rows can be removed
                                // from table 1 here. A later item with the same original code then
                                // finds no details.
                                foreach (DataRow rx in mcdrs)
                                    dt.Tables[1].Rows.Remove(rx);
                            }
                        }
                    }
                }

            }
            return true;
        }

        /// <summary>
        /// Reads eight result sets from exportDb, or from the current database when exportDb is
        /// null or blank, in the table order ImportFile expects.
        /// </summary>
        public override DataSet ExportFile(string exportDb)
        {
            string preDb = TheModule.Connection.Database;
            try
            {
                string sql = "{0}.dbo.GS_Manual_Select;" +
                    "SELECT * FROM {0}.dbo.PriceManualCAL;" +
                    "SELECT * FROM {0}.dbo.PriceManualBase;" +
                    "SELECT * FROM {0}.dbo.PriceManualArea;" +
                    "SELECT * FROM {0}.dbo.PriceManualAuxiliary;" +
                    "SELECT * FROM {0}.dbo.PriceManualAppend;" +
                    "SELECT * FROM {0}.dbo.PriceManualOther;" +
                    "SELECT * FROM {0}.dbo.PriceManulCalFoundation";
                string db = "";
                if (exportDb != null && exportDb.Trim().Length > 0)
                    db = exportDb;
                else
                    db = TheModule.Connection.Database;
                // The database name is bracket-quoted with ] doubled, so ab]c becomes [ab]]c].
                sql = string.Format(sql, "[" + db.Replace("]", "]]") + "]");
                DataSet ds = TheModule.ExecuteDataset(CommandType.Text, sql);
                // Links items to their PriceManualCAL lines by GljCode. Adding the relation
                // creates a foreign-key constraint by default, so it throws if a detail line's
                // code has no matching item.
                ds.Relations.Add("RManual_ManualCal", ds.Tables[0].Columns[PrjManualCols.GljCode], ds.Tables[1].Columns[PrjManualCalCols.ColGLjCode]);

                // Every exported item is marked deletable in the returned data.
                foreach (DataRow r in ds.Tables[0].Rows)                
                    r[PrjManualCols.AllowDelete] = 1;

                return ds;
            }
            finally
            {
            }

        }
    }
    #endregion

}
