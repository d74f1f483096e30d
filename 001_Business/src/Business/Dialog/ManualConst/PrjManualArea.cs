/*
 * Supplies the caption, column offsets and stored-procedure commands for a three-column table of
 * areas and their coefficients. The select procedure runs without parameters. Updates take their
 * parameters from the edited row through ParameterDefine. Both display hooks only call the base
 * class, so values use the grid's default formatting.
 */
using System;
using System.Data.SqlClient;
using Business.Static;
namespace Business.Dialog.ManualConst
{
    //地区系数
    public class PrjManualAreaCols
    {
        /// <summary>
        /// Offsets are added to grid.ColFixed by callers, so ID is the first data column.
        /// </summary>
        public static readonly int ID = 0;
        public static readonly int AreaName  = 1;
        public static readonly int AreaQuotiety = 2;       
    }
    public class PrjManualArea : PrjDataAccess
    {
        public PrjManualArea()
        {         
        
        }


        public override int DataColFrozen
        {
            get
            {
                return 1;
            }
        }
        public override string GridCaption
        {
            get
            {
                string col = "ID|地区名称|地区系数";
                return col;
            }
        }



        public override SqlCommand Get_SelectCommand(object row)
        {
            // Returned unexecuted on the inherited connection; CommandType must stay
            // StoredProcedure for the name to run.
            SqlCommand command = new SqlCommand();

            command.Connection = this.m_Connection;
            command.CommandType = System.Data.CommandType.StoredProcedure;
            command.CommandText = "Gs_Manual_Area_select";
            return command;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand command = new SqlCommand();

            command.Connection = this.m_Connection;
            command.CommandType = System.Data.CommandType.StoredProcedure;
            command.CommandText = "[DBO].[Gs_Manual_Area_Update]".Trim();

            // All parameters built for the edited row are copied onto the command.
            SqlParameter[] parameterss = ParameterDefine.get_UPDATE_MANUAL_Area(row);
            for (int i = 0; i < parameterss.Length; i++) command.Parameters.Add(parameterss[i]);
             
             return command;
 
        }


        public override void OnBeforeShowGrid(WaterCost.Ixtator.BaseGrid grid) 
        {
            // No column format is set here, unlike the append and auxiliary tables, so the
            // coefficient shows with default formatting.
            base.OnBeforeShowGrid(grid);           
        }

        public override void OnDrawOwnerCell(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e) 
        {
            base.OnDrawOwnerCell(grid, e);            
        }
    }
}
