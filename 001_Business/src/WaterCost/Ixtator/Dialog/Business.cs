/*
 * Builds the data-access layer for three linked grids that edit ration change settings through
 * stored procedures. PrjRationChangeMain_admin loads and saves the top-level rows.
 * PrjRationChangerange_admin and PrjRationChangedetail_admin each hold a parent key in _mainId,
 * taken from the selected row of their parent grid. Each of these three classes turns a DataRow
 * into a SqlCommand for select, update, delete or insert. Their grid hooks lock the key column,
 * fill blank defaults for new rows and hide near-zero numbers. The *Col_admin classes hold the
 * column positions that both the DataRow indexers and the grid offsets rely on.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Xml.Serialization;
using WaterCost;
using WaterCost.Ixtator.Dialog;
using C1.Win.C1Command;
using CommonCSharp;
using Microsoft;
using System.Drawing.Printing;
using C1.Win.C1FlexGrid;
using Business;

namespace WaterCost.Ixtator.Dialog
{
	#region PrjRationChangedetail_admin
    public class PrjRationChangedetail_admin:PrjDataAccess
    { 

        /// <summary>
        /// Key of the selected parent row, read from the parent grid in OnParentGrid_SelChange. It
        /// stays -1 until a valid parent row is selected, so a select run before then sends -1 as
        /// the filter and inserts attach to -1.
        /// </summary>
        public object _mainId = -1;

        public  PrjRationChangedetail_admin()
            : base()
        {
            // Six pipe-separated captions, one per grid column in order.
            GridCaption = "序号|mainid|sort|代号|标示|系数";
            m_ColIdex = new ColIdexs();
            // Key column position for the base class; 0 is the same position that OnBeforeEdit
            // treats as colID and locks.
            m_ColIdex.ID = 0;
        }
        
        
        public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
		{
			// Every command in these classes uses m_Connection as it stands. Opening and running
			// the command is left to the caller.
			SqlCommand cmd=new SqlCommand();
			cmd.Connection=m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
            // The only parameter is _mainId, so the rows loaded depend on the last parent
            // selection.
            cmd.CommandText = "gsfoundation.dbo.PR_Foundation_RationChange_Selectdetail";
            cmd.Parameters.AddRange(new SqlParameter[]{
				new SqlParameter("@changewayid",SqlDbType.Int,4,ParameterDirection.Input,true,10,0,"",DataRowVersion.Current,_mainId)
                });

            return cmd;
		}
    

		/// <summary>
		/// Each value is copied from the row when the command is built, and sourceColumn is empty,
		/// so later edits to the row do not reach this command.
		/// </summary>
		public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand cmd=new SqlCommand();
			cmd.Connection=m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "gsfoundation.dbo.PR_Foundation_RationChange_Selectupdate";
			// The cast requires a DataRow. Any other object throws InvalidCastException.
			DataRow _row =(DataRow)row;
			cmd.Parameters.AddRange(new SqlParameter[]{
				new SqlParameter("@id",SqlDbType.Int,4,ParameterDirection.Input,true,10,0,"",DataRowVersion.Current,_row[PrjRationChangedetailCol_admin.colID]),

				new SqlParameter("@gljcode",SqlDbType.NVarChar,200,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,_row[PrjRationChangedetailCol_admin.Calgljcode]),

				new SqlParameter("@ChangeCode",SqlDbType.NVarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,_row[PrjRationChangedetailCol_admin.calChangeCode]),

				new SqlParameter("@number",SqlDbType.Real,18,ParameterDirection.Input,true,10,0,"",DataRowVersion.Current,_row[PrjRationChangedetailCol_admin.calnumber])
                });

			return cmd;
		}

		/// <summary>
		/// Deletes by the row's colID value only.
		/// </summary>
		public override System.Data.SqlClient.SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand cmd=new SqlCommand();
			cmd.Connection=m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "gsfoundation.dbo.PR_Foundation_RationChange_Selectdelete";
			DataRow _row =(DataRow)row;
			cmd.Parameters.AddRange(new SqlParameter[]{
				new SqlParameter("@id",SqlDbType.Int,4,ParameterDirection.Input,true,10,0,"",DataRowVersion.Current,_row[PrjRationChangedetailCol_admin.colID])
                });

			return cmd;
		}

		public override System.Data.SqlClient.SqlCommand Get_InsertCommand(object row)
		{
			SqlCommand cmd=new SqlCommand();
			cmd.Connection=m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "gsfoundation.dbo.PR_Foundation_RationChange_Selectinsert";
			DataRow _row =(DataRow)row;
			cmd.Parameters.AddRange(new SqlParameter[]{
                 new SqlParameter("@RationSort",SqlDbType.Int,4,ParameterDirection.Input,true,10,0,"",DataRowVersion.Current,TheGlobalRationSort.ID),
			
				new SqlParameter("@id",SqlDbType.Int,4,ParameterDirection.Output,true,10,0,"",DataRowVersion.Current,null),

				new SqlParameter("@gljcode",SqlDbType.NVarChar,200,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,_row[PrjRationChangedetailCol_admin.Calgljcode]),

				new SqlParameter("@ChangeCode",SqlDbType.NVarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,_row[PrjRationChangedetailCol_admin.calChangeCode]),

				new SqlParameter("@number",SqlDbType.Real,18,ParameterDirection.Input,true,10,0,"",DataRowVersion.Current,_row[PrjRationChangedetailCol_admin.calnumber]),

				new SqlParameter("@ChangeWayID",SqlDbType.Int,4,ParameterDirection.Input,true,10,0,"",DataRowVersion.Current,_mainId)
                });

			return cmd;
		}

        /// <summary>
        /// Keeps this grid in step with its parent. The new key must be stored before UpdateData
        /// runs, because the reload calls Get_SelectCommand, and that method reads _mainId.
        /// </summary>
        public override void OnParentGrid_SelChange(BaseGrid parendGrid, BaseGrid theGrid)
        {
            base.OnParentGrid_SelChange(parendGrid, theGrid);
            if (parendGrid == null) return;
            // Skips header rows and out-of-range positions. For example, with 1 fixed row and 5
            // rows in total, only rows 1 to 4 change the key.
            if (parendGrid.Row >= parendGrid.Rows.Fixed && parendGrid.Row < parendGrid.Rows.Count)
            {
                // The parent cell is read at ColFixed plus the colchangewayid position. This
                // assumes the parent grid uses the PrjRationChangeWayCol_admin layout.
                _mainId = parendGrid[parendGrid.Row, parendGrid.ColFixed + PrjRationChangeWayCol_admin.colchangewayid];
                theGrid.UpdateData(true, null, null);
            }
        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {

            // Sets the drop-down choices as pipe-separated C1FlexGrid ComboList text. This list
            // holds the symbols *, /, +, - and #, and the next holds empty entries plus All,
            // Manul, Material and Machine.
            grid.Cols[grid.Cols.Fixed + PrjRationChangedetailCol_admin.calChangeCode].ComboList = "|*|/|+|-|#|";
            grid.Cols[grid.Cols.Fixed + PrjRationChangedetailCol_admin.Calgljcode].ComboList = "|||All|Manul|Material|Machine|";
        
        }


        public override void OnBeforeEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);
            // Blocks editing of the key column, whose value is set by the insert procedure's
            // output. Other columns fall through to the base behaviour.
            if (e.Col == grid.ColFixed + PrjRationChangedetailCol_admin.colID)
                e.Cancel = true;
        }

        /// <summary>
        /// Fills the grid row and the DataRow with empty strings and zero, so the insert command
        /// reads these values instead of missing ones. Each target is null-checked separately, so
        /// either one may be absent.
        /// </summary>
        public override void OnBeforeInsertFromUI(DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            if (_gridRow != null)
            {
                _gridRow[colFixed + PrjRationChangedetailCol_admin.Calgljcode] = "";
                _gridRow[colFixed + PrjRationChangedetailCol_admin.calChangeCode] = "";
                _gridRow[colFixed + PrjRationChangedetailCol_admin.calnumber] = 0;
            }
            if (dRow != null)
            {
                dRow[PrjRationChangedetailCol_admin.Calgljcode] = "";
                dRow[PrjRationChangedetailCol_admin.calChangeCode] = "";
                dRow[PrjRationChangedetailCol_admin.calnumber] =0;
            }
            
        }

        /// <summary>
        /// The base drawing runs first. After that, this hook only changes the text of the number
        /// column.
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e)
        {
            base.OnDrawOwnerCell(grid, e);
            try
            {
                if (e.Col == grid.ColFixed + PrjRationChangedetailCol_admin.calnumber)
                {
                    // Values whose absolute size is below 0.0001 are drawn as empty. For example,
                    // 0 and 0.00005 show nothing, while 0.5 is drawn as usual.
                    if (Math.Abs(CommonCSharp.Function.ToDouble(grid[e.Row, e.Col], 0d, false)) < 0.0001)
                    {
                        e.Text = "";
                    }
                }
            }
            catch (System.Exception)
            {
            }
        }

    }
	#endregion
	#region PrjRationChangeMainCol_admin
	/// <summary>
	/// Column positions for the main grid and its DataRows. Update, delete and insert all use them
	/// as DataRow indexes.
	/// </summary>
	public class PrjRationChangeMainCol_admin 
	{

		public static readonly int CalRationSort = 0;

		public static readonly int CalMainID = 1;

		public static readonly int Calname = 2;

		public static readonly int calmemo = 3;

    
    }
	#endregion
	#region PrjRationChangeMain_admin
    public class PrjRationChangeMain_admin : PrjDataAccess
    {
        
        public PrjRationChangeMain_admin()
            : base()
        {
            // Four captions in the order of the PrjRationChangeMainCol_admin positions 0 to 3.
            GridCaption = "sort|编号|调整方案|备注";
            m_ColIdex = new ColIdexs();
            // Key column position 1, the same as CalMainID, which the child range grid reads as
            // its parent key.
            m_ColIdex.ID = 1;
        }

        public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand cmd=new SqlCommand();
			cmd.Connection=m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
            // No filter parameter is added, so the loaded set is decided by the procedure alone.
            cmd.CommandText = "gsfoundation.dbo.PR_Foundation_RationChange_SelectMain";
            return cmd;
		}

		public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand cmd=new SqlCommand();
			cmd.Connection=m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "gsfoundation.dbo.PR_Foundation_RationChange_updateMain";
			DataRow _row =(DataRow)row;
			cmd.Parameters.AddRange(new SqlParameter[]{
				new SqlParameter("@RationSort",SqlDbType.Int,4,ParameterDirection.Input,true,10,0,"",DataRowVersion.Current,TheGlobalRationSort.ID),

				new SqlParameter("@mainid",SqlDbType.Int,4,ParameterDirection.Input,true,10,0,"",DataRowVersion.Current,_row[PrjRationChangeMainCol_admin.CalMainID]),

				new SqlParameter("@name",SqlDbType.NVarChar,200,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,_row[PrjRationChangeMainCol_admin.Calname]),

				new SqlParameter("@memo",SqlDbType.NVarChar,500,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,_row[PrjRationChangeMainCol_admin.calmemo])
                });

			return cmd;
		}

		/// <summary>
		/// Deletes by CalMainID only. Any effect on child range or detail rows depends on the
		/// procedure.
		/// </summary>
		public override System.Data.SqlClient.SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand cmd=new SqlCommand();
			cmd.Connection=m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "gsfoundation.dbo.PR_Foundation_RationChange_DelecteMain";
			DataRow _row =(DataRow)row;
			cmd.Parameters.AddRange(new SqlParameter[]{
				new SqlParameter("@mainid",SqlDbType.Int,4,ParameterDirection.Input,true,10,0,"",DataRowVersion.Current,_row[PrjRationChangeMainCol_admin.CalMainID])
                });

			return cmd;
		}

		public override System.Data.SqlClient.SqlCommand Get_InsertCommand(object row)
		{
			SqlCommand cmd=new SqlCommand();
			cmd.Connection=m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "gsfoundation.dbo.PR_Foundation_RationChange_insertMain";
			DataRow _row =(DataRow)row;
			cmd.Parameters.AddRange(new SqlParameter[]{
				new SqlParameter("@RationSort",SqlDbType.Int,4,ParameterDirection.Input,true,10,0,"",DataRowVersion.Current,TheGlobalRationSort.ID),

				new SqlParameter("@mainid",SqlDbType.Int,4,ParameterDirection.Output,true,10,0,"",DataRowVersion.Current,null),

				new SqlParameter("@name",SqlDbType.NVarChar,200,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,_row[PrjRationChangeMainCol_admin.Calname]),

				new SqlParameter("@memo",SqlDbType.NVarChar,500,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,_row[PrjRationChangeMainCol_admin.calmemo])
                });

			return cmd;
		}

        /// <summary>
        /// Locks the CalMainID column, which is set by the insert output. Unlike the child classes,
        /// this override does not call the base method, and any exception is ignored.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            try
            {
                if (e.Col == grid.Cols.Fixed + PrjRationChangeMainCol_admin.CalMainID)
                    e.Cancel = true;
            }

            catch { }


        }

        /// <summary>
        /// Starts new rows with empty name and memo, in both the grid and the DataRow where each is
        /// present.
        /// </summary>
        public override void OnBeforeInsertFromUI(DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            if (_gridRow != null)
            {
                _gridRow[colFixed + PrjRationChangeMainCol_admin.Calname] = "";
                _gridRow[colFixed + PrjRationChangeMainCol_admin.calmemo] = "";
            }
            if (dRow != null)
            {
                dRow[PrjRationChangeMainCol_admin.Calname] = "";
                dRow[PrjRationChangeMainCol_admin.calmemo] = "";
            }
        }
	}
	#endregion
	#region PrjRationChangeRangeCol_admin
	/// <summary>
	/// Column positions for range rows. CalMainID and CalRationSort sit between the key and the two
	/// code columns.
	/// </summary>
	public class PrjRationChangeRangeCol_admin 
	{

		public static readonly int colID = 0;

		public static readonly int CalMainID = 1;

		public static readonly int CalRationSort = 2;

		public static readonly int CalC1 = 3;

		public static readonly int calC2 = 4;

    
    }
	#endregion
	#region PrjRationChangerange_admin
    /// <summary>
    /// Code ranges that belong to one main row, filtered by _mainId taken from the main grid.
    /// </summary>
    public class PrjRationChangerange_admin : PrjDataAccess
    {
        /// <summary>
        /// Key of the selected main row. It starts at -1 and is replaced in OnParentGrid_SelChange.
        /// </summary>
        public object _mainId = -1;

        public PrjRationChangerange_admin() : base()
        {
            // Five captions matching the five PrjRationChangeRangeCol_admin positions.
            GridCaption = "代号|mainid|sort|开始定额|终止定额";
            m_ColIdex = new ColIdexs();
            // Key column position 0, the same as colID, which OnBeforeEdit locks.
            m_ColIdex.ID = 0;
        }


        public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "gsfoundation.dbo.PR_Foundation_RationChange_SelectRange";
            cmd.Parameters.AddRange(new SqlParameter[]{
				new SqlParameter("@mainid",SqlDbType.Int,4,ParameterDirection.Input,true,10,0,"",DataRowVersion.Current,_mainId)
                });

            return cmd;
        }


        /// <summary>
        /// Updates the two code columns by colID. The parent and sort values are not sent here.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "gsfoundation.dbo.PR_Foundation_RationChange_UpdateRange";
            DataRow _row = (DataRow)row;
            cmd.Parameters.AddRange(new SqlParameter[]{
				new SqlParameter("@id",SqlDbType.Int,4,ParameterDirection.Input,true,10,0,"",DataRowVersion.Current,_row[PrjRationChangeRangeCol_admin.colID]),

				new SqlParameter("@RationCode1",SqlDbType.NVarChar,200,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,_row[PrjRationChangeRangeCol_admin.CalC1]),

				new SqlParameter("@RationCode2",SqlDbType.NVarChar,500,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,_row[PrjRationChangeRangeCol_admin.calC2])
                });

            return cmd;
        }

        public override System.Data.SqlClient.SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "gsfoundation.dbo.PR_Foundation_RationChange_DeleteRange";
            DataRow _row = (DataRow)row;
            cmd.Parameters.AddRange(new SqlParameter[]{
				new SqlParameter("@id",SqlDbType.Int,4,ParameterDirection.Input,true,10,0,"",DataRowVersion.Current,_row[PrjRationChangeRangeCol_admin.colID])
                });

            return cmd;
        }

        public override System.Data.SqlClient.SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "gsfoundation.dbo.PR_Foundation_RationChange_insertRange";
            DataRow _row = (DataRow)row;
            cmd.Parameters.AddRange(new SqlParameter[]{
				new SqlParameter("@RationSort",SqlDbType.Int,4,ParameterDirection.Input,true,10,0,"",DataRowVersion.Current,TheGlobalRationSort.ID),

				new SqlParameter("@id",SqlDbType.Int,4,ParameterDirection.Output,true,10,0,"",DataRowVersion.Current,null),

				new SqlParameter("@RationCode1",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,_row[PrjRationChangeRangeCol_admin.CalC1]),

				new SqlParameter("@RationCode2",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,_row[PrjRationChangeRangeCol_admin.calC2]),

				new SqlParameter("@mainid",SqlDbType.Int,4,ParameterDirection.Input,true,10,0,"",DataRowVersion.Current,_mainId)
                });

            return cmd;
        }

        /// <summary>
        /// Same order as in the detail class: store the key read from CalMainID of the selected
        /// main row, then reload this grid with UpdateData.
        /// </summary>
        public override void OnParentGrid_SelChange(BaseGrid parendGrid, BaseGrid theGrid)
        {
            base.OnParentGrid_SelChange(parendGrid, theGrid);
            if (parendGrid == null) return;
            if (parendGrid.Row >= parendGrid.Rows.Fixed && parendGrid.Row < parendGrid.Rows.Count)
            {
                _mainId = parendGrid[parendGrid.Row, parendGrid.ColFixed + PrjRationChangeMainCol_admin.CalMainID];
                theGrid.UpdateData(true, null, null);
            }
        }
        /// <summary>
        /// New ranges start with empty codes in both the grid row and the DataRow, each only when
        /// not null.
        /// </summary>
        public override void OnBeforeInsertFromUI(DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            if (_gridRow != null)
            {
                _gridRow[colFixed + PrjRationChangeRangeCol_admin.CalC1] = "";
                _gridRow[colFixed + PrjRationChangeRangeCol_admin.calC2] = "";
            }
            if (dRow != null)
            {
                dRow[PrjRationChangeRangeCol_admin.CalC1] = "";
                dRow[PrjRationChangeRangeCol_admin.calC2] = "";
            }

        }


        /// <summary>
        /// Locks the colID column against editing after the base handling runs.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);
            if (e.Col == grid.ColFixed + PrjRationChangeRangeCol_admin.colID)
                e.Cancel = true;
        }
	}
	#endregion
	#region PrjRationChangeWayCol_admin
	/// <summary>
	/// Column positions of the change-way grid. PrjRationChangedetail_admin reads colchangewayid
	/// from it as its parent key.
	/// </summary>
	public class PrjRationChangeWayCol_admin 
	{

		public static readonly int colchangewayid = 0;

		public static readonly int CalMainID = 1;

		public static readonly int CalRationSort = 2;

		public static readonly int Calwayname = 3;

		public static readonly int calnumber = 4;

    
    }
	#endregion

}
