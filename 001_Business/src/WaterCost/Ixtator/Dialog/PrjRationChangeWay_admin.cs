/*
 * Supplies stored-procedure commands that select, insert, update and delete change-way rows
 * belonging to one main record, and handles events for the grid that shows them. The main record
 * id lives in _mainId, which is set when the parent grid's selection changes and is then used by
 * both the select and the insert commands, so a parent row must be selected before either gives
 * meaningful results. Update and delete identify a row by its change-way id column. The grid hooks
 * fill defaults into new rows, blank near-zero quantities and keep the id column from being
 * edited.
 */
using System;
using WaterCost.Ixtator;
using Business;
using CommonCSharp;
using System.Data;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;

namespace WaterCost.Ixtator.Dialog
{
	public class PrjRationChangeWay_admin : PrjDataAccess
	{
		/// <summary>
		/// Main record id shared by the select and insert commands; it stays -1 until a parent row
		/// inside the data range is selected, and it holds whatever object the parent cell returns.
		/// </summary>
		public  object _mainId= -1;
        public PrjRationChangeWay_admin()
            :base()
        {
            // Pipe-separated captions, one per grid column, five in all.
            GridCaption = "代号|mainid|sort|名称|算量";
            // Maps the ID role to column index 0 of this grid.
            m_ColIdex = new ColIdexs();
            m_ColIdex.ID = 0;
        }
        /// <summary>
        /// Filters only by _mainId, so the row argument is not used.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {            
            SqlCommand mySqlSelectCommand = new SqlCommand( );
             mySqlSelectCommand.Connection = m_Connection;

             mySqlSelectCommand.CommandType = CommandType.StoredProcedure; 
             mySqlSelectCommand.CommandText = "gsfoundation.dbo.PR_Foundation_RationChange_SelectWay";  

             SqlParameter[] mySqlParameters;
                // The parameter copies _mainId when the command is built, so a later parent change
                // needs a freshly built command.
                mySqlParameters = new SqlParameter[] { 
											new SqlParameter("@mainid",	SqlDbType.Int, 4, ParameterDirection.Input, true, 10, 0,"", DataRowVersion.Proposed, _mainId)
					};
                foreach (SqlParameter mySqlParameter in mySqlParameters)
                    mySqlSelectCommand.Parameters.Add(mySqlParameter);
                return mySqlSelectCommand;         
        }

        /// <summary>
        /// Row must be a DataRow carrying the id, name and quantity columns, otherwise the cast or
        /// the column lookups throw.
        /// </summary>
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "gsfoundation.dbo.PR_Foundation_RationChange_UpdateWay";         
            var dRow = (DataRow)row;
            SqlParameter[] mySqlParameters;      
            mySqlParameters = new SqlParameter[] { 
                                             new SqlParameter("@changewayid",	SqlDbType.Int,4, ParameterDirection.Input, true,  10, 0,"", DataRowVersion.Proposed, dRow[PrjRationChangeWayCol_admin.colchangewayid]),
										     new SqlParameter("@wayname",		SqlDbType.VarChar, 200, ParameterDirection.Input, true,  0, 0,"", DataRowVersion.Proposed,dRow[PrjRationChangeWayCol_admin.Calwayname]),	  
											 new SqlParameter("@number",  SqlDbType.Decimal, 18, ParameterDirection.Input, true, 10, 0,"", DataRowVersion.Proposed,dRow[PrjRationChangeWayCol_admin.calnumber])
					};
            foreach (SqlParameter mySqlParameter in mySqlParameters)
                cmd.Parameters.Add(mySqlParameter);
            
            return cmd;        
        }

        /// <summary>
        /// Deletes by change-way id alone, so name and quantity are not sent.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_DeleteCommand(object row)
        {
            var cmd = new SqlCommand();
            cmd.Connection = m_Connection;

            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "gsfoundation.dbo.PR_Foundation_RationChange_deleteWay";

            var drow = (DataRow)row;
            SqlParameter[] mySqlParameters;
            mySqlParameters = new SqlParameter[]
                {
                    new SqlParameter("@changewayid",SqlDbType.Int,4,ParameterDirection.Input,true,10,0,"",DataRowVersion.Proposed,drow[PrjRationChangeWayCol_admin.colchangewayid])
                };
            foreach (SqlParameter mySqlParameter in mySqlParameters)
                cmd.Parameters.Add(mySqlParameter);

            return cmd;

        }

        /// <summary>
        /// Ties the new way to the global ration sort and to the current _mainId, so a parent row
        /// must already be selected.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_InsertCommand(object row)
        {
            var cmd = new SqlCommand();
            cmd.Connection =  m_Connection;	
			
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "gsfoundation.dbo.PR_Foundation_RationChange_insertWay"; 
             var dRow=(DataRow)row;
            SqlParameter[] mySqlParameters;
            mySqlParameters = new SqlParameter[]
            {
                new SqlParameter("@RationSort",SqlDbType.Int,4,ParameterDirection.Input,true,10,0,"",DataRowVersion.Proposed,TheGlobalRationSort.ID),
				new SqlParameter("@changewayid",SqlDbType.Int,4,ParameterDirection.Output,true,10,0,"",DataRowVersion.Proposed,null),
				new SqlParameter("@wayname",     SqlDbType.VarChar, 200, ParameterDirection.Input, true,0, 0,"", DataRowVersion.Proposed, dRow[PrjRationChangeWayCol_admin.Calwayname]),
				new SqlParameter("@number",       SqlDbType.Decimal, 18, ParameterDirection.Input, true, 10, 0,"", DataRowVersion.Proposed,dRow[PrjRationChangeWayCol_admin.calnumber]),
				new SqlParameter("@mainid",     SqlDbType.Int, 4, ParameterDirection.Input, true, 10, 0,"", DataRowVersion.Proposed, _mainId)
            };
            foreach (var mySqlParameter in mySqlParameters)
                    cmd.Parameters.Add(mySqlParameter);
            return cmd;
        }

        public override void OnParentGrid_SelChange(BaseGrid parendGrid, BaseGrid theGrid)
        {
            base.OnParentGrid_SelChange(parendGrid, theGrid);
            if (parendGrid == null) return;
            // Skips fixed header rows and positions outside the rows, such as -1 when nothing is
            // selected, so _mainId keeps its previous value.
            if (parendGrid.Row >= parendGrid.Rows.Fixed && parendGrid.Row < parendGrid.Rows.Count)
            {
                
               // Column constants count from the first data column, so the parent's ColFixed is
               // added to reach the real cell.
               _mainId= parendGrid[parendGrid.Row,parendGrid.ColFixed+PrjRationChangeMainCol_admin.CalMainID];
                // Reloads this grid so that it shows the ways of the newly selected main record.
                theGrid.UpdateData(true, null, null);

            }
        }


        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
        {
            // Grid row and data row are filled independently, and either one may be null.
            if (_gridRow != null)
            {
               _gridRow[colFixed+PrjRationChangeWayCol_admin.Calwayname] = "";
               _gridRow[colFixed + PrjRationChangeWayCol_admin.calnumber] = 0;
            }
            if (dRow != null)
            {
                
                dRow[PrjRationChangeWayCol_admin.Calwayname] = "";
                dRow[PrjRationChangeWayCol_admin.calnumber] = 0;
            }
        }
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            base.OnDrawOwnerCell(grid, e);
            try
            {
                // A quantity such as 0.00005 is drawn blank while the stored value is left
                // untouched, and a conversion failure leaves the drawn text as it was.
                if (e.Col == grid.ColFixed + PrjRationChangeWayCol_admin.calnumber && Math.Abs(Function.ToDouble(grid[e.Row, e.Col], 0d, false)) < 0.0001)
                    e.Text = "";
            }catch(Exception){}
        }
        
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);
            // Ids come from the insert procedure rather than from the user, so editing that column
            // is cancelled.
            if (e.Col == grid.ColFixed + PrjRationChangeWayCol_admin.colchangewayid)
            {
                e.Cancel = true;
            }
        }
       
	}
}
