/*
 * Edits the machine rows of a generator cost calculation stored in PriceMaterialDFSMachine and
 * feeds their sums into a parent parameter grid. Rows arrive through a selection dialog and are
 * mapped into grid cells with their line total already computed. Editing the quantity recomputes
 * that total. After quantity or capacity edits, inserts and deletes, setParGrid re-sums capacity
 * and cost in the database and writes both sums into the parent grid held in grid.UserData. A
 * CheckBox kept in the parent grid's UserData2 locks this grid: while it is ticked, edits are
 * cancelled and the add, delete, copy, paste and import commands are disabled.
 */
using System;
using System.Data;
using System.Data.SqlClient;

using WaterCost.Ixtator;
using C1.Win.C1FlexGrid;
using System.Windows.Forms;
using Business.Function;
using Business.Static;
using WaterCost.Ixtator.Dialog;
using WaterCost.Ixtator.Dialog.DlgInsertDetail;

namespace Business.PrjDfShui
{
    /// <summary>
    /// Zero-based data-column positions of the machine grid. Callers add the grid's fixed-column
    /// count to get the actual grid column.
    /// </summary>
    public class PrjDMachineCalCols
    {

        public static int ColID = 0;                 //自增编号
        public static int ColMaterialCode = 1;        //材料外键
        public static int ColMachineCode = 2 ;      //机械台班代号
        public static int Colname = 3;              //机械代号名称
        public static int Colunit = 4;              //单位
        public static int ColNumberGG = 5;         //额定容量
        public static int Colprice = 6;             //台班单价
        public static int Colnumber = 7;            //数量
        public static int Colpricetotol = 8;        //合价 
        public static int Colsort = 9;              //排序

      
    }
	public class PrjDMachineCal : PrjDataAccess
	{
		public PrjDMachineCal()
		{
            // Ten captions, matching PrjDMachineCalCols in order from ColID to Colsort.
            GridCaption = "ColID|ColMaterialCode|机械代号|机械名称|单位|额定容量|单价|数量|合价|sort";

            // Marks column 0, ColID, as the ID column.
            m_ColIdex = new ColIdexs();
                        m_ColIdex.ID = 0;

		}
        
        #region 列定义
        public override int DataColFrozen
		{
            get { return 4; }
        }
        #endregion


        /// <summary>
        /// Select parameters are built from the row by ParameterDefine, so the row passed in
        /// determines which machines are loaded.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType =CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_DFS_selectMachine]";
            cmd.Connection   = m_Connection;

            SqlParameter[] parameters = ParameterDefine.get_SELECT_DMachine(row);
            for (int i = 0; i < parameters.Length; ++i)
                cmd.Parameters.Add(parameters[i]);

            return cmd;
        
        }
        public override System.Data.SqlClient.SqlCommand Get_DeleteCommand(object row)
        {

            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_DFS_DeleteMachine]";
            cmd.Connection = m_Connection;

            SqlParameter[] parameters = ParameterDefine.get_DELETE_DMachine(row);
            for (int i = 0; i < parameters.Length; ++i)
                cmd.Parameters.Add(parameters[i]);

            return cmd;
        
        }
        public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row)
        {

            SqlCommand cmd = new SqlCommand();
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_DFS_updateMachine]";
            cmd.Connection = m_Connection;
            
            SqlParameter[] parameters = ParameterDefine.get_update_DMachine(row);
            for (int i = 0; i < parameters.Length; ++i)
                    cmd.Parameters.Add(parameters[i]);
            
            return cmd;

        }
        public override System.Data.SqlClient.SqlCommand Get_InsertCommand(object row)
        {

            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_DFS_MachineInsert]";
            cmd.Connection = m_Connection;

            SqlParameter[] parameters = ParameterDefine.get_insert_DMachine(row);
            for (int i = 0; i < parameters.Length; ++i)
                cmd.Parameters.Add(parameters[i]);

            return cmd;
        
        }

        //计算单机合价
        public override  void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            // Only quantity and rated capacity trigger this. The line total uses price and
            // quantity alone, but a capacity change still needs setParGrid because the capacity
            // sum multiplies numberGG by Number. For example, price 120.5 and quantity 4 give
            // 482.0, and a blank or non-numeric cell sets the total to 0.
            if( e.Col == grid.Cols.Fixed+ PrjDMachineCalCols.Colnumber ||e.Col == grid.Cols.Fixed +PrjDMachineCalCols.ColNumberGG)
            {
                decimal curvalue = new decimal(0);
                 try
                 {
                     decimal dprice = decimal.Parse(grid[e.Row, grid.Cols.Fixed + PrjDMachineCalCols.Colprice].ToString());
                     decimal dnumber = decimal.Parse(grid[e.Row, grid.Cols.Fixed + PrjDMachineCalCols.Colnumber].ToString());
                     curvalue = dprice * dnumber;
                 }
                 catch(System.Exception )
                 {
                     curvalue = new decimal(0) ; 
                 }

                 grid[e.Row, grid.Cols.Fixed + PrjDMachineCalCols.Colpricetotol] = curvalue;
                //由于设定值有所变化，需要直接更新父项目的值

                setParGrid(grid);
            }
            
        }
        //计算总的价格，给父项目赋值
        // 柴油机容量
        // 汽油机容量
        // 动力机械费合计
        public override  void OnAfterInsertRow(BaseGrid grid, DataRow row)
        {
            // Adding or removing a row changes both database sums, so the parent values are
            // recalculated.
            setParGrid(grid);
        }
        //计算总的价格，给父项目赋值
        // 柴油机容量
        // 汽油机容量
        // 动力机械费合计
        public override  void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            setParGrid(grid);

        }
        public override   void OnBeforeInsertFromUI(System.Data.DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
        {
            base.OnBeforeInsertFromUI (dRow, _gridRow, colFixed,parentGridRow ,parentColFixed ,UserData );
        }

        //如果已被计算，则无法进行装入材料操作
        public override  void UpdateCommandsStatus()
        {
            // The lock state is read from the CheckBox that the parent grid keeps in UserData2,
            // and that object must be a CheckBox for the cast to succeed.
            base.UpdateCommandsStatus();
            bool bCanModify = ((CheckBox)(TheModule.m_PrjDPar.TheGrid.UserData2)).Checked;

              
            TheGrid.UIElement.COMM_ADD.Enabled    = !bCanModify;
            TheGrid.UIElement.COMM_DELETE.Enabled = !bCanModify;
            TheGrid.UIElement.COMM_COPY.Enabled   = !bCanModify;
            TheGrid.UIElement.COMM_PASTE.Enabled  = !bCanModify;
            TheGrid.UIElement.COMM_IMPORT.Enabled = !bCanModify;
            TheGrid.UIElement.COMM_IMPORTOTHER.Enabled = !bCanModify;
        }

        //编辑前控制
        public override  void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
           
            // Code, name and price come from the selection dialog and the total is computed, so
            // these four columns cannot be typed into. The other columns stay editable unless the
            // lock below is on.
            if(e.Col==grid.ColFixed+ PrjDMachineCalCols.ColMachineCode  ||
                e.Col==grid.ColFixed+ PrjDMachineCalCols.Colname ||
                e.Col==grid.ColFixed+ PrjDMachineCalCols.Colprice||
                e.Col==grid.ColFixed+ PrjDMachineCalCols.Colpricetotol)
                  e.Cancel =true;


             bool bCanModify = ((CheckBox)(TheModule.m_PrjDPar.TheGrid.UserData2)).Checked;

             if (bCanModify)
                 e.Cancel = true;
        }

        //添加调用
        public override DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd, ref string GljCode)
        {
            // Sets both ref values for the caller, then restricts the dialog to
            // PriceMaterialDFSMachine rows, with MachineCode matched against the fixed code
            // C110010.
            batchAdd = true;
            GljCode = "C110010";
            // The dialog comes from the static TheDialog, so its name, page, select flags and
            // module are set again on every call.
            DlgInsertDetail dlg = DlgInsertDetail.TheDialog;
            dlg.Name = "添加发电机械";
            dlg.PageVisible = ShowPageFlag.Machine;
            StructForSelect selectFlag = new StructForSelect();
            selectFlag.gljCode = GljCode;
            selectFlag.selfTableGlJcode = "gljcode";
            selectFlag.ISLike = 0;
            selectFlag.ISZero = 1; //为零则只显示费率代码
            selectFlag.SelectType = 1;
            selectFlag.SelWhere = null;
            selectFlag.TableColGlj = "MachineCode";
            selectFlag.TableName = "PriceMaterialDFSMachine";
            dlg.SelectFlag = selectFlag;
            dlg.TheModule = TheModule;
            dlg.ShowDialog();
            // The dialog's selected table is returned only on OK; any other result returns null.
            if (dlg.DialogResult == DialogResult.OK)
                return dlg.TheSelectedTable;
            else
                return null;


        }
        /// <summary>
        /// Fills a new grid row from a row picked in the dialog, reading the dialog's own column
        /// names. The line total is quantity times unit price, capacity starts at 0, and sort is
        /// set to DFSMachine.CYJ, the value the sum queries filter on. Both numbers are parsed
        /// before any cell is written, so if either parse fails the row stays empty and the error
        /// goes to the handler.
        /// </summary>
        public override void MapCustRow2C1Row(ref Row gridRow, int colFixed, DataRow _row)
        {
            try
            {
                decimal enumber = decimal.Parse(_row["数量"].ToString());
                decimal eprice = decimal.Parse(_row["预算单价"].ToString());

                decimal curvalue = enumber * eprice;

                //设置gridRow的值
                gridRow[colFixed + PrjDMachineCalCols.ColMaterialCode] = _row["parentGljCode"];
                gridRow[colFixed + PrjDMachineCalCols.ColMachineCode] = _row["代号"];
                gridRow[colFixed + PrjDMachineCalCols.Colname] = _row["名称"];
                gridRow[colFixed + PrjDMachineCalCols.Colunit] = _row["单位"];
                gridRow[colFixed + PrjDMachineCalCols.Colprice] = _row["预算单价"];
                gridRow[colFixed + PrjDMachineCalCols.Colnumber] = _row["数量"];
                gridRow[colFixed + PrjDMachineCalCols.ColNumberGG] = 0;
                gridRow[colFixed + PrjDMachineCalCols.Colsort] = DFSMachine.CYJ;
                gridRow[colFixed + PrjDMachineCalCols.Colpricetotol] = curvalue;
                
            }
            catch (System.Exception e)
            {
                ExceptionFinction.HandleOtherExption(e,null) ;
            }


        }
        //栏位设置相关的代码
        // 向上更新
        private double SumMachineSelfNum(BaseGrid grid)
        {
            //对相关内容的汇总计算

            //容量汇总
            string strcmp = "select Sum(numberGG*Number) from dbo.PriceMaterialDFSMachine " +
                " where sort={0} and GljCode='{1}'";
            // Sums rows stored in the table, not the grid, limited to sort CYJ under code C110010.
            // For example, rows with (numberGG, Number) of (50, 2) and (30, 1) give 130. With no
            // rows SUM yields null, the parse fails and the result is 0.
            strcmp = string.Format(strcmp,DFSMachine.CYJ,"C110010");

            object objresult = TheModule.ExecuteScalar(CommandType.Text,strcmp);

            double result = 0;
            try{
                result = double.Parse(objresult.ToString());
            }
            catch(System.Exception )
            {
                result =0;
            }
            return result;

        }
        //计算发电机台班费用
        private double SumMachineHourFee(BaseGrid grid)
        {
            // Uses the same filter as SumMachineSelfNum but sums the stored line totals. Here the
            // quotes around the code come from the argument rather than the format string. A null
            // sum also ends up as 0.
            string strcmp = "select Sum(pricetotol) from dbo.PriceMaterialDFSMachine " +
                " where sort={0} and GljCode={1}";
            strcmp = string.Format(strcmp, DFSMachine.CYJ, "'C110010'");

            object objresult = TheModule.ExecuteScalar(CommandType.Text, strcmp);

            double result = 0;
            try
            {
                result = double.Parse(objresult.ToString());
            }
            catch (System.Exception)
            {
                result = 0;
            }
            return result; ;

        }
        /// <summary>
        /// Returns the index of the first row, counted from 0 and including fixed rows, whose
        /// trimmed ColFldEle_SPell cell equals strSpell exactly; returns -1 when none match.
        /// </summary>
        private int getRow(string strSpell, BaseGrid grid)
        {
            int irow = -1;
            for (int i = 0; i < grid.Rows.Count; i++)
            {
                string strsp = grid[i, grid.Cols.Fixed + PrjDParCalCols.ColFldEle_SPell].ToString().Trim();
                if (strsp.Equals(strSpell))
                {
                    irow = i ;
                    break;
                }
            }
            return irow;
        }
         
        //对ParGrid 赋值
        public void setParGrid(BaseGrid grid)
        {
            // grid.UserData must hold the parent BaseGrid. The two sums go into its ColFldEle_Num
            // column, on the rows keyed _EngineSelfNumber and _EngineTotalFee. Because both sums
            // are read from the database, they include only the rows already stored when this
            // runs.
            double enginSelfcap = SumMachineSelfNum(grid);
            double engineHourFee = SumMachineHourFee(grid);
            BaseGrid g = (BaseGrid)grid.UserData;
            //设发电机自备容量
            g[getRow( "_EngineSelfNumber",g),g.Cols.Fixed + PrjDParCalCols.ColFldEle_Num,true] = enginSelfcap;
            g[getRow("_EngineTotalFee", g), g.Cols.Fixed + PrjDParCalCols.ColFldEle_Num, true] =  engineHourFee;

         }
       

    }

}
