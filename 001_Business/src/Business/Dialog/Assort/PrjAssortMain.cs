/*
 * Lists the assortment items under the tree code selected in a parent grid and lets the user flag
 * each item for import. On a valid parent selection, the tree code from that row goes to
 * TheGrid.UpdateData; with no valid selection, the list is emptied. Only the import column can be
 * edited, and double-clicking anywhere else in the row toggles it.
 */
using System;
using System.Data.SqlClient;
using WaterCost.Ixtator;
using Business.Function;
using System.Data;
using C1.Win.C1FlexGrid;


namespace Business.Dialog.Assort
{
    public class PrjAssortMain : PrjDataAccess
    {
        public PrjAssortMain()
            : base()
        {
            base.GridCaption = "导入|代号|TreeID|名称|Spell|单位|qddj|snqd|shb|jb|zdlj|phb|lq|sjb|sl|rz";
        }

        public override SqlCommand Get_SelectCommand(object row)
        {
            // A null tree code is sent as the string "Unknown" rather than as DBNull.
            row = row == null ? "Unknown" : row;

            SqlCommand SqlCmd = new SqlCommand();
            SqlCmd.Connection = m_Connection;
            SqlCmd.CommandType = CommandType.StoredProcedure;
            SqlCmd.CommandText = "GsFoundation..PR_GljAssort_SelectAllWTreeId";

            // Rows returned depend on the global ration sort ID as well as on the tree code.
            SqlParameter RationSort = new SqlParameter("@RationSort", SqlDbType.Int, 10, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, TheGlobalRationSort.ID);
            SqlParameter TreeCode = new SqlParameter("@TreeCode", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, row);

            SqlCmd.Parameters.Add(RationSort);
            SqlCmd.Parameters.Add(TreeCode);

            return SqlCmd;
        }

        public override int DataColFrozen
        {
            get
            {
                return 5;
            }
        }

        public override void OnParentGrid_SelChange(BaseGrid parendGrid, BaseGrid theGrid)
        {
            try
            {
                if (!parendGrid.IsSelectionValid())
                {
                    // Deletes every non-fixed row so no items from the previously selected node
                    // remain.
                    TheGrid.Rows.RemoveRange(TheGrid.Rows.Fixed, TheGrid.Rows.Count - TheGrid.Rows.Fixed);
                    return;
                }

                base.OnParentGrid_SelChange(parendGrid, theGrid);

                // The parent's cells are addressed with PrjAssortTreeCols offsets, so the tree
                // code is read at ColFixed + 1 of the selected row.
                object parentID = parendGrid[parendGrid.Row, parendGrid.ColFixed + PrjAssortTreeCols.TreeCode];
                TheGrid.UpdateData(true, parentID, null);

            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);

            // Edits are cancelled, after the base handler has run, on every column except the
            // import flag.
            if (e.Col != grid.ColFixed + PrjPrjAssortMainCols.IsImport)//防止重命名注意修改
                e.Cancel = true;
        }

        public void GridAssortMain_DoubleClick(object sender, EventArgs e)
        {
            try
            {

                if (!TheGrid.IsSelectionValid())
                    return;

                // Clicks on the import column itself are left to the cell editor that OnBeforeEdit
                // allows there.
                if (TheGrid.MouseCol == TheGrid.ColFixed + PrjPrjAssortMainCols.IsImport)
                    return;

                // A null cell, or text that is not True or False in any letter case, throws, and
                // the handler below takes it.
                bool isImport = bool.Parse(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjPrjAssortMainCols.IsImport].ToString());

                TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjPrjAssortMainCols.IsImport] = !isImport;
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }
    }
}
