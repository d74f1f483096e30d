/*
 * Backs an editable grid of equipment transport-fee rows and its storage through stored
 * procedures. The Get_*Command overrides build select, insert, update and delete commands on the
 * inherited connection, and the grid hooks control editing, new-row defaults, lookup display and
 * drawing. After each edit on a row whose hand-entry flag is off, AfterEdit recomputes from the
 * cursor row's cells. For the four equipment types GetIsMainSB accepts, ComputeFeeNoOther first
 * derives the rail-plus-road freight and writes it to the grid. ComputeFee then reads that cell
 * back to form the combined rate. ImportFile and ExportFile move rows through the same insert and
 * select procedures.
 */
using System;
using WaterCost.Ixtator;
using System.Data;
using System.Data.SqlClient;
using Business.Function;
using System.Windows.Forms;

namespace Business.SBDriveFee
{

    /// <summary>
    /// 设备运输费计算相关类，包括数据库连接以及关于设备运输费计算的函数
    /// </summary>
    public class PrjSBDriveFee : PrjDataAccess
    {
        /// <summary>
        /// GridCaption holds the column headers separated by '|', one per data column in order.
        /// m_ColIdex.ID is set to 0, the index of the SBDriveID header in that list.
        /// </summary>
        public PrjSBDriveFee()
        {
            this.GridCaption = "SBDriveID|编号|设备名称|设备类型|来源地|火车运距|公路运距|运杂费率|运输保险费率|采购保管费率|大件运输增加费率|折减系数|综合运杂费率|手算|formula|备注";
            this.m_ColIdex = new ColIdexs();
            this.m_ColIdex.ID = 0;
        }

        public override int DataColFrozen { get { return 2; } }

        /// <summary>
        /// Each Get_*Command returns an unexecuted stored-procedure command bound to the inherited
        /// m_Connection, and the caller runs it. The select adds no parameters, so what it returns
        /// depends only on the procedure.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand objCmd = new SqlCommand(); ;
            objCmd.Connection = this.m_Connection;
            objCmd.CommandType = CommandType.StoredProcedure;
            objCmd.CommandText = "GS_GetSBDriveFee_select";//存储过程名称
            return objCmd;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand objCmd = new SqlCommand(); ;
            objCmd.Connection = this.m_Connection;
            objCmd.CommandType = CommandType.StoredProcedure;
            objCmd.CommandText = "[DBO].[GS_GetSBDriveFee_Update]".Trim();//存储过程名称
            // The update parameters are built from the passed row by ParameterDefine and attached
            // in array order, so their order and names must match what the procedure expects.
            SqlParameter[] parameters = Business.Static.ParameterDefine.get_UPDATE_SBDriveFee(row);
            for (int i = 0; i < parameters.Length; i++)
                objCmd.Parameters.Add(parameters[i]);
            return objCmd;
        }

        /// <summary>
        /// Delete follows the same pattern as update, with its own procedure and a parameter set
        /// built by ParameterDefine from the row.
        /// </summary>
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand objCmd = new SqlCommand(); ;
            objCmd.Connection = this.m_Connection;
            objCmd.CommandType = CommandType.StoredProcedure;
            objCmd.CommandText = "[DBO].[GS_GetSBDriveFee_delete]";//存储过程名称
            SqlParameter[] parameters = Business.Static.ParameterDefine.get_DELETE_SBDriveFee(row);
            for (int i = 0; i < parameters.Length; i++)
                objCmd.Parameters.Add(parameters[i]);
            return objCmd;
        }

        /// <summary>
        /// ImportFile also calls this for each imported DataRow, so get_INSERT_SBDriveFee receives
        /// rows from an imported table as well as from the grid path.
        /// </summary>
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand objCmd = new SqlCommand(); ;
            objCmd.Connection = this.m_Connection;
            objCmd.CommandType = CommandType.StoredProcedure;
            objCmd.CommandText = "[DBO].[GS_GetSBDriveFee_Insert]";//存储过程名称
            SqlParameter[] parameters = Business.Static.ParameterDefine.get_INSERT_SBDriveFee(row);
            for (int i = 0; i < parameters.Length; i++)
                objCmd.Parameters.Add(parameters[i]);
            return objCmd;
        }

        public override void OnBeforeEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            // Header rows and out-of-range cells are ignored. The PrjSBDriveFeeCols values are
            // used as offsets past the fixed columns, which is why every comparison adds nFixed.
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;
            if (e.Col < 0 || e.Col >= grid.Cols.Count) return;
            int nFixed = grid.ColFixed;
            // GetIsMainSB reads grid.Row, the cursor row, not e.Row, so this relies on the edited
            // cell being on the current row. For those types AfterEdit fills the freight cell, and
            // typing into it is refused.
            if (e.Col == nFixed + PrjSBDriveFeeCols.coldSBCarAndTrain && GetIsMainSB(grid))
                e.Cancel = true;
            // The hand-entry flag is parsed with Boolean.Parse, so the cell text must be one that
            // method accepts, such as "True" or "False". When the flag is true, the distance,
            // rate, factor and formula cells below are locked. colSBAllFee is not in the list, so
            // it stays editable.
            if (Boolean.Parse(grid[e.Row, nFixed + PrjSBDriveFeeCols.ColSBisByhand].ToString()))
            {
                if (e.Col == nFixed + PrjSBDriveFeeCols.coldSBCarAndTrain ||
                   e.Col == nFixed + PrjSBDriveFeeCols.colSBBigAddFee ||
                   e.Col == nFixed + PrjSBDriveFeeCols.colSBBuyBGFee ||
                   e.Col == nFixed + PrjSBDriveFeeCols.colSBCarlength ||
                   e.Col == nFixed + PrjSBDriveFeeCols.colSBDriveBXFee ||
                   e.Col == nFixed + PrjSBDriveFeeCols.colSBFeeformula ||
                   e.Col == nFixed + PrjSBDriveFeeCols.colSBnumforFee ||
                   e.Col == nFixed + PrjSBDriveFeeCols.colSBTrainlength)
                    e.Cancel = true;
            }
        }

        public override void AfterEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;
            if (e.Col < 0 || e.Col >= grid.Cols.Count) return;
            // Only rows whose hand-entry flag is false are recomputed. A flagged row keeps
            // whatever values the user typed.
            if (!Boolean.Parse(grid[e.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.ColSBisByhand].ToString()))
            {
                // The freight cell must be written before ComputeFee runs, because ComputeFee
                // reads coldSBCarAndTrain back from the grid rather than receiving the new value.
                if (GetIsMainSB(grid))
                {
                    grid[e.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.coldSBCarAndTrain, true] = ComputeFeeNoOther(grid);
                }
                // The combined rate is stored as text with two decimals; for example, a computed
                // 4.518 becomes "4.52".
                grid[e.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBAllFee, true] = ComputeFee(grid).ToString("0.00");
            }
        }

        public override void OnBeforeInsertFromUI(DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            // Without a data row there is nothing to fill, and the grid row is left untouched too.
            if (dRow == null) return;
            if (_gridRow != null)
            {
                //先将界面上拿到的数据放到数据集合中
                MapC1Row2DataRow(_gridRow, dRow, colFixed);
            }
            //要添加的行中，除了从界面拿到的数据，剩余数据设为默认值
            #region main
            dRow[PrjSBDriveFeeCols.coldSBCarAndTrain] = 0;
            // These assignments run after MapC1Row2DataRow, so each listed column gets its default
            // even if the mapping copied a value into it. Amounts start at 0, the multiplier
            // colSBnumforFee at 1, and the lookup columns colSBFrom and colSBtype at code 1.
            dRow[PrjSBDriveFeeCols.colSBAllFee] = 0;
            dRow[PrjSBDriveFeeCols.colSBBigAddFee] = 0;
            dRow[PrjSBDriveFeeCols.colSBBuyBGFee] = 0;
            dRow[PrjSBDriveFeeCols.colSBCarlength] = 0;
            dRow[PrjSBDriveFeeCols.colSBDriveBXFee] = 0;
            dRow[PrjSBDriveFeeCols.colSBFeeformula] = "";
            dRow[PrjSBDriveFeeCols.colSBfeeOther] = "";
            dRow[PrjSBDriveFeeCols.colSBFrom] = 1;
            dRow[PrjSBDriveFeeCols.ColSBisByhand] = 0;
            dRow[PrjSBDriveFeeCols.colSBName] = "";
            dRow[PrjSBDriveFeeCols.colSBnumforFee] = 1;
            dRow[PrjSBDriveFeeCols.colSBTrainlength] = 0;
            dRow[PrjSBDriveFeeCols.colSBtype] = 1;
            dRow[PrjSBDriveFeeCols.colSBUserCode] = "";
            #endregion

            // A plain grid inserts without a grid row, so only the data row takes the defaults.
            if (_gridRow == null) return;
            #region gridrow
            // The grid row gets the same defaults at colFixed-shifted indexes, so the listed
            // columns match between the visible row and the stored row.
            _gridRow[colFixed + PrjSBDriveFeeCols.coldSBCarAndTrain] = 0;
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBAllFee] = 0;
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBBigAddFee] = 0;
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBBuyBGFee] = 0;
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBCarlength] = 0;
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBDriveBXFee] = 0;
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBFeeformula] = "";
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBfeeOther] = "";
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBFrom] = 1;
            _gridRow[colFixed + PrjSBDriveFeeCols.ColSBisByhand] = 0;
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBName] = "";
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBnumforFee] = 1;
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBTrainlength] = 0;
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBtype] = 1;
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBUserCode] = "";
            #endregion
        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            // Both code columns get a DataMap, so the grid shows the dictionary entry for each
            // stored code instead of the raw number. A new SBComeFrom and SBClass supply the
            // dictionaries each time the grid is shown.
            if (grid == null) return;
            Business.Static.SBComeFrom sbcomefrom = new Business.Static.SBComeFrom();
            System.Collections.IDictionary s1 = sbcomefrom.dic;
            grid.Cols[grid.Cols.Fixed + PrjSBDriveFeeCols.colSBFrom].DataMap = s1;
            grid.Cols[grid.Cols.Fixed + PrjSBDriveFeeCols.colSBFrom].TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter;
            Business.Static.SBClass sbClass = new Business.Static.SBClass();
            System.Collections.IDictionary s2 = sbClass.dic;
            grid.Cols[grid.Cols.Fixed + PrjSBDriveFeeCols.colSBtype].DataMap = s2;
            grid.Cols[grid.Cols.Fixed + PrjSBDriveFeeCols.colSBtype].TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter;
        }

        /// <summary>
        /// Only the drawn text changes here; cell values stay as they are, so ComputeFee and saving
        /// still see the zeros and ones that are hidden.
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e)
        {
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;
            if (e.Col < 0 || e.Col >= grid.Cols.Count) return;
            // In these amount columns, a value within 1e-7 of zero, such as 0 or 0.00000005, is
            // drawn blank. Text that does not parse as a double throws, the exception is
            // swallowed, and the normal text is drawn.
            if (e.Col == grid.Cols.Fixed + PrjSBDriveFeeCols.coldSBCarAndTrain ||
                e.Col == grid.Cols.Fixed + PrjSBDriveFeeCols.colSBAllFee ||
                e.Col == grid.Cols.Fixed + PrjSBDriveFeeCols.colSBBigAddFee ||
                e.Col == grid.Cols.Fixed + PrjSBDriveFeeCols.colSBBuyBGFee ||
                e.Col == grid.Cols.Fixed + PrjSBDriveFeeCols.colSBCarlength ||
                e.Col == grid.Cols.Fixed + PrjSBDriveFeeCols.colSBDriveBXFee ||
                e.Col == grid.Cols.Fixed + PrjSBDriveFeeCols.colSBfeeOther ||
                e.Col == grid.Cols.Fixed + PrjSBDriveFeeCols.colSBTrainlength)
            {
                try
                {
                    double num = double.Parse(grid[e.Row, e.Col].ToString());
                    if (Math.Abs(num) < 0.0000001)
                    {
                        e.Text = "";
                    }
                }
                catch (Exception)
                {
                }
            }
            // colSBnumforFee starts at 1 on new rows, so here a value within 1e-7 of 1 is drawn
            // blank instead. A 0 in this column stays visible.
            if (e.Col == grid.Cols.Fixed + PrjSBDriveFeeCols.colSBnumforFee)
            {
                try
                {
                    double num = double.Parse(grid[e.Row, e.Col].ToString());
                    if (Math.Abs(num - 1) < 0.0000001)
                    {
                        e.Text = "";
                    }
                }
                catch (Exception)
                {
                }
            }
        }
        /// <summary>
        /// Returns true only when the cursor row's colSBtype parses as an int equal to one of the
        /// four SBClass codes that ComputeFeeNoOther has branches for. A missing grid or an empty
        /// or non-numeric type cell gives false, and AfterEdit then skips the freight computation.
        /// </summary>
        private bool GetIsMainSB(BaseGrid grid)
        {
            if (grid == null) return false;
            try
            {
                int num = int.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBtype].ToString());
                if (num == Business.Static.SBClass.SLFDJZ ||
                     num == Business.Static.SBClass.ZBYQdown ||
                     num == Business.Static.SBClass.ZBYQup ||
                     num == Business.Static.SBClass.ZFQJ)
                    return true;
                else return false;
            }
            catch (Exception)
            { return false; }
        }

        /// <summary>
        /// Returns true when the grid is missing or the colSBFrom cell does not parse. Otherwise it
        /// returns true only for the SBComeFrom.MadeInchina code.
        /// </summary>
        private bool GetIsmadeinchina(BaseGrid grid)
        {
            if (grid == null) return true;
            try
            {
                int num = int.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBFrom].ToString());
                if (num == Business.Static.SBComeFrom.MadeInchina)
                    return true;
                else return false;
            }
            catch (Exception)
            {
                return true;
            }
        }

        /// <summary>
        /// Adds a rail charge and a road charge for the cursor row, using the MainSBDriveFeeCompute
        /// tariff set that matches colSBtype. Lengths that do not parse count as 0. An unparseable
        /// or unlisted type leaves both charges at 0.
        /// </summary>
        private double ComputeFeeNoOther(BaseGrid grid)//火车运费+汽车运费
        {
            double fee = 0;
            double LengthCar = 0;
            double LengthTrain = 0;
            double FeeTrain = 0;
            double FeeCar = 0;
            double FeeAddTrain = 0;
            double FeeAddCar = 0;

            // Set when the rail distance is zero. In that case the road charge also carries the
            // tariff's carFeeAll.
            bool irestis = false;

            try
            {
                LengthCar = double.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBCarlength].ToString());
            }
            catch (Exception)
            {
                LengthCar = 0;
            }
            try
            {
                LengthTrain = double.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBTrainlength].ToString());
            }
            catch (Exception)
            {
                LengthTrain = 0;
            }
            try
            {
                int nSBClass = int.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBtype].ToString());
                if (nSBClass == Business.Static.SBClass.SLFDJZ)
                {
                    // A rail distance within 1e-7 of 0 means there is no rail leg.
                    if (Math.Abs(LengthTrain) < 0.0000001)
                    {
                        FeeTrain = 0;
                        irestis = true;
                    }
                    else if (Math.Abs(LengthTrain - Business.Static.MainSBDriveFeeCompute.TranFeeBaseDis) < 0.0000001 || LengthTrain < Business.Static.MainSBDriveFeeCompute.TranFeeBaseDis)
                        FeeTrain = Business.Static.MainSBDriveFeeCompute.SLFDJZ.TranFeeBase;
                    else
                    {
                        // Beyond TranFeeBaseDis, the surcharge grows in proportion to the excess
                        // rather than in whole steps. For example, TranFeeBaseDis + 2.5 ×
                        // TranFeeAddBaseDis gives TranFeeBase + 2.5 × TranFeeAddBase. Distances at
                        // or below TranFeeBaseDis, including negative ones, pay the flat
                        // TranFeeBase.
                        FeeAddTrain = Business.Static.MainSBDriveFeeCompute.SLFDJZ.TranFeeAddBase * ((LengthTrain - Business.Static.MainSBDriveFeeCompute.TranFeeBaseDis) / Business.Static.MainSBDriveFeeCompute.TranFeeAddBaseDis);
                        FeeTrain = Business.Static.MainSBDriveFeeCompute.SLFDJZ.TranFeeBase + FeeAddTrain;
                    }
                    // Road uses the same base-plus-proportional rule with carFeeBaseDis and
                    // carFeeAddDis. For example, with no rail leg and a road distance of
                    // carFeeBaseDis + carFeeAddDis, the charge is carFeeAll + carFeeBase +
                    // carFeeAdd. A zero road distance gives 0 even when irestis is set, so
                    // carFeeAll is charged only when a road distance exists.
                    if (Math.Abs(LengthCar) < 0.0000001)
                        FeeCar = 0;
                    else if (Math.Abs(LengthCar - Business.Static.MainSBDriveFeeCompute.carFeeBaseDis) < 0.0000001 || LengthCar < Business.Static.MainSBDriveFeeCompute.carFeeBaseDis)
                        if (irestis)
                            FeeCar = Business.Static.MainSBDriveFeeCompute.SLFDJZ.carFeeAll + Business.Static.MainSBDriveFeeCompute.SLFDJZ.carFeeBase;
                        else
                            FeeCar = Business.Static.MainSBDriveFeeCompute.SLFDJZ.carFeeBase;
                    else
                        if (irestis)
                        {
                            FeeAddCar = Business.Static.MainSBDriveFeeCompute.SLFDJZ.carFeeAdd * ((LengthCar - Business.Static.MainSBDriveFeeCompute.carFeeBaseDis) / Business.Static.MainSBDriveFeeCompute.carFeeAddDis);
                            FeeCar = Business.Static.MainSBDriveFeeCompute.SLFDJZ.carFeeAll + Business.Static.MainSBDriveFeeCompute.SLFDJZ.carFeeBase + FeeAddCar;
                        }
                        else
                        {
                            FeeAddCar = Business.Static.MainSBDriveFeeCompute.SLFDJZ.carFeeAdd * ((LengthCar - Business.Static.MainSBDriveFeeCompute.carFeeBaseDis) / Business.Static.MainSBDriveFeeCompute.carFeeAddDis);
                            FeeCar = Business.Static.MainSBDriveFeeCompute.SLFDJZ.carFeeBase + FeeAddCar;
                        }
                }
                else if (nSBClass == Business.Static.SBClass.ZBYQup)
                {
                    // ZBYQup, ZBYQdown and ZFQJ repeat the SLFDJZ rules, each reading its own
                    // tariff set. A change to the rules has to be made in all four branches to
                    // keep them consistent.
                    if (Math.Abs(LengthTrain) < 0.0000001)
                    {
                        FeeTrain = 0;
                        irestis = true;
                    }
                    else if (Math.Abs(LengthTrain - Business.Static.MainSBDriveFeeCompute.TranFeeBaseDis) < 0.0000001 || LengthTrain < Business.Static.MainSBDriveFeeCompute.TranFeeBaseDis)
                        FeeTrain = Business.Static.MainSBDriveFeeCompute.ZBYQup.TranFeeBase;
                    else
                    {
                        FeeAddTrain = Business.Static.MainSBDriveFeeCompute.ZBYQup.TranFeeAddBase * ((LengthTrain - Business.Static.MainSBDriveFeeCompute.TranFeeBaseDis) / Business.Static.MainSBDriveFeeCompute.TranFeeAddBaseDis);
                        FeeTrain = Business.Static.MainSBDriveFeeCompute.ZBYQup.TranFeeBase + FeeAddTrain;
                    }
                    if (Math.Abs(LengthCar) < 0.0000001)
                        FeeCar = 0;
                    else if (Math.Abs(LengthCar - Business.Static.MainSBDriveFeeCompute.carFeeBaseDis) < 0.0000001 || LengthCar < Business.Static.MainSBDriveFeeCompute.carFeeBaseDis)
                        if (irestis)
                            FeeCar = Business.Static.MainSBDriveFeeCompute.ZBYQup.carFeeAll + Business.Static.MainSBDriveFeeCompute.ZBYQup.carFeeBase;
                        else
                            FeeCar = Business.Static.MainSBDriveFeeCompute.ZBYQup.carFeeBase;
                    else
                        if (irestis)
                        {
                            FeeAddCar = Business.Static.MainSBDriveFeeCompute.ZBYQup.carFeeAdd * ((LengthCar - Business.Static.MainSBDriveFeeCompute.carFeeBaseDis) / Business.Static.MainSBDriveFeeCompute.carFeeAddDis);
                            FeeCar = Business.Static.MainSBDriveFeeCompute.ZBYQup.carFeeAll + Business.Static.MainSBDriveFeeCompute.ZBYQup.carFeeBase + FeeAddCar;
                        }
                        else
                        {
                            FeeAddCar = Business.Static.MainSBDriveFeeCompute.ZBYQup.carFeeAdd * ((LengthCar - Business.Static.MainSBDriveFeeCompute.carFeeBaseDis) / Business.Static.MainSBDriveFeeCompute.carFeeAddDis);
                            FeeCar = Business.Static.MainSBDriveFeeCompute.ZBYQup.carFeeBase + FeeAddCar;
                        }
                }
                else if (nSBClass == Business.Static.SBClass.ZBYQdown)
                {
                    if (Math.Abs(LengthTrain) < 0.0000001)
                    {
                        FeeTrain = 0;
                        irestis = true;
                    }
                    else if (Math.Abs(LengthTrain - Business.Static.MainSBDriveFeeCompute.TranFeeBaseDis) < 0.0000001 || LengthTrain < Business.Static.MainSBDriveFeeCompute.TranFeeBaseDis)
                        FeeTrain = Business.Static.MainSBDriveFeeCompute.ZBYQdown.TranFeeBase;
                    else
                    {
                        FeeAddTrain = Business.Static.MainSBDriveFeeCompute.ZBYQdown.TranFeeAddBase * ((LengthTrain - Business.Static.MainSBDriveFeeCompute.TranFeeBaseDis) / Business.Static.MainSBDriveFeeCompute.TranFeeAddBaseDis);
                        FeeTrain = Business.Static.MainSBDriveFeeCompute.ZBYQdown.TranFeeBase + FeeAddTrain;
                    }
                    if (Math.Abs(LengthCar) < 0.0000001)
                        FeeCar = 0;
                    else if (Math.Abs(LengthCar - Business.Static.MainSBDriveFeeCompute.carFeeBaseDis) < 0.0000001 || LengthCar < Business.Static.MainSBDriveFeeCompute.carFeeBaseDis)
                        if (irestis)
                            FeeCar = Business.Static.MainSBDriveFeeCompute.ZBYQdown.carFeeAll + Business.Static.MainSBDriveFeeCompute.ZBYQdown.carFeeBase;
                        else
                            FeeCar = Business.Static.MainSBDriveFeeCompute.ZBYQdown.carFeeBase;
                    else
                        if (irestis)
                        {
                            FeeAddCar = Business.Static.MainSBDriveFeeCompute.ZBYQdown.carFeeAdd * ((LengthCar - Business.Static.MainSBDriveFeeCompute.carFeeBaseDis) / Business.Static.MainSBDriveFeeCompute.carFeeAddDis);
                            FeeCar = Business.Static.MainSBDriveFeeCompute.ZBYQdown.carFeeAll + Business.Static.MainSBDriveFeeCompute.ZBYQdown.carFeeBase + FeeAddCar;
                        }
                        else
                        {
                            FeeAddCar = Business.Static.MainSBDriveFeeCompute.ZBYQdown.carFeeAdd * ((LengthCar - Business.Static.MainSBDriveFeeCompute.carFeeBaseDis) / Business.Static.MainSBDriveFeeCompute.carFeeAddDis);
                            FeeCar = Business.Static.MainSBDriveFeeCompute.ZBYQdown.carFeeBase + FeeAddCar;
                        }
                }
                else if (nSBClass == Business.Static.SBClass.ZFQJ)
                {
                    if (Math.Abs(LengthTrain) < 0.0000001)
                    {
                        FeeTrain = 0;
                        irestis = true;
                    }
                    else if (Math.Abs(LengthTrain - Business.Static.MainSBDriveFeeCompute.TranFeeBaseDis) < 0.0000001 || LengthTrain < Business.Static.MainSBDriveFeeCompute.TranFeeBaseDis)
                        FeeTrain = Business.Static.MainSBDriveFeeCompute.ZFQJ.TranFeeBase;
                    else
                    {
                        FeeAddTrain = Business.Static.MainSBDriveFeeCompute.ZFQJ.TranFeeAddBase * ((LengthTrain - Business.Static.MainSBDriveFeeCompute.TranFeeBaseDis) / Business.Static.MainSBDriveFeeCompute.TranFeeAddBaseDis);
                        FeeTrain = Business.Static.MainSBDriveFeeCompute.ZFQJ.TranFeeBase + FeeAddTrain;
                    }
                    if (Math.Abs(LengthCar) < 0.0000001)
                        FeeCar = 0;
                    else if (Math.Abs(LengthCar - Business.Static.MainSBDriveFeeCompute.carFeeBaseDis) < 0.0000001 || LengthCar < Business.Static.MainSBDriveFeeCompute.carFeeBaseDis)
                        if (irestis)
                            FeeCar = Business.Static.MainSBDriveFeeCompute.ZFQJ.carFeeAll + Business.Static.MainSBDriveFeeCompute.ZFQJ.carFeeBase;
                        else
                            FeeCar = Business.Static.MainSBDriveFeeCompute.ZFQJ.carFeeBase;
                    else
                        if (irestis)
                        {
                            FeeAddCar = Business.Static.MainSBDriveFeeCompute.ZFQJ.carFeeAdd * ((LengthCar - Business.Static.MainSBDriveFeeCompute.carFeeBaseDis) / Business.Static.MainSBDriveFeeCompute.carFeeAddDis);
                            FeeCar = Business.Static.MainSBDriveFeeCompute.ZFQJ.carFeeAll + Business.Static.MainSBDriveFeeCompute.ZFQJ.carFeeBase + FeeAddCar;
                        }
                        else
                        {
                            FeeAddCar = Business.Static.MainSBDriveFeeCompute.ZFQJ.carFeeAdd * ((LengthCar - Business.Static.MainSBDriveFeeCompute.carFeeBaseDis) / Business.Static.MainSBDriveFeeCompute.carFeeAddDis);
                            FeeCar = Business.Static.MainSBDriveFeeCompute.ZFQJ.carFeeBase + FeeAddCar;
                        }
                }
            }
            catch (Exception)
            { }
            // If parsing the type throws, control reaches here with FeeCar and FeeTrain still at
            // 0, so the result is 0.
            fee = FeeCar + FeeTrain;
            return fee;
        }

        /// <summary>
        /// 综合运杂费率计算
        /// </summary>
        private double ComputeFee(BaseGrid grid)
        {
            // All inputs come from the cursor row, so the freight cell written just before by
            // AfterEdit is included.
            double fee = 0;
            double Fee_CarAndTrain = 0;
            double Fee_BuyBGFee = 0;
            double Fee_DriveBXFee = 0;
            double Fee_BigAddFee = 0;
            double Fee_NumForFee = 0;
            // The cells are parsed in order, and the first failure skips the rest, which keep
            // their 0. colSBnumforFee is parsed last and multiplies everything, so any failed
            // parse makes the result 0.
            try
            {
                Fee_CarAndTrain = double.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.coldSBCarAndTrain].ToString());
                Fee_BuyBGFee = double.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBBuyBGFee].ToString());
                Fee_DriveBXFee = double.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBDriveBXFee].ToString());
                Fee_BigAddFee = double.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBBigAddFee].ToString());
                Fee_NumForFee = double.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBnumforFee].ToString());
            }
            catch (Exception)
            { }
            // fee = (C + (1 + C/100) × B + X + G) × N, with C = coldSBCarAndTrain, B =
            // colSBBuyBGFee, X = colSBDriveBXFee, G = colSBBigAddFee and N = colSBnumforFee, so B
            // is scaled up by C percent. Example: C=4, B=0.5, X=0.3, G=0.2, N=0.9 gives (4 + 0.52
            // + 0.3 + 0.2) × 0.9 = 5.02 × 0.9 = 4.518.
            fee = (Fee_CarAndTrain + (1 + Fee_CarAndTrain / 100.0) * Fee_BuyBGFee + Fee_DriveBXFee + Fee_BigAddFee) * Fee_NumForFee; ;
            return fee;
        }

        public override bool ImportFile(int RationSort, int VerInfo, DataSet dt, int ImportOption)
        {
            // Each row of the first table goes through Get_InsertCommand, the same insert
            // procedure used for the grid. ImportOption is passed by reference, so a value
            // ImportRecord sets while handling one row is what the next row's call receives. The
            // method returns true whenever the loop completes.
            foreach (DataRow dRow in dt.Tables[0].Rows)
            {                     
                SqlCommand cmd = Get_InsertCommand(dRow);
                Object objID = null;
                ImportExportFunction.ImportRecord(cmd, null, null, ref ImportOption, ref objID);          
            }
            return true;
        }


        public override DataSet ExportFile(string exportDb)
        {
            // Runs GS_GetSBDriveFee_select in the named database, or in the connection's current
            // database when exportDb is null or blank, and returns the resulting DataSet.
            string m_earlyDb = TheModule.Connection.Database;
	        try
	        {
                string strSql = "exec {0}.[DBO].[GS_GetSBDriveFee_select]"; ;
                string sDb = "";
                if (exportDb != null && exportDb.Trim().Length > 0)
                    sDb = exportDb;
                else
                    sDb = TheModule.Connection.Database;
                sDb = sDb.Trim();
                // A name already wrapped in brackets is unwrapped first. Every ']' is then doubled
                // and the name is wrapped again, so "[Proj]" and "Proj" both become "[Proj]" and
                // "a]b" becomes "[a]]b]". This keeps the name a single bracketed identifier in the
                // formatted text.
                if (sDb.Length > 1 && sDb.StartsWith("[") && sDb.EndsWith("]"))
                    sDb = sDb.Substring(1, sDb.Length - 2);
                sDb = "[" + sDb.Replace("]", "]]") + "]";
                strSql = string.Format(strSql, sDb);
                // The statement runs as CommandType.Text through TheModule, not through
                // m_Connection, and its database prefix selects where the procedure executes.
                DataSet ds1 = TheModule.ExecuteDataset(CommandType.Text, strSql);

                return ds1;
	        }
            finally
            {
            }

        }


    }
}
