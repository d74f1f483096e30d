/*
 * Runs the detail grid of the assort screen, where each row is one item of the assort selected in
 * the main grid and carries that parent's GljCode. Selecting a main row reloads these details.
 * Adding and replacing items go through the shared insert dialog, which stores tonne-based
 * materials as kg. Editing the change formula or the new amount recomputes the other. The price
 * command then runs and the main grid reloads with its selection restored. SetFormula applies a
 * stored change way in bulk by joining UPDATE statements with '|' and then running them one at a
 * time.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using C1.Win.C1FlexGrid;
using Business.Dialog.DlgInsertDetail.AssortChange;
using Business.Static;
using Business.Function;
using WaterCost.Ixtator;
using C1.Win.C1Command;
using WaterCost.Ixtator.Dialog.DlgInsertDetail;

namespace Business.PrjAssort
{
    /// <summary>
    /// Detail side of a main/detail pair; the parent grid is TheModule.m_PrjAssortMain, and its
    /// GljCode column is the key copied into every detail row.
    /// </summary>
    public class PrjAssortDetail : PrjDataAccess
    {
        #region 方法

        public PrjAssortDetail()
        {
            // Nine pipe-separated captions, one per grid column.
            GridCaption = "GljCode|代号|名称|单位|预算单价|基价|定额数量|调整公式|计算数量";
        }

        public override int DataColFrozen
        {
            get
            {
                return 2;
            }
        }

        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            if (grid == null)
            {
                return;
            }
            // A selection on a fixed header row or past the end is ignored, so only a real data
            // row triggers a reload.
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
            {
                return;
            }
            C1.Win.C1FlexGrid.Row gridRow = grid.Rows[grid.Row];

            string gljCode = (gridRow[grid.ColFixed + PrjAssortMainCols.GljCode]).ToString();

            // The parent's GljCode is passed as the key for reloading this grid's rows.
            TheGrid.UpdateData(true, gljCode, null);
        }

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            // The four command builders share m_Connection and differ only in the stored procedure
            // and in the ParameterDefine method that turns the row into parameters.
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_AssortDetail_Select]";
            SqlParameter[] paras = ParameterDefine.get_SELECT_AssortDetail(row);

            for (int i = 0; i < paras.Length; i++)
                cmd.Parameters.Add(paras[i]);
            return cmd;
        }

        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_AssortDetail_Insert]";

            SqlParameter[] paras = ParameterDefine.get_INSERT_AssortDetail(row);
            for (int i = 0; i < paras.Length; i++)
                cmd.Parameters.Add(paras[i]);

            return cmd;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_AssortDetail_Update]";

            SqlParameter[] paras = ParameterDefine.get_UPDATE_AssortDetail(row);
            for (int i = 0; i < paras.Length; i++)
                cmd.Parameters.Add(paras[i]);

            return cmd;
        }

        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_AssortDetail_Delete]";
            SqlParameter[] paras = ParameterDefine.get_Delete_AssortDetail(row);

            for (int i = 0; i < paras.Length; i++)
                cmd.Parameters.Add(paras[i]);

            return cmd;
        }

        /// <summary>
        /// 添加到界面前，将界面行和父行代号写入数据行
        /// </summary>
        /// <param name="dRow">要插入的行</param>
        /// <param name="_gridRow">要插入的UI Row</param>
        public override void OnBeforeInsertFromUI(DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            if (dRow == null)
            {
                return;
            }

            if (_gridRow != null)
                MapC1Row2DataRow(_gridRow, dRow, colFixed);
            // Every inserted row gets the parent's GljCode, overwriting any value copied from the
            // UI row, so the detail stays tied to the selected main row; parentGridRow must not be
            // null here.
            dRow[PrjAssortDetailCols.GljCode] = parentGridRow[parentColFixed + PrjAssortMainCols.GljCode];
        }

        /// <summary>
        /// 添加按钮事件
        /// </summary>
        public override DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd, ref string GljCode)
        {
            // Both ref values are set for the caller: batch mode, because the dialog can return
            // several rows, and the selected parent's code.
            batchAdd = true;

            GljCode = (grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Rows.Fixed + PrjAssortMainCols.GljCode]).ToString();

            DlgInsertDetail dlg = DlgInsertDetail.TheDialog;
            dlg.PageVisible = ShowPageFlag.Meterial;

            dlg.Name = "配合比";

            // 默认设置
            StructForSelect ss = new StructForSelect();
            // The dialog gets the parent code plus the PriceAssortDetail table and its detailcode
            // column; ISLike, ISZero and SelectType are passed as they stand.
            ss.gljCode = GljCode;
            ss.selfTableGlJcode = "gljcode";
            ss.ISLike = 1;
            ss.ISZero = 0;
            ss.SelectType = 1;
            ss.SelWhere = null;
            ss.TableName = "PriceAssortDetail";
            ss.TableColGlj = "detailcode";
            dlg.SelectFlag = ss;


            dlg.TheModule = TheModule;

            StructSelectedColsFilter sf = new StructSelectedColsFilter();
            // Three optional columns are hidden in the dialog's selection list.
            sf.ShowEdrl = false;
            sf.ShowType = false;
            sf.ShowAmount = false;
            dlg.SelectedColsFilter = sf;

            dlg.ShowDialog();

            // Only an OK result returns the chosen rows; any other result returns null.
            if (dlg.DialogResult == System.Windows.Forms.DialogResult.OK)
            {
                return dlg.TheSelectedTable;
            }
            else
            {
                return null;
            }
        }

        public override void MapCustRow2C1Row(ref C1.Win.C1FlexGrid.Row gridRow, int colFixed, DataRow _row)
        {
            try
            {

                // Materials in tonnes become kg before display, and the source DataRow itself is
                // changed: price 3000 per t and quantity 0.5 become 3 per kg and 500. The unit
                // check trims and ignores case.
                if (_row["单位"] != null && _row["单位"].ToString().Trim().ToLower().Equals("t"))
                {
                    if (GljType.Meterial.Equals(_row["GljType"]))
                    {
                        _row["单位"] = "kg";
                        _row["预算单价"] = CommonCSharp.Function.Div(_row["预算单价"], 1000);
                        _row["数量"] = CommonCSharp.Function.Multi(_row["数量"], 1000);
                    }
                }

                // The GljCode column holds the parent code; DetailCode holds the item's own code.
                gridRow[colFixed + PrjAssortDetailCols.GljCode] = _row["parentGljCode"];
                gridRow[colFixed + PrjAssortDetailCols.DetailCode] = _row["代号"];
                gridRow[colFixed + PrjAssortDetailCols.Name] = _row["名称"];
                gridRow[colFixed + PrjAssortDetailCols.Unit] = _row["单位"];
                gridRow[colFixed + PrjAssortDetailCols.Price] = _row["预算单价"];

                gridRow[colFixed + PrjAssortDetailCols.OldAmount] = _row["数量"];
                // A new row starts unadjusted, with formula *1 and the new amount equal to the
                // quota amount; updateformular skips rows whose formula is *1.
                gridRow[colFixed + PrjAssortDetailCols.ChangeFormula] = "*1";
                gridRow[colFixed + PrjAssortDetailCols.NewAmount] = _row["数量"];
            }
            catch (System.Exception ex)
            {
                // A missing column or a non-numeric price is reported, and the grid row may be
                // left partly filled.
                ExceptionFinction.HandleOtherExption(ex, null);
            }
        }

        public override void OnBeforeEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            // Codes, name, prices and the quota amount are read-only, while the change formula and
            // the new amount stay editable; AfterEdit keeps those two in step.
            if (e.Col == grid.ColFixed + PrjAssortDetailCols.GljCode ||
               e.Col == grid.ColFixed + PrjAssortDetailCols.DetailCode ||
               e.Col == grid.ColFixed + PrjAssortDetailCols.Name ||
               e.Col == grid.ColFixed + PrjAssortDetailCols.Price ||
               e.Col == grid.ColFixed + PrjAssortDetailCols.LimitPrice ||
               e.Col == grid.ColFixed + PrjAssortDetailCols.OldAmount)
                e.Cancel = true;
        }

        public override void AfterEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            // The base handling runs first, then the row's own formula/amount sync, and only then
            // the price computation that reads the stored amounts.
            base.AfterEdit(grid, e);

            // 当前操作自身行操作检查
            DoWithRowSelfAfterEdit(grid, e);

            // The saved main-grid row index is restored after the forced reload, so the user stays
            // on the same assort.
            try
            {
                // 执行计算以计算新单价
                TheModule.ExecuteNonQuery(CommandType.Text, "Gs_Assort_ComputeAllPrice");

                // 重新装载上部分列表数据
                int selRow = TheModule.m_PrjAssortMain.TheGrid.Row;

                // 强制刷新界面
                TheModule.m_PrjAssortMain.TheGrid.UpdateData(true, null, null);

                TheModule.m_PrjAssortMain.TheGrid.Row = selRow;
            }

            catch (System.Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        /// <summary>
        /// 当前行后期处理，以自动计算工料机实际数量
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        private void DoWithRowSelfAfterEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            // 当前操作自身行操作检查
            int oldColIndex = grid.ColFixed + PrjAssortDetailCols.OldAmount;
            int formulaColIndex = grid.ColFixed + PrjAssortDetailCols.ChangeFormula;
            int newColIndex = grid.ColFixed + PrjAssortDetailCols.NewAmount;
            try
            {
                // All three cells must parse as doubles; a blank or non-numeric cell throws, which
                // is reported, and the row is left unchanged.
                double oldValue = Double.Parse((grid[e.Row, oldColIndex]).ToString());
                string formulaValue = (grid[e.Row, formulaColIndex]).ToString();
                double newValue = Double.Parse((grid[e.Row, newColIndex]).ToString());
                // 如果修改了调整公式
                if (e.Col == formulaColIndex)
                {
                    string strExp = oldValue.ToString();
                    // A formula that starts with an operator is appended to the old amount, and a
                    // bare number is used as a multiplier: old 2 with '+0.5' gives '2+0.5' = 2.5,
                    // and old 2 with '1.2' gives '2*1.2' = 2.4.
                    if (formulaValue.StartsWith("*") ||
                        formulaValue.StartsWith("+") || formulaValue.StartsWith("-") ||
                        formulaValue.StartsWith("/"))
                        strExp += formulaValue;
                    else strExp = strExp + "*" + formulaValue;
                    newValue = CustomFormula.CalcluteNormalExpress.Calclute(strExp);
                    grid[e.Row, newColIndex, true] = newValue;
                }
                if (e.Col == newColIndex)
                {
                    // Editing the new amount rewrites the formula as a ratio, so old 2 and new 3
                    // give '*1.5'. With an old amount of 0 no ratio exists, so the formula becomes
                    // an addition such as '+3'.
                    if (oldValue != 0)
                    {
                        // The ratio is rounded to four places, so old 3 and new 1 give '*0.3333';
                        // re-evaluating that formula yields 0.9999, not 1.
                        double rate = Math.Round(newValue / oldValue, 4);
                        grid[e.Row, formulaColIndex, true] = "*" + rate.ToString();
                    }
                    else
                        grid[e.Row, formulaColIndex, true] = "+" + newValue.ToString();
                }
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, null);
                return;
            }
        }

        /// <summary>
        /// 当前行后期处理，以自动计算工料机实际数量
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="row"></param>
        /// <param name="col"></param>
        private void DoWithRowSelfAfterEdit(BaseGrid grid, int row, int col)
        {
            // Same recalculation for an explicit row and column, used by updateformular. It has no
            // catch, so a parse error reaches the caller, and an old amount whose magnitude is
            // below 1e-20 counts as zero.
            int oldColIndex = grid.ColFixed + PrjAssortDetailCols.OldAmount;
            int formulaColIndex = grid.ColFixed + PrjAssortDetailCols.ChangeFormula;
            int newColIndex = grid.ColFixed + PrjAssortDetailCols.NewAmount;
            double oldValue = Double.Parse((grid[row, oldColIndex]).ToString());
            string formulaValue = (grid[row, formulaColIndex]).ToString();
            double newValue = Double.Parse((grid[row, newColIndex]).ToString());
            // 如果修改了调整公式
            if (col == formulaColIndex)
            {
                string strExp = oldValue.ToString();
                if (formulaValue.StartsWith("*") ||
                    formulaValue.StartsWith("+") ||
                    formulaValue.StartsWith("-") ||
                    formulaValue.StartsWith("/"))
                    strExp += formulaValue;
                else strExp = strExp + "*" + formulaValue;
                newValue = CustomFormula.CalcluteNormalExpress.Calclute(strExp);
                grid[row, newColIndex, true] = newValue;
            }
            if (col == newColIndex)
            {
                if (Math.Abs(oldValue) >= 1e-20)
                {
                    double rate = Math.Round(newValue / oldValue, 4);
                    // Here the cell gets the bare rounded ratio without a leading '*'; the formula
                    // branch reads such a bare number as a multiplier, so re-evaluation still
                    // multiplies.
                    grid[row, formulaColIndex, true] = rate;
                }
                else
                    grid[row, formulaColIndex, true] = "+" + newValue.ToString();
            }
        }

        private static string SqlText(object value)
        {
            // Doubles single quotes so the value fits inside a quoted SQL literal; null becomes an
            // empty string.
            return value == null ? "" : value.ToString().Replace("'", "''");
        }

        private static string SqlNumber(object value)
        {
            // Uses invariant culture so the decimal separator is always '.', whatever the locale;
            // a non-numeric value throws.
            return Convert.ToDecimal(value).ToString(CultureInfo.InvariantCulture);
        }

        private static bool TryAmountExpression(object changeCode, object number, out string expression)
        {
            expression = null;
            // Only the four arithmetic operators are accepted. The number is parsed in the current
            // culture and written invariantly in parentheses, so '*' with 1.05 yields '*(1.05)'. A
            // null number or one that fails to parse gives false.
            string op = changeCode == null ? "" : changeCode.ToString().Trim();
            decimal value;
            if ((op != "*" && op != "+" && op != "-" && op != "/") || number == null ||
                !decimal.TryParse(number.ToString(), NumberStyles.Float, CultureInfo.CurrentCulture, out value))
                return false;
            expression = op + "(" + value.ToString(CultureInfo.InvariantCulture) + ")";
            return true;
        }

        public void COMM_REPLACE_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // Replacing needs a selected detail row, because the current row's unit and codes are
            // read below.
            if (TheGrid.IsSelectionValid() == false)
            {
                return;
            }

            try
            {
                // The current row's unit is handed to the dialog as unitCode.
                string unit = (TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjAssortDetailCols.Unit]).ToString() + "";
                DlgInsertDetail dlg = DlgInsertDetail.TheDialog;
                dlg.Name = "添加人材机";
                dlg.PageVisible = ShowPageFlag.Meterial;

                // 默认设置
                StructForSelect ss = new StructForSelect();
                // The search is keyed by the current row's own DetailCode against
                // ProjRationDetail, and IsReplace puts the dialog in replace mode.
                ss.gljCode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjAssortDetailCols.DetailCode];
                ss.selfTableGlJcode = "RationID";
                ss.ISLike = 0;
                ss.ISZero = 1;
                ss.SelectType = 1;
                ss.SelWhere = null;
                ss.TableColGlj = "gljCode";
                ss.TableName = "ProjRationDetail";

                dlg.SelectFlag = ss;

                dlg.TheModule = TheModule;
                dlg.IsReplace = true;
                dlg.unitCode = unit;
                dlg.ShowDialog();

                if (dlg.DialogResult == System.Windows.Forms.DialogResult.OK)
                {
                    // Only the first selected row is used as the replacement.
                    if (dlg.TheSelectedTable.Rows.Count <= 0)
                        return;
                    string strSql = "";
                    // The default button is the second one, No, so pressing Enter replaces only
                    // the current row; Yes replaces the item in every assort.
                    if (System.Windows.Forms.DialogResult.No == System.Windows.Forms.MessageBox.Show("是否将配合比的所有用到的该材料替换,点击[是]替换全部,[否]替换当前", "提示", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxDefaultButton.Button2))
                    {
                        // Current-row case: rows are matched by AssortCode, which is taken from
                        // the GljCode column that holds the parent code, and by the old detail
                        // code.
                        strSql = "update PriceAssortDetail set detailCode='{0}',Name='{1}',Unit='{2}',Price={3},LimitPrice={4} where AssortCode='{5}' and DetailCode='{6}'";
                        // An item in t is stored as kg with both prices divided by 1000, so 2500
                        // per t becomes 2.5. This check is an exact match on the string 't'.
                        strSql = string.Format(strSql, SqlText(dlg.TheSelectedTable.Rows[0]["代号"]),
                           SqlText(dlg.TheSelectedTable.Rows[0]["名称"]),
                           SqlText("t".Equals(dlg.TheSelectedTable.Rows[0]["单位"]) ? "kg" : dlg.TheSelectedTable.Rows[0]["单位"]),
                                                 SqlNumber("t".Equals(dlg.TheSelectedTable.Rows[0]["单位"]) ? Convert.ToDecimal(dlg.TheSelectedTable.Rows[0]["预算单价"]) / 1000m : Convert.ToDecimal(dlg.TheSelectedTable.Rows[0]["预算单价"])),
                           SqlNumber("t".Equals(dlg.TheSelectedTable.Rows[0]["单位"]) ? Convert.ToDecimal(dlg.TheSelectedTable.Rows[0]["基价"]) / 1000m : Convert.ToDecimal(dlg.TheSelectedTable.Rows[0]["基价"])),
                           SqlText(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjAssortDetailCols.GljCode]),
                           SqlText(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjAssortDetailCols.DetailCode]));
                    }
                    else
                    {
                        // All-assorts case: every PriceAssortDetail row with the old detail code
                        // is rewritten, whatever its assort.
                        strSql = "update PriceAssortDetail set detailCode='{0}',Name='{1}',Unit='{2}',Price={3},LimitPrice={4}  where DetailCode='{5}'";
                        strSql = string.Format(strSql, SqlText(dlg.TheSelectedTable.Rows[0]["代号"]),
                           SqlText(dlg.TheSelectedTable.Rows[0]["名称"]),
                           SqlText("t".Equals(dlg.TheSelectedTable.Rows[0]["单位"]) ? "kg" : dlg.TheSelectedTable.Rows[0]["单位"]),
                           SqlNumber("t".Equals(dlg.TheSelectedTable.Rows[0]["单位"]) ? Convert.ToDecimal(dlg.TheSelectedTable.Rows[0]["预算单价"]) / 1000m : Convert.ToDecimal(dlg.TheSelectedTable.Rows[0]["预算单价"])),
                           SqlNumber("t".Equals(dlg.TheSelectedTable.Rows[0]["单位"]) ? Convert.ToDecimal(dlg.TheSelectedTable.Rows[0]["基价"]) / 1000m : Convert.ToDecimal(dlg.TheSelectedTable.Rows[0]["基价"])),
                           SqlText(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjAssortDetailCols.DetailCode]));
                    }

                    // Only this grid is reloaded afterwards; no price computation runs here.
                    TheModule.ExecuteNonQuery(CommandType.Text, strSql);
                    TheGrid.UpdateData(true, null, null);
                }
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleBaseGridExption(TheGrid, ex);
            }
        }

        public override void UpdateCommandsStatus()
        {
            base.UpdateCommandsStatus();
            if (TheGrid != null)
            {
                bool isAssigned = TheGrid.IsSelectionValid();
                // The Replace command is enabled only while a detail row is selected.
                TheGrid.UIElement.COMM_REPLACE.Enabled = isAssigned;
            }
        }

        public void cmd_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            if (TheGrid.ParentGrid.Rows.Count < TheGrid.ParentGrid.Rows.Fixed)
                return;

            //// 界面
            AssortChange change = new AssortChange();
            change.TheModule = TheModule;
            change.ShowDialog();
            // The chosen change way and the all-assorts flag from the dialog drive SetFormula.
            int ChangeWayID = change.ChangeWayID;
            bool isALL = change.ISALL;

            // SetFormula reports its own errors, so the price computation and the reload below
            // still run.
            this.SetFormula(isALL, ChangeWayID);

            try
            {
                // 执行计算以计算新单价
                TheModule.ExecuteNonQuery(CommandType.Text, "Gs_Assort_ComputeAllPrice");

                // 重新装载上部分列表数据
                int selRow = TheModule.m_PrjAssortMain.TheGrid.Row;

                //// 强制刷新界面
                TheModule.m_PrjAssortMain.TheGrid.UpdateData(true, null, null);
                // The saved main-grid index is restored after the reload, as in AfterEdit.
                TheModule.m_PrjAssortMain.TheGrid.Row = selRow;
            }

            catch (System.Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        /// <summary>
        /// Applies a change way in one of two scopes: to the selected parent only, or to every
        /// assort when isALL is true. Within each assort it adjusts the formula and new amount of
        /// matching items, and it renames codes listed by a '#' change row. All statements are
        /// collected first and then run one at a time.
        /// </summary>
        public void SetFormula(bool isALL, int ID)
        {
            try
            {
                String sqlexce = "";
                // Each change row holds a gljcode, a changecode operator and a number.
                DataTable ChangeCodedt = getChangedt(ID);

                // The parent code is used only when isALL is false.
                String parentGljCode = (TheGrid.ParentGrid[TheGrid.ParentGrid.Row, TheGrid.ParentGrid.ColFixed + PrjAssortMainCols.GljCode]).ToString().Trim();

                DataTable Assortdt = null;
                if (isALL == true)
                    Assortdt = getAssortdt();
                else
                    Assortdt = getAssortdt(parentGljCode);

                for (int g = 0; g < Assortdt.Rows.Count; g++)
                {
                    String assortcode = Assortdt.Rows[g][0].ToString();
                    DataTable detailcodedt = getAssortdetail(assortcode);

                    for (int i = 0; i < detailcodedt.Rows.Count; i++)
                    {
                        String detailcode = detailcodedt.Rows[i]["detailcode"].ToString();
                        for (int j = 0; j < ChangeCodedt.Rows.Count; j++)
                        {
                            String gljcode = ChangeCodedt.Rows[j]["gljcode"].ToString().Trim();
                            // A detail matches when its code equals the change row's code after
                            // trimming. A change row whose code is exactly C110030 also matches
                            // every detail code that starts with that text.
                            if (gljcode.Trim().Equals(detailcode.Trim()) ||
                                (detailcode.StartsWith("C110030") && gljcode.Equals("C110030")))
                            {
                                // strab is the raw text stored in the formula column, so '*' with
                                // '1.05' gives '*1.05'; amountExp is the checked form used in the
                                // arithmetic.
                                String strab = ChangeCodedt.Rows[j]["changecode"].ToString() + ChangeCodedt.Rows[j]["number"].ToString();
                                string amountExp;
                                // A change row with any other changecode, '#' rows included, or
                                // with an unparsable number adds no update.
                                if (!TryAmountExpression(ChangeCodedt.Rows[j]["changecode"], ChangeCodedt.Rows[j]["number"], out amountExp))
                                    continue;
                                // Each statement ends with '|' so the split below can separate
                                // them; NewAmount is always recomputed from OldAmount.
                                sqlexce = sqlexce +
                              " UPDATE dbo.PriceAssortdetail SET changeFormula='" + SqlText(strab) +
                     "',NewAmount=OldAmount" + amountExp + " Where AssortCode='" + SqlText(assortcode) + "' AND detailcode='" + SqlText(detailcode) + "'|";
                            }
                        }
                    }
                    // Renames are appended after this assort's formula updates, so those updates
                    // still find their rows by the old code before it changes.
                    for (int m = 0; m < ChangeCodedt.Rows.Count; m++)
                    {
                        if (ChangeCodedt.Rows[m]["changecode"].ToString().Trim().Equals("#"))
                        {
                            // The code holds old/new pairs separated by '#': 'A#B#C#D' renames A
                            // to B and C to D.
                            string[] str1 = ChangeCodedt.Rows[m]["gljcode"].ToString().Split('#');
                            for (int t = 0; t < detailcodedt.Rows.Count; t++)
                            {
                                string detailcode = detailcodedt.Rows[t]["detailcode"].ToString().Trim();
                                // Length / 2 drops an unpaired trailing element, and the break
                                // takes the first pair that matches.
                                for (int tt = 0; tt < str1.Length / 2; tt++)
                                {
                                    if (detailcode.Equals(str1[tt * 2]))
                                    {
                                        string str3 = str1[tt * 2 + 1];
                                        sqlexce = sqlexce + " update dbo.PriceAssortDetail set detailcode='" + SqlText(str3) +
                               "' WHERE detailcode='" + SqlText(detailcode) + "' AND AssortCode='" + SqlText(assortcode) + "'|";
                                        break;
                                    }
                                }
                            }
                            // Only the first '#' change row is used for each assort.
                            break;
                        }
                    }
                }

                // Empty pieces, such as the one after the last '|' or the whole string when
                // nothing matched, are skipped; each remaining statement runs on its own.
                string[] Sqls = sqlexce.Split(new char[] { '|' });

                for (int n = 0; n < Sqls.Length; n++)
                {
                    if (Sqls[n].Trim().Equals(""))
                    {
                        continue;
                    }

                    TheModule.ExecuteNonQuery(CommandType.Text, Sqls[n]);
                }
            }
            catch (Exception ex)
            {
                // Any failure while building or running the updates is reported, and the
                // caller still recomputes prices and refreshes afterwards.
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        public DataTable getChangedt(int ID)
        {
            // The integer ID is appended directly; the rows come from GljAssortChangeDetail in the
            // gsfoundation database.
            string strSql = "select gljcode,changecode,number from gsfoundation.dbo.GljAssortChangeDetail  where  changewayid=" + ID;
            DataTable Mybdt = this.TheModule.ExecuteDataset(CommandType.Text, strSql).Tables[0];
            return Mybdt;
        }

        public DataTable getAssortdt()
        {
            // Returns every assort code, for the all-assorts scope.
            string strSql = "SELECT AssortCode from dbo.PriceAssort";
            DataTable Mybdt = this.TheModule.ExecuteDataset(CommandType.Text, strSql).Tables[0];
            return Mybdt;
        }

        public DataTable getAssortdt(string AssortCode)
        {
            // Returns at most the rows for this one code, for the single-parent scope.
            string strSql = "SELECT AssortCode from dbo.PriceAssort where AssortCode='" + SqlText(AssortCode) + "'";
            DataTable Mybdt = this.TheModule.ExecuteDataset(CommandType.Text, strSql).Tables[0];
            return Mybdt;
        }

        public DataTable getAssortdetail(string Assortcode)
        {
            // SetFormula reads only the detailcode column from this result.
            string strSql = "SELECT detailcode,changeformula from dbo.PriceAssortdetail where assortcode='" + SqlText(Assortcode) + "'";
            DataTable Mybdt = this.TheModule.ExecuteDataset(CommandType.Text, strSql).Tables[0];
            return Mybdt;
        }

        /// <summary>
        ///数据库中取数据重新计算
        /// </summary>
        public void updateformular()
        {
            // Re-evaluates each row's stored formula against its current old amount, which
            // refreshes the new amounts shown in the grid.
            BaseGrid grid = TheGrid;
            for (int i = grid.Rows.Fixed; i < grid.Rows.Count; i++)
            {
                string Unit = (grid[i, grid.ColFixed + PrjAssortDetailCols.Unit]).ToString().Trim();
                if (Unit.Equals("%"))       // 如果是%，则不用处理。保持原来的计算规则
                {
                    continue;
                }

                string Formula = (grid[i, grid.ColFixed + PrjAssortDetailCols.ChangeFormula]).ToString().Trim();

                if (Formula.Equals("*1"))       // 原始速算表数据不用处理
                {
                    continue;
                }

                // The trimmed formula is written back first, so the recalculation reads the
                // trimmed text from the cell.
                grid[i, grid.ColFixed + PrjAssortDetailCols.ChangeFormula, true] = Formula;
                // Passing the formula column selects the formula branch; a parse error is not
                // caught here.
                DoWithRowSelfAfterEdit(TheGrid, i, TheGrid.ColFixed + PrjAssortDetailCols.ChangeFormula);
            }
        }
        #endregion
    }

    /// <summary>
    /// Zero-based column offsets for the main grid, added to its ColFixed.
    /// </summary>
    public class PrjAssortMainCols
    {
        /// <summary>
        /// GljCode is the only offset this file reads: for the reload key, the inserted rows, the
        /// add dialog and SetFormula.
        /// </summary>
        public static readonly int GljCode = 0;
        public static readonly int Name = 1;
        public static readonly int Spell = 2;
        public static readonly int Unit = 3;
        public static readonly int Price = 4;
        public static readonly int LimitPrice = 5;
        public static readonly int Memo = 6;
        public static readonly int ToPrinter = 7; // 打印
    }
}
