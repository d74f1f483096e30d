/*
 * Describes a four-column rate table and builds the stored-procedure commands that load and save
 * it. PrjManualAppendCols gives the column offsets that OnBeforeShowGrid and OnDrawOwnerCell add
 * to grid.ColFixed to reach the two rate columns. The select command takes no parameters, while
 * the update command gets its parameters for one row from ParameterDefine. Rate cells hold
 * fractions and are painted as percentages.
 */
using System;
using System.Data.SqlClient;
using Business.Static;

namespace Business.Dialog.ManualConst
{
    //工长及高级工单价: ID,人工系数名称,工长及高级工,初级工
    public class PrjManualAppendCols
    {
        /// <summary>
        /// Offsets count from grid.ColFixed, so ID is the first data column rather than the first
        /// grid column.
        /// </summary>
        public static readonly int ID  = 0;
        public static readonly int Item  = 1;
        public static readonly int GzAndAdvance  = 2;
        public static readonly int Cj  = 3;
    }
    public class PrjManualAppend : PrjDataAccess
    {
        public PrjManualAppend()
        {         
        
        }


        public override int DataColFrozen
        {
            get
            {
                return 1;
            }
        }
        /// <summary>
        /// Pipe-separated headings, one for each PrjManualAppendCols index and in the same order.
        /// </summary>
        public override string GridCaption
        {
            get
            {
                string col = "ID|项目|工长及高中级工|初级工";
                return col;
            }
        }



        public override SqlCommand Get_SelectCommand(object row)
        {
            // The command is bound to the inherited connection and returned without being
            // executed.
            SqlCommand command = new SqlCommand();

            command.Connection = this.m_Connection;
            command.CommandType = System.Data.CommandType.StoredProcedure;

            command.CommandText = "Gs_Manual_Append_select";
            return  command;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand command = new SqlCommand();

            command.Connection = this.m_Connection;
            command.CommandType = System.Data.CommandType.StoredProcedure;
            command.CommandText = "[DBO].[Gs_Manual_Append_Update]".Trim();

            // Every parameter built for this row is added to the command in array order.
            System.Data.SqlClient.SqlParameter[] parameterss = ParameterDefine.get_UPDATE_MANUAL_Append(row);
             for(int i = 0;i< parameterss.Length;i++) command.Parameters.Add(parameterss[i]);            
             return command;
 
        }


        public override void OnBeforeShowGrid(WaterCost.Ixtator.BaseGrid grid) 
        {
            base.OnBeforeShowGrid(grid);
            // Both rate columns edit and display with three decimals.
            grid.Cols[grid.ColFixed + PrjManualAppendCols.GzAndAdvance].Format = "0.000";
            grid.Cols[grid.ColFixed + PrjManualAppendCols.Cj].Format = "0.000";
        }

        public override void OnDrawOwnerCell(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e) 
        {
            base.OnDrawOwnerCell(grid, e);
            // Fixed header rows keep their caption text.
            if (e.Row < grid.Rows.Fixed)
                return;

            if(e.Col == grid.ColFixed + PrjManualAppendCols.GzAndAdvance || e.Col == grid.ColFixed + PrjManualAppendCols.Cj)
            {                                
                // An empty or non-numeric cell is painted as it is.
                double  x;
                // TryParse failing leaves the default text, so a blank cell never shows as 0%.
                if (!double.TryParse(Convert.ToString(grid[e.Row, e.Col]), out x))
                    return;
                // Only the painted text changes: a stored 0.125 is shown as 12.5%, and the cell
                // value stays 0.125.
                string tx = (x*100).ToString()+"%";
             
                e.Text = tx;
                
            }
        }
    }
}
