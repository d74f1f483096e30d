/*
 * Backs the detail grid of a three-level price editor: each detail row is one labour, material or
 * machine item under a ration, and each ration sits under an engineering price row. Rows are
 * loaded, inserted, updated and deleted through stored procedures, and the selected ration reloads
 * the grid whenever it changes. Editing, drawing and click handlers keep a row's adjusted quantity
 * and formula in step and open pickers for team, assort and semi items. Every change that matters
 * then recomputes the parent price: base totals come from a stored procedure, fee formulas are
 * evaluated recursively, and the result is saved to ProjPrice and shown in the top grid. The
 * isReplace flag is shared between ReplaceRow and MapCustRow2C1Row and is set only for the length
 * of one mapping call.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Collections;
using System.Diagnostics;
using C1.Win.C1Command;
using C1.Win.C1FlexGrid;

using WaterCost.Ixtator;
using WaterCost.Ixtator.Dialog.DlgInsertDetail;
using WaterCost.Ixtator.Dialog;

using FlexMultiColumnDropDown;
using Business.Static;
using UI;
using VbLibrary;
using CustomFormula;
using Business.Dialog.EngineePrice;
using Business.Function;
using System.Diagnostics;

namespace Business.EngineePrice
{
    /// <summary>
    /// TheGrid is the detail grid. TheGrid.ParentGrid is the ration grid and
    /// TheGrid.ParentGrid.ParentGrid is the price grid, and handlers reach up through these links
    /// to read AllowEdit flags and to pick which price row to recompute.
    /// </summary>
    public class PrjRationDetail : PrjDataAccess
    {
        /// <summary>
        /// True only while ReplaceRow calls MapCustRow2C1Row, so the mapping leaves the row's old
        /// amount, new amount and formula alone instead of resetting them from the chosen item.
        /// </summary>
        bool isReplace = false;
        public PrjPrice ThePrice = null;
        public PrjRationDetail()
            : base()
        {
            // Pipe-separated captions for the sixteen data columns; the PrjRationFetailCols
            // offsets used below are added to the grid's fixed-column count to address these
            // columns.
            GridCaption = "SmallOrder|GljId|代号|名称|单位|预算单价|基价|定额数量|调整公式|计算数量|FeeRate|CalState|备注|类型|Team|RationID";
            m_ColIdex = new ColIdexs();
            // Marks GljId as the identifier column for this data access.
            m_ColIdex.ID = PrjRationFetailCols.GljId;
        }
        public override int DataColFrozen
        {
            get { return 3; }
        }
        /// <summary>
        /// The four Get_*Command overrides all work the same way: a stored-procedure command on
        /// m_Connection whose parameters are built from row by ParameterDefine. The command is
        /// returned unexecuted, so the caller runs it.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_ProjRationDetail_SelectAllWRationIDLogic";
            //ParameterDefine使用
            SqlParameter[] pars = Business.Static.ParameterDefine.get_SELECT_PriceRationDetail(row);
            for (int i = 0; i < pars.Length; i++)
                cmd.Parameters.Add(pars[i]);
            return cmd;
        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand(); cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure; cmd.CommandText = "GS_ProjRationDetail_Update";
            SqlParameter[] pars = Business.Static.ParameterDefine.get_UPDATE_PriceRationDetail(row);
            for (int i = 0; i < pars.Length; i++)
                cmd.Parameters.Add(pars[i]);
            return cmd;
        }
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand(); cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_ProjRationDetail_Delete";
            SqlParameter[] pars = Business.Static.ParameterDefine.get_DELETE_PriceRationDetail(row);
            for (int i = 0; i < pars.Length; i++)
                cmd.Parameters.Add(pars[i]);
            return cmd;
        }
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand(); cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_ProjRationDetail_Insert";
            SqlParameter[] pars = Business.Static.ParameterDefine.get_INSERT_PriceRationDetail(row);
            for (int i = 0; i < pars.Length; i++)
                cmd.Parameters.Add(pars[i]);
            return cmd;
        }
        /// <summary>
        /// Reloads this grid for the ration selected in the ration grid. It also stores that
        /// ration's AllowEdit flag in theGrid.UserData, which OnBeforeDelete, OnBeforeEdit and
        /// OnAfterAddButtonClicked cast to bool as their edit gate.
        /// </summary>
        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            PrjPriceRation thePriceRation = (PrjPriceRation)TheGrid.ParentGrid.PrjDataAccess;
            // Reloading is skipped while the ration data access has FiredChildWhenSelChanded
            // turned off.
            if (!thePriceRation.FiredChildWhenSelChanded) return;
            if (grid == null) return;
            // A header row or an index past the end would make the cell reads below fail, so both
            // are rejected first.
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count) return;
            // Despite the variable name, the value read is the ration's RationID, which is the key
            // the detail rows are loaded by.
            object gljCode = grid[grid.Row, grid.Cols.Fixed + PrjPriceRationCols.RationID];
            theGrid.UpdateData(true, gljCode, null);
            bool allowEdit = (bool)grid[grid.Row, grid.Cols.Fixed + PrjPriceRationCols.AllowEdit];
            theGrid.UserData = allowEdit;
            
        }
        #region Event Handler

        /// <summary>
        /// Deletion is refused whenever the selected ration does not allow editing.
        /// </summary>
        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            if(!(bool)grid.UserData) canDelete = false;
        }
        /// <summary>
        /// The rules run in order and later ones can undo earlier ones. The UserData gate returns
        /// first. Next, every column outside a short list is cancelled. Finally the type column and
        /// team names are switched back on by setting Cancel to false.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            try
            {
                if (!(bool)grid.UserData)
                {
                    e.Cancel = true;//不操作
                    return;
                }
                // Only the adjustment formula, calculated quantity, memo and unit columns are
                // editable by default.
                if (e.Col != grid.Cols.Fixed + PrjRationFetailCols.ChangeFormula &&
                    e.Col != grid.Cols.Fixed + PrjRationFetailCols.NewAmount &&
                    e.Col != grid.Cols.Fixed + PrjRationFetailCols.Memo &&
                    e.Col != grid.Cols.Fixed + PrjRationFetailCols.Unit)
                    e.Cancel = true;

                // For the type column the data map is chosen from the cell's current value.
                // Because DataMap belongs to the whole column, the chosen map stays in place for
                // other rows until it is changed again.
                if (e.Col == grid.Cols.Fixed + PrjRationFetailCols.GljSort)
                {
                    // Material and not-fee material rows may only switch between the material
                    // types, so they get the material map.
                    if (grid[e.Row, e.Col].Equals(FetchFeeType.Material) ||grid[e.Row, e.Col].Equals(FetchFeeType.NotFeeMaterial))
                    { 
                        grid.Cols[grid.Cols.Fixed + PrjRationFetailCols.GljSort].DataMap = FetchFeeType.GljTypeMaterialMaskDic;
                        e.Cancel = false;
                    }
                    // A type not found in GljTypeMaskDic, or a SubPrice, Append or BaseRation
                    // type, gets the full map. This check runs after the material one, so the full
                    // map wins when both match.
                    if (FetchFeeType.GljTypeMaskDic[grid[e.Row, e.Col]] == null || GljType.SubPrice.Equals(grid[e.Row, e.Col]) || GljType.Append.Equals(grid[e.Row, e.Col]) || GljType.BaseRation.Equals(grid[e.Row, e.Col]))
                    {
                        grid.Cols[grid.Cols.Fixed + PrjRationFetailCols.GljSort].DataMap = FetchFeeType.GljTypeAllMaskDic;
                        e.Cancel = false;
                    }
                    
                }
                // A row with a non-empty Team is a team row, and its Name cell stays editable even
                // though the default rule above cancelled it.
                if (grid[e.Row, grid.Cols.Fixed + PrjRationFetailCols.Team].ToString().Trim().Length > 0 && e.Col == grid.Cols.Fixed + PrjRationFetailCols.Name) e.Cancel = false;
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }
        /// <summary>
        /// Sets the type column's starting map and alignment before the grid is shown. OnBeforeEdit
        /// may later replace the map per edited cell.
        /// </summary>
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            grid.Cols[grid.Cols.Fixed + PrjRationFetailCols.GljSort].DataMap = FetchFeeType.GljTypeMaterialMaskDic;
            grid.Cols[grid.Cols.Fixed + PrjRationFetailCols.GljSort].TextAlign = TextAlignEnum.LeftCenter;
        }

        /// <summary>
        /// Classifies the row once (team row, concrete or mortar, CHNT code, Q code, semi,
        /// material) and then overrides the cell's text and image. The red arrow is drawn on the
        /// Name cell of exactly the kinds of rows for which OnCellClick opens a picker. Any failure
        /// is caught, and the cell keeps its default drawing.
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                if (e.Row < grid.Rows.Fixed || e.Col < grid.Cols.Fixed || grid.DataSource == null) return;
                if (e.Row >= grid.Rows.Count) return;
                // Requires each grid row to be bound to a DataRowView, which holds when the grid
                // is bound to a DataTable's view.
                DataRow dr = ((DataRowView)(grid.Rows[e.Row].DataSource)).Row;
                bool isAppend = dr[PrjRationFetailCols.Team].ToString().Trim().Length > 0;
                // A team row whose CalState is false still needs a team. Its Name cell shows the
                // select-team prompt and its other cells are blanked.
                bool allowToEdit = isAppend && !(bool)dr[PrjRationFetailCols.CalState];
                bool isConcrete = "混凝土".Equals(dr[PrjRationFetailCols.Name].ToString().Trim()) || dr[PrjRationFetailCols.Name].ToString().Trim().EndsWith("砂浆");
                bool isChainhuan = dr[PrjRationFetailCols.GljCode].ToString().Trim().StartsWith("CHNT");
                bool isQiancha = dr[PrjRationFetailCols.GljCode].ToString().Trim().StartsWith("Q");
                // The type is parsed from its text, so a non-numeric type throws here and the
                // outer catch leaves the cell undecorated.
                bool isSemi = GljType.Semi == int.Parse(dr[PrjRationFetailCols.GljSort].ToString());
                bool isMeterial = GljType.Meterial == int.Parse(dr[PrjRationFetailCols.GljSort].ToString());
                if (allowToEdit)
                {
                    if (e.Col == grid.Cols.Fixed + PrjRationFetailCols.Name)
                    {
                        e.Text = Resource.Items["PLEASE_SELECT_TEAM", new object[] { dr[PrjRationFetailCols.Team].ToString() }];
                        e.Image = UIResource.ImageList.Images[UIResourceIndex.RedDownTh];
                        e.Style.ImageAlign = ImageAlignEnum.RightCenter;
                    }
                    else e.Text = "";
                }
                else
                {
                    if (e.Col == grid.Cols.Fixed + PrjRationFetailCols.Name && isAppend)
                    {
                        e.Image = UIResource.ImageList.Images[UIResourceIndex.RedDownTh];
                        e.Style.ImageAlign = ImageAlignEnum.RightCenter;
                    }
                    else if (e.Col == grid.Cols.Fixed + PrjRationFetailCols.ChangeFormula)
                    {
                        // "*1" is the neutral formula that MapCustRow2C1Row writes for new rows,
                        // so it is hidden rather than shown.
                        if (dr[PrjRationFetailCols.ChangeFormula].Equals("*1")) e.Text = "";
                    }
                    else if (e.Col == grid.Cols.Fixed + PrjRationFetailCols.Price)
                    {
                        // The price of a row whose unit is "%" is not shown.
                        if (dr[PrjRationFetailCols.Unit].Equals("%")) e.Text = "";
                    }
                }
                // For concrete or mortar material rows, every cell except Name is blanked. A later
                // block can still blank more text but cannot restore it.
                if (isMeterial)
                {
                    if (isConcrete)
                    {
                        if (e.Col == grid.Cols.Fixed + PrjRationFetailCols.Name)
                        {
                            e.Image = UIResource.ImageList.Images[UIResourceIndex.RedDownTh];
                            e.Style.ImageAlign = ImageAlignEnum.RightCenter;
                        }
                        else
                            e.Text = "";
                    }
                    else if (e.Col == grid.Cols.Fixed + PrjRationFetailCols.Name && isChainhuan)
                    {
                        e.Image = UIResource.ImageList.Images[UIResourceIndex.RedDownTh];
                        e.Style.ImageAlign = ImageAlignEnum.RightCenter;
                    }
                    else if (e.Col == grid.Cols.Fixed + PrjRationFetailCols.ChangeFormula)
                    {
                        if (dr[PrjRationFetailCols.ChangeFormula].Equals("*1")) e.Text = "";
                    }
                    else if (e.Col == grid.Cols.Fixed + PrjRationFetailCols.Price)
                    {
                        if (dr[PrjRationFetailCols.Unit].Equals("%")) e.Text = "";
                    }

                }
                // This block runs for every row, not only material rows. A Q-code row shows only
                // its Name, and a semi row gets the picker arrow.
                if (isQiancha)
                {
                    if (e.Col == grid.Cols.Fixed + PrjRationFetailCols.Name)
                    {
                        e.Image = UIResource.ImageList.Images[UIResourceIndex.RedDownTh];
                        e.Style.ImageAlign = ImageAlignEnum.RightCenter;
                    }
                    else
                        e.Text = "";
                }
                else if (e.Col == grid.Cols.Fixed + PrjRationFetailCols.Name && isSemi)
                {
                    e.Image = UIResource.ImageList.Images[UIResourceIndex.RedDownTh];
                    e.Style.ImageAlign = ImageAlignEnum.RightCenter;
                }
                else if (e.Col == grid.Cols.Fixed + PrjRationFetailCols.ChangeFormula)
                {
                    if (dr[PrjRationFetailCols.ChangeFormula].Equals("*1")) e.Text = "";
                }
                else if (e.Col == grid.Cols.Fixed + PrjRationFetailCols.Price)
                {
                    if (dr[PrjRationFetailCols.Unit].Equals("%")) e.Text = "";
                }
                // The type column shows its label from GljTypeMaskDic. If the lookup fails, the
                // cell keeps the text it already had.
                if (e.Row >= grid.Rows.Fixed && e.Col == grid.Cols.Fixed + PrjRationFetailCols.GljSort)
                {
                    try
                    {
                        e.Text = FetchFeeType.GljTypeMaskDic[grid[e.Row, e.Col]].ToString();

                    }
                    catch (System.Exception)
                    {
                        return;
                    }
                }
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// Only clicks on the Name column do anything. The row decides which modeless picker opens:
        /// team rows get the team list, concrete, mortar or CHNT material rows get the assort list,
        /// and Q-code or semi rows get the semi list. The picker's close callback then writes the
        /// choice.
        /// </summary>
        public override void OnCellClick(BaseGrid grid)
        {
            int r = grid.MouseRow, c = grid.MouseCol;
            // Clicks on the first row or first column are ignored.
            if (r < 1 || c < 1) return;
            if (grid.Rows[r].DataSource == null) return;
            if (c != grid.Cols.Fixed + PrjRationFetailCols.Name) return;
            DataRow dr = ((DataRowView)(grid.Rows[r].DataSource)).Row;
            bool isMeterial = GljType.Meterial == int.Parse(dr[PrjRationFetailCols.GljSort].ToString());
           
            if (dr[PrjRationFetailCols.Team].ToString().Trim().Length > 0)//选班组
            {

                // The parent's AllowEdit is read from the parent grid's current row.
                if (!(bool)grid.ParentGrid.ParentGrid[grid.ParentGrid.ParentGrid.Row, grid.ParentGrid.ParentGrid.Cols.Fixed + PrjPriceCols.allowEdit] &&
                    !(bool)grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjPriceRationCols.AllowEdit])
                    return;
                // A picker opens when the price row or the ration row allows editing; the check
                // above returns only when both deny it.
                int code_c = grid.Cols.Fixed + PrjRationFetailCols.GljCode;
                int id_c = grid.ColFixed + PrjRationFetailCols.GljId;
                int data_c = 1;
                // The picker is shown modeless, so the update happens later in TheWhenClosed, and
                // ReservePar hands this grid back as the callback's par argument.
                MultiColumnDropDown win = new MultiColumnDropDown(grid, GetTeamTable((object)dr), r, id_c, code_c, data_c, 10);
                win.ShowInTaskbar = false;
                win.ReservePar = (object)grid;
                win.TheWhenClosed = DoWhenClosed;
                win.Show();
            }
            else
            {
                // This branch returns after opening its picker, so a concrete, mortar or CHNT
                // material row never reaches the semi check below.
                if (isMeterial)
                {
                    if ("混凝土".Equals(dr[PrjRationFetailCols.Name].ToString().Trim()) || dr[PrjRationFetailCols.Name].ToString().Trim().EndsWith("砂浆") || dr[PrjRationFetailCols.GljCode].ToString().Trim().StartsWith("CHNT"))
                    {
                        if (!(bool)grid.ParentGrid.ParentGrid[grid.ParentGrid.ParentGrid.Row, grid.ParentGrid.ParentGrid.Cols.Fixed + PrjPriceCols.allowEdit] &&
                            !(bool)grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjPriceRationCols.AllowEdit])
                            return;
                        int code_c = grid.Cols.Fixed + PrjRationFetailCols.GljCode;
                        int id_c = grid.ColFixed + PrjRationFetailCols.GljId;
                        int data_c = 1;
                        MultiColumnDropDown win = new MultiColumnDropDown(grid, GetAssortTable(), r, id_c, code_c, data_c, 10);
                        win.ShowInTaskbar = false;
                        win.ReservePar = (object)grid;
                        win.TheWhenClosed = DoAssortWhenClosed;
                        win.Show();
                        return;
                    }
                }
                // This also catches material rows that failed the concrete test above, provided
                // their code starts with "Q" or their type is semi.
                if (dr[PrjRationFetailCols.GljCode].ToString().Trim().StartsWith("Q") || GljType.Semi == int.Parse( dr[PrjRationFetailCols.GljSort].ToString()))
                {
                    if (!(bool)grid.ParentGrid.ParentGrid[grid.ParentGrid.ParentGrid.Row, grid.ParentGrid.ParentGrid.Cols.Fixed + PrjPriceCols.allowEdit] &&
                        !(bool)grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjPriceRationCols.AllowEdit])
                        return;
                    int code_c = grid.Cols.Fixed + PrjRationFetailCols.GljCode;
                    int id_c = grid.ColFixed + PrjRationFetailCols.GljId;
                    int data_c = 1;
                    MultiColumnDropDown win = new MultiColumnDropDown(grid, GetSemiTable(), r, id_c, code_c, data_c, 10);
                    win.ShowInTaskbar = false;
                    win.ReservePar = (object)grid;
                    win.TheWhenClosed = DoSemiWhenClosed;
                    win.Show();
                }
            }

        }
        /// <summary>
        /// After a row is inserted the grid is reloaded and the price of the current price-grid row
        /// is recomputed, so the new item counts in the total at once.
        /// </summary>
        public override void OnAfterInsertRow(BaseGrid grid, DataRow row)
        {
            grid.UpdateData(true, null, null);
            CalcluteEngineePrice(this.TheGrid.ParentGrid.ParentGrid.Row);
        }
        /// <summary>
        /// Returns the items chosen in the add dialog, or null when editing is off, no ration row
        /// is selected, or the dialog is cancelled. batchAdd is set to true before any early
        /// return, and GljCode comes back as the ration's RationID.
        /// </summary>
        public override DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd, ref string GljCode)
        {
            try
            {
                batchAdd = true;
                if (!(bool)grid.UserData) return null;
                if (grid.ParentGrid.Row < grid.ParentGrid.Rows.Fixed || grid.ParentGrid.Row > grid.ParentGrid.Rows.Count) return null;
                GljCode = grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjPriceRationCols.RationID].ToString();
                // TheDialog is one shared dialog instance, so every setting it needs is written
                // again before each show.
                DlgInsertDetail dlg = DlgInsertDetail.TheDialog;
                dlg.Name = "添加人材机";
                dlg.PageVisible = ShowPageFlag.Manual | ShowPageFlag.Machine | ShowPageFlag.Meterial | ShowPageFlag.Assort | ShowPageFlag.Semi;
                // Points the dialog at ProjRationDetail, matching its RationID column against the
                // ration ID held in GljCode.
                StructForSelect select = new StructForSelect();
                {
                    select.gljCode = GljCode;
                    select.selfTableGlJcode = "RationID";
                    select.ISLike = 0;
                    select.ISZero = 1;
                    select.SelectType = 1;
                    select.SelWhere = null;
                    select.TableColGlj = "gljCode";
                    select.TableName = "ProjRationDetail";

                }
                dlg.SelectFlag = select;
                dlg.TheModule = this.TheModule;
                dlg.ShowDialog();
                if (dlg.DialogResult == DialogResult.OK)
                { 
                    return dlg.TheSelectedTable;
                }

                return null;
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
                return null;
            }
        }
        /// <summary>
        /// Copies one chosen item row into a grid row. The source column names are those of the
        /// dialog's result table, and parentGljCode becomes the RationID.
        /// </summary>
        public override void MapCustRow2C1Row(ref Row gridRow, int colFixed, DataRow _row)
        {
            try
            {
                gridRow[colFixed + PrjRationFetailCols.RationID] = _row["parentGljCode"];
                gridRow[colFixed + PrjRationFetailCols.GljCode] = _row["代号"];
                gridRow[colFixed + PrjRationFetailCols.Name] = _row["名称"];
                gridRow[colFixed + PrjRationFetailCols.Unit] = _row["单位"];
                gridRow[colFixed + PrjRationFetailCols.Price] = _row["预算单价"];
                // A missing or unparsable 基价 leaves 0 here, and the budget price is used instead.
                // For example, 基价 "0" with 预算单价 12.5 stores 12.5, while 基价 9.8 stores 9.8.
                double basePrice = 0;
                try
                { basePrice = double.Parse(_row["基价"].ToString()); }
                catch (Exception) { }
                if (Math.Abs(basePrice) < 0.0000001)
                    gridRow[colFixed + PrjRationFetailCols.LimitPrice] = _row["预算单价"];
                else
                    gridRow[colFixed + PrjRationFetailCols.LimitPrice] = _row["基价"];
                gridRow[colFixed + PrjRationFetailCols.GljSort] = _row["gljType"];
                gridRow[colFixed + PrjRationFetailCols.FeeRate] = 1;
                // A new row starts with its old amount equal to its new amount and the neutral
                // formula "*1". During a replacement these three cells are left to ReplaceRow.
                if (!isReplace)
                {
                    gridRow[colFixed + PrjRationFetailCols.OldAmount] = _row["数量"];
                    gridRow[colFixed + PrjRationFetailCols.NewAmount] = _row["数量"];
                    gridRow[colFixed + PrjRationFetailCols.ChangeFormula] = "*1";
                }
                // FeeRate 1 and CalState 0 are set on every mapping, replacement included.
                gridRow[colFixed + PrjRationFetailCols.CalState] = 0;                
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, null);
            }
        }
        /// <summary>
        /// The base class removes the rows first, then the price is recomputed without them.
        /// </summary>
        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            base.OnAfterDeleteRows(grid, row);
            CalcluteEngineePrice(this.TheGrid.ParentGrid.ParentGrid.Row);
        }
        #endregion

        #region 

        /// <summary>
        /// Keeps the calculated amount and the adjustment formula consistent with the old amount.
        /// Which side is recomputed depends on the column that changed. Edits in any other column
        /// leave both cells as they are.
        /// </summary>
        private void DoWithRowSelfAfterEdit(BaseGrid grid, int row, int col)
        {
            // Both amounts must parse as numbers; a non-numeric cell throws to the caller.
            int numOldCol = grid.ColFixed + PrjRationFetailCols.OldAmount, formularCol = grid.ColFixed + PrjRationFetailCols.ChangeFormula, numNewCol = grid.ColFixed + PrjRationFetailCols.NewAmount;
            double numOld = double.Parse(grid[row, numOldCol].ToString());
            string formular = grid[row, formularCol].ToString();
            double numNew = double.Parse(grid[row, numNewCol].ToString());
            // An edited formula is applied to the old amount. A formula that starts with an
            // operator is appended as it stands, and a bare number is treated as a multiplier.
            // With old 2.5, "1.2" gives "2.5*1.2" = 3 and "+0.5" gives "2.5+0.5" = 3.
            if (col == formularCol)
            {
                string exp = numOld.ToString();
                if (formular.StartsWith("*") || formular.StartsWith("+") || formular.StartsWith("-") || formular.StartsWith("/"))
                    exp += formular;
                else exp += ("*" + formular);
                numNew = CalcluteNormalExpress.Calclute(exp);
                grid[row, numNewCol, true] = numNew;
            }
            // An edited amount turns the formula back into a ratio rounded to 4 places. Old 3 and
            // new 4 give 1.3333, written without an operator, so the next formula edit still reads
            // it as a multiplier.
            if (col == numNewCol)
            {
                // With a zero old amount no ratio exists, so the formula becomes an addition. A
                // new amount of 4 gives "+4".
                if (Math.Abs(numOld) < 0.00000000000000000001)
                    grid[row, formularCol, true] = "+"+numNew;
                else
                {
                    double form = Math.Round((numNew / numOld), 4);
                    grid[row, formularCol, true] = form;
                }
            }
        }
        /// <summary>
        /// Runs the stored procedure sqlText for a price and, when RationID is not null, for one
        /// ration. It copies the six output totals into outPars under fixed keys and returns the
        /// first result table. The output values are read only after ExecuteDataset has finished,
        /// which is when SQL Server fills them.
        /// </summary>
        public DataTable GetRationDetailPrice(string sqlText, object PriceID, object RationID, ref Hashtable outPars)
        {
            SqlParameter priceId = new SqlParameter("@PriceId", SqlDbType.Int, 9, ParameterDirection.Input, false, ((System.Byte)(0)), ((System.Byte)(0)), "", DataRowVersion.Proposed, PriceID);
            SqlParameter ration = new SqlParameter("@PriceId", SqlDbType.Int, 9, ParameterDirection.Input, false, ((System.Byte)(0)), ((System.Byte)(0)), "", DataRowVersion.Proposed, RationID);
            // The output totals are decimals with scale 4.
            SqlParameter diffPrice = new SqlParameter("@DiffPrice", SqlDbType.Decimal, 18, ParameterDirection.Output, true, ((System.Byte)(0)), ((System.Byte)(4)), "", DataRowVersion.Proposed, null);
            SqlParameter ManualTotal = new SqlParameter("@ManualTotal", SqlDbType.Decimal, 18, ParameterDirection.Output, true, ((System.Byte)(0)), ((System.Byte)(4)), "", DataRowVersion.Proposed, null);
            SqlParameter MaterialTotal = new SqlParameter("@MaterialTotal", SqlDbType.Decimal, 18, ParameterDirection.Output, true, ((System.Byte)(0)), ((System.Byte)(4)), "", DataRowVersion.Proposed, null);
            SqlParameter MachineTotal = new SqlParameter("@MachineTotal", SqlDbType.Decimal, 18, ParameterDirection.Output, true, ((System.Byte)(0)), ((System.Byte)(4)), "", DataRowVersion.Proposed, null);
            SqlParameter OtherTotal = new SqlParameter("@OtherTotal", SqlDbType.Decimal, 18, ParameterDirection.Output, true, ((System.Byte)(0)), ((System.Byte)(4)), "", DataRowVersion.Proposed, null);
            SqlParameter NotFeeMaterial = new SqlParameter("@NotFeeMaterial", SqlDbType.Decimal, 18, ParameterDirection.Output, true, ((System.Byte)(0)), ((System.Byte)(4)), "", DataRowVersion.Proposed, null);

            SqlParameter[] pars = null;
            // With a null RationID the ration parameter is left out, so seven parameters are sent
            // instead of eight.
            if (RationID == null)
                pars = new SqlParameter[] { priceId, diffPrice,ManualTotal,MaterialTotal,MachineTotal,OtherTotal,NotFeeMaterial};
            else
                pars = new SqlParameter[] { priceId, ration, diffPrice,ManualTotal,MaterialTotal,MachineTotal,OtherTotal,NotFeeMaterial};

            DataSet ds = TheModule.ExecuteDataset(CommandType.StoredProcedure, sqlText, pars);

            outPars["DiffPrice"] = diffPrice.Value;
            outPars["ManualTotal"] = ManualTotal.Value;
            outPars["MaterialTotal"] = MaterialTotal.Value;
            outPars["MachineTotal"] = MachineTotal.Value;
            outPars["OtherTotal"] = OtherTotal.Value;
            outPars["NotFeeMaterial"] = NotFeeMaterial.Value;
            return ds.Tables[0];
        }
        /// <summary>
        /// Recomputes one price-grid row. The row is read again from ProjPrice so the calculation
        /// uses the stored FeeSortID and not the grid's copy. The result goes into the grid's Price
        /// column, and any failure is swallowed, leaving the grid unchanged.
        /// </summary>
        public void CalcluteEngineePrice(int rowOfPriceGrid)
        {
            try
            {
                BaseGrid grid = TheGrid.ParentGrid.ParentGrid;
                int row = rowOfPriceGrid;
                int priceIdxOfPriceGrid = grid.ColFixed + PrjPriceCols.PriceID;

                object priceid = grid[row, priceIdxOfPriceGrid];//主项目Price
                // The DataRow overload reads this row by PrjPriceCols positions without a
                // fixed-column offset, so the column order of this SELECT, starting with the
                // constant allowEdit, must follow those offsets. No matching PriceID makes Rows[0]
                // throw.
                string sql = "SELECT 0 as allowEdit,SmallOrder,PriceID,PriceCode,Name,Unit,Price,FeeSortID,ConstructPlan,ManualNum,MaterialNum,MachineNum,PriceSort,UserName FROM ProjPrice where PriceID=@PriceID";
                SqlParameter[] selectPars = new SqlParameter[] { new SqlParameter("@PriceID", priceid) };
                DataRow dRow = TheModule.ExecuteDataset(CommandType.Text, sql, selectPars).Tables[0].Rows[0];
                double newPrice = CalcluteEngineePrice(dRow);
                int priceIdxOfPriceGrid2 = this.TheGrid.ParentGrid.ParentGrid.ColFixed + PrjPriceCols.Price;
                this.TheGrid.ParentGrid.ParentGrid[rowOfPriceGrid, priceIdxOfPriceGrid2, true] = newPrice;

            }
            catch (System.Exception)
            {
            }
        }

        /// <summary>
        /// Computes a price from its fee scheme. It fetches the base totals, loads the scheme's fee
        /// items, adds a root entry whose formula is the scheme's CalFormula, evaluates that root
        /// and saves the result to ProjPrice. It returns 0 for a negative FeeSortID or after
        /// reporting an error, and the cursor is always restored.
        /// </summary>
        public double CalcluteEngineePrice(DataRow PriceRow)
        {
            try
            {
                try
                {
                    Cursor.Current = Cursors.WaitCursor;
                    Hashtable pars = new Hashtable();
                    int priceIdxOfPriceGrid = PrjPriceCols.PriceID;
                    object priceid = PriceRow[priceIdxOfPriceGrid];//主项目Price

                    DataTable table = GetRationDetailPrice("GS_ProjRationDetail_SelectPriceDetail", priceid, null, ref pars);
                    double ManualTotal = double.Parse(pars["ManualTotal"].ToString());
                    double MaterialTotal = double.Parse(pars["MaterialTotal"].ToString());
                    double MachineTotal = double.Parse(pars["MachineTotal"].ToString());
                    double OtherTotal = double.Parse(pars["OtherTotal"].ToString());
                    double notFeeMaterial = double.Parse(pars["NotFeeMaterial"].ToString());
                    double DiffPrice = double.Parse(pars["DiffPrice"].ToString());
                    #region 获取 取费类型及其相关 费用
                    object feeTypeId = PriceRow[PrjPriceCols.FeeSortID];
                    // The cast needs an Int32 FeeSortID. A negative ID returns 0 without touching
                    // ProjPrice, and the int overload then shows 0 in the grid.
                    if ((int)feeTypeId < 0) return 0;
                    string[] feeNames = null;
                    Hashtable fee = null;
                    this.FetchFee(feeTypeId, DiffPrice, ManualTotal, MaterialTotal, MachineTotal, OtherTotal, notFeeMaterial, ref feeNames, ref fee);

                    // The root entry gets a fixed literal name as its key and Fee 100, so its
                    // percent is 1 and its value is the CalFormula result unscaled: a formula
                    // summing fees worth 300 gives 300.
                    string sql = "select '@#$!单价%^&*' AS Name, '' AS Unit, CalFormula AS CalBase,100 as Fee from ItemFetchFeeSort where FeeSortID=@FeeSortID";
                    SqlParameter[] sortPars = new SqlParameter[] { new SqlParameter("@FeeSortID", feeTypeId) };
                    DataSet ds = TheModule.ExecuteDataset(CommandType.Text, sql, sortPars);
                    // The root is added after FetchFee, so a fee item with the same name would be
                    // replaced by it.
                    fee[ds.Tables[0].Rows[0]["Name"]] = ds.Tables[0].Rows[0];
                    double PriceCalculted = calcluteFee(ds.Tables[0].Rows[0]["Name"].ToString(), fee);
                    #endregion
                    // The computed price is saved before it is returned, so the database and the
                    // grid agree.
                    sql = "update ProjPrice set Price=@Price where PriceID=@PriceID";
                    SqlParameter[] updatePars = new SqlParameter[] { new SqlParameter("@Price", PriceCalculted), new SqlParameter("@PriceID", priceid) };
                    TheModule.ExecuteNonQuery(CommandType.Text, sql, updatePars);
                    return PriceCalculted;

                }
                catch (Exception ex)
                {
                    ExceptionFinction.HandleBaseGridExption(TheGrid, ex);
                }
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
            return 0;
        }

        /// <summary>
        /// Syncs the edited row's quantity and formula, then recomputes the price of the price
        /// grid's current row. This happens after every edit, whatever the column. A non-numeric
        /// amount throws before any of it runs, and the error is reported.
        /// </summary>
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            try
            {
                double numOld = double.Parse(grid[e.Row, grid.ColFixed + PrjRationFetailCols.OldAmount].ToString());
                string formular = grid[e.Row, grid.ColFixed + PrjRationFetailCols.ChangeFormula].ToString();
                double numNew = double.Parse(grid[e.Row, grid.ColFixed + PrjRationFetailCols.NewAmount].ToString());
                DoWithRowSelfAfterEdit(grid, e.Row, e.Col);
                Hashtable fee = new Hashtable();

                this.CalcluteEngineePrice(grid.ParentGrid.ParentGrid.Row);

            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }
        /// <summary>
        /// Loads the fee items of a scheme in TreeCode order. Each item name maps either to a base
        /// total (a double) when its CalBase is exactly one of six placeholders, or to its own
        /// DataRow for calcluteFee to evaluate later. feeNames keeps the names in load order. A
        /// duplicate name overwrites the earlier entry in fee.
        /// </summary>
        public void FetchFee(object FeeSortID, double DiffPrice, double manualConst, double materialConst, double machineConst, double OtherTotalConst, double NotFeeMaterialConst,
            ref string[] feeNames, ref Hashtable fee)
        {

            string sql = "select Name,Unit,CalBase,Fee,TreeID,TreeCode,UserCode,IsShow from dbo.ItemFetchFee where FeeSortID=@FeeSortID order by TreeCode";
            SqlParameter[] feePars = new SqlParameter[] { new SqlParameter("@FeeSortID", FeeSortID) };
            DataSet ds = TheModule.ExecuteDataset(CommandType.Text, sql, feePars);

            DataTable table = ds.Tables[0];
            feeNames = new string[table.Rows.Count];
            fee = new Hashtable();
            for (int i = 0; i < table.Rows.Count; i++)
            {
                string calBase = table.Rows[i]["CalBase"].ToString().Trim();
                feeNames[i] = table.Rows[i]["Name"].ToString();
                // Only an exact match on the trimmed CalBase takes a base total; a placeholder
                // combined with other terms falls through to the formula path.
                if (calBase.Equals("{人工费}".Trim()))
                {
                    fee[feeNames[i]] = manualConst;
                    continue;
                }
                if (calBase.Equals("{材料费}".Trim()))
                {
                    fee[feeNames[i]] = materialConst;
                    continue;
                }
                if (calBase.Equals("{机械使用费}".Trim()))
                {
                    fee[feeNames[i]] = machineConst;
                    continue;
                }
                if (calBase.Equals("{价差}".Trim()))
                {
                    fee[feeNames[i]] = DiffPrice;
                    continue;
                }
                if (calBase.Equals("{其它费用}".Trim()))
                {
                    fee[feeNames[i]] = OtherTotalConst;
                    continue;
                }
                if (calBase.Equals("{未计价装置性材料费}".Trim()))
                {
                    fee[feeNames[i]] = NotFeeMaterialConst;
                    continue;
                }
                fee[feeNames[i]] = table.Rows[i];
            }
        }

        /// <summary>
        /// Evaluates a fee by name, recursively and with memoisation. A double is returned as it
        /// is. A DataRow has its CalBase parsed into tokens, and each token is evaluated as another
        /// fee name, then combined by the parser and scaled by the row's Fee percent. A name not in
        /// the table gives a null row and throws.
        /// </summary>
        public double calcluteFee(string feeName, Hashtable fee)
        {
            if (fee[feeName] is double)
            {
                Debug.WriteLine(feeName + "======" + fee[feeName].ToString());
                return (double)fee[feeName];
            }
            // Only a double or a DataRow is ever stored in fee, so anything that is not a double
            // here is a DataRow or null.
            DataRow row = (DataRow)fee[feeName];
            if (row == null) throw new Exception("取费 公式 错误");
            if (row["CalBase"] == null) throw new Exception("取费 基础 错误");
            string formular = row["CalBase"].ToString();
            if (formular.Trim().Length <= 0) throw new Exception("取费 基础 错误");

            FormulaParser par = new FormulaParser();
            string[] tokens = par.SetFormula(formular);
            if (tokens == null) throw new Exception("取费 公式 错误 ");

            double[] values = new double[tokens.Length];
            Debug.Write(feeName + "(" + formular + ")");

            // The percent comes from this row's own Fee column and scales the combined result
            // once. For example, with Fee 50 and a formula A+B where A is 200 and B is 100, the
            // result is 0.5 × 300 = 150.
            double percent = double.Parse(row["fee"].ToString()) / 100.00;
            for (int i = 0; i < tokens.Length; i++)
            {
                Debug.WriteLine("    百分比：" + row["fee"].ToString());
                values[i] = calcluteFee(tokens[i], fee);
            }
            // The result replaces the DataRow in the table, so a fee used by several formulas is
            // computed once and then returned by the double branch.
            fee[feeName] = par.GetResult(values) * percent;
            return (double)fee[feeName];
        }

        /// <summary>
        /// Passing only a procedure name as Text still runs it, because SQL Server executes a batch
        /// that starts with a procedure name.
        /// </summary>
        public DataTable GetAssortTable()
        {
            string sql = "dbo.GS_Assort_SelectToPrice";
            DataSet ds = TheModule.ExecuteDataset(CommandType.Text, sql);
            return ds.Tables[0];
        }
        /// <summary>
        /// Runs the semi-price list procedure as a one-word text batch, in the same way as
        /// GetAssortTable.
        /// </summary>
        public DataTable GetSemiTable()
        {
            string sql = "dbo.GS_SemiPrice_SelectToChange"; 
            DataSet ds = TheModule.ExecuteDataset(CommandType.Text, sql);
            return ds.Tables[0];
        }
        /// <summary>
        /// Lists the team choices for a detail row, using its RationID and Team values.
        /// </summary>
        public DataTable GetTeamTable(object Row)
        {
            DataRow row = (DataRow)Row;

            SqlParameter[] pars = new SqlParameter[2];
            pars[0] = new SqlParameter("@RationID", SqlDbType.Int, 4, ParameterDirection.Input, false, ((byte)(10)), ((byte)(0)), "", DataRowVersion.Proposed, row[PrjRationFetailCols.RationID]);
            pars[1] = new SqlParameter("@Team", SqlDbType.VarChar, 20, ParameterDirection.Input, false, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed, row[PrjRationFetailCols.Team]);
            string proName = "dbo.GS_ProjRationDetail_SelectTeam";
            return TheModule.ExecuteDataset(CommandType.StoredProcedure, proName, pars).Tables[0];
        }
        /// <summary>
        /// Saves the team picked for the current row through GS_ProjRationDetail_UpdateTeam and
        /// then reloads. The row index is captured before the reloads because they can move the
        /// selection. If the picker has no grid, nothing changes.
        /// </summary>
        private void DoWhenClosed(object par, MultiColumnDropDown win)
        {
            BaseGrid grid1 = (BaseGrid)par;
            if (win.grid == null) return;

            int ration = int.Parse(((object)grid1[grid1.Row, grid1.Cols.Fixed + PrjRationFetailCols.RationID]).ToString());
            int outRow = grid1.Row;
            SqlParameter[] pars = new SqlParameter[] {  
                new SqlParameter("@RationID", SqlDbType.Int, 4, ParameterDirection.Input, false, ((byte)(10)), ((byte)(0)), "", DataRowVersion.Proposed, ration),                
                new SqlParameter("@GljId", SqlDbType.Int, 4, ParameterDirection.Input, false, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed, win.grid["GljId"])};

            TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "dbo.GS_ProjRationDetail_UpdateTeam", pars);
            TheGrid.UpdateData(true, ration, null);
            grid1.UpdateData(true, null, null);
            grid1.Row = outRow; //位置不变
        }

        /// <summary>
        /// Writes the picked assort item's name, code, both prices and unit into the current row
        /// and forces its type to material. Unlike MapCustRow2C1Row, the base price is taken as it
        /// is, with no fallback to the budget price.
        /// </summary>
        private void DoAssortWhenClosed(object par, MultiColumnDropDown win)
        {
            BaseGrid grid1 = (BaseGrid)par;
            if (win.grid == null) return;
            grid1[grid1.Row, grid1.ColFixed + PrjRationFetailCols.Name, true] = win.grid["名称"];
            grid1[grid1.Row, grid1.ColFixed + PrjRationFetailCols.GljCode, true] = win.grid["代号"];
            grid1[grid1.Row, grid1.ColFixed + PrjRationFetailCols.Price, true] = win.grid["预算价"];
            grid1[grid1.Row, grid1.ColFixed + PrjRationFetailCols.LimitPrice, true] = win.grid["基价"];
            grid1[grid1.Row, grid1.ColFixed + PrjRationFetailCols.Unit, true] = win.grid["单位"];
            grid1[grid1.Row, grid1.ColFixed + PrjRationFetailCols.GljSort, true] = GljType.Meterial;
        }

        /// <summary>
        /// A semi item has a single price, so it fills both the budget and the base price columns.
        /// </summary>
        private void DoSemiWhenClosed(object par, MultiColumnDropDown win)
        {
            BaseGrid grid1 = (BaseGrid)par;
            if (win.grid == null) return;
            grid1[grid1.Row, grid1.ColFixed + PrjRationFetailCols.Name, true] = win.grid["名称"];
            grid1[grid1.Row, grid1.ColFixed + PrjRationFetailCols.GljCode, true] = win.grid["代号"];
            grid1[grid1.Row, grid1.ColFixed + PrjRationFetailCols.Price, true] = win.grid["价格"];
            grid1[grid1.Row, grid1.ColFixed + PrjRationFetailCols.LimitPrice, true] = win.grid["价格"];
            grid1[grid1.Row, grid1.ColFixed + PrjRationFetailCols.Unit, true] = win.grid["单位"];
            grid1[grid1.Row, grid1.ColFixed + PrjRationFetailCols.GljSort, true] = GljType.Semi;
        }
        /// <summary>
        /// Replaces the current item with one chosen in the shared dialog in replace mode. The
        /// dialog is filtered by a type taken from the code's first letter (A gives 0, C gives 1, J
        /// gives 2, anything else -1) and by the current unit. Only the first selected row is used.
        /// </summary>
        public void COMM_REPLACE_Click(object sender,ClickEventArgs e)
        {
            if (!TheGrid.IsSelectionValid()) return;
            int gljType = -1;
            string gljCode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjRationFetailCols.GljCode].ToString();
            if (gljCode.Trim().ToUpper().StartsWith("A")) gljType = 0;
            if (gljCode.Trim().ToUpper().StartsWith("C")) gljType = 1;
            if (gljCode.Trim().ToUpper().StartsWith("J")) gljType = 2;

            //替换法
            try
            {
                string unitCode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjRationFetailCols.Unit] + "";
                DlgInsertDetail dlg = DlgInsertDetail.TheDialog;
                dlg.Name = "添加人材机";
                dlg.PageVisible = ShowPageFlag.Manual | ShowPageFlag.Machine | ShowPageFlag.Meterial | ShowPageFlag.Assort | ShowPageFlag.Semi;
                StructForSelect select = new StructForSelect();
                {
                    select.gljCode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjRationFetailCols.RationID];
                    select.selfTableGlJcode = "RationID";
                    select.ISLike = 0;
                    select.ISZero = 1;
                    select.SelectType = 1;
                    select.SelWhere = null;
                    select.TableColGlj = "gljCode";
                    select.TableName = "ProjRationDetail";

                }
                dlg.SelectFlag = select;
                dlg.TheModule = this.TheModule;

                dlg.IsReplace = true;
                dlg.gljtype = gljType;
                dlg.gljcode_Like = gljCode;
                dlg.unitCode = unitCode;

                dlg.ShowDialog();
                if (dlg.DialogResult == DialogResult.OK && dlg.TheSelectedTable.Rows.Count > 0)
                {
                    this.ReplaceRow(this.TheGrid.Rows[this.TheGrid.Row], dlg.TheSelectedTable.Rows[0]);
                }
            }
            catch (System.Exception exp)
            {
                ExceptionFinction.HandleBaseGridExption(TheGrid, exp);
            }
        }
        /// <summary>
        /// 替换法  
        /// </summary>
        private void ReplaceRow(Row c1Row, DataRow dRow)
        {
            // The formula and calculated amount are saved before mapping and written back
            // afterwards, so the replaced item keeps the user's adjustment; the old amount is kept
            // as well because isReplace skips it.
            int rowOutside = c1Row.Index;
            int _colFixed = this.TheGrid.ColFixed;
            object changeFormula = c1Row[_colFixed + PrjRationFetailCols.ChangeFormula];
            object newNum = c1Row[_colFixed + PrjRationFetailCols.NewAmount];

            // isReplace is reset straight after the call; MapCustRow2C1Row catches its own
            // exceptions, so this line is always reached.
            isReplace = true;
            this.MapCustRow2C1Row(ref c1Row, _colFixed, dRow);

            isReplace = false;

            c1Row[_colFixed + PrjRationFetailCols.ChangeFormula] = changeFormula;
            c1Row[_colFixed + PrjRationFetailCols.NewAmount] = newNum;
            // Writing the code through the grid indexer with true, rather than into the Row
            // object, is what this method uses for the final cell before recomputing the price.
            this.TheGrid[rowOutside, _colFixed + PrjRationFetailCols.GljCode, true] = c1Row[_colFixed + PrjRationFetailCols.GljCode];

            CalcluteEngineePrice(this.TheGrid.ParentGrid.ParentGrid.Row);
        }
        /// <summary>
        /// Applies the coefficients from RationXsSetup to every row whose unit is not "%". Each
        /// checked type gets "*" plus its factor, and every such row's amount is then recomputed.
        /// For example, a labour row with old amount 2 and factor 1.1 becomes "*1.1" and 2.2.
        /// Unchecked rows are recomputed from their current formula. No price recalculation
        /// follows, and an exception stops the loop silently.
        /// </summary>
        public void xs_Click(object sender,ClickEventArgs e)
        {
            try
            {
                if (this.TheGrid.Rows.Count <= this.TheGrid.Rows.Fixed) return;
                RationXsSetup win = new RationXsSetup();
                if (DialogResult.OK != win.ShowDialog(this.TheItemForm)) return;
                for (int i = this.TheGrid.Rows.Fixed; i < this.TheGrid.Rows.Count; i++)
                {
                    object gljType = this.TheGrid[i, TheGrid.ColFixed + PrjRationFetailCols.GljSort];
                    object unit = this.TheGrid[i, TheGrid.ColFixed + PrjRationFetailCols.Unit];
                    if ("%".Equals(unit)) 
                        continue;//on every grid
                    if (GljType.Manual.Equals(gljType) && win.checkManual.Checked)
                        TheGrid[i, TheGrid.ColFixed + PrjRationFetailCols.ChangeFormula, true] = "*" + win.ManualNum;
                    if (GljType.Meterial.Equals(gljType) && win.checkMeterial.Checked)
                        TheGrid[i, TheGrid.ColFixed + PrjRationFetailCols.ChangeFormula, true] = "*" + win.MaterialNum;
                    if (GljType.Machine.Equals(gljType) && win.checkMachine.Checked)
                        TheGrid[i, TheGrid.ColFixed + PrjRationFetailCols.ChangeFormula, true] = "*" + win.MachineNum;
                    DoWithRowSelfAfterEdit(TheGrid, i, TheGrid.ColFixed + PrjRationFetailCols.ChangeFormula);
                }
            }
            catch (Exception) { }
        }
        /// <summary>
        /// Recomputes the calculated amount of every row whose formula is not "*1" and whose unit
        /// is not "%". Rows with "*1" are skipped, so this assumes their amounts already match. No
        /// price recalculation follows.
        /// </summary>
        public void updateformular()
        {
            BaseGrid grid = TheGrid;
            for (int i = grid.Rows.Fixed; i < grid.Rows.Count; i++)
            {
                string unit = grid[i, grid.ColFixed + PrjRationFetailCols.Unit].ToString().Trim();
                if (unit.Equals("%")) 
                    continue;//on every grid
                string formular = grid[i, grid.ColFixed + PrjRationFetailCols.ChangeFormula].ToString().Trim();
                if (formular.Equals("*1")) 
                    continue;
                DoWithRowSelfAfterEdit(TheGrid, i, TheGrid.ColFixed + PrjRationFetailCols.ChangeFormula);
            }
        }
        #endregion
        /// <summary>
        /// Pairs a fee type value with its display name, and ToString returns that name so a
        /// ComboBox shows it. The private constructor limits it to the two static instances below.
        /// </summary>
        class TypeEdit
        {
            private TypeEdit(int _type, string _name)
            {
                type = _type;
                name = _name;
            }
            public int type;
            public string name;
            public override string ToString()
            {
                return name;
            }
            public static TypeEdit Material = new TypeEdit(FetchFeeType.Material, "材料");
            public static TypeEdit NotFeeMaterial = new TypeEdit(FetchFeeType.NotFeeMaterial, "未计价装置性材料");
            public static ComboBox MaterIalEditControl
            {
                get
                {
                    // Each read builds a new drop-down-list ComboBox holding only the two material
                    // choices, so it cannot take free text.
                    ComboBox cmb = new ComboBox();
                    cmb.DropDownStyle = ComboBoxStyle.DropDownList;
                    cmb.Items.Add(Material);
                    cmb.Items.Add(NotFeeMaterial);
                    return cmb;
                }
            }
        
        }
    }
}
