/*
 * Data-access pages for the ration insertion dialog. Each class names its grid columns through a
 * pipe-separated GridCaption and builds a stored-procedure select command. The ...Cols classes
 * hold column indices in that caption order. PrjRation turns a double-clicked grid row into a
 * table of rows to insert, with their amounts in a caller-supplied Hashtable, and asks for a value
 * through DlgInputRationModel when the row carries a NumberSort. PrjRationReplace gives two
 * columns an ellipsis button that opens the shared DlgInsertDetail dialog and writes the chosen
 * item back into its DataSet.
 */
using System;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using WaterCost.Ixtator.Dialog.DlgInsertDetail;
using WaterCost.Ixtator;
using Business;
using Business.Static;
using Business.Dialog.DlgInsertDetail;

namespace Business.Dialog.DlgInsertDetail
{
    public class PrjRation : PrjDataAccess
    {
		public PrjRation()
		{
            // Eight pipe-separated titles, one per column of the loaded table, in table column
            // order.
            GridCaption = "TreeID|RationSort|定额编号|名称|Spell|单位|NumberSort|Number";
		}


        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_RationSort_Ration_Select]";
            // The row argument is used only by ParameterDefine, which supplies the parameter
            // array; each entry is added in order.
            SqlParameter[] ps = ParameterDefine.get_SELECT_RationSort_Ration(row);
            for (int i = 0; i < ps.Length; i++)
                cmd.Parameters.Add(ps[i]);
            return cmd;
        }

        /// <summary>
        /// Returns a table with the schema of m_DataSet.Tables[0] holding the rows to insert, or
        /// null when the click is off the data rows or the user backs out; each returned row's
        /// amount is stored in rowsAmount keyed by that DataRow.
        /// </summary>
        public DataTable OnRationDoubleClicked(BaseGrid grid,ref System.Collections.Hashtable rowsAmount)
        {
            // Fixed header rows and positions past the last row are not data rows, so nothing is
            // returned for them.
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
                return null;

            string caoTuZu = null;
            string model = null;
            // Only a non-empty NumberSort cell fills caoTuZu and model; otherwise both stay null
            // and the single-row path below is taken.
            if (grid[grid.Row, grid.ColFixed + PrjRationCols.NumberSort] != null && !"".Equals(grid[grid.Row, grid.ColFixed + PrjRationCols.NumberSort]))
            {
                caoTuZu = grid[grid.Row, grid.ColFixed + PrjRationCols.NumberSort].ToString();
                model = grid[grid.Row, grid.ColFixed + PrjRationCols.Number].ToString();
            }

          

            
            string treeID = grid[grid.Row, grid.ColFixed + PrjRationCols.TreeID].ToString();
            string ration = grid[grid.Row, grid.ColFixed + PrjRationCols.RationCode].ToString();

            // Clone copies the columns but no rows, giving an empty output table with the source
            // schema.
            DataTable dt = m_DataSet.Tables[0].Clone();

            // A blank NumberSort, or one starting with "增", inserts just the clicked ration; any
            // other NumberSort goes to the else branch, which gathers rows from the same tree.
            if (null == caoTuZu || caoTuZu.Trim().Length<=0 || caoTuZu.StartsWith("增") )
            {
                DataRow dr = null;
                // The loop does not break, so if several rows share the code the last one wins.
                foreach (DataRow row in m_DataSet.Tables[0].Rows)
                {
                    if (ration.Equals(row["RationCode"].ToString()))
                        dr = row;
                }

                DataRow destRow  = dt.NewRow();
                LocalFunction.CopySameRow2Row(dr, destRow);
                dt.Rows.Add(destRow);

                // A whitespace-only NumberSort also lands here, since it is neither null nor
                // starts with "增", and gets the amount 1.0.
                if (null == caoTuZu || !caoTuZu.StartsWith("增"))
                    rowsAmount[destRow] = 1.0;
                else
                {
                    // The label caption gets the NumberSort text appended and the input box is
                    // prefilled with the row's Number.
                    DlgInputRationModel dlg = new DlgInputRationModel();
                    dlg.labelCaption.Text += caoTuZu;
                    dlg.txtModel.Text = model;
            
                    dlg.ShowDialog();
                    // Only a NaN Model aborts on this path; the dialog result itself is not
                    // checked here.
                    double increaseModel = dlg.Model;
                    if (double.IsNaN(increaseModel))
                        return null;

                    rowsAmount[destRow] = increaseModel;
                }


                return dt;
            }
            else
            {
                // dtSingle gathers candidate rows that share the clicked row's TreeID.
                DataTable dtSingle = m_DataSet.Tables[0].Clone();
                foreach (DataRow row in m_DataSet.Tables[0].Rows)
                {
                    if (!treeID.Equals(row["TreeID"].ToString()))
                        continue;

                    // A DBNull NumberSort is not null, but its ToString is empty, so the length
                    // check below skips it.
                    if (row["NumberSort"] == null)
                        continue;

                    if (row["NumberSort"].ToString().Length <= 0)
                        continue;

                    // Rows whose Number does not convert to a double are skipped; num is the
                    // clicked row's Number, converted the same way on each pass.
                    double num2 = CommonCSharp.Function.ToDouble(row["Number"], double.NaN, false);
                    double num = CommonCSharp.Function.ToDouble(model, double.NaN, false);
                    if (double.IsNaN(num2))
                        continue;

                    if (double.IsNaN(num2))
                        continue;

                    // A row is kept if its NumberSort starts with "增", if it is the clicked ration
                    // itself, or if its Number differs from the clicked row's by at least
                    // 0.000001. Example: clicked code A with Number 10; row B with Number 10 is
                    // dropped, row C with Number 20 is kept. If model does not convert, num is
                    // NaN, the comparison is false and every remaining row is kept.
                    if (row["NumberSort"].ToString().StartsWith("增"))//因为 增/减料之间 不加适合如下if条件,所以添加本条件
                        dtSingle.Rows.Add(row.ItemArray);
                    else if (ration.Equals(row["RationCode"]))
                        dtSingle.Rows.Add(row.ItemArray);
                    else if (!(Math.Abs(num2 - num) < 0.000001))//u8不添加一样的
                        dtSingle.Rows.Add(row.ItemArray);
                }

                DlgInputRationModel dlg1 = new DlgInputRationModel();
                dlg1.labelCaption.Text += caoTuZu;
                dlg1.txtModel.Text = model;

                dlg1.ShowDialog();

                // Unlike the branch above, closing the dialog without OK cancels here.
                if (System.Windows.Forms.DialogResult.OK != dlg1.DialogResult)
                    return null;

                double increaseModel1 = dlg1.Model;
                if (double.IsNaN(increaseModel1))
                    return null;

                // The entered value, the candidate rows, the output table and rowsAmount by
                // reference go to LocalFunction.CalcluteInterpolateRows; dt is returned after that
                // call.
                LocalFunction.CalcluteInterpolateRows(increaseModel1, dtSingle.Rows, dt,ref rowsAmount);

                return dt;
            }
        }


    }//class

    /// <summary>
    /// Column indices in the order of PrjRationChapter.GridCaption.
    /// </summary>
    public class PrjRationChapterCols
    {
        public static readonly int TreeID = 0;
        public static readonly int TreeCode = 1;
        public static readonly int Name = 2;
        public static readonly int Range = 3;
        public static readonly int Content = 4;
        public static readonly int RationSort = 5;
    }

    public class PrjRationChapter : PrjDataAccess
    {
		public PrjRationChapter()
		{
            GridCaption = "TreeID|TreeCode|章节名称|Range|Content|RationSort";

            // m_ColIdex records column 0 (TreeID) as the ID column and column 1 as the TreeCode
            // column.
            m_ColIdex = new ColIdexs();
            m_ColIdex.ID = PrjRationChapterCols.TreeID;
            m_ColIdex.TreeCode = PrjRationChapterCols.TreeCode;
		}

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_RationSort_Chapter_Select]";
            SqlParameter[] ps = ParameterDefine.get_SELECT_RationSort_Chapter(row);
            for (int i = 0; i < ps.Length; i++)
                cmd.Parameters.Add(ps[i]);
            return cmd;
        }

        /// <summary>
        /// Adds nothing beyond the base behavior.
        /// </summary>
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
        }
    }

    /// <summary>
    /// Column indices in the order of PrjRationReplace.GridCaption; OnCellButtonClick also uses
    /// them directly as DataTable column ordinals, without the grid.ColFixed offset.
    /// </summary>
    public class PrjRationReplaceCols
    {
        public static readonly int RationSort = 0;
        public static readonly int GljCode = 1;
        public static readonly int Name = 2;
        public static readonly int Unit = 3;
        public static readonly int GljCodeNew = 4;
        public static readonly int NameNew = 5;
        public static readonly int UnitNew = 6;
        public static readonly int Number = 7;
        public static readonly int GljSort = 8;
    }

    public class PrjRationReplace : PrjDataAccess
    {
		public PrjRationReplace()
		{
			GridCaption = "RationSort|原代号|原名称|原单位|新代号|新名称|新单位|转换系数|GljSort";
		}

        /// <summary>
        /// Uses TheModule.Connection rather than m_Connection, unlike the other select commands in
        /// this file.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = TheModule.Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_Replace_GetNeedReplace]";
            SqlParameter[] ps = ParameterDefine.get_SELECT_RationReplace(row);
            for (int i = 0; i < ps.Length; i++)
                cmd.Parameters.Add(ps[i]);
            return cmd;
        }

        /// <summary>
        /// The update command is a constant query that changes no rows.
        /// </summary>
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = TheModule.Connection;
            cmd.CommandType = CommandType.Text;
            cmd.CommandText = @"Select 1";
            return cmd;
        }


        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            int fixedCols = grid.ColFixed;

            // In C1FlexGrid a ComboList of "..." gives these cells an ellipsis button, and
            // clicking it reaches OnCellButtonClick below.
            grid.Cols[fixedCols + PrjRationReplaceCols.GljCodeNew].ComboList = "...";
            grid.Cols[fixedCols + PrjRationReplaceCols.NameNew].ComboList = "...";
        }

        public override void OnCellButtonClick(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            base.OnCellButtonClick(grid, e);

            int fixedCols = grid.ColFixed;

            // Only the new-code and new-name columns open the picker.
            if (e.Col != fixedCols + PrjRationReplaceCols.GljCodeNew &&
                e.Col != fixedCols + PrjRationReplaceCols.NameNew)
                return;

            // TheDialog is a static shared instance; each setting below is assigned on it before
            // every ShowDialog.
            WaterCost.Ixtator.Dialog.DlgInsertDetail.DlgInsertDetail d = WaterCost.Ixtator.Dialog.DlgInsertDetail.DlgInsertDetail.TheDialog;
            d.IsReplace = true;
            d.PageVisible = ShowPageFlag.Manual | ShowPageFlag.Meterial | ShowPageFlag.Machine;
            StructForSelect sfs = new StructForSelect();
            sfs.gljCode = "";
            sfs.selfTableGlJcode = "gljcode";
            sfs.ISZero = 0;
            sfs.ISLike = 1;
            sfs.TableName = "PriceMachineDetail";
            sfs.SelectType = 1;
            sfs.TableColGlj = "detailcode";
            sfs.SelWhere = null;
            d.SelectFlag = sfs;
            d.TheModule = this.TheModule;
            // The column filter hides the Edrl, type and price columns in the picker.
            StructSelectedColsFilter scf = new StructSelectedColsFilter();
            scf.ShowEdrl = false;
            scf.ShowType = false;
            scf.ShowPrice = false;
            d.SelectedColsFilter = scf;
            d.ShowDialog();
            if (DialogResult.OK == d.DialogResult)
            {
                // Grid rows map to table rows by subtracting the fixed rows: with grid.Rows.Fixed
                // of 1, grid row 3 edits table row 2. Only the first row of TheSelectedTable is
                // used, and Number is reset to 1.
                DataRow newDr =  _set.Tables[0].Rows[e.Row - grid.Rows.Fixed];
                newDr[PrjRationReplaceCols.GljCodeNew] = d.TheSelectedTable.Rows[0]["代号"];
                newDr[PrjRationReplaceCols.NameNew] = d.TheSelectedTable.Rows[0]["名称"];
                newDr[PrjRationReplaceCols.UnitNew] = d.TheSelectedTable.Rows[0]["单位"];
                newDr[PrjRationReplaceCols.Number] = 1;
                newDr[PrjRationReplaceCols.GljSort] = d.TheSelectedTable.Rows[0]["GljType"];
            }

        }
    }
}
