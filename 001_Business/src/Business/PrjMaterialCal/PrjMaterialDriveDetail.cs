/*
 * Edits the freight-cost detail rows that belong to the selected row of the parent main grid,
 * keyed by that row's driveSortID and ConditionID. Selecting a parent row reloads this grid with
 * those two keys, and new rows inherit both keys from the parent. Row changes reach the database
 * through four stored-procedure command builders. Editing either formula cell evaluates both
 * expressions into the row's amount. The summed detail amounts are then read from the database and
 * written to the parent row's quantity cell, which also happens after rows are deleted.
 */
using System;
using System.Data.SqlClient ;
using VbLibrary;
using System.Data ;
using WaterCost.Ixtator;
using C1.Win.C1FlexGrid;
using Business.Function;
using Business.Static;
namespace Business.PrjMaterialCal
{
    #region Cols
    /// <summary>
    /// ，材料运杂费明细表.明细表固定栏位
    /// </summary>
    public class PrjMaterialDriveDetailCols
    {
        // 托运电费记录编码,driveSortID,运输费用类型主键,费用项目,起讫点,距离KM,计算式,otherFee,金额
        public static int  ColDriveDtailID=0;
        /// <summary>
        /// Indices count from the first data column: grid code adds grid.ColFixed, while DataRow
        /// access uses them unchanged, as OnBeforeInsertFromUI shows.
        /// </summary>
        public static int ColdriveSortID=1;
        public static int ColConditionID=2;
        public static int ColDriveFeeSortName=3;
        public static int ColDriveBEAdress=4;
        public static int ColDriveLenght=5;
        public static int ColDriveFeeFormula=6;
        public static int ColDriveFeeFormulaOther=7;
        public static int ColDriveFeeSUM=8;

    }
    #endregion
    /// <summary>
    /// PrjMaterialDriveDetail 的摘要说明。
    /// </summary>
    /// 
    public class PrjMaterialDriveDetail:PrjDataAccess
    {
        #region 事件
        public PrjMaterialDriveDetail()
        {
            
            // Nine pipe-separated captions, one for each PrjMaterialDriveDetailCols index, in the
            // same order.
            GridCaption=
                "DriveDtailID|driveSortID|ColConditionID|费用项目|起讫点|距离|计算式|otherFee|金额";
             m_ColIdex = new ColIdexs();
            m_ColIdex.ID = 0;
            

        }
        /// <summary>
        /// Builds the select command on the shared connection but does not execute it;
        /// ParameterDefine turns the row object into the procedure's parameters. The delete, update
        /// and insert builders below follow the same pattern, each with its own procedure and
        /// parameter helper.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object  row)
        {
            SqlCommand Com = new SqlCommand ();
            Com.Connection = this.m_Connection ;

            Com.CommandType = System.Data.CommandType.StoredProcedure ;
            Com.CommandText = "GS_MaterialDriveDetail_Select";
            SqlParameter [] paramet =ParameterDefine.get_SELECT_MATERIALDRIVEDETAIL(row);
            for(int i = 0;i<paramet.Length ;i++)
                Com.Parameters.Add (paramet[i]);
             return Com;
    
        }
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand Com = new SqlCommand ();
            Com.Connection = this.m_Connection ;

            Com.CommandType = System.Data.CommandType.StoredProcedure ;
            Com.CommandText = "GS_MaterialDriveDetail_Delete";
            SqlParameter [] paramet =ParameterDefine.get_DELETE_MATERIALDRIVEDETAIL (row);
            for(int i = 0;i<paramet.Length ;i++)
                Com.Parameters.Add (paramet[i]);
            return Com;
        

        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand Com = new SqlCommand ();
            Com.Connection = this.m_Connection ;


            Com.CommandType = System.Data.CommandType.StoredProcedure;
            Com.CommandText = "GS_MaterialDriveDetail_Update";
            SqlParameter[] paramet = ParameterDefine.get_UPDATE_MATERIALDRIVEDETAIL(row);
            for (int i = 0; i < paramet.Length; i++)
                Com.Parameters.Add(paramet[i]);
            return Com;
        
          
        }
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand Com = new SqlCommand ();
            Com.Connection = this.m_Connection ;
            Com.CommandType = System.Data.CommandType.StoredProcedure ;
            Com.CommandText = "GS_MaterialDriveDetail_Insert";
            SqlParameter [] paramet = ParameterDefine.get_INSERT_MATERIALDRIVEDETAIL(row);
            for(int i = 0;i<paramet.Length ;i++)
                Com.Parameters.Add (paramet[i]);

            return Com;
        
    
        }
        /// <summary>
        /// The amount column is filled by ComputeDetailPrice, so direct edits to it are cancelled.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            if (e.Col == grid.ColFixed +PrjMaterialDriveDetailCols.ColDriveFeeSUM )
                e.Cancel = true;
        }
        public override void AfterEdit(BaseGrid grid,RowColEventArgs e)
        {
            int ColFormulaIndex = grid.ColFixed + PrjMaterialDriveDetailCols.ColDriveFeeFormula;
            int ColFormulaOtherIndex =grid.ColFixed+PrjMaterialDriveDetailCols.ColDriveFeeFormulaOther ;
            // Only the two expression columns drive the amount. The row amount is written first,
            // and the parent total is refreshed afterwards.
            if (e.Col == ColFormulaIndex  ||e.Col ==ColFormulaOtherIndex )
            {
                ComputeDetailPrice(grid);
                ComputeSumToMain(grid);
            }
        }

        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
                int ColFormulaIndex = grid.ColFixed + PrjMaterialDriveDetailCols.ColDriveFeeFormula;
                int ColFormulaOtherIndex =grid.ColFixed+PrjMaterialDriveDetailCols.ColDriveFeeFormulaOther ;
                // Deleting rows changes the total, so only the parent quantity is refreshed; no
                // row amount needs recomputing.
                ComputeSumToMain(grid);
        }

        /// <summary>
        /// Evaluates the current row's main and other-fee expressions and stores their sum in the
        /// amount column. Full-width brackets and operators are first turned into ASCII, and a
        /// blank expression counts as 0. For example, "（10＋5）＊2" becomes "(10+5)*2", which gives
        /// 30; with an empty other-fee cell the amount is 30.
        /// </summary>
        private void ComputeDetailPrice(BaseGrid grid)
        {
            int ColFormulaIndex = grid.ColFixed + PrjMaterialDriveDetailCols.ColDriveFeeFormula;
            int ColFormulaOtherIndex =grid.ColFixed+PrjMaterialDriveDetailCols.ColDriveFeeFormulaOther ;
            int ColSum =grid.ColFixed +PrjMaterialDriveDetailCols.ColDriveFeeSUM ;
            double v1 = 0;
            double v2 = 0;
            double v3 = 0;
            try
            {
                string exp1 = grid[grid.Row,ColFormulaIndex].ToString();
                string exp2 = grid[grid.Row,ColFormulaOtherIndex].ToString();
                //处理一下
                exp1 = exp1.Replace("（", "(").Replace("）", ")").Replace("＋", "+").Replace("－", "-");
                exp1 = exp1.Replace("＊", "*").Replace("／", "/");

                exp2 = exp2.Replace("（", "(").Replace("）", ")").Replace("＋", "+").Replace("－", "-");
                exp2 = exp2.Replace("＊", "*").Replace("／", "/");
                if (exp1.Trim().Length <= 0)
                    v1 = 0;
                else
                    v1 = CustomFormula.CalcluteNormalExpress.Calclute(exp1.ToString());
                if (exp2.ToString().Trim().Length <= 0)
                    v2 = 0;
                else
                    v2 = CustomFormula.CalcluteNormalExpress.Calclute(exp2.ToString());

                // On success the stored amount is the main formula's value plus the other-fee
                // result.
                v3 = v1 + v2;
            }
            catch (Exception ex)
            {
                // On failure the cell being edited is cleared, and the amount keeps whatever part
                // was already evaluated. For example, if the main formula gives 30 and the other
                // fee fails, 30 is stored; if the main formula fails, 0 is stored. The finally
                // block writes the amount in either case.
                grid[grid.Row,grid.Col] = "";
                Resource.ShowMessage("FORMULA_CANOT_PARSED");
                v3 = v1 + v2;
            }
            finally
            {
                grid[grid.Row,ColSum ,true] = v3;
            }
        }
        /// <summary>
        /// 合计写入条件的总计
        /// </summary>
        private void ComputeSumToMain(BaseGrid grid)
        {
            // Sum starts at 0, so a grid with no data rows writes 0.000 to the parent without
            // querying.
            decimal Sum = 0;
            try
            {
                if (grid.Rows.Count > grid.Rows.Fixed)
                {
                    // Both keys come from the parent grid's selected row. A blank or non-numeric
                    // key throws, and that error, like any error here, is swallowed, leaving the
                    // parent cell unchanged.
                    int driveSortIDValue = int.Parse(grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMaterialDriveMainCols.ColdriveSortID].ToString());
                    int ConditionIDValue = int.Parse(grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMaterialDriveMainCols.ColConditionID].ToString());
                   
                    string Sql = "SELECT sum(DriveFeeSUM) AS num  FROM {0} where driveSortID={1} and ConditionID={2}";
                    // The total is read from the stored detail table for this driveSortID and
                    // ConditionID, not summed from the grid's cells.
                    Sql = string.Format(Sql, "dbo.priceMaterialDriveDetail", driveSortIDValue,ConditionIDValue );
                    object vSum = this.TheModule.ExecuteScalar(CommandType.Text, Sql);
                    
                    Sum = decimal.Parse(vSum.ToString());
                }
                // Written with three decimals into the parent's ConditionNum column, e.g. a total
                // of 12.5 becomes "12.500".
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMaterialDriveMainCols.ColConditionNum, true] = Sum.ToString("0.000");
            }
            catch (Exception ex)
            {

            }
        }
        /// <summary>
        /// Links a new detail row to the selected parent by copying the parent's ConditionID and
        /// driveSortID. They go into the DataRow using raw indices and into the displayed grid row
        /// offset by colFixed. Either target may be null and is then skipped.
        /// </summary>
        public override  void OnBeforeInsertFromUI(System.Data.DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow,int colFixed, C1.Win.C1FlexGrid.Row parentGridRow,int parentColFixed,object UserData)
        {

                object vConditionID = parentGridRow[parentColFixed + PrjMaterialDriveMainCols.ColConditionID];
                object vdriveSortID = parentGridRow[parentColFixed + PrjMaterialDriveMainCols.ColdriveSortID];
                if (dRow != null)
                {//对于左边数据表
                    dRow[PrjMaterialDriveDetailCols.ColConditionID] = vConditionID;
                    dRow[PrjMaterialDriveDetailCols.ColdriveSortID] = vdriveSortID;

                }
                if (_gridRow != null)
                {//对于右边显示表
                    _gridRow[colFixed + PrjMaterialDriveDetailCols.ColConditionID] = vConditionID;
                    _gridRow[colFixed + PrjMaterialDriveDetailCols.ColdriveSortID] = vdriveSortID;

                }
        }
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
          
        }
        /// <summary>
        /// 父grid焦点发生变化
        /// </summary>
        /// <param name="grid"></param>
        public override void OnParentGrid_SelChange(BaseGrid grid, WaterCost.Ixtator.BaseGrid theGrid)
        {
            // Here grid is the parent grid. When its cursor is outside the data rows, this grid is
            // reloaded with null parameters; otherwise the selected row's driveSortID and
            // ConditionID are passed, in that order.
            if (grid == null)
                return;

            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
                TheGrid.UpdateData(true, null, null);
            else
            {
                C1.Win.C1FlexGrid.Row PatrentGridRow = grid.Rows[grid.Row];
                try
                {
                     object [] param =new object [2] {grid[grid.Row,grid.ColFixed + PrjMaterialDriveMainCols.ColdriveSortID],
                         grid[grid.Row,grid.ColFixed+PrjMaterialDriveMainCols.ColConditionID]}  ;
                    TheGrid.UpdateData(true,param, null );
                }
                catch (Exception exi)
                {
                    // A failure while reading the keys or reloading goes to the shared handler
                    // instead of reaching the selection event.
                    ExceptionFinction.HandleOtherExption(exi, null);

                }
            }
        }

      
        #endregion
    }
}
