/*
 * Maintains the freight-cost type table, one row per driveSortID holding goods grades, loading
 * coefficients, two rail percentages and a read-only price. New rows get the next ID from the
 * database and default coefficients of 1, which OnDrawOwnerCell then draws blank. Renaming a type
 * copies the new name into every row of the module's material-detail grid that has the same
 * driveSortID. Export reads this table with its main and detail tables into one three-table
 * DataSet. Import walks that same shape, inserting or renumbering each fee row and then its main
 * and detail rows.
 */
using System;
using System.Data.SqlClient ;
using System.Data ;
using Business.Function;
using VbLibrary ;
using C1.Win.C1FlexGrid;
using WaterCost.Ixtator;
using Business.Static;
namespace Business.PrjMaterialCal
{
    #region Cols
    /// <summary>
    /// ，装载系数表固定栏位
    /// </summary>
    public class PrjMaterialDriveFeeCols
    {
        /// <summary>
        /// Indices are relative to the first data column. Columns 3 to 6 and 7 to 10 each hold one
        /// value per mode in the order train, car, boat, other, matching the second caption row.
        /// That is why ColCarGoodGrid (4) follows ColBoatGoodGrid (5) in the list.
        /// </summary>
        public static int ColdriveSortID = 0;
        public static int ColdriveSortName = 1;
        public static int Coldriveunit = 2;
        public static int ColTranGoodGride = 3;
        public static int ColBoatGoodGrid = 5;
        public static int ColCarGoodGrid=4;
        public static int ColOtherGoodGride = 6;
        public static int ColTranGoodNum = 7;
        public static int ColCarGoodNum = 8;
        public static int ColBoatGoodNum = 9;
        public static int ColOtherGoodNum = 10;
        public static int ColTranAllPercent = 11;
        public static int ColTranPartPercent = 12;

        public static int ColPrice = 13;
    }
    #endregion
    public class PrjMaterialDriveFee:PrjDataAccess
    {
        #region 事件
        public PrjMaterialDriveFee()
        {
          // Two caption rows: the first repeats a group heading over each column it spans, and the
          // second names each column.
          GridCaption =
                 "driveSortID|运杂费名称|单位|货物等级|货物等级|货物等级|货物等级|装载系数|装载系数|装载系数|装载系数|火车|火车|运杂费合计\n" +
                 "driveSortID|运杂费名称|单位|火车|汽车|船运|othergrid|火车|汽车|船运|otherNum|整车|零担|运杂费合计";
        }
        /// <summary>
        /// Takes no parameters, so the whole table loads whatever row is passed; ExportFile runs
        /// the same procedure by name.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
             SqlCommand  Com=new SqlCommand ();
            Com.Connection = this.m_Connection;


            Com.CommandType = System.Data.CommandType.StoredProcedure;
            Com.CommandText = "GS_MaterialDriveFee_Select";
            return Com;
    
        }
        /// <summary>
        /// Delete, update and insert commands are only built here, not executed; ParameterDefine
        /// maps the row to the procedure parameters.
        /// </summary>
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand Com = new SqlCommand ();
            Com.Connection = this.m_Connection;


            Com.CommandType = System.Data.CommandType.StoredProcedure;
            Com.CommandText = "GS_MaterialDriveFee_delete";
            SqlParameter[] paramet = ParameterDefine.get_DELETE_MATERIALDRIVEFEE(row);
            for (int i = 0; i < paramet.Length; i++)
                Com.Parameters.Add(paramet[i]);
            return Com;
        

        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand Com = new SqlCommand ();
            Com.Connection = this.m_Connection;


            Com.CommandType = System.Data.CommandType.StoredProcedure;
            Com.CommandText = "GS_MaterialDriveFee_update";
            SqlParameter[] paramet = ParameterDefine.get_UPDATE_MATERIALDRIVEFEE(row);
            for (int i = 0; i < paramet.Length; i++)
                Com.Parameters.Add(paramet[i]);
            return Com;
        
         
        }

        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand Com = new SqlCommand ();
            Com.Connection = this.m_Connection;


            
            Com.CommandType = System.Data.CommandType.StoredProcedure;
            Com.CommandText = "GS_MaterialDriveFee_Insert";
            SqlParameter[] paramet =ParameterDefine.get_INSERT_MATERIALDRIVEFEE(row);
            for (int i = 0; i < paramet.Length; i++)
                Com.Parameters.Add(paramet[i]);

            return Com;
        
    
        }
        public override void OnBeforeEdit(WaterCost.Ixtator.BaseGrid grid, RowColEventArgs e)
        {
            // The price cell cannot be edited directly in the grid.
            if (e.Col == grid.ColFixed + PrjMaterialDriveFeeCols.ColPrice)
                e.Cancel = true;
        }

        /// <summary>
        /// In the four loading-coefficient columns, a value equal to 1 (within 1e-7) is drawn as
        /// empty text, so the default coefficients of new rows show as blank. A cell that does not
        /// parse as a number is drawn unchanged.
        /// </summary>
        public override void OnDrawOwnerCell(WaterCost.Ixtator.BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;
            if (e.Col < 0 || e.Col >= grid.Cols.Count) return;
            // j turns the grid column into a PrjMaterialDriveFeeCols index.
            int j = e.Col - grid.ColFixed;
            try
            {
                if (PrjMaterialDriveFeeCols.ColTranGoodNum == j || PrjMaterialDriveFeeCols.ColOtherGoodNum == j
                    || PrjMaterialDriveFeeCols.ColCarGoodNum == j || PrjMaterialDriveFeeCols.ColBoatGoodNum == j)
                {
                    double v = double.Parse(grid[e.Row, e.Col].ToString());
                    if (System.Math.Abs(v - 1) < 0.0000001)
                    {
                        e.Text = "";
                    }
                }
            }
            catch (Exception exi)
            {
            	
            }
        }
        /// <summary>
        /// Returns the largest driveSortID in priceMaterialDriveSort plus one, e.g. 7 gives 8. If
        /// the scalar does not parse as an int, the error goes to HandleOtherExption and 1 is
        /// returned.
        /// </summary>
        private int getAutoGljCode()
        {
            string getMaxGljCodeSql = "SELECT max(driveSortID) AS num   FROM dbo.priceMaterialDriveSort";
            object obj = this.TheModule.ExecuteScalar(CommandType.Text, getMaxGljCodeSql);

            int Code = 0;
            try { Code = int.Parse(obj.ToString()); }
            catch (Exception ti)
            {
                ExceptionFinction.HandleOtherExption(ti, null);
            }
            return Code + 1;
        }
       
        /// <summary>
        /// 用户确认的时候[运杂费名称]变动自动修改其...的名称
        /// </summary>
        private void setmeterialDriveFeeName(BaseGrid grid)
        {
            // Copies the edited row's name into the ColDriveSortFeeName cell of every
            // material-detail row whose ColDriveSortID matches. Any parse failure, such as a blank
            // ID in one detail row, ends the loop silently, so later rows stay unchanged.
            try
            {
                BaseGrid PrjgridMaterialdetail = TheModule.m_PrjMaterialDetail.TheGrid;
                int lasteditRowdriveSortID = int.Parse(grid[grid.Row, grid.Cols.Fixed + PrjMaterialDriveFeeCols.ColdriveSortID].ToString());
                string lastEditRowdriveSortName = grid[grid.Row, grid.Cols.Fixed + PrjMaterialDriveFeeCols.ColdriveSortName].ToString();

                for (int index = PrjgridMaterialdetail.Rows.Fixed; index < PrjgridMaterialdetail.Rows.Count; index++)
                {
                    int driveSortIDSort = int.Parse(PrjgridMaterialdetail[index, PrjgridMaterialdetail.Cols.Fixed + PrjMaterialDetailCols.ColDriveSortID].ToString());
                    if ( lasteditRowdriveSortID ==driveSortIDSort)
                    {
                        PrjgridMaterialdetail[index, PrjgridMaterialdetail.Cols.Fixed + PrjMaterialDetailCols.ColDriveSortFeeName] = lastEditRowdriveSortName;

                    }
                }
            }
            catch (Exception exi)
            {

            }
        }
        /// <summary>
        /// //用户确认的时候[单价]变动自动修改其详细表的单价
        /// </summary>
        /// <param name="grid"></param>
        private void setMeterialDriveFee(BaseGrid grid)
        {
            // Uses the same matching as the name copy, but writes this row's price with three
            // decimals, e.g. 4.5 as "4.500", into each matching ColDriveFee cell. A failure stops
            // the loop silently.
            try
            {
                BaseGrid PrjgridMaterialdetail = TheModule.m_PrjMaterialDetail.TheGrid;
                int driveSortIDdownDetail = int.Parse(grid[grid.Row, grid.Cols.Fixed + PrjMaterialDriveFeeCols.ColdriveSortID].ToString ());
                decimal number = decimal.Parse(grid[grid.Row, grid.Cols.Fixed + PrjMaterialDriveFeeCols.ColPrice].ToString ());

                for (int index = PrjgridMaterialdetail.Rows.Fixed; index < PrjgridMaterialdetail.Rows.Count; index++)
                {
                    int driveSortIDdown = int.Parse(PrjgridMaterialdetail[index, PrjgridMaterialdetail.Cols.Fixed + PrjMaterialDetailCols.ColDriveSortID].ToString());
                    if (driveSortIDdownDetail == driveSortIDdown)
                    {
                        PrjgridMaterialdetail[index, PrjgridMaterialdetail.Cols.Fixed + PrjMaterialDetailCols.ColDriveFee,true] = number.ToString("0.000");

                    }
                }
            }
            catch (Exception exi)
            {

            }
        }

        public override void AfterEdit(WaterCost.Ixtator.BaseGrid grid, RowColEventArgs e)
        {
            // Only a change to the name column is propagated.
            if (e.Col == grid.Cols.Fixed + PrjMaterialDriveFeeCols.ColdriveSortName)
                setmeterialDriveFeeName(grid);
        }
        /// <summary>
        /// Fills a new row with the next driveSortID and defaults: an empty name, a price and both
        /// percentages of 0, and all four loading coefficients set to 1. Goods grades and unit are
        /// left unset. getAutoGljCode is called once, so the DataRow and the grid row get the same
        /// ID; either target may be null.
        /// </summary>
        public override  void OnBeforeInsertFromUI(System.Data.DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow,int colFixed, C1.Win.C1FlexGrid.Row parentGridRow,
            int parentColFixed, object UserData)
        {
            int driveSortIDCode = getAutoGljCode();
            if (dRow != null)
            {//对于左边数据表
                dRow[PrjMaterialDriveFeeCols.ColdriveSortID] = driveSortIDCode;
                dRow[PrjMaterialDriveFeeCols.ColTranAllPercent] = 0;
                dRow[PrjMaterialDriveFeeCols.ColPrice] = 0;
                dRow[PrjMaterialDriveFeeCols.ColTranGoodNum] = 1;
                dRow[PrjMaterialDriveFeeCols.ColTranPartPercent] = 0;
                dRow[PrjMaterialDriveFeeCols.ColCarGoodNum] = 1;
                dRow[PrjMaterialDriveFeeCols.ColOtherGoodNum] = 1;
                dRow[PrjMaterialDriveFeeCols.ColBoatGoodNum] = 1;
                dRow[PrjMaterialDriveFeeCols.ColdriveSortName] = "";

            }
            if (_gridRow != null)
            {//对于右边显示表
                _gridRow[colFixed + PrjMaterialDriveFeeCols.ColdriveSortID] = driveSortIDCode;
                _gridRow[colFixed + PrjMaterialDriveFeeCols.ColPrice] = 0;

                _gridRow[colFixed + PrjMaterialDriveFeeCols.ColdriveSortName] = "";
                _gridRow[colFixed + PrjMaterialDriveFeeCols.ColTranAllPercent] =0;
                _gridRow[colFixed + PrjMaterialDriveFeeCols.ColTranGoodNum] = 1;

                _gridRow[colFixed + PrjMaterialDriveFeeCols.ColTranPartPercent] = 0;
                _gridRow[colFixed + PrjMaterialDriveFeeCols.ColCarGoodNum] = 1;
                _gridRow[colFixed + PrjMaterialDriveFeeCols.ColOtherGoodNum] = 1;
                _gridRow[colFixed + PrjMaterialDriveFeeCols.ColBoatGoodNum] = 1;
            }
        }
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
                // With no data rows nothing happens, so the unit drop-down list is set only when
                // at least one row exists. Otherwise the cursor moves to the first data row.
                if (grid == null)
                    return;
                if (grid.Rows.Count <= grid.Rows.Fixed)
                    return;
                ((C1FlexGrid)grid).Row = grid.Rows.Fixed;
                ((C1FlexGrid)grid).Cols[grid.ColFixed + PrjMaterialDriveFeeCols.Coldriveunit].ComboList = "|M3|元|%|根|吨|t|条"; 
                
        }
       
        public override void OnCellChanged(WaterCost.Ixtator.BaseGrid grid, int row, int col)
        {
           

        }
        /// <summary>
        /// 导入
        /// </summary>
        /// <param name="RationSort"></param>
        /// <param name="VerInfo"></param>
        /// <param name="dt"></param>
        public override bool ImportFile(int RationSort, int VerInfo, DataSet dt, int ImportOption)
        {
            // dt must hold three tables in ExportFile's order: fee rows, main rows and detail
            // rows. Each fee row is imported, then its main rows, matched on driveSortID. For each
            // main row, its detail rows are imported, matched on driveSortID and ConditionID. The
            // method always returns true.
            foreach (DataRow dataTemp in dt.Tables[0].Rows)
            {
                // NewRow gives a detached row, so changing its ID below does not alter the table
                // being enumerated.
                DataRow adRow = dt.Tables[0].NewRow();

                for (int ij = 0; ij < dataTemp.ItemArray.Length; ij++)
                    adRow[ij] = dataTemp[ij];
                // The insert and update commands are built while adRow still carries the imported
                // ID. Only then is a fresh ID assigned and a third command built from it.
                SqlCommand ifCommand = this.Get_InsertCommand(adRow);
                //添加导出数据带其它数据
                SqlCommand elseCommand = this.Get_UpdateCommand(adRow);
                int nDI = getAutoGljCode();
                adRow[PrjMaterialDriveFeeCols.ColdriveSortID] = nDI;
                SqlCommand elseInsert = this.Get_InsertCommand(adRow);

                object pValue = null;
                // ImportRecord gets all three commands and ImportOption by reference and returns
                // the action taken; AFVr then decides how the child rows are handled.
                int AFVr = Business.Function.ImportExportFunction.ImportRecord(ifCommand, elseCommand,
                    elseInsert, ref ImportOption, ref pValue);
                DataRow[] empRows = dt.Tables[1].Select("driveSortID='" + dataTemp[PrjMaterialDriveFeeCols.ColdriveSortID].ToString()
                    + "'");
                // On Replace, the existing main rows for the imported ID are deleted first; quotes
                // in the ID are doubled for the SQL literal.
                if (AFVr == ImportAction.Replace)
                {
                    //先全部删除
                    string DeletSql = "delete from [dbo].[priceMaterialDriveMain] where driveSortID='{0}'";
                    DeletSql = string.Format(DeletSql, dataTemp[PrjMaterialDriveFeeCols.ColdriveSortID].ToString().Replace("'", "''"));
                    TheModule.ExecuteNonQuery(CommandType.Text, DeletSql);
                }
                foreach (DataRow dataTemp2 in empRows)
                {
                    int actionvalue = ImportAction.Skip;
                    //替换或者插入都是插入，先会溯源表删除
                    if (AFVr == ImportAction.Insert || AFVr == ImportAction.Replace)
                    {
                        ifCommand = this.TheModule.m_PrjMaterialDriveMain.Get_InsertCommand(dataTemp2);
                        ImportExportFunction.ImportRecord(ifCommand, null, null, ref ImportOption, ref pValue);
                        actionvalue = ImportAction.Insert;

                    }
                    if (AFVr == ImportAction.New)
                    {
                        // For New, the main row is moved to the fresh ID before it is inserted.
                        dataTemp2[PrjMaterialDriveMainCols.ColdriveSortID] = nDI;
                        ifCommand = this.TheModule.m_PrjMaterialDriveMain.Get_InsertCommand(dataTemp2);
                        ImportExportFunction.ImportRecord(ifCommand, null, null, ref ImportOption, ref pValue);
                        actionvalue = ImportAction.New;
                    }

                    // The filter uses dataTemp, the untouched source row, so the original ID still
                    // finds the detail rows after a main row has been renumbered.
                    string Strf = "[driveSortID]={0} and [ConditionID]={1}";
                    Strf = string.Format(Strf, dataTemp[PrjMaterialDriveFeeCols.ColdriveSortID],dataTemp2[PrjMaterialDriveMainCols.ColConditionID]);
                    DataRow[] empRows1 = dt.Tables[2].Select(Strf);
                    foreach (DataRow dataTemp1 in empRows1)
                    {
                        // Detail rows move onto the fresh ID only in the New case.
                        if (AFVr == ImportAction.New)
                        {
                            if (actionvalue == ImportAction.New)
                                dataTemp1[PrjMaterialDriveDetailCols.ColdriveSortID] = nDI;

                        }


                        // Each matched detail row is inserted through the detail class's command
                        // builder.
                        ifCommand = this.TheModule.m_PrjMaterialDriveDetail.Get_InsertCommand(dataTemp1);
                        ImportExportFunction.ImportRecord(ifCommand, null, null, ref ImportOption,
                            ref pValue);


                    }
                    //现在删除

                    foreach (DataRow dataTemp1 in empRows1)
                        dt.Tables[2].Rows.Remove(dataTemp1);
                    if (actionvalue == ImportAction.Skip)
                    {
                    }
                }
                //现在删除

                foreach (DataRow dataTemp2 in empRows)
                    dt.Tables[1].Rows.Remove(dataTemp2);
            }
            return true ;
        }
        /// <summary>
        /// 导出
        /// </summary>
        /// <param name="exportDb"></param>
        /// <returns></returns>
        public override DataSet ExportFile(string exportDb)
        {
            string dbName = TheModule.Connection.Database;
            try
            {
                // A three-statement batch returns the fee, main and detail tables in that order,
                // which is the order ImportFile reads them. The first statement runs the fee
                // select procedure by its qualified name.
                string Sql = "{0}.Dbo.GS_MaterialDriveFee_Select;" +
                              "select [driveSortID],[ConditionID],[ConditionCode],[Condition],[ConditionAdress],[ConditionPercent],[ConditionNum]" +
                                " from {0}.dbo.priceMaterialDriveMain;" +
                              "select [DriveDtailID],[driveSortID],[ConditionID],[DriveFeeSortName],[DriveBEAdress],[DriveLenght],[DriveFeeFormula]," +
                               "[DriveFeeFormulaOther],[DriveFeeSUM] from {0}.dbo.priceMaterialDriveDetail";
                string exportTheDb = "";
                // A null or blank exportDb falls back to the connection's current database.
                if (exportDb != null && exportDb.Trim().Length > 0)
                    exportTheDb = exportDb;
                else
                    exportTheDb = TheModule.Connection.Database;
                // The name is bracket-quoted with any ] doubled, e.g. a]b becomes [a]]b].
                Sql = string.Format(Sql, "[" + exportTheDb.Replace("]", "]]") + "]");
                DataSet DT = this.TheModule.ExecuteDataset(CommandType.Text, Sql);
                return DT;
            }
            finally
            {

            }
        }
        #endregion
    }
}
