/*
 * Holds the per-step fee record and the grid modules for five investment steps: foundation,
 * machine installation, steel structure, temporary works and other fees. StepFee reads two totals
 * from ProjTableSort by SortID, writes them back, and exposes one query-backed property per step.
 * ListPrice shows a read-only price grid loaded by a stored procedure, and can move its selection
 * to a given price id. Each BasePrjStepGys subclass stamps its own SortID on inserted rows and
 * picks a yuan or 万 caption from CalcluteUnit. Some subclasses also rewrite formula references
 * into numbers, swap the two summed amounts, or add fee totals read from the sibling step modules
 * on TheModule.
 */
using System;
using System.Data;
using System.Windows.Forms;


using CommonCSharp;
using CustomFormula;
using WaterCost.Ixtator;
using Business.Static;

namespace Business.PrjStepGys
{
    #region 每步取费的数据类
    public class StepFee
    {
        PrjModule TheModule;

        /// <summary>
        /// Read-only alias of SetupFee. PrjStepOtherFee and PrjStepTempFee read it on the sibling
        /// step modules when they total installation fees across steps.
        /// </summary>
        public double FoundationSetupFee
        {
            get
            {
                return SetupFee;
            }
        }
        public double SetupFee = 0.0;    //安装费
        public double SbFee = 0.0;       //设备费
        public double DriveFee = 0.0;    //运杂费(就取第一个流程的)
        public int SortID = -1;
        /// <summary>
        /// Factor that getStepFee applies to both stored totals. It starts at 1 and nothing here
        /// changes it, so loaded values come through unscaled.
        /// </summary>
        double PriceBase = 1;
        public StepFee(PrjModule _module, int _SortID, double PriceBase)
        {
            SortID = _SortID;
            TheModule = _module;
        }

        public void Save()
        {
            // SetupFee goes into SortTotal and SbFee goes into SortFixtureTotal, the same column
            // pairing that getStepFee reads back. Only the row whose SortID equals this object's
            // SortID is updated.
            string sql = "UPDATE ProjTableSort SET SortTotal = {0}, SortFixtureTotal = {1} WHERE (SortID = {2})";
            sql = string.Format(sql, SetupFee, SbFee, SortID);
            TheModule.ExecuteNonQuery(CommandType.Text, sql);
        }

        /// <summary>
        /// Loads the two stored totals for one step into a new StepFee. If no row matches, Rows[0]
        /// throws. If a column holds DBNull, its ToString gives an empty string and double.Parse
        /// throws. Example: SortTotal 1200 and SortFixtureTotal 300 with PriceBase 1 give SetupFee
        /// 1200 and SbFee 300.
        /// </summary>
        StepFee getStepFee(int SortID)
        {
            string sql = "SELECT top 1 SortTotal, SortFixtureTotal FROM ProjTableSort WHERE (SortID = {0})";
            sql = string.Format(sql, SortID);
            DataSet ds = TheModule.ExecuteDataset(CommandType.Text, sql);

            // The new object shares TheModule and carries the requested SortID, so calling Save on
            // it writes back to the same ProjTableSort row.
            StepFee sf = new StepFee(TheModule, SortID, PriceBase);
            sf.SbFee = double.Parse(ds.Tables[0].Rows[0]["SortFixtureTotal"].ToString()) * PriceBase;
            sf.SetupFee = double.Parse(ds.Tables[0].Rows[0]["SortTotal"].ToString()) * PriceBase;
            return sf;
        }

        #region 地基处理

        /// <summary>
        /// Every read of this property, and of the step properties below it, runs a fresh query and
        /// builds a new object. Keep the returned StepFee if you need both fees rather than reading
        /// the property twice.
        /// </summary>
        public StepFee StepFoundationFee
        {
            get
            {
                return getStepFee(EngineeListType.Foundation);
            }
        }
        #endregion
        #region 设备安装
        public StepFee StepMachineFixFee
        {
            get
            {
                return getStepFee(EngineeListType.MachineFix);
            }
        }
        #endregion
        #region 金属结构
        public StepFee StepSteelFixFee
        {
            get
            {
                return getStepFee(EngineeListType.SteelFix);
            }
        }
        #endregion
        #region 临时设施
        public StepFee StepTempFixFee
        {
            get
            {
                return getStepFee(EngineeListType.TempFee);
            }
        }
        #endregion
        #region 其他费用
        public StepFee StepOtherFee
        {
            get
            {
                return getStepFee(EngineeListType.OtherFee);
            }
        }
        #endregion
    }
    #endregion
    #region 单价类
    public class ListPrice : PrjDataAccess
    {
        public ListPrice()
        {
            // Pipe-separated column captions. Entry 2 is PriceID, which is why
            // OnPriceGridSelChanged reads column ColFixed + 2.
            GridCaption = "allowedit|SmallOrder|PriceID|编号|名称|单位|单价|fetchFeeKind|ConstructPlan|ManualNum|MaterialNum|MachineNum|priceType|UserName";
        }

        /// <summary>
        /// Builds the select command as the stored procedure GS_ProjPrice_Select on this object's
        /// connection. Its parameters come from ParameterDefine.get_SELECT_Price for the given row.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
        {
            System.Data.SqlClient.SqlCommand selectCommand = new System.Data.SqlClient.SqlCommand();
            selectCommand.Connection = this.m_Connection;
            selectCommand.CommandType = System.Data.CommandType.StoredProcedure;
            selectCommand.CommandText = "GS_ProjPrice_Select";
            System.Data.SqlClient.SqlParameter[] para = ParameterDefine.get_SELECT_Price(row);
            for (int i = 0; i < para.Length; i++)
                selectCommand.Parameters.Add(para[i]);
            return selectCommand;
        }

        /// <summary>
        /// 单价都不能编辑
        /// </summary>
        public override void OnBeforeEdit(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            // Cancels every edit attempt, so no cell in the price grid can change through the UI.
            e.Cancel = true;
        }

        /// <summary>
        /// 工料机基础库作用模块变化事件
        /// </summary>
        public void OnPriceGridSelChanged(object PriceID)
        {
            try
            {
                bool bFinded = false;
                // Scans the data rows from the first non-fixed row and selects the first one whose
                // PriceID cell equals the argument. object.Equals also compares runtime types, so
                // a boxed int never matches a string cell even if the text is the same.
                for (int i = TheGrid.Rows.Fixed; i < TheGrid.Rows.Count; i++)
                {
                    object listValue = TheGrid[i, TheGrid.ColFixed + 2];
                    if (listValue != null && listValue.Equals(PriceID))
                    {
                        TheGrid.Row = i;
                        bFinded = true;
                        break;
                    }
                }

                // When no row matches, Row is set to -1 so no data row stays selected. Any
                // exception raised in the scan is swallowed and the selection is left as it was.
                if (!bFinded)
                    TheGrid.Row = -1;

            }
            catch (Exception) { }
        }
    }
    #endregion

    #region 设备投资部分
    public class PrjStepFundation : BasePrjStepGys
    {
        /// <summary>
        /// The {0} in the total caption is filled by the GridCaption getter with either nothing or
        /// "万".
        /// </summary>
        private string _GridCaption = "SortID|TreeID|TreeCode|编号|名称|selfnumber|单位|Amount|数量|colFixturePrice|PriceID|单价|colFixtureTotal|合计({0}元)|工程类别|备注|IsMainFixture|单价编号|IsSum|DriveFeeID";
        public PrjStepFundation()
        {
        }
        public override string GridCaption
        {
            get
            {
                // CalcluteUnit is a decimal compared with 1 within a tolerance of 0.00001. A value
                // of 1 gives the caption "合计(元)". Any other value, for example 10000, gives
                // "合计(万元)".
                if (Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - 1) < (decimal)0.00001)
                    return string.Format(_GridCaption, "");
                else
                    return string.Format(_GridCaption, "万");
            }
            set { base.GridCaption = value; }
        }

        public override void OnBeforeInsertFromUI(System.Data.DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            base.OnBeforeInsertFromUI(dRow, _gridRow, colFixed, parentGridRow, parentColFixed, UserData);

            // Runs after the base fill so that the Foundation sort id wins over whatever the base
            // put in this column, tying the new row to this step.
            dRow[PrjStepGysCols.colSortID] = EngineeListType.Foundation;
        }

        /// <summary>
        /// 当前模块
        /// </summary>
        public override int SortID
        {
            get { return EngineeListType.Foundation; }
        }

        /// <summary>
        /// 公式转变
        /// </summary>
        protected override bool ParseFormulaTreeID2Value(ref string calBase)
        {
            try
            {
                // Each pattern in ValueKindReg is matched against calBase in turn, and every match
                // is replaced by a parenthesised sum of numbers. A pattern whose text contains
                // "设备费" takes PricesFee[id] directly. Any other pattern takes PricesFee looked up
                // through FixtureFee[id].
                string[] FormulaConstPriceY_List = GysFormula.ValueKindReg;
                for (int i = 0; i < FormulaConstPriceY_List.Length; i++)
                {
                    bool IsSbFee = false;
                    if (-1 != FormulaConstPriceY_List[i].IndexOf("设备费"))
                        IsSbFee = true;

                    System.Text.RegularExpressions.Regex matchReg = new System.Text.RegularExpressions.Regex(FormulaConstPriceY_List[i], System.Text.RegularExpressions.RegexOptions.Compiled);
                    System.Text.RegularExpressions.MatchCollection matches = matchReg.Matches(calBase);
                    // Matches are replaced from last to first, so each replacement changes only
                    // text after the matches still pending and their Index values stay valid.
                    for (int j = matches.Count - 1; j >= 0; j--)
                    {

                        string valStr = matches[j].Value;
                        // Keeps the text up to the first closing brace, drops the braces and
                        // splits on commas. Example: a match starting "{12,15}" yields the ids
                        // "12" and "15". If their values are 3.5 and 2, the match becomes
                        // "(3.5+2)".
                        valStr = valStr.Substring(0, valStr.IndexOf("}") + 1);
                        valStr = valStr.Replace("{", "").Replace("}", "");
                        string[] vals = valStr.Split(',');

                        string val = "(";
                        for (int k = 0; k < vals.Length; k++)
                        {
                            double setupFee = CommonCSharp.Function.ToDouble(PricesFee[vals[k].Trim()], false);
                            double sbFee = CommonCSharp.Function.ToDouble(PricesFee[FixtureFee[vals[k].Trim()]], false);

                            if (IsSbFee)
                                val += setupFee;
                            else
                                val += sbFee;

                            val += "+";
                        }
                        // Drops the trailing "+" left by the loop before closing the parenthesis.
                        val = val.Substring(0, val.Length - 1) + ")";
                        calBase = CommonCSharp.Function.ReplaceStringRange(calBase, val, matches[j].Index, matches[j].Length);
                    }
                }
                return true;
            }
            catch (Exception)
            {
                // Any exception, such as a failed lookup, returns false. calBase may already hold
                // the replacements made before the failure.
                return false;
            }
        }

        /// <summary>
        /// 在打开之前
        /// </summary>
        public override void OnBeforeShowGrid(WaterCost.Ixtator.BaseGrid grid)
        {
            //------设备清单
            base.OnBeforeShowGrid(grid);
            ((C1.Win.C1FlexGrid.RowCol)TheGrid.Cols[colCalBase]).ComboList = "";
        }
        /// <summary>
        /// 取得汇总的两个值
        /// </summary>
        protected override bool CalcluteSumOfAbove(int row, ref double Amount, ref double FixAmount)
        {
            // Takes the two sums from the base and exchanges them, so Amount receives what the
            // base put in FixAmount and FixAmount receives the base Amount.
            bool ok = base.CalcluteSumOfAbove(row, ref Amount, ref FixAmount);
            double temp = Amount;
            Amount = FixAmount;
            FixAmount = temp;
            return ok;
        }
    }
    #endregion
    #region 设备安装部分
    public class PrjStepMachineFix : BasePrjStepGys
    {
        /// <summary>
        /// Two caption rows separated by a newline, one for each header line. {0} and {1} mark the
        /// two total columns and both receive the same unit text.
        /// </summary>
        private string _GridCaption = "SortID|TreeID|TreeCode|编号|名称|selfnumber|单位|Amount|数量|  单价|     单价|单价|  合计({0}元)|  合计({1}元)|EngineeType|备注|IsMainFixture|单价编号|IsSum|DriveFeeID\nSortID|TreeID|TreeCode|编号|名称|selfnumber|单位|Amount|数量|设备费|PRIceID|安装费|设备费|安装费|EngineeType|备注|IsMainFixture|单价编号|IsSum|DriveFeeID";
        public PrjStepMachineFix()
        {
        }
        /// <summary>
        /// Set after the first OnBeforeShowGrid so that the SelChange handler is attached only
        /// once. Without it, each show would add another subscription and the handler would run
        /// several times per selection change.
        /// </summary>
        bool Advised = false;
        public override string GridCaption
        {
            get
            {
                if (Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - 1) < (decimal)0.00001)
                    return string.Format(_GridCaption, "", "");
                else
                    return string.Format(_GridCaption, "万", "万");
            }
            set { base.GridCaption = value; }
        }

        public override void OnBeforeInsertFromUI(System.Data.DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            base.OnBeforeInsertFromUI(dRow, _gridRow, colFixed, parentGridRow, parentColFixed, UserData);

            dRow[PrjStepGysCols.colSortID] = EngineeListType.MachineFix;
        }

        /// <summary>
        /// 当前模块
        /// </summary>
        public override int SortID
        {
            get { return EngineeListType.MachineFix; }
        }

        /// <summary>
        /// 选择运杂费
        /// </summary>
        public override void SuitDriveFee(DataRow row)
        {
            // This step delegates drive-fee selection for a row to SelectDriveFee.
            SelectDriveFee(row);
        }

        public override void OnBeforeShowGrid(WaterCost.Ixtator.BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            //------设备清单
            ((C1.Win.C1FlexGrid.RowCol)TheGrid.Cols[colCalBase]).ComboList = "";
            if (!Advised)
                TheGrid.SelChange += new EventHandler(TheGrid_SelChange);

            Advised = true;
        }

        void TheGrid_SelChange(object sender, EventArgs e)
        {
            // Ignores selections that fall in the fixed rows or columns or outside the grid, so
            // the cell reads below stay in range.
            if (TheGrid.Row < TheGrid.Rows.Fixed || TheGrid.Row >= TheGrid.Rows.Count
            || TheGrid.Col < TheGrid.Cols.Fixed || TheGrid.Col >= TheGrid.Cols.Count)
                return;

            int Fixed = TheGrid.ColFixed;
            int colPriceID = Fixed + PrjStepGysCols.colPriceID;
            int colPrice = Fixed + PrjStepGysCols.colPrice;
            int colFixturePrice = Fixed + PrjStepGysCols.colFixturePrice;
            int colCalBase = Fixed + PrjStepGysCols.colCalBase;
            int colCode = Fixed + PrjStepGysCols.colCode;
            int colTotal = Fixed + PrjStepGysCols.colTotal;
            int colFixtureTotal = Fixed + PrjStepGysCols.colFixtureTotal;
            int colIsSum = Fixed + PrjStepGysCols.colIsSum;
            int colAmount = Fixed + PrjStepGysCols.colAmount;

            // A null IsSum cell counts as not a summary row. A non-null value must be a bool or
            // the cast throws.
            bool lbIsSumRow = TheGrid[TheGrid.Row, colIsSum] != null && ((bool)TheGrid[TheGrid.Row, colIsSum]);
            bool leafRow = Business.Function.TreeFunction.NodeIsLeaf(TheGrid.Rows[TheGrid.Row].Node);


            int PriceID = -1;
            try
            {
                // An empty PriceID cell makes ToString or int.Parse throw, and the catch turns
                // that into -1, meaning no price is attached.
                PriceID = int.Parse(TheGrid[TheGrid.Row, colPriceID].ToString());
            }
            catch (Exception)
            {
                PriceID = -1;
            }

            // The drive-fee control is enabled only for a leaf row that is not a summary row and
            // has no PriceID. Example: a leaf row with an empty PriceID cell enables it, while a
            // row holding 37 disables it.
            if (TheModule.m_PrjStepMachineFix.TheGrid != null)
                TheModule.m_PrjStepMachineFix.TheGrid.UIElement.COMM_DRIVE_FEE.Enabled = !lbIsSumRow && leafRow != false && PriceID < 0;
        }
    }
    #endregion

    #region 其他费用
    public class PrjStepOtherFee : BasePrjStepGys
    {
        private string _GridCaption = "SortID|TreeID|TreeCode|编号|名称|selfnumber|单位|Amount|数量|colFixturePrice|PriceID|单价|colFixtureTotal|合计({0}元)|EngineeType|备注|IsMainFixture|PriceCode|IsSum|DriveFeeID";
        public PrjStepOtherFee()
        {
        }
        public override string GridCaption
        {
            get
            {
                if (Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - 1) < (decimal)0.00001)
                    return string.Format(_GridCaption, "");
                else
                    return string.Format(_GridCaption, "万");
            }
            set { base.GridCaption = value; }
        }

        public override void OnBeforeInsertFromUI(System.Data.DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            base.OnBeforeInsertFromUI(dRow, _gridRow, colFixed, parentGridRow, parentColFixed, UserData);
            dRow[PrjStepGysCols.colSortID] = EngineeListType.OtherFee;
        }

        /// <summary>
        /// 当前模块
        /// </summary>
        public override int SortID
        {
            get { return EngineeListType.OtherFee; }
        }

        /// <summary>
        /// 取得地基投资的安装费和设备费
        /// </summary>
        protected override void GetCurrentFoundationSbFee(int row, ref double selfSbFee, ref double selfInstFee)
        {
            // Starts from zero and does not call the base. The result is built only from the four
            // other step modules' current totals.
            selfSbFee = 0.0;
            selfInstFee = 0.0;

            //设备费
            selfSbFee += TheModule.m_PrjStepFundation.SbFee;
            selfSbFee += TheModule.m_PrjStepMachineFix.SbFee;
            selfSbFee += TheModule.m_PrjStepStellFix.SbFee;
            selfSbFee += TheModule.m_PrjStepTempFee.SbFee;

            //安装费
            selfInstFee += TheModule.m_PrjStepFundation.FoundationSetupFee;
            selfInstFee += TheModule.m_PrjStepMachineFix.FoundationSetupFee;
            selfInstFee += TheModule.m_PrjStepStellFix.FoundationSetupFee;
            selfInstFee += TheModule.m_PrjStepTempFee.FoundationSetupFee;
        }

        /// <summary>
        /// 公式转变
        /// </summary>
        protected override bool ParseFormulaTreeID2Value(ref string calBase)
        {
            try
            {
                string[] FormulaConstPriceY_List = GysFormula.ValueKindReg;
                for (int i = 0; i < FormulaConstPriceY_List.Length; i++)
                {
                    bool IsSbFee = false;
                    if (-1 != FormulaConstPriceY_List[i].IndexOf("设备费"))
                        IsSbFee = true;

                    System.Text.RegularExpressions.Regex matchReg = new System.Text.RegularExpressions.Regex(FormulaConstPriceY_List[i], System.Text.RegularExpressions.RegexOptions.Compiled);
                    System.Text.RegularExpressions.MatchCollection matches = matchReg.Matches(calBase);
                    for (int j = matches.Count - 1; j >= 0; j--)
                    {

                        string valStr = matches[j].Value;
                        valStr = valStr.Substring(0, valStr.IndexOf("}") + 1);
                        valStr = valStr.Replace("{", "").Replace("}", "");
                        string[] vals = valStr.Split(',');

                        string val = "(";
                        for (int k = 0; k < vals.Length; k++)
                        {
                            double setupFee = CommonCSharp.Function.ToDouble(PricesFee[vals[k].Trim()], false);
                            double sbFee = CommonCSharp.Function.ToDouble(PricesFee[FixtureFee[vals[k].Trim()]], false);

                            if (IsSbFee)
                                val += setupFee;
                            else
                                val += sbFee;

                            val += "+";
                        }
                        val = val.Substring(0, val.Length - 1) + ")";
                        calBase = CommonCSharp.Function.ReplaceStringRange(calBase, val, matches[j].Index, matches[j].Length);
                    }
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// 在打开之前
        /// </summary>
        public override void OnBeforeShowGrid(WaterCost.Ixtator.BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            //------设备清单
            ((C1.Win.C1FlexGrid.RowCol)TheGrid.Cols[colCalBase]).ComboList = "|{投资合计}|{建安工作量}|{设备费}|{经常费指标}";
        }
        /// <summary>
        /// 取得汇总的两个值
        /// </summary>
        protected override bool CalcluteSumOfAbove(int row, ref double Amount, ref double FixAmount)
        {
            // Same exchange as the other steps: the base's Amount and FixAmount are swapped before
            // they are returned.
            bool ok = base.CalcluteSumOfAbove(row, ref Amount, ref FixAmount);
            double temp = Amount;
            Amount = FixAmount;
            FixAmount = temp;
            return ok;
        }
    }
    #endregion

    #region 金属结构部分
    public class PrjStepSteelFix : BasePrjStepGys
    {
        private string _GridCaption = "SortID|TreeID|TreeCode|编号|名称|selfnumber|单位|Amount|数量|  单价|     单价|单价|  合计({0}元)|  合计({1}元)|EngineeType|备注|IsMainFixture|单价编号|IsSum|DriveFeeID\nSortID|TreeID|TreeCode|编号|名称|selfnumber|单位|Amount|数量|设备费|PRIceID|安装费|设备费|安装费|EngineeType|备注|IsMainFixture|单价编号|IsSum|DriveFeeID";
        public PrjStepSteelFix()
        {
        }
        public override string GridCaption
        {
            get
            {
                if (Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - 1) < (decimal)0.00001)
                    return string.Format(_GridCaption, "", "");
                else
                    return string.Format(_GridCaption, "万", "万");
            }
            set { base.GridCaption = value; }
        }

        public override void OnBeforeInsertFromUI(System.Data.DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            base.OnBeforeInsertFromUI(dRow, _gridRow, colFixed, parentGridRow, parentColFixed, UserData);
            dRow[PrjStepGysCols.colSortID] = EngineeListType.SteelFix;
        }

        /// <summary>
        /// 当前模块
        /// </summary>
        public override int SortID
        {
            get { return EngineeListType.SteelFix; }
        }

        /// <summary>
        /// 在打开之前
        /// </summary>
        public override void OnBeforeShowGrid(WaterCost.Ixtator.BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            //------设备清单
            ((C1.Win.C1FlexGrid.RowCol)TheGrid.Cols[colCalBase]).ComboList = "";
        }
    }
    #endregion

    #region 临时工程部分
    public class PrjStepTempFee : BasePrjStepGys
    {
        private string _GridCaption = "SortID|TreeID|TreeCode|编号|名称|selfnumber|单位|Amount|数量|colFixturePrice|PriceID|单价|colFixtureTotal|合计({0}元)|工程类别|备注|IsMainFixture|单价编号|IsSum|DriveFeeID";
        public PrjStepTempFee()
        {
        }
        public override string GridCaption
        {
            get
            {
                if (Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - 1) < (decimal)0.00001)
                    return string.Format(_GridCaption, "");
                else
                    return string.Format(_GridCaption, "万");
            }
            set { base.GridCaption = value; }
        }

        public override void OnBeforeInsertFromUI(System.Data.DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            base.OnBeforeInsertFromUI(dRow, _gridRow, colFixed, parentGridRow, parentColFixed, UserData);
            dRow[PrjStepGysCols.colSortID] = EngineeListType.TempFee;
        }

        /// <summary>
        /// 当前模块
        /// </summary>
        public override int SortID
        {
            get { return EngineeListType.TempFee; }
        }

        /// <summary>
        /// 取得地基投资的安装费和设备费
        /// </summary>
        protected override void GetCurrentFoundationSbFee(int row, ref double selfSbFee, ref double selfInstFee)
        {
            // Keeps whatever the base computes and then adds the foundation, machine-install and
            // steel steps' totals. This step's own totals and the other-fee step's totals are not
            // included here.
            base.GetCurrentFoundationSbFee(row, ref selfSbFee, ref selfInstFee);
            //设备费
            selfSbFee += TheModule.m_PrjStepFundation.SbFee;
            selfSbFee += TheModule.m_PrjStepMachineFix.SbFee;
            selfSbFee += TheModule.m_PrjStepStellFix.SbFee;

            //安装费
            selfInstFee += TheModule.m_PrjStepFundation.FoundationSetupFee;
            selfInstFee += TheModule.m_PrjStepMachineFix.FoundationSetupFee;
            selfInstFee += TheModule.m_PrjStepStellFix.FoundationSetupFee;
        }

        /// <summary>
        /// 公式转变
        /// </summary>
        protected override bool ParseFormulaTreeID2Value(ref string calBase)
        {
            try
            {
                string[] FormulaConstPriceY_List = GysFormula.ValueKindReg;
                for (int i = 0; i < FormulaConstPriceY_List.Length; i++)
                {
                    bool IsSbFee = false;
                    if (-1 != FormulaConstPriceY_List[i].IndexOf("设备费"))
                        IsSbFee = true;

                    System.Text.RegularExpressions.Regex matchReg = new System.Text.RegularExpressions.Regex(FormulaConstPriceY_List[i], System.Text.RegularExpressions.RegexOptions.Compiled);
                    System.Text.RegularExpressions.MatchCollection matches = matchReg.Matches(calBase);
                    for (int j = matches.Count - 1; j >= 0; j--)
                    {

                        string valStr = matches[j].Value;
                        valStr = valStr.Substring(0, valStr.IndexOf("}") + 1);
                        valStr = valStr.Replace("{", "").Replace("}", "");
                        string[] vals = valStr.Split(',');

                        string val = "(";
                        for (int k = 0; k < vals.Length; k++)
                        {
                            // The rules match the other steps' parsing: a pattern containing "设备费"
                            // uses PricesFee[id], and any other pattern uses
                            // PricesFee[FixtureFee[id]]. Matches are replaced last to first.
                            double setupFee = CommonCSharp.Function.ToDouble(PricesFee[vals[k].Trim()], false);
                            double sbFee = CommonCSharp.Function.ToDouble(PricesFee[FixtureFee[vals[k].Trim()]], false);

                            if (IsSbFee)
                                val += setupFee;
                            else
                                val += sbFee;

                            val += "+";
                        }
                        val = val.Substring(0, val.Length - 1) + ")";
                        calBase = CommonCSharp.Function.ReplaceStringRange(calBase, val, matches[j].Index, matches[j].Length);
                    }
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// 在打开之前
        /// </summary>
        public override void OnBeforeShowGrid(WaterCost.Ixtator.BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            //------设备清单
            ((C1.Win.C1FlexGrid.RowCol)TheGrid.Cols[colCalBase]).ComboList = "";
        }
        /// <summary>
        /// 取得汇总的两个值
        /// </summary>
        protected override bool CalcluteSumOfAbove(int row, ref double Amount, ref double FixAmount)
        {
            bool ok = base.CalcluteSumOfAbove(row, ref Amount, ref FixAmount);
            double temp = Amount;
            Amount = FixAmount;
            FixAmount = temp;
            return ok;
        }
    }
    #endregion
}
