/*
 * Supplies the caption, column offsets and stored-procedure commands for a table of items with two
 * coefficient columns, one for each kind of project named in the caption. Selection calls a
 * procedure with no parameters. Updates send parameters built from one row by ParameterDefine.
 * OnBeforeShowGrid fixes both coefficient columns to two decimals, and cell drawing is left to the
 * base class.
 */
using System;
using System.Data.SqlClient;
using Business.Static;

namespace Business.Dialog.ManualConst
{
    //辅助工系数
    public class PrjManualAuxiliaryCols
    {
        /// <summary>
        /// Offsets count from grid.ColFixed and match the caption's heading order.
        /// </summary>
        public static readonly int ID = 0;
        public static readonly int Item = 1;
        public static readonly int Hinge = 2;
        public static readonly int WaterAndRiver = 3;
    }
    public class PrjManualAuxiliary : PrjDataAccess
    {
        public PrjManualAuxiliary()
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
                string col = "ID|项目名称|枢纽工程|引水工程及河道工程";
                return col;
            }
        }



        public override SqlCommand Get_SelectCommand(object row)
        {
            // The command only names the procedure and the inherited connection; it is not
            // executed here.
            SqlCommand command = new SqlCommand();

            command.Connection = this.m_Connection;
            command.CommandType = System.Data.CommandType.StoredProcedure;
            command.CommandText = "GS_Manual_Auxiliary_Select";
            return command;
        }

      
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand command = new SqlCommand();

            command.Connection = this.m_Connection;
            command.CommandType = System.Data.CommandType.StoredProcedure;
            command.CommandText = "[DBO].[Gs_Manual_Auxiliary_Update]".Trim();

            // Each parameter for the given row is added to the command in array order.
            System.Data.SqlClient.SqlParameter[] parameterss = ParameterDefine.get_UPDATE_MANUAL_Auxiliary(row);
            for (int i = 0; i < parameterss.Length; i++) command.Parameters.Add(parameterss[i]);
            return command;
 
        }


        public override void OnBeforeShowGrid(WaterCost.Ixtator.BaseGrid grid) 
        {
            base.OnBeforeShowGrid(grid);
            // Display only: a stored 1.5 shows as 1.50, and the stored value is not rounded.
            grid.Cols[grid.ColFixed + PrjManualAuxiliaryCols.Hinge].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjManualAuxiliaryCols.WaterAndRiver].Format = "0.00";
        }

        public override void OnDrawOwnerCell(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e) 
        {
            // Unlike PrjManualAppend, no percentage text is drawn here.
            base.OnDrawOwnerCell(grid, e);
        }
    }
}
