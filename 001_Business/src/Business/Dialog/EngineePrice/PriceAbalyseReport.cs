/// 根据取费模板设置的取费项生成造价文件的分析报表

using System;
using System.Data.SqlClient;
using System.Data;
using System.Collections;
 

namespace Business.Dialog.EngineePrice
{
    /// <summary>
    /// Builds a fee-analysis table for a price file: one procedure call supplies the base totals,
    /// the fee template rows for FeeSortID are loaded, each fee is evaluated from its CalBase
    /// formula, and the results are written into the total column.
    /// </summary>
    public class PriceAbalyseReport
    {
        #region public 属性
        /// <summary>
        /// Must be set before GenPriceReportTable runs, since every query goes through its
        /// ExecuteDataset.
        /// </summary>
        public PrjModule TheModule = null;
        public object FeeSortID = 0;

        #endregion
        #region private属性
        /// <summary>
        /// CreateAnalyseTable adds the columns, CreateFetchFrmTable the rows, and
        /// SetFetchFee2analyseTable the totals; GenPriceReportTable then hands this same object out
        /// as FrmTable.
        /// </summary>
        DataTable analyseTable = new DataTable();

        /// <summary>
        /// Defines twelve columns; amount takes the template's Fee percentage and total the
        /// evaluated fee.
        /// </summary>
        private void CreateAnalyseTable()
        {
            #region 创建分析表头
            DataColumn column;

            column = new DataColumn("ID", Type.GetType("System.String"), "");
            analyseTable.Columns.Add(column);
            column = new DataColumn("TreeCode", Type.GetType("System.String"), "");
            analyseTable.Columns.Add(column);
            column = new DataColumn("UserCode", Type.GetType("System.String"), "");
            analyseTable.Columns.Add(column);
            column = new DataColumn("name", Type.GetType("System.String"), "");
            analyseTable.Columns.Add(column);
            column = new DataColumn("calBase", Type.GetType("System.String"), "");
            analyseTable.Columns.Add(column);
            column = new DataColumn("unit", Type.GetType("System.String"), "");
            analyseTable.Columns.Add(column);
            column = new DataColumn("amount", Type.GetType("System.Decimal"), "");
            analyseTable.Columns.Add(column);
            column = new DataColumn("price", Type.GetType("System.Decimal"), "");
            analyseTable.Columns.Add(column);
            column = new DataColumn("total", Type.GetType("System.Decimal"), "");
            analyseTable.Columns.Add(column);
            column = new DataColumn("Custom", Type.GetType("System.Int32"), "");
            analyseTable.Columns.Add(column);
            column = new DataColumn("GljSort", Type.GetType("System.Int32"), "");
            analyseTable.Columns.Add(column);
            column = new DataColumn("isShow", Type.GetType("System.Boolean"), "");
            analyseTable.Columns.Add(column);
            #endregion
        }

        /// <summary>
        /// Runs its own query on ItemFetchFee, separate from the one in FetchFee, and copies each
        /// returned row into a new analyseTable row in TreeCode order.
        /// </summary>
        private void CreateFetchFrmTable(string[] feeNames, Hashtable fee)
        {
            #region 创建取费表
            string sqlText;

            // TreeID is multiplied by 10000 in the query, so TreeID 3 is stored in the string ID
            // column as "30000".
            sqlText = "select Name,Unit,CalBase,Fee,TreeID*10000 as TreeID,TreeCode,UserCode,IsShow from dbo.ItemFetchFee where FeeSortID=@FeeSortID order by TreeCode ";

            DataSet ds = TheModule.ExecuteDataset(CommandType.Text, sqlText, new SqlParameter[] { new SqlParameter("@FeeSortID", FeeSortID) });
            DataTable dt = ds.Tables[0];

            for (int i = 0; i < dt.Rows.Count; i++)
            {
                DataRow newRow = analyseTable.NewRow();
                newRow["ID"] = dt.Rows[i][FetchFeeCols.TreeID];
                newRow["TreeCode"] = dt.Rows[i][FetchFeeCols.TreeCode];
                newRow["UserCode"] = dt.Rows[i][FetchFeeCols.UserCode];
                newRow["name"] = dt.Rows[i][FetchFeeCols.Name];
                newRow["calBase"] = dt.Rows[i][FetchFeeCols.CalBase];
                newRow["unit"] = dt.Rows[i][FetchFeeCols.Unit];
                // amount gets the Fee column, the same percentage that calcluteFee divides by 100.
                newRow["amount"] = dt.Rows[i][FetchFeeCols.Fee];
                newRow["isShow"] = dt.Rows[i][FetchFeeCols.IsShow];
                analyseTable.Rows.Add(newRow);
            }
            #endregion
        }

        /// <summary>
        /// Evaluates one fee by name, with recursion and caching, over the shared Hashtable: a
        /// double entry is returned as it stands, while a DataRow entry is evaluated from its
        /// CalBase, each operand name is resolved by a recursive call, and the result is written
        /// back so later calls reuse it.
        /// </summary>
        private double calcluteFee(string feeName, Hashtable fee)
        {  
            // Base totals seeded by FetchFee, and fees already evaluated, are both stored as
            // doubles, which ends the recursion.
            if (fee[feeName] is double)
            {
                System.Diagnostics.Debug.WriteLine(feeName + "======" + fee[feeName].ToString());
                return (double)fee[feeName];
            }
            else
            {
                // An operand name that is not in the table gives null here and raises the formula
                // error; a row with a blank CalBase raises the base error.
                DataRow row = (DataRow)fee[feeName];
                if (row == null)
                    throw new Exception("取费 公式 错误");
                if (row["CalBase"] == null)
                    throw new Exception("取费 基础 错误");
                string calBase = row["CalBase"].ToString();
                if (calBase.Trim().Length <= 0)
                    throw new Exception("取费 基础 错误");

                CustomFormula.FormulaParser parser = new CustomFormula.FormulaParser();
                // SetFormula returns the operand names found in the formula, and a null return is
                // treated as a formula error.
                string[] keys = parser.SetFormula(calBase);
                if (keys == null)
                    throw new Exception("取费 公式 错误 ");

                double[] value = new double[keys.Length];
                System.Diagnostics.Debug.Write(feeName + "(" + calBase + ")");
                // The row's percentage scales the combined result once, after the parser combines
                // the operands. So (A+B) at 10% becomes 0.1(A+B).
                double p = double.Parse(row["fee"].ToString()) / 100;
                // value is filled in the same index order as keys before both go to GetResult.
                for (int i = 0; i < keys.Length; i++)
                {
                    System.Diagnostics.Debug.WriteLine("    百分比：" + row["fee"].ToString());
                    value[i] = calcluteFee(keys[i], fee);
                }
                // For example, if GetResult returns 500 and Fee is 8, the value 40 is stored; a
                // blank Fee makes double.Parse throw before any operand is evaluated.
                fee[feeName] = parser.GetResult(value) * p;
                return (double)fee[feeName];
            }
        }

        /// <summary>
        /// Loads the same template rows and seeds the fee table: a row whose trimmed CalBase
        /// exactly equals one of six base placeholders gets the matching total as a double, and any
        /// other row is stored as its DataRow for calcluteFee to evaluate later.
        /// </summary>
        private void FetchFee(object FeeSortID, double DiffPrice, double manualConst, double materialConst, double machineConst, double OtherTotalConst, double NotFeeMaterialConst, ref string[] feeNames, ref Hashtable fee, ref Hashtable GljType)
        {
            #region 从数据库提取取费模板设置
            string sqlText;
            sqlText = "select Name,Unit,CalBase,Fee,TreeID,TreeCode,UserCode,IsShow from dbo.ItemFetchFee where FeeSortID=@FeeSortID order by TreeCode";

            DataSet ds = TheModule.ExecuteDataset(CommandType.Text, sqlText, new SqlParameter[] { new SqlParameter("@FeeSortID", FeeSortID) });
            DataTable dt = ds.Tables[0];
            // feeNames keeps every row name in TreeCode order, so a repeated Name appears twice
            // while its single Hashtable entry holds the later row.
            feeNames = new string[dt.Rows.Count];
            fee = new Hashtable();
            GljType = new Hashtable();

            for (int i = 0; i < dt.Rows.Count; i++)
            {
                string calBase = dt.Rows[i]["CalBase"].ToString().Trim();
                string feeName = dt.Rows[i]["Name"].ToString();
                feeNames[i] = feeName;

                // GljType codes are strings: 1, 2, 4, 32 and 8 for five of the bases, and empty
                // for the price difference and for formula rows.
                if (calBase.Equals("{人工费}".Trim()))
                {
                    fee[feeNames[i]] = manualConst;
                    GljType[feeName] = "1"; 
                }
                else if (calBase.Equals("{材料费}".Trim()))
                {
                    fee[feeNames[i]] = materialConst;
                    GljType[feeName] = "2"; 
                }
                else if (calBase.Equals("{机械使用费}".Trim()))
                {
                    fee[feeNames[i]] = machineConst;
                    GljType[feeName] = "4"; 
                }
                else if (calBase.Equals("{价差}".Trim()))
                {
                    fee[feeNames[i]] = DiffPrice;
                    GljType[feeName] = "";
                }
                else if (calBase.Equals("{其它费用}".Trim()))
                {
                    fee[feeNames[i]] = OtherTotalConst;
                    GljType[feeName] = "32"; 
                }
                else if (calBase.Equals("{未计价装置性材料费}".Trim()))
                {
                    fee[feeNames[i]] = NotFeeMaterialConst;
                    GljType[feeName] = "8"; 
                }
                else
                {
                    fee[feeNames[i]] = dt.Rows[i];
                    GljType[feeName] = "";
                }
            }
            #endregion
        }

        /// <summary>
        /// Runs the named stored procedure, copies its six decimal output parameters into outPars
        /// under fixed keys, and returns the first result table.
        /// </summary>
        private DataTable GetRationDetailPrice(string sqlText, object PriceID, object RationID, ref Hashtable outPars)
        {
            #region 计算指定定额编号的单位价格
            SqlParameter parPriceID = new SqlParameter("@PriceId", SqlDbType.Int, 9, ParameterDirection.Input, false, 0, 0, string.Empty, DataRowVersion.Proposed, PriceID);
            SqlParameter parRationId = new SqlParameter("@PriceId", SqlDbType.Int, 9, ParameterDirection.Input, false, 0, 0, string.Empty, DataRowVersion.Proposed, RationID);
            SqlParameter parDiffPrice = new SqlParameter("@DiffPrice", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, string.Empty, DataRowVersion.Proposed, null);
            SqlParameter parManualTotal = new SqlParameter("@ManualTotal", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, string.Empty, DataRowVersion.Proposed, null);
            SqlParameter parMaterialTotal = new SqlParameter("@MaterialTotal", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, string.Empty, DataRowVersion.Proposed, null);
            SqlParameter parMachineTotal = new SqlParameter("@MachineTotal", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, string.Empty, DataRowVersion.Proposed, null);
            SqlParameter parOtherTotal = new SqlParameter("@OtherTotal", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, string.Empty, DataRowVersion.Proposed, null);
            SqlParameter parNotFeeMaterialTotal = new SqlParameter("@NotFeeMaterial", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, string.Empty, DataRowVersion.Proposed, null);
            SqlParameter[] sqlPars = null;
            // A null RationID leaves the ration parameter out, which is how GenPriceReportTable
            // calls this for a whole price file.
            if (RationID == null)
                sqlPars = new SqlParameter[] { parPriceID, parDiffPrice, parManualTotal, parMaterialTotal, parMachineTotal, parOtherTotal, parNotFeeMaterialTotal };
            else
                sqlPars = new SqlParameter[] { parPriceID, parRationId, parDiffPrice, parManualTotal, parMaterialTotal, parMachineTotal, parOtherTotal, parNotFeeMaterialTotal };

            DataSet ds = TheModule.ExecuteDataset(CommandType.StoredProcedure, sqlText, sqlPars);
            // Output values are read only after ExecuteDataset returns, because the executed call
            // fills them in.
            outPars["DiffPrice"] = parDiffPrice.Value;
            outPars["ManualTotal"] = parManualTotal.Value;
            outPars["MaterialTotal"] = parMaterialTotal.Value;
            outPars["MachineTotal"] = parMachineTotal.Value;
            outPars["OtherTotal"] = parOtherTotal.Value;
            outPars["NotFeeMaterial"] = parNotFeeMaterialTotal.Value;

            return ds.Tables[0];
            #endregion
        }

        /// <summary>
        /// Each total is matched to its row by name, so rows that share a name get the same total.
        /// </summary>
        private void SetFetchFee2analyseTable(Hashtable fee)
        {
            foreach (DataRow newRow in analyseTable.Rows)
            {
                string feeName = newRow["name"].ToString();
                newRow["total"] = fee[feeName];
            }
        }

        /// <summary>
        /// 生成（造价文件）报表
        /// </summary>
        /// <param name="PriceID">造价文件ID</param>
        /// <param name="FrmTable">out取费表（前台显示用的DataTable）</param>
        /// <param name="_detailTable">out详图表(造价文件的详图表（前台显示用的DataTable）)</param>
        /// <param name="GljType">out各种取费(ID，取费类型取费（man,material,money，machine等）)</param>
        public void GenPriceReportTable(object PriceID, ref DataTable FrmTable, ref DataTable _detailTable, ref Hashtable GljType)
        {
            // The steps run in this order: columns, base totals, seeding, template rows,
            // evaluation, then totals.
            CreateAnalyseTable();
            Hashtable hashPriceDetailUsage = new Hashtable();
            //获取预算总价、人工费、材料费、机械费、其他费
            _detailTable = GetRationDetailPrice("GS_ProjRationDetail_SelectPriceDetail", PriceID, null, ref hashPriceDetailUsage);
            // Each output goes through ToString and double.Parse, so a null output from the
            // procedure makes the parse throw.
            double ManualTotal = double.Parse(hashPriceDetailUsage["ManualTotal"].ToString());
            double MaterialTotal = double.Parse(hashPriceDetailUsage["MaterialTotal"].ToString());
            double MachineTotal = double.Parse(hashPriceDetailUsage["MachineTotal"].ToString());
            double OtherTotal = double.Parse(hashPriceDetailUsage["OtherTotal"].ToString());
            double NotFeeMaterial = double.Parse(hashPriceDetailUsage["NotFeeMaterial"].ToString());//未计价装置性材料
            double DiffPrice = double.Parse(hashPriceDetailUsage["DiffPrice"].ToString());
            //初始化取费列表FeeNames和取费计算公式HashTable FeeType
            string[] FeeNames = null;
            Hashtable FeeType = null;
            // FetchFee also fills the caller's GljType through the ref parameter.
            FetchFee(FeeSortID, DiffPrice, ManualTotal, MaterialTotal, MachineTotal, OtherTotal, NotFeeMaterial, ref FeeNames, ref FeeType, ref GljType);
            CreateFetchFrmTable(FeeNames, FeeType);
            //重新计算各项取费
            for (int i = 0; i < FeeNames.Length; i++)
                calcluteFee(FeeNames[i], FeeType);

            // The loop above has evaluated every name, so each fee entry is now a double when its
            // value is copied into the total column.
            SetFetchFee2analyseTable(FeeType);
            // FrmTable receives the field itself, not a copy.
            FrmTable = analyseTable;
        }
        #endregion
    }
}
