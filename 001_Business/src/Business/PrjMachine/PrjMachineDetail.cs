/*
 * Backs the machine detail grid, the child of a machine main grid, holding the parts that make up
 * one machine: labour, material and nested machine entries with prices and quantities. Stored
 * procedures load and save rows, while grid hooks control display, editing and the add/replace
 * dialogs. After an edit, insert or delete, ComputeMachineSum rolls the child rows up into three
 * fee totals and a price on the parent's current row, also writing limit-price totals when
 * ModuleProperty.LimitPrice is set. Nested machine rows get their fees from the PRICEMACHINE
 * table. The two click handlers rewrite PriceMachineDetail in the database and then reload the
 * grids.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using C1.Win.C1Command;
using C1.Win.C1FlexGrid;
using CommonCSharp;
using CustomFormula;
using WaterCost.Ixtator;
using WaterCost.Ixtator.Dialog.DlgInsertDetail;
using Business.Function;
using Business.Static;

namespace Business.PrjMachine
{
    /// <summary>
    /// 机械明细表
    /// </summary>
    public class PrjMachineDetail:PrjDataAccess
    {
        public PrjMachineDetail()
        {
            // Pipe-separated headers, one per data column, in the order the PrjMachineDetailCols
            // offsets are used in MapCustRow2C1Row.
            GridCaption = "GLjCode|代号|名称|单位|预算单价|基价|定额数量|调整公式|计算数量|类别";
        }

        /// <summary>
        /// Keeps the first two data columns (the parent code and 代号) frozen while scrolling.
        /// </summary>
        public override int DataColFrozen { get { return 2; } }

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            // Parameters built from the passed row pick which machine's details come back, so the
            // child grid shows only the selected parent's parts.
            cmd.CommandText = "GS_MachineDetail_SelectAllWMachineCodeLogic";
            SqlParameter[] param = ParameterDefine.get_SELECT_MACHINEDETAIL(row);
            for (int i = 0; i < param.Length; i++)
                cmd.Parameters.Add(param[i]);

            return cmd;

            
        }

        /// <summary>
        /// Delete, update and insert all follow the same pattern: a stored procedure on the shared
        /// connection, with parameters taken from the row by the matching ParameterDefine helper.
        /// </summary>
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "dbo.GS_MachineDetail_Delete";
            SqlParameter[] param = ParameterDefine.get_DELETE_MACHINEDETAIL(row);
            for (int i = 0; i < param.Length; i++)
                cmd.Parameters.Add(param[i]);

            return cmd;

            
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "dbo.GS_MachineDetail_Update";
            SqlParameter[] param = ParameterDefine.get_UPDATE_MACHINEDETAIL(row);
            for (int i = 0; i < param.Length; i++)
                cmd.Parameters.Add(param[i]);

            return cmd;

        }

        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "dbo.GS_MachineDetail_Insert";
            SqlParameter[] param = ParameterDefine.get_INSERT_MACHINEDETAIL(row);
            for (int i = 0; i < param.Length; i++)
                cmd.Parameters.Add(param[i]);

            return cmd;

        }
  
        /// <summary>
        /// Runs when the parent machine grid changes selection and reloads this grid for the newly
        /// selected machine.
        /// </summary>
        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            if (grid == null) return;
            // The first check skips header rows and any out-of-range index, so no reload happens
            // while the parent is on a fixed row.
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count) return;
            Row r = grid.Rows[grid.Row];
            try
            {
                // The parent row's GLjCode is passed as the key, so the reload is scoped to that
                // machine; any failure goes to the shared exception handler and does not reach the
                // grid event.
                TheGrid.UpdateData(true, r[grid.ColFixed + PrjMachineMainCols.ColGLjCode], null);
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex);
            }
        }

        /// <summary>
        /// Opens the insert dialog and returns the rows the user picked, or null if the parent has
        /// no valid row or the dialog is not confirmed with OK.
        /// </summary>
        public override DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd,ref string GljCode)
        {
            // Set before the parent-row check, so the caller sees batch mode even when null is
            // returned.
            batchAdd = true;

            if (grid.ParentGrid.Row < grid.ParentGrid.Rows.Fixed || grid.ParentGrid.Row > grid.ParentGrid.Rows.Count - 1) return null;

            // The parent's code goes back to the caller through the ref parameter, so inserted
            // rows can be tied to this machine.
            GljCode = grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColGLjCode].ToString();
            DlgInsertDetail insert = DlgInsertDetail.TheDialog;
            // The dialog offers labour, material and machine pages, and the select flags point its
            // lookup at the gljcode/detailcode columns of PriceMachineDetail for this parent code.
            insert.PageVisible = ShowPageFlag.Manual | ShowPageFlag.Meterial | ShowPageFlag.Machine;
            insert.Name = "机械";
            StructForSelect flag = new StructForSelect();
            flag.gljCode = GljCode;
            flag.selfTableGlJcode = "gljcode";
            flag.ISZero = 0;
            flag.ISLike = 1;
            flag.TableName = "PriceMachineDetail";
            flag.SelectType = 1;
            flag.TableColGlj = "detailcode";
            flag.SelWhere = null;
            insert.SelectFlag = flag;
            insert.TheModule = TheModule;
            // Modal call: code after it runs only once the dialog closes, and only OK returns the
            // chosen table.
            insert.ShowDialog();
            if (insert.DialogResult == DialogResult.OK)
                return insert.TheSelectedTable;

            return null;
        }

        /// <summary>
        /// Copies one picked DataRow into a grid row; the DataRow itself may be changed first by
        /// the unit conversion.
        /// </summary>
        public override void  MapCustRow2C1Row(ref Row gridRow, int colFixed, System.Data.DataRow _row)
        {
            try
            {
                //如果材料单位为"T",则要转换为kg
                if (_row["单位"] != null && _row["单位"].ToString().Trim().ToLower().Equals("t"))
                    if (GljType.Meterial.Equals(_row["GljType"]))
                    {
                        // Example: a material at 2500 per t becomes 2.5 per kg, and a quantity of
                        // 0.3 t becomes 300 kg, so price times quantity stays 750.
                        _row["单位"] = "kg";
                        _row["预算单价"] = CommonCSharp.Function.Div(_row["预算单价"], 1000);
                        _row["基价"] = CommonCSharp.Function.Div(_row["基价"], 1000);
                        _row["数量"] = CommonCSharp.Function.Multi(_row["数量"], 1000);
                    }

                // The parent code comes from parentGljCode, which ties each detail row to its
                // machine in the main grid.
                gridRow[colFixed + PrjMachineDetailCols.ColGLjCode] = _row["parentGljCode"];
                gridRow[colFixed + PrjMachineDetailCols.ColDetailCode] = _row["代号"];
                gridRow[colFixed + PrjMachineDetailCols.ColName] = _row["名称"];
                gridRow[colFixed + PrjMachineDetailCols.ColUnit] = _row["单位"];
                gridRow[colFixed + PrjMachineDetailCols.ColPrice] = _row["预算单价"];
                gridRow[colFixed + PrjMachineDetailCols.ColLimitPrice] = _row["基价"];
                gridRow[colFixed + PrjMachineDetailCols.ColOldAmount] = _row["数量"];

                // A row whose unit is 元 and whose type is 0 is stored as FeeKindDefine.OneFee; any
                // other row keeps its own type.
                if ("元".Equals(_row["单位"]) && 0.Equals(_row["类型"]))
                    gridRow[colFixed + PrjMachineDetailCols.ColType] = FeeKindDefine.OneFee;
                else
                    gridRow[colFixed + PrjMachineDetailCols.ColType] = _row["类型"];

                // A new row starts with formula "*1" and its new amount equal to the old amount,
                // so the two agree until the user edits one of them.
                gridRow[colFixed + PrjMachineDetailCols.ColChangeFormula] = "*1";
                gridRow[colFixed + PrjMachineDetailCols.ColNewAmount] = _row["数量"];
            }
            catch (Exception ex) { ExceptionFinction.HandleOtherExption(ex); }
        }

        /// <summary>
        /// Custom drawing changes only the shown text, never the cell values.
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                // The base class draws first, then this method overrides text only for valid data
                // rows and columns.
                base.OnDrawOwnerCell(grid, e);
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;

                if (e.Col < 0 || e.Col >= grid.Cols.Count) return;

                if (e.Col == grid.ColFixed + PrjMachineDetailCols.ColChangeFormula)
                {
                    string s = grid[e.Row, e.Col].ToString();
                    // A neutral formula ("*1" or "1") is shown blank, so only real adjustments are
                    // visible.
                    if (s.Equals("*1") || s.Equals("1"))
                        e.Text = "";
                }

                // Type value 0 shows as 机械组; the same value is locked for editing in OnBeforeEdit.
                if (e.Col == grid.ColFixed + PrjMachineDetailCols.ColType && grid[e.Row, e.Col].Equals(0))
                    e.Text = "机械组";
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Maps stored fee-type codes to display names through the shared fee-kind dictionary, and
        /// left-aligns that column.
        /// </summary>
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            grid.Cols[grid.ColFixed + PrjMachineDetailCols.ColType].DataMap = FetchFeeSort.TheFeeKindDefine.dic;
            grid.Cols[grid.ColFixed + PrjMachineDetailCols.ColType].TextAlign = TextAlignEnum.LeftCenter;
        }

        /// <summary>
        /// The only editable columns are the formula, the new amount and the type, and a type of 0
        /// stays locked.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);

            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;

            if (e.Col < 0 || e.Col >= grid.Cols.Count) return;

            int col = grid.ColFixed;
            // Every other column is cancelled here, including code, name, unit, prices and the old
            // amount.
            if (e.Col != col + PrjMachineDetailCols.ColChangeFormula && e.Col != col + PrjMachineDetailCols.ColNewAmount
                    && e.Col != col +  PrjMachineDetailCols.ColType)
                e.Cancel = true;
                       
            //机械的费用类型是固定的机械组
            if (e.Col == grid.ColFixed + PrjMachineDetailCols.ColType && grid[e.Row, e.Col].Equals(0))
                e.Cancel = true;
            
        }

        /// <summary>
        /// After rows are deleted, either clears the parent totals or recalculates them from the
        /// remaining rows.
        /// </summary>
        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            // When no valid current row is left, the parent's three fee totals and its price are
            // set to 0 instead of being recalculated.
            if (grid.Row < grid.Rows.Fixed || grid.Row > grid.Rows.Count)
            {
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColOneTotol,true] = 0;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColTwoTotol, true] = 0;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColThreeTotol, true] = 0;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColPrice, true] = 0;
                return;
            }
            ComputeMachineSum(grid);
        }

        /// <summary>
        /// A newly inserted row changes the totals, so the parent row is recalculated right away.
        /// </summary>
        public override void OnAfterInsertRow(BaseGrid grid, DataRow row)
        {
            ComputeMachineSum(grid);
        }

        /// <summary>
        /// Doubles single quotes so the value can sit inside a quoted SQL string literal; null
        /// becomes an empty string.
        /// </summary>
        private static string SqlText(object value)
        {
            return value == null ? "" : value.ToString().Replace("'", "''");
        }

        /// <summary>
        /// Reads a nested machine's three fee totals from PRICEMACHINE into the ref parameters,
        /// taking limit-price columns when IsLimit is true.
        /// </summary>
        private void GetMachinePrice(string machineCode, 
            ref double oneFee, ref double twoFee,ref double threeFee,bool IsLimit)
        {
            SqlDataReader ssr = null;

            try
            {
                string strCM = null;
                // The two queries differ only in the columns they read, so the caller picks budget
                // or limit prices with one flag.
                if (IsLimit)
                    strCM = "SELECT OneTotolLimit, TwoTotolLimit, ThreeTotolLimit FROM DBO.PRICEMACHINE WHERE GLJCODE='{0}'";
                else
                    strCM = "SELECT OneTotol, TwoTotol, ThreeTotol FROM DBO.PRICEMACHINE WHERE GLJCODE='{0}'";
                strCM = string.Format(strCM, SqlText(machineCode));
                ssr = TheModule.ExecuteReader(CommandType.Text, strCM);
                // Only the first matching row is used; if there is no match, all three fees are
                // set to 0.
                if (ssr.Read())
                {
                   
                    oneFee = CommonCSharp.Function.ToDouble(ssr[0],false);
                    twoFee = CommonCSharp.Function.ToDouble(ssr[1],false);
                    threeFee = CommonCSharp.Function.ToDouble(ssr[2],false);
                }
                else
                {
                    
                    oneFee = 0;
                    twoFee = 0;
                    threeFee = 0;
                }
            }
            catch (Exception ex)
            {
                // If the query throws, the ref values stay as the caller passed them; both callers
                // in this file pass 0.
                ExceptionFinction.HandleOtherExption(ex, this);
            }
            finally
            {
                // The reader is closed in finally so it is released on both the success and the
                // error path.
                if (ssr != null)
                    ssr.Close();
            }
        }

        /// <summary>
        /// Keeps the formula and new-amount columns consistent after the user edits either one.
        /// </summary>
        private void DoWithRowSelfAfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            int oldAmount = grid.ColFixed + PrjMachineDetailCols.ColOldAmount;
            int changeAmount = grid.ColFixed + PrjMachineDetailCols.ColChangeFormula;
            int newAmount = grid.ColFixed + PrjMachineDetailCols.ColNewAmount;

            try
            {
                // The old and new amounts must parse as numbers; if not, the catch reports the
                // error and nothing changes.
                double oldAmountTmp = double.Parse(grid[e.Row, oldAmount].ToString());
                string changeAmountTmp = grid[e.Row, changeAmount].ToString();
                double newAmountTmp = double.Parse(grid[e.Row, newAmount].ToString());


                if (e.Col == changeAmount)
                {
                    string dat = oldAmountTmp.ToString();
                    // A formula starting with *, + or - is appended to the old amount as it is.
                    // Any other formula is treated as a multiplier. Example: old 2 and "*1.5" give
                    // "2*1.5" = 3, and old 2 and "3" give "2*3" = 6.
                    if (changeAmountTmp.StartsWith("*") || changeAmountTmp.StartsWith("+")
                            || changeAmountTmp.StartsWith("-")) dat += changeAmountTmp;
                    else dat = dat + "*" + changeAmountTmp;

                    // The joined text is evaluated as an arithmetic expression by
                    // CalcluteNormalExpress.
                    newAmountTmp = CalcluteNormalExpress.Calclute(dat);

                    // The overload with true is used for the programmatic write; ComputeMachineSum
                    // is called separately by AfterEdit.
                    grid[e.Row, newAmount,true] = newAmountTmp;
                }

                // Editing the new amount rewrites the formula so it reproduces that amount from
                // the old one.
                if (e.Col == newAmount)
                {
                    // Example: old 2, new 3 gives "*1.5", rounded to 4 decimals. With old 0 a
                    // ratio is impossible, so new 5 gives "+5".
                    if (oldAmountTmp != 0)
                    {
                        double theDat = Math.Round((newAmountTmp / oldAmountTmp), 4);
                        grid[e.Row, changeAmount,true] = "*" + theDat.ToString();
                    }
                    else
                        grid[e.Row, changeAmount,true] = "+" + newAmountTmp.ToString();

                }
            }
            catch (Exception ex) { ExceptionFinction.HandleOtherExption(ex); }
        }

        /// <summary>
        /// Rolls the child rows into the parent machine's totals. A parent unit of 元 or % gets
        /// fixed values. Other units sum quantity × price by fee type and scale each sum by the
        /// parent's multipliers.
        /// </summary>
        public void ComputeMachineSum(BaseGrid grid)
        {
            double oneFee = 0, twoFee = 0, threeFee = 0;
          
            
            // Returns without changes when either grid has no rows or this grid has no valid
            // current row.
            if (grid.Rows.Count <= 0 || grid.ParentGrid.Rows.Count<=0) return;

            if (grid.Row < grid.Rows.Fixed || grid.Row > grid.Rows.Count) return;

            // For 元 units every total, multiplier and price is 1, except that the two later limit
            // totals are 0.
            if ("元".Equals(grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColUnit].ToString().Trim()))
            {
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColOneTotol] = 1;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColTwoTotol] = 1;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColThreeTotol] = 1;

                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColOneNum] = 1;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColTwoNum] = 1;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColThreeNum] = 1;

                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColOneTotolLimit] = 1;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColTwoTotolLimit] = 0;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColThreeTotolLimit] = 0;

                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColPrice] = 1;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColPriceLimit] = 1;
            }
            else if ("%".Equals(grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColUnit].ToString().Trim()))
            {
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColOneTotol] = 1;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColTwoTotol] = 1;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColThreeTotol] = 1;

                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColOneNum] = 1;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColTwoNum] = 1;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColThreeNum] = 1;

                // For % units the multipliers and budget totals are 1, while all limit totals and
                // both prices are 0.
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColOneTotolLimit] = 0;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColTwoTotolLimit] = 0;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColThreeTotolLimit] = 0;

                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColPrice] = 0;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColPriceLimit] = 0;
            }
            else
            {
                // Each row's type, new amount and price must parse, or the exception leaves this
                // method.
                for (int ix = grid.Rows.Fixed; ix < grid.Rows.Count; ix++)
                {
                    string feeTypeTmp = grid[ix, grid.ColFixed + PrjMachineDetailCols.ColType].ToString();
                    int feeType = int.Parse(feeTypeTmp);
                    double num = double.Parse(grid[ix, grid.ColFixed + PrjMachineDetailCols.ColNewAmount].ToString());
                    double fee = double.Parse(grid[ix, grid.ColFixed + PrjMachineDetailCols.ColPrice].ToString());
                    // A nested machine row takes its fees from PRICEMACHINE. Example: quantity 2
                    // with a stored OneTotol of 10 adds 20 to oneFee, and the other two fees are
                    // handled the same way.
                    if (FeeKindDefine.Machine == feeType)
                    {
                        double oneFeeTmp = 0;
                        double twoFeeTmp = 0;
                        double threeFeeTmp = 0;

                        GetMachinePrice(grid[ix, grid.ColFixed + PrjMachineDetailCols.ColDetailCode].ToString(), ref oneFeeTmp, ref twoFeeTmp, ref threeFeeTmp,false);

                        oneFee += (num * oneFeeTmp);
                        twoFee += (num * twoFeeTmp);
                        threeFee += (num * threeFeeTmp);
                    }

                    // A plain fee row adds quantity × unit price to the total that matches its
                    // type. A row whose type matches none of the four constants adds nothing.
                    if (FeeKindDefine.OneFee == feeType)
                        oneFee += num * fee;
                    if (FeeKindDefine.TwoFee == feeType)
                        twoFee += num * fee;
                    if (FeeKindDefine.ThreeFee == feeType)
                        threeFee += num * fee;
                }
                // The parent's three multiplier columns scale the summed fees. Example: oneFee 20
                // with OneNum 1.1 gives 22.
                double num2 = double.Parse(grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColOneNum].ToString());
                double num3 = double.Parse(grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColTwoNum].ToString());
                double num4 = double.Parse(grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColThreeNum].ToString());
                oneFee *= num2;
                twoFee *= num3;
                threeFee *= num4;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColOneTotol,true] = oneFee;

                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColTwoTotol,true] = twoFee;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColThreeTotol,true] = threeFee;
                // The parent price is the sum of the three scaled fee totals.
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColPrice,true] = oneFee + twoFee + threeFee;



                //计算限价
                if (ModuleProperty.LimitPrice)
                {
                    // The limit-price pass repeats the same sum, but reads ColLimitPrice and the
                    // limit columns of PRICEMACHINE.
                    oneFee = 0; twoFee = 0; threeFee = 0;
                    for (int ix = grid.Rows.Fixed; ix < grid.Rows.Count; ix++)
                    {
                        string feeTypeTmp = grid[ix, grid.ColFixed + PrjMachineDetailCols.ColType].ToString();
                        int feeType = int.Parse(feeTypeTmp);
                        double num = double.Parse(grid[ix, grid.ColFixed + PrjMachineDetailCols.ColNewAmount].ToString());
                        double fee = double.Parse(grid[ix, grid.ColFixed + PrjMachineDetailCols.ColLimitPrice].ToString());
                        if (FeeKindDefine.Machine == feeType)
                        {
                            double oneFeeTmp = 0;
                            double twoFeeTmp = 0;
                            double threeFeeTmp = 0;

                            GetMachinePrice(grid[ix, grid.ColFixed + PrjMachineDetailCols.ColDetailCode].ToString(), ref oneFeeTmp, ref twoFeeTmp, ref threeFeeTmp, true);

                            oneFee += (num * oneFeeTmp);
                            twoFee += (num * twoFeeTmp);
                            threeFee += (num * threeFeeTmp);
                        }

                        if (FeeKindDefine.OneFee == feeType)
                            oneFee += num * fee;
                        if (FeeKindDefine.TwoFee == feeType)
                            twoFee += num * fee;
                        if (FeeKindDefine.ThreeFee == feeType)
                            threeFee += num * fee;



                    }


                    double limitNum2 = double.Parse(grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColOneNum].ToString());
                    double limitNum3 = double.Parse(grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColTwoNum].ToString());
                    double limitNum4 = double.Parse(grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColThreeNum].ToString());
                    // The limit sums are scaled by the same multipliers read in the budget pass.
                    oneFee *= num2;
                    twoFee *= num3;
                    threeFee *= num4;
                    grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColOneTotolLimit,true] = oneFee;

                    grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColTwoTotolLimit,true] = twoFee;
                    grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColThreeTotolLimit,true] = threeFee;
                    // The parent limit price is the sum of the three limit totals, written only
                    // when limit pricing is enabled.
                    grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColPriceLimit,true] = oneFee + twoFee + threeFee;
                }
         
            }






        }




        /// <summary>
        /// Runs after a cell edit; the order matters because the row's amounts must be consistent
        /// before the parent totals are recalculated.
        /// </summary>
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        { 
            try
            {
                DoWithRowSelfAfterEdit(grid,e);
                ComputeMachineSum(grid);
            }
            catch (Exception ex) { ExceptionFinction.HandleOtherExption(ex,this); }
        }





        //机械替换明细
        public void M2Detail_Click(object sender, ClickEventArgs e)
        {
            // Needs a valid selected detail row; the confirmation defaults to No because the
            // change cannot be undone.
            if (!TheGrid.IsSelectionValid()) return;

            if (DialogResult.Yes == MessageBox.Show("是否替换机械明细？替换后将无法撤销！", "提示",
                   MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2))
            {
                // The selected row's parent code and detail code identify which machine entry the
                // stored procedure works on.
                object gljcode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineDetailCols.ColGLjCode];
                object detailCode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineDetailCols.ColDetailCode];

                // The database change is done by Gs_MachineDetail_Machine2Detail, with the two
                // codes passed as arguments.
                TheModule.ExecuteNonQuery("Gs_MachineDetail_Machine2Detail", gljcode, detailCode);

                TheGrid.UpdateData(true, null, null);//update child table
                TheGrid.UpdateData(true, null, null);//update

                // The parent grid's current row is saved before its reload and put back
                // afterwards, so the selection stays on the same machine.
                int row = TheGrid.ParentGrid.Row;
                TheGrid.ParentGrid.UpdateData(true, null, null);
                TheGrid.ParentGrid.Row = row;


            }
           
        }

        //机械替换明细
        public void Replace_Click(object sender, ClickEventArgs e)
        {
            // Lets the user pick a replacement item for the selected detail row, then writes it to
            // PriceMachineDetail with either a narrow or a broad scope.
            if (!TheGrid.IsSelectionValid()) return;



            try
            {
                DlgInsertDetail insert = DlgInsertDetail.TheDialog;
                insert.Name = "添加人材机";
                insert.PageVisible = ShowPageFlag.Manual | ShowPageFlag.Meterial | ShowPageFlag.Machine;
                StructForSelect flag = new StructForSelect();
                // The dialog is given the current detail code and told to run in replace mode.
                flag.gljCode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineDetailCols.ColDetailCode];
                flag.selfTableGlJcode = "RationID";
                flag.ISLike = 0;
                flag.ISZero = 1;
                flag.SelectType = 1;
                flag.SelWhere = null;
                flag.TableColGlj = "gljCode";
                flag.TableName = "ProjRationDetail";
                insert.SelectFlag = flag;
                insert.TheModule = TheModule;
                insert.IsReplace = true;
                insert.ShowDialog();
                // Only the first selected row is used as the replacement, and only when the dialog
                // returns OK with at least one row.
                if (insert.DialogResult == DialogResult.OK && insert.TheSelectedTable.Rows.Count > 0)
                {
                    string sql = "";
                    // No limits the update to this parent code plus detail code. Yes replaces that
                    // detail code in every PriceMachineDetail row, whatever its parent.
                    if (DialogResult.No == MessageBox.Show("是否将配合比的所有用到的该材料替换,点击[是]替换全部,[否]替换当前", "提示",
                        MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2))
                    {


                        // Text values go through SqlText; price, limit price and type are
                        // formatted into the SQL as they are.
                        sql = "UPDATE PriceMachineDetail SET detailCode='{0}', Unit = '{1}', Price ={2}, LimitPrice = {3}, Type = {4}  WHERE (gljCode = '{5}') AND (DetailCode = '{6}')";

                        sql = string.Format(sql,
                            SqlText(insert.TheSelectedTable.Rows[0]["代号"]),
                            SqlText(insert.TheSelectedTable.Rows[0]["单位"]),
                            insert.TheSelectedTable.Rows[0]["预算单价"],
                            insert.TheSelectedTable.Rows[0]["基价"],
                            insert.TheSelectedTable.Rows[0]["类型"],
                            SqlText(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineDetailCols.ColGLjCode].ToString().Trim()),
                            SqlText(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineDetailCols.ColDetailCode].ToString().Trim()));
                    }
                    else
                    {
                        // Without the gljCode condition, every machine that uses this detail code
                        // is updated.
                        sql = "UPDATE PriceMachineDetail SET detailCode='{0}', Unit = '{1}', Price ={2}, LimitPrice = {3}, Type = {4}  WHERE (DetailCode = '{5}')";


                        sql = string.Format(sql,
                            SqlText(insert.TheSelectedTable.Rows[0]["代号"]),
                            SqlText(insert.TheSelectedTable.Rows[0]["单位"]),
                            insert.TheSelectedTable.Rows[0]["预算单价"],
                            insert.TheSelectedTable.Rows[0]["基价"],
                            insert.TheSelectedTable.Rows[0]["类型"],
                            SqlText(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineDetailCols.ColDetailCode]));
                    }

                    // The statement runs as plain text, and the grid is reloaded afterwards to
                    // show the new values.
                    TheModule.ExecuteNonQuery(CommandType.Text, sql);

                    TheGrid.UpdateData(true, null, null);
                }
            }
            catch (Exception ex) { ExceptionFinction.HandleBaseGridExption(TheGrid, ex); }
        }


        /// <summary>
        /// Enables or disables the two commands stored in the grid's UserData, in order, based on
        /// the current selection.
        /// </summary>
        public override void UpdateCommandsStatus()
        {
            base.UpdateCommandsStatus();

            bool flag = true;
            // The first command is disabled when no valid row is selected, or when the row's type
            // is 1, 2 or 3.
            if (!TheGrid.IsSelectionValid()) flag = false;
            else
            {
                object feeKind = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineDetailCols.ColType];
                if (1.Equals(feeKind) || 2.Equals(feeKind) ||
                    3.Equals(feeKind)) flag = false;
            }

            // UserData must be an object array holding at least two C1Command entries, or the
            // casts and indexing throw.
            object[] userData = (object[])TheGrid.UserData;
            C1Command cmd = (C1Command)userData[0];
            cmd.Enabled = flag;

            // The second command depends only on there being a valid selection.
            flag = true;
            if (!TheGrid.IsSelectionValid()) flag = false;
            cmd = (C1Command)userData[1];
            cmd.Enabled = flag;

        }

    }
}
