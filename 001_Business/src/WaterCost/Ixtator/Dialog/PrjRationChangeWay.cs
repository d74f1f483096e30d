/*
 * Backs a child grid that lists the adjustment schemes of the main row selected in a parent grid,
 * and lets the user tick one scheme. Rows load and save through two stored procedures, and _mainId
 * is refreshed from the parent grid each time its selection changes. When a scheme is ticked,
 * AfterEdit reads the scheme's detail lines with GetChangeDetail, scales their numbers to a
 * quantity entered in a dialog, and keeps three parallel arrays in MainChange. getUpdateStrHS
 * takes arrays of that shape and builds '|'-terminated UPDATE statements for ProjRationDetail,
 * with _BBB_ in the place of the ration id.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using C1.Win.C1FlexGrid;
using System.Data;
using System.Data.SqlClient;
using Business;

using Business.Dialog;
using CommonCSharp;
using System.Windows.Forms;
using Business.Dialog.DlgInsertDetail;

namespace WaterCost.Ixtator.Dialog
{
    /// <summary>
    /// Grid data access for the scheme list. The public fields below carry state from the
    /// parent-row change and the tick edit to the SQL builders.
    /// </summary>
    public class PrjRationChangeWay : PrjDataAccess
    {
        public object _mainId = -1;
        /// <summary>
        /// Scheme id of the row last edited in AfterEdit. Function.ToInt is given 0 as its
        /// fallback, so an unreadable cell leaves 0 here.
        /// </summary>
        public int _changewayID = -1;
        /// <summary>
        /// Keyed by '&lt;scheme id&gt;_1', '_2' and '_3'. These hold the resource codes, the
        /// adjusted numbers and the change codes of a ticked scheme, as parallel arrays of equal
        /// length. Unticking the scheme removes all three keys.
        /// </summary>
        public Hashtable MainChange = new Hashtable();
        /// <summary>
        /// Cleared at the start of every AfterEdit and set true only when the quantity dialog
        /// closes with OK.
        /// </summary>
        public bool _isInsterup = false;

        public PrjRationChangeWay()
            : base()
        {
            // Five pipe-separated column captions. The PrjRationChangeWayCol constants used below
            // are offsets added to the fixed-column count, not absolute column indexes.
            this.GridCaption = "编号|mainid|调整方案|数量|是否选择";
        }

        #region 子窗体只读更新
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand command = new SqlCommand();
            command.Connection = this.m_Connection;
            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "GS_000RationChangeWay_Select";
            foreach (SqlParameter param in new SqlParameter[]{
						new SqlParameter( "@RationSort",SqlDbType.Int,4, ParameterDirection.Input,true,10,0,"",DataRowVersion.Proposed, TheGlobalRationSort.ID),		
                        new SqlParameter( "@mainid",SqlDbType.Int,4, ParameterDirection.Input,true,10,0,"",DataRowVersion.Proposed, _mainId),		
						})
                command.Parameters.Add(param);
            return command;
        }

        #endregion
        #region 子窗体数据更新
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = this.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_000RationChangeWay_UPDATE";
            DataRow dr = (DataRow)row;
            SqlParameter[] prams = new SqlParameter[]
					{
						new SqlParameter( "@changewayid",SqlDbType.Int,4, ParameterDirection.Input,true,10,0,"",DataRowVersion.Proposed,dr[PrjRationChangeWayCol.Calchangewayid]),	
						new SqlParameter( "@isselect",SqlDbType.Bit,1, ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,dr[PrjRationChangeWayCol.calISselect]),
					};
            foreach (SqlParameter param in prams)
                cmd.Parameters.Add(param);
            return cmd;
        }
        #endregion

        #region 子窗体数据控制与逻辑方法
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            // Cancels the edit in every column except isselect, so the tick box is the only cell
            // the user can change.
            if (e.Col != grid.ColFixed + PrjRationChangeWayCol.calISselect)
                e.Cancel = true;
        }

        /// <summary>
        /// 父窗体活动行改变触发事件
        /// </summary>
        /// <param name="parendGrid"></param>
        /// <param name="theGrid"></param>
        public override void OnParentGrid_SelChange(BaseGrid parendGrid, BaseGrid theGrid)
        {
            // Base handling runs first. The guards then skip a missing parent grid and a current
            // row that is a fixed header row or lies past the end, for example Row = -1 when
            // nothing is selected.
            base.OnParentGrid_SelChange(parendGrid, theGrid);
            if (parendGrid == null)
                return;
            if (parendGrid.Row < parendGrid.Rows.Fixed || parendGrid.Row >= parendGrid.Rows.Count)
                return;
            // _mainId is set before UpdateData, so any select command built by the reload reads
            // the new main id.
            _mainId = parendGrid[parendGrid.Row, parendGrid.ColFixed + PrjRationChangeMainCol.CalMainID];
            theGrid.UpdateData(true, null, null);
        }
        /// <summary>
        /// 修改后逻辑控控制
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.AfterEdit(grid, e);

            //flag:选中状态值，需循环控制唯一性
            bool flag = false;
            // Reset on every edit so the value only reflects the most recent tick.
            _isInsterup = false;
            // For any other column, flag stays false and the scheme's entries are removed at the
            // end. The cast needs the cell to hold a bool; a null cell makes it throw.
            if (e.Col == grid.Cols.Fixed + PrjRationChangeWayCol.calISselect)
                flag = (bool)grid[e.Row, e.Col];

            // The three keys are built up front because every branch below either replaces or
            // removes all of them. For scheme 7 they are '7_1', '7_2' and '7_3'.
            _changewayID = Function.ToInt(grid[e.Row, grid.Cols.Fixed + PrjRationChangeWayCol.Calchangewayid], 0);
            object thekey1 = _changewayID.ToString() + "_1";
            object thekey2 = _changewayID.ToString() + "_2";
            object thekey3 = _changewayID.ToString() + "_3";
            if (flag)
            {
                // Unticks every other data row, so at most one scheme stays selected in the grid.
                for (int i = grid.Rows.Fixed; i < grid.Rows.Count; i++)
                {
                    if (i == e.Row)
                    {
                        continue;
                    }
                    grid[i, e.Col] = false;
                }

                // The ticked scheme's own quantity from the number column, or 0 when the cell is
                // empty or unreadable.
                double selectNumber = 0;
                selectNumber = Function.ToDouble(grid[e.Row, grid.Cols.Fixed + PrjRationChangeWayCol.Calnumber], 0);
                // Quantities within 0.0001 of zero skip the dialog and go to the final else, which
                // stores the scheme's numbers unscaled. The same guard keeps selectNum from being
                // a zero divisor in the scaling below.
                if (Math.Abs(selectNumber) > 0.0001)
                {


                    // This holds for any edited data row, since such a row means at least one row
                    // exists past the fixed ones.
                    if (grid.Rows.Count >= 1 + grid.Rows.Fixed)
                    {
                        //需更良量
                        double DblNumber = 0;
                        // The dialog opens with the scheme's quantity filled in. On OK, its Model
                        // value is the quantity the user wants, and that value drives the scaling
                        // below.
                        DlgRationChangeModel model = new DlgRationChangeModel(selectNumber, "");
                        model.ShowDialog();
                        if (model.DialogResult == DialogResult.OK)
                        {

                            DblNumber = model.Model;

                            string[] strGljcode = null;
                            double[] DblNumber1 = null;
                            string[] changeCode = null;
                            //存储插入sql
                            if (grid.Rows.Count == 1 + grid.Rows.Fixed)
                            {
                                // With only one scheme in the grid there is no neighbour to
                                // interpolate with, so each detail number is scaled in proportion.
                                // For example, number 10 at scheme quantity 100 with 120 entered
                                // gives 10 * 120 / 100 = 12.
                                _isInsterup = true;
                                double selectNum = selectNumber;
                                int changeway = -1;
                                changeway = Function.ToInt(grid[e.Row, grid.Cols.Fixed + PrjRationChangeWayCol.Calchangewayid], 0);
                                // The three arrays are sized to the detail row count, so a scheme
                                // with no detail lines yields three empty arrays.
                                DataTable dtchangedetail = GetChangeDetail(changeway);
                                strGljcode = new string[dtchangedetail.Rows.Count];
                                DblNumber1 = new double[dtchangedetail.Rows.Count];
                                changeCode = new string[dtchangedetail.Rows.Count];
                                for (int i = 0; i < dtchangedetail.Rows.Count; i++)
                                {
                                    // Resource code or group keyword, such as Manul, Material,
                                    // Machine, All, a D-prefixed category, or an old#new pair.
                                    // getUpdateStrHS interprets these values.
                                    strGljcode[i] = dtchangedetail.Rows[i]["gljcode"].ToString();
                                    double number = Function.ToDouble(dtchangedetail.Rows[i]["number"], 0);
                                    double theChangeNumber = number * DblNumber / selectNum;
                                    DblNumber1[i] = theChangeNumber;
                                    changeCode[i] = dtchangedetail.Rows[i]["changecode"].ToString();
                                }
                            }
                            else
                            {
                                // With several schemes in the grid, the entered quantity is
                                // interpolated against a neighbouring scheme row.
                                _isInsterup = true;
                                double selectNum = selectNumber;
                                double beforeselectNum = 0;
                                int changewayafter = -1;
                                // The neighbour is the row below, or the row above when the ticked
                                // row is the last one. With data rows 1 to 3, ticking row 3 pairs
                                // it with row 2, while rows 1 and 2 pair with the next row.
                                if (e.Row + 1 == grid.Rows.Count)
                                {
                                    beforeselectNum = Function.ToDouble(grid[e.Row - 1, grid.Cols.Fixed + PrjRationChangeWayCol.Calnumber], 0);
                                    changewayafter = Function.ToInt(grid[e.Row - 1, grid.Cols.Fixed + PrjRationChangeWayCol.Calchangewayid], 0);
                                }
                                else
                                {
                                    beforeselectNum = Function.ToDouble(grid[e.Row + 1, grid.Cols.Fixed + PrjRationChangeWayCol.Calnumber], 0);
                                    changewayafter = Function.ToInt(grid[e.Row + 1, grid.Cols.Fixed + PrjRationChangeWayCol.Calchangewayid], 0);
                                }
                                int changeway = Function.ToInt(grid[e.Row, grid.Cols.Fixed + PrjRationChangeWayCol.Calchangewayid], 0);
                                DataTable dtchangedetail = GetChangeDetail(changeway);
                                DataTable dtchangedetailafter = GetChangeDetail(changewayafter);
                                strGljcode = new string[dtchangedetail.Rows.Count];
                                DblNumber1 = new double[dtchangedetail.Rows.Count];
                                changeCode = new string[dtchangedetail.Rows.Count];
                                for (int i = 0; i < dtchangedetail.Rows.Count; i++)
                                {
                                    strGljcode[i] = dtchangedetail.Rows[i]["gljcode"].ToString();
                                    double number = Function.ToDouble(dtchangedetail.Rows[i]["number"], 0);
                                    // Codes are quote-doubled so that a code containing an
                                    // apostrophe still forms a valid DataTable filter expression.
                                    DataRow[] after = dtchangedetailafter.Select("gljcode = '" + strGljcode[i].Replace("'", "''") + "'");
                                    double numberafter = after.Length > 0 ? Function.ToDouble(after[0]["number"], 0) : number;
                                    // Linear interpolation between this scheme and its neighbour.
                                    // For example, number 10 at quantity 100, neighbour number 6
                                    // at quantity 50, entered quantity 120: 10 + (10 - 6) * (120 -
                                    // 100) / (100 - 50) = 11.6. Each resource is paired with the
                                    // neighbour's line of the same resource; one the neighbour
                                    // does not list keeps this scheme's number.
                                    double theChangeNumber = number + (number - numberafter) * (DblNumber - selectNum) / (selectNum - beforeselectNum);
                                    DblNumber1[i] = theChangeNumber;
                                    changeCode[i] = dtchangedetail.Rows[i]["changecode"].ToString();
                                }
                            }
                            //存储插入sql
                            if (MainChange.ContainsKey(thekey1)) MainChange.Remove(thekey1);
                            if (MainChange.ContainsKey(thekey2)) MainChange.Remove(thekey2);
                            if (MainChange.ContainsKey(thekey3)) MainChange.Remove(thekey3);
                            // Hashtable.Add throws on an existing key, so the old entries are
                            // removed first. Ticking the same scheme again therefore replaces its
                            // arrays.
                            MainChange.Add(thekey1, strGljcode);
                            MainChange.Add(thekey2, DblNumber1);
                            MainChange.Add(thekey3, changeCode);
                        }
                        else
                        {
                            //存储插入sql
                            int changeway = Function.ToInt(grid[e.Row, grid.Cols.Fixed + PrjRationChangeWayCol.Calchangewayid], 0);
                            // The dialog was cancelled, so the scheme's detail numbers are stored
                            // as they are and _isInsterup stays false.
                            DataTable dtchangedetail = GetChangeDetail(changeway);

                            string[] strGljcode = new string[dtchangedetail.Rows.Count];
                            double[] DblNumber1 = new double[dtchangedetail.Rows.Count];
                            string[] changeCode = new string[dtchangedetail.Rows.Count];
                            for (int i = 0; i < dtchangedetail.Rows.Count; i++)
                            {
                                strGljcode[i] = dtchangedetail.Rows[i]["gljcode"].ToString();
                                DblNumber1[i] = Function.ToDouble(dtchangedetail.Rows[i]["number"], 0);
                                changeCode[i] = dtchangedetail.Rows[i]["changecode"].ToString();
                            }
                            //存储插入sql
                            if (MainChange.ContainsKey(thekey1)) MainChange.Remove(thekey1);
                            if (MainChange.ContainsKey(thekey2)) MainChange.Remove(thekey2);
                            if (MainChange.ContainsKey(thekey3)) MainChange.Remove(thekey3);
                            MainChange.Add(thekey1, strGljcode);
                            MainChange.Add(thekey2, DblNumber1);
                            MainChange.Add(thekey3, changeCode);
                        }
                    }
                    else
                    {
                        //存储插入sql
                        int changeway = Function.ToInt(grid[e.Row, grid.Cols.Fixed + PrjRationChangeWayCol.Calchangewayid], 0);
                        DataTable dtchangedetail = GetChangeDetail(changeway);
                        string[] strGljcode = new string[dtchangedetail.Rows.Count];
                        double[] DblNumber = new double[dtchangedetail.Rows.Count];
                        string[] changeCode = new string[dtchangedetail.Rows.Count];
                        for (int i = 0; i < dtchangedetail.Rows.Count; i++)
                        {
                            strGljcode[i] = dtchangedetail.Rows[i]["gljcode"].ToString();
                            DblNumber[i] = Function.ToDouble(dtchangedetail.Rows[i]["number"], 0);
                            changeCode[i] = dtchangedetail.Rows[i]["changecode"].ToString();
                        }
                        //存储插入sql
                        if (MainChange.ContainsKey(thekey1)) MainChange.Remove(thekey1);
                        if (MainChange.ContainsKey(thekey2)) MainChange.Remove(thekey2);
                        if (MainChange.ContainsKey(thekey3)) MainChange.Remove(thekey3);
                        MainChange.Add(thekey1, strGljcode);
                        MainChange.Add(thekey2, DblNumber);
                        MainChange.Add(thekey3, changeCode);
                    }

                }
                else
                {

                    // A zero quantity leaves nothing to scale against, so the scheme's own numbers
                    // go into MainChange unchanged.
                    int changeway = Function.ToInt(grid[e.Row, grid.Cols.Fixed + PrjRationChangeWayCol.Calchangewayid], 0);
                    DataTable dtchangedetail = GetChangeDetail(changeway);
                    string[] strGljcode = new string[dtchangedetail.Rows.Count];
                    double[] DblNumber = new double[dtchangedetail.Rows.Count];
                    string[] changeCode = new string[dtchangedetail.Rows.Count];
                    for (int i = 0; i < dtchangedetail.Rows.Count; i++)
                    {
                        strGljcode[i] = dtchangedetail.Rows[i]["gljcode"].ToString();
                        DblNumber[i] = Function.ToDouble(dtchangedetail.Rows[i]["number"], 0);
                        changeCode[i] = dtchangedetail.Rows[i]["changecode"].ToString();
                    }
                    //存储插入sql
                    if (MainChange.ContainsKey(thekey1)) MainChange.Remove(thekey1);
                    if (MainChange.ContainsKey(thekey2)) MainChange.Remove(thekey2);
                    if (MainChange.ContainsKey(thekey3)) MainChange.Remove(thekey3);
                    MainChange.Add(thekey1, strGljcode);
                    MainChange.Add(thekey2, DblNumber);
                    MainChange.Add(thekey3, changeCode);
                }
            }
            else
            {
                //存储插入sql
                if (MainChange.ContainsKey(thekey1)) MainChange.Remove(thekey1);
                // Together with the removal above and the one below, this drops all three entries
                // of an unticked scheme, so nothing of it is left for building SQL.
                if (MainChange.ContainsKey(thekey2)) MainChange.Remove(thekey2);
                if (MainChange.ContainsKey(thekey3)) MainChange.Remove(thekey3);

            }

        }

        /// <summary>
        /// Doubles each single quote so the value can sit inside a T-SQL string literal. A null
        /// value is returned as null.
        /// </summary>
        private static string QuoteSafe(string value)
        {
            return value == null ? null : value.Replace("'", "''");
        }

        /// <summary>
        /// Returns a new array of escaped values and leaves the input array untouched. A null array
        /// gives null.
        /// </summary>
        private static string[] QuoteSafe(string[] values)
        {
            if (values == null) return null;
            string[] result = new string[values.Length];
            for (int i = 0; i < values.Length; i++)
                result[i] = QuoteSafe(values[i]);
            return result;
        }

        public DataTable GetRationDetail()
        {
            // UserData must be set, or ToString throws on null.
            string rationcode = TheGrid.UserData.ToString();
            // Fetches the base ration's detail lines (code, amount, unit) for the ration code in
            // the grid's UserData and the global ration sort.
            string sql = "select detailcode ,amount,unit from gsfoundation.dbo.foundationrationdetail where rationcode='"
                + QuoteSafe(rationcode) + "' and rationsort=" + TheGlobalRationSort.ID;
            // Only the first table of the returned DataSet is used.
            DataTable dt = TheModule.ExecuteDataset(CommandType.Text, sql).Tables[0];
            return dt;
        }
        /// <summary>
        /// Fetches one scheme's detail lines: the target code, the change code that acts as the
        /// operator (*, /, +, - or #), and the number.
        /// </summary>
        public DataTable GetChangeDetail(int changeWayID)
        {
            string rationcode = TheGrid.UserData.ToString();
            // Detail rows come back in database order. The interpolation above pairs rows by
            // resource, not by that order.
            string sql = "select gljcode,changecode,number from gsfoundation.dbo.rationchangedetail where changewayid="
                + changeWayID + " and rationsort=" + TheGlobalRationSort.ID;
            DataTable dt = TheModule.ExecuteDataset(CommandType.Text, sql).Tables[0];
            return dt;
        }

        /// <summary>
        /// 新增方案
        /// </summary>
        public string getUpdateStr(int RationID, int changeWayID)
        {
            string sqlupdate = "";
            return sqlupdate;
        }

        /// <summary>
        /// 编辑方案
        /// </summary>
        public string getUpdateStrHS(string RationID_str, int changeWayID, string[] strGljcode, double[] DblNumber, string[] changeCode, bool isfirst)
        {
            // Each statement ends in 'rationID=_BBB_|', so the result is a '|'-terminated list
            // with _BBB_ where the ration id goes. With isfirst, the formula overwrites
            // ChangeFormula; otherwise it is appended to the existing text by SQL string
            // concatenation. The arrays must be parallel, and DblNumber and strGljcode must be at
            // least as long as changeCode.
            string sqlupdate = "";
            // A ration with no base detail lines produces no statements: the method returns an
            // empty string before it looks at the scheme.
            DataTable dtRation = GetRationDetail();
            if (dtRation.Rows.Count <= 0) return "";

            // Codes are escaped once here, so every literal built below from these arrays already
            // has its quotes doubled. A null array passes through QuoteSafe as null and then makes
            // the loops below throw.
            strGljcode = QuoteSafe(strGljcode);
            changeCode = QuoteSafe(changeCode);

            bool flaghas = false;
            int index1 = -1;
            for (int i = 0; i < strGljcode.Length; i++)
            {
                // The match is exact and case-sensitive. The first 'All' entry takes over, and
                // every other entry is ignored.
                if (strGljcode[i].Equals("All"))
                {
                    flaghas = true;
                    index1 = i;
                    break;
                }
            }

            //判断是否有插入
            bool flag = false;
            int index = -1;
            for (int i = 0; i < changeCode.Length; i++)
            {
                // The first '#' change code marks an insertion entry. Its resource code is
                // expected in the form old#new.
                if (changeCode[i].Equals("#"))
                {
                    flag = true;
                    index = i;
                    break;
                }
            }
            if (flaghas)
            {

                // The formula is the change code followed by the number rounded to three places.
                // For example, '*' with 1.23456 gives '*1.235'.
                string ChangeFormula = changeCode[index1] + Math.Round(DblNumber[index1], 3).ToString();
                if (changeCode[index1].Equals("#"))
                {
                    //插入时不执行
                }
                else
                {
                    // An 'All' entry applies to every non-percentage line of the ration, with no
                    // resource filter.
                    if (isfirst)
                        sqlupdate += " update DBO.ProjRationDetail "
                        + " set ChangeFormula='" + ChangeFormula
                        + "' where unit<>'%' and rationID=_BBB_|";
                    else
                        sqlupdate += " update DBO.ProjRationDetail "
                        + " set ChangeFormula=ChangeFormula "
                        + " + '" + ChangeFormula
                        + "' where unit<>'%' and rationID=_BBB_|";
                }
            }
            else
            {
                if (flag)//插入选项
                {
                    // temp[0] is the code to replace and temp[1] is its replacement; both are used
                    // by the final statement after the loop. A code without '#' leaves no temp[1],
                    // and that statement then throws IndexOutOfRangeException.
                    string[] temp = strGljcode[index].Split('#');
                    for (int i = 0; i < changeCode.Length; i++)
                    {
                        // The insertion entry itself gets no formula.
                        if (i == index) continue;
                        string ChangeFormula = changeCode[i] + Math.Round(DblNumber[i], 3).ToString();
                        // For multiply and divide, the keywords Manul, Material and Machine target
                        // whole groups by gljsort 1, 2 and 4. A code starting with D targets a
                        // machine category, and any other code targets that single resource.
                        // Percentage-unit lines are always excluded.
                        if (changeCode[i].Equals("*") || changeCode[i].Equals("/"))
                        {
                            if (strGljcode[i].Equals("Manul"))
                            {
                                if (isfirst)
                                    sqlupdate += " update DBO.ProjRationDetail "
                               + " set ChangeFormula='" + ChangeFormula
                               + "' where unit<>'%' and gljsort=1 and "
                               + " rationID=_BBB_|";
                                else
                                    sqlupdate += " update DBO.ProjRationDetail "
                                    + " set ChangeFormula=ChangeFormula "
                                    + " + '" + ChangeFormula
                                    + "' where unit<>'%' and gljsort=1 and "
                                    + " rationID=_BBB_|";
                            }
                            else if (strGljcode[i].Equals("Material"))
                            {
                                if (isfirst)
                                    sqlupdate += " update DBO.ProjRationDetail "
                                + " set ChangeFormula='" + ChangeFormula
                                + "' where unit<>'%' and gljsort=2 and "
                                + " rationID=_BBB_|";
                                else
                                    sqlupdate += " update DBO.ProjRationDetail "
                                    + " set ChangeFormula="
                                    + "ChangeFormula +'" + ChangeFormula
                                    + "' where unit<>'%' and gljsort=2 and "
                                    + " rationID=_BBB_|";
                            }
                            else if (strGljcode[i].Equals("Machine"))
                            {
                                if (isfirst)
                                    sqlupdate += " update DBO.ProjRationDetail "
                                + " set ChangeFormula='" + ChangeFormula
                                + "' where unit<>'%' and gljsort=4 and "
                                + " rationID=_BBB_|";
                                else
                                    sqlupdate += " update DBO.ProjRationDetail "
                                    + " set ChangeFormula="
                                    + "ChangeFormula +'" + ChangeFormula
                                    + "' where unit<>'%' and gljsort=4 and "
                                    + " rationID=_BBB_|";
                            }
                            else if (strGljcode[i].Trim().ToUpper().StartsWith("D"))
                            {
                                // The leading D is removed and the rest is used as a tree-code
                                // prefix. The subquery picks every PriceMachine code whose
                                // category treecode starts with that prefix, so 'D0102' matches
                                // treecodes beginning with '0102'. A lower-case d also matches,
                                // because of the ToUpper check.
                                string tempString = strGljcode[i].Trim();
                                tempString = tempString.Substring(1);
                                string gljsql = "(SELECT [GljCode] FROM PriceMachine WHERE"
                                             + " [treeid] IN (SELECT [treeid] FROM [dbo].PriceMachineSort WHERE [treecode] "
                                             + " IN (SELECT [treecode] FROM [dbo].PriceMachineSort "
                                             + " WHERE LEFT([treecode], Len('" + tempString + "')) ='" + tempString + "')))";
                                if (isfirst)
                                    sqlupdate += " update DBO.ProjRationDetail "
                                    + " set ChangeFormula='" + ChangeFormula
                                    + "' where unit<>'%' and gljcode in "
                                    + gljsql + "and "
                                    + " rationID=_BBB_|";
                                else
                                    sqlupdate += " update DBO.ProjRationDetail "
                                        + " set ChangeFormula="
                                        + " ChangeFormula +'" + ChangeFormula
                                        + "' where unit<>'%' and gljcode in "
                                        + gljsql + "and "
                                        + " rationID=_BBB_|";
                            }
                            else
                            {
                                if (isfirst)
                                    sqlupdate += " update DBO.ProjRationDetail "
                                + " set ChangeFormula='" + ChangeFormula
                                + "' where unit<>'%' and "
                                + " gljcode = '" + strGljcode[i]
                                + "' and  rationID=_BBB_|";
                                else
                                    sqlupdate += " update DBO.ProjRationDetail "
                                    + " set ChangeFormula="
                                    + "ChangeFormula +'" + ChangeFormula
                                    + "' where unit<>'%' and "
                                    + " gljcode = '" + strGljcode[i]
                                    + "' and  rationID=_BBB_|";
                            }
                        }
                        // Add and subtract entries differ from multiply and divide only for Manul.
                        // There, the number is split among the A-code lines instead of being
                        // applied to each one.
                        if (changeCode[i].Equals("+") || changeCode[i].Equals("-"))
                        {
                            if (strGljcode[i].Equals("Manul"))
                            {
                                // Total amount of the A-code, non-percentage base lines. A total
                                // near zero skips this entry, since no share can be formed.
                                decimal numbermanul = getmanul(dtRation);
                                if (Math.Abs(numbermanul) <= 0.00001m) continue;
                                //忽略百分比
                                for (int r = 0; r < dtRation.Rows.Count; r++)
                                {
                                    //A类
                                    if (!dtRation.Rows[r]["detailcode"].ToString().Trim().ToUpper().StartsWith("A")) continue;
                                    if (dtRation.Rows[r]["unit"].ToString().Trim().Equals("%")) continue;
                                    // Each A-code line gets its share of the number. For example,
                                    // amounts 2 and 6 (total 8) with '+4' give '+1' and '+3'. The
                                    // amount column must hold decimals, or the unboxing cast
                                    // throws.
                                    decimal ratio = (Decimal)dtRation.Rows[r]["amount"] / numbermanul;
                                    string ChangeFormulaMANUL = "";
                                    ChangeFormulaMANUL = changeCode[i] + Math.Round(Function.Multi(DblNumber[i], ratio), 3);
                                    // These statements select by exact gljcode and have no unit
                                    // filter, because percentage lines were already skipped in the
                                    // loop.
                                    if (isfirst)
                                        sqlupdate += " update DBO.ProjRationDetail "
                                        + " set ChangeFormula='" + ChangeFormulaMANUL
                                        + "' where gljcode = '" + QuoteSafe(dtRation.Rows[r]["detailcode"].ToString())
                                        + "' and  rationID=_BBB_|";
                                    else
                                        sqlupdate += " update DBO.ProjRationDetail "
                                        + " set ChangeFormula="
                                        + " ChangeFormula + '" + ChangeFormulaMANUL
                                        + "' where gljcode = '" + QuoteSafe(dtRation.Rows[r]["detailcode"].ToString())
                                        + "' and  rationID=_BBB_|";
                                }
                            }
                            else if (strGljcode[i].Equals("Material"))
                            {
                                if (isfirst)
                                    sqlupdate += " update DBO.ProjRationDetail "
                                + " set ChangeFormula='" + ChangeFormula
                                + "' where gljsort=2 and unit<>'%' and "
                                + " rationID=_BBB_|";
                                else
                                    sqlupdate += " update DBO.ProjRationDetail "
                                    + " set ChangeFormula="
                                    + " ChangeFormula+ '" + ChangeFormula
                                    + "' where gljsort=2 and unit<>'%' and "
                                    + " rationID=_BBB_|";
                            }
                            else if (strGljcode[i].Equals("Machine"))
                            {
                                if (isfirst)
                                    sqlupdate += " update DBO.ProjRationDetail "
                                + " set ChangeFormula='" + ChangeFormula
                                + "' where gljsort=4 and unit<>'%' and "
                                + " rationID=_BBB_|";
                                else
                                    sqlupdate += " update DBO.ProjRationDetail "
                                    + " set ChangeFormula="
                                    + " ChangeFormula+ '" + ChangeFormula
                                    + "' where gljsort=4 and unit<>'%' and "
                                    + " rationID=_BBB_|";
                            }
                            else if (strGljcode[i].Trim().ToUpper().StartsWith("D"))
                            {
                                string tempString = strGljcode[i].Trim();
                                tempString = tempString.Substring(1);
                                string gljsql = "(SELECT [GljCode] FROM PriceMachine WHERE"
                                             + " [treeid] IN (SELECT [treeid] FROM [dbo].PriceMachineSort WHERE [treecode] "
                                             + " IN (SELECT [treecode] FROM [dbo].PriceMachineSort "
                                             + " WHERE LEFT([treecode], Len('" + tempString + "')) ='" + tempString + "')))";
                                if (isfirst)
                                    sqlupdate += " update DBO.ProjRationDetail "
                                    + " set ChangeFormula='" + ChangeFormula
                                    + "' where unit<>'%' and gljcode in "
                                    + gljsql + "and "
                                    + " rationID=_BBB_|";
                                else
                                    sqlupdate += " update DBO.ProjRationDetail "
                                        + " set ChangeFormula="
                                        + " ChangeFormula +'" + ChangeFormula
                                        + "' where unit<>'%' and gljcode in "
                                        + gljsql + "and "
                                        + " rationID=_BBB_|";
                            }
                            else
                            {
                                if (isfirst)
                                    sqlupdate += " update DBO.ProjRationDetail "
                                + " set ChangeFormula='" + ChangeFormula
                                + "' where unit<>'%' and gljcode = '" + strGljcode[i]
                                + "' and  rationID=_BBB_|";
                                else
                                    sqlupdate += " update DBO.ProjRationDetail "
                                    + " set ChangeFormula="
                                    + " ChangeFormula +'" + ChangeFormula
                                    + "' where unit<>'%' and "
                                    + " gljcode = '" + strGljcode[i]
                                    + "' and  rationID=_BBB_|";
                            }
                        }
                    }
                    // Runs after all the formulas, so the formula statements above still match
                    // lines by the old code before it is swapped for temp[1].
                    sqlupdate += " UPDATE DBO.ProjRationDetail set gljcode ='" + temp[1] + "' where gljcode='" + temp[0] + "' AND  rationID=_BBB_|";
                }
                else
                {
                    // With no 'All' entry and no insertion, every entry follows the same operator
                    // and target rules as above, and nothing is skipped or renamed.
                    for (int i = 0; i < changeCode.Length; i++)
                    {
                        // The formula is built for every entry, but it is used only when the
                        // change code is one of the four operators handled below.
                        string ChangeFormula = changeCode[i] + Math.Round(DblNumber[i], 3).ToString();
                        if (changeCode[i].Equals("*") || changeCode[i].Equals("/"))
                        {
                            if (strGljcode[i].Equals("Manul"))
                            {
                                if (isfirst)
                                    sqlupdate += " update DBO.ProjRationDetail "
                               + " set ChangeFormula='" + ChangeFormula
                               + "' where unit<>'%' and gljsort=1 and "
                               + " rationID=_BBB_|";
                                else
                                    sqlupdate += " update DBO.ProjRationDetail "
                                    + " set ChangeFormula=ChangeFormula "
                                    + " + '" + ChangeFormula
                                    + "' where unit<>'%' and gljsort=1 and "
                                    + " rationID=_BBB_|";
                            }
                            else if (strGljcode[i].Equals("Material"))
                            {

                                if (isfirst)
                                    sqlupdate += " update DBO.ProjRationDetail "
                                + " set ChangeFormula='" + ChangeFormula
                                + "' where unit<>'%' and gljsort=2 and "
                                + " rationID=_BBB_|";
                                else
                                    sqlupdate += " update DBO.ProjRationDetail "
                                    + " set ChangeFormula="
                                    + "ChangeFormula +'" + ChangeFormula
                                    + "' where unit<>'%' and gljsort=2 and "
                                    + " rationID=_BBB_|";
                            }
                            else if (strGljcode[i].Equals("Machine"))
                            {
                                if (isfirst)
                                    sqlupdate += " update DBO.ProjRationDetail "
                                + " set ChangeFormula='" + ChangeFormula
                                + "' where unit<>'%' and gljsort=4 and "
                                + " rationID=_BBB_|";
                                else
                                    sqlupdate += " update DBO.ProjRationDetail "
                                    + " set ChangeFormula="
                                    + "ChangeFormula +'" + ChangeFormula
                                    + "' where unit<>'%' and gljsort=4 and "
                                    + " rationID=_BBB_|";
                            }
                            else if (strGljcode[i].Trim().ToUpper().StartsWith("D"))
                            {
                                string tempString = strGljcode[i].Trim();
                                tempString = tempString.Substring(1);
                                string gljsql = "(SELECT [GljCode] FROM PriceMachine WHERE"
                                             + " [treeid] IN (SELECT [treeid] FROM [dbo].PriceMachineSort WHERE [treecode] "
                                             + " IN (SELECT [treecode] FROM [dbo].PriceMachineSort "
                                             + " WHERE LEFT([treecode], Len('" + tempString + "')) ='" + tempString + "')))";
                                if (isfirst)
                                    sqlupdate += " update DBO.ProjRationDetail "
                                    + " set ChangeFormula='" + ChangeFormula
                                    + "' where unit<>'%' and gljcode in "
                                    + gljsql + "and "
                                    + " rationID=_BBB_|";
                                else
                                    sqlupdate += " update DBO.ProjRationDetail "
                                        + " set ChangeFormula="
                                        + " ChangeFormula +'" + ChangeFormula
                                        + "' where unit<>'%' and gljcode in "
                                        + gljsql + "and "
                                        + " rationID=_BBB_|";
                            }
                            else
                            {
                                if (isfirst)
                                    sqlupdate += " update DBO.ProjRationDetail "
                                + " set ChangeFormula='" + ChangeFormula
                                + "' where unit<>'%' and "
                                + " gljcode = '" + strGljcode[i]
                                + "' and  rationID=_BBB_|";
                                else
                                    sqlupdate += " update DBO.ProjRationDetail "
                                    + " set ChangeFormula="
                                    + "ChangeFormula +'" + ChangeFormula
                                    + "' where unit<>'%' and "
                                    + " gljcode = '" + strGljcode[i]
                                    + "' and  rationID=_BBB_|";
                            }
                        }
                        if (changeCode[i].Equals("+") || changeCode[i].Equals("-"))
                        {
                            if (strGljcode[i].Equals("Manul"))
                            {

                                // Same share rule as in the insertion branch. The total is
                                // recomputed for each Manul entry from the same base lines.
                                decimal numbermanul = getmanul(dtRation);
                                if (Math.Abs(numbermanul) <= 0.00001m) continue;
                                //忽略百分比
                                for (int r = 0; r < dtRation.Rows.Count; r++)
                                {
                                    //A类
                                    if (!dtRation.Rows[r]["detailcode"].ToString().Trim().ToUpper().StartsWith("A")) continue;
                                    if (dtRation.Rows[r]["unit"].ToString().Trim().Equals("%")) continue;
                                    decimal ratio = (Decimal)dtRation.Rows[r]["amount"] / numbermanul;
                                    string ChangeFormulaMANUL = "";
                                    ChangeFormulaMANUL = changeCode[i] + Math.Round(Function.Multi(DblNumber[i], ratio), 3);
                                    if (isfirst)
                                        sqlupdate += " update DBO.ProjRationDetail "
                                        + " set ChangeFormula='" + ChangeFormulaMANUL
                                        + "' where gljcode = '" + QuoteSafe(dtRation.Rows[r]["detailcode"].ToString())
                                        + "' and  rationID=_BBB_|";
                                    else
                                        sqlupdate += " update DBO.ProjRationDetail "
                                        + " set ChangeFormula="
                                        + " ChangeFormula + '" + ChangeFormulaMANUL
                                        + "' where gljcode = '" + QuoteSafe(dtRation.Rows[r]["detailcode"].ToString())
                                        + "' and  rationID=_BBB_|";
                                }

                            }
                            else if (strGljcode[i].Equals("Material"))
                            {
                                if (isfirst)
                                    sqlupdate += " update DBO.ProjRationDetail "
                                + " set ChangeFormula='" + ChangeFormula
                                + "' where gljsort=2 and unit<>'%' and "
                                + " rationID=_BBB_|";
                                else
                                    sqlupdate += " update DBO.ProjRationDetail "
                                    + " set ChangeFormula="
                                    + " ChangeFormula+ '" + ChangeFormula
                                    + "' where gljsort=2 and unit<>'%' and "
                                    + " rationID=_BBB_|";
                            }
                            else if (strGljcode[i].Equals("Machine"))
                            {
                                if (isfirst)
                                    sqlupdate += " update DBO.ProjRationDetail "
                                + " set ChangeFormula='" + ChangeFormula
                                + "' where gljsort=4 and unit<>'%' and "
                                + " rationID=_BBB_|";
                                else
                                    sqlupdate += " update DBO.ProjRationDetail "
                                    + " set ChangeFormula="
                                    + " ChangeFormula+ '" + ChangeFormula
                                    + "' where gljsort=4 and unit<>'%' and "
                                    + " rationID=_BBB_|";
                            }
                            else if (strGljcode[i].Trim().ToUpper().StartsWith("D"))
                            {
                                string tempString = strGljcode[i].Trim();
                                tempString = tempString.Substring(1);
                                string gljsql = "(SELECT [GljCode] FROM PriceMachine WHERE"
                                             + " [treeid] IN (SELECT [treeid] FROM [dbo].PriceMachineSort WHERE [treecode] "
                                             + " IN (SELECT [treecode] FROM [dbo].PriceMachineSort "
                                             + " WHERE LEFT([treecode], Len('" + tempString + "')) ='" + tempString + "')))";
                                if (isfirst)
                                    sqlupdate += " update DBO.ProjRationDetail "
                                    + " set ChangeFormula='" + ChangeFormula
                                    + "' where unit<>'%' and gljcode in "
                                    + gljsql + "and "
                                    + " rationID=_BBB_|";
                                else
                                    sqlupdate += " update DBO.ProjRationDetail "
                                        + " set ChangeFormula="
                                          + " ChangeFormula +'" + ChangeFormula
                                        + "' where unit<>'%' and gljcode in "
                                        + gljsql + "and "
                                        + " rationID=_BBB_|";
                            }
                            else
                            {
                                if (isfirst)
                                    sqlupdate += " update DBO.ProjRationDetail "
                                + " set ChangeFormula='" + ChangeFormula
                                + "' where unit<>'%' and gljcode = '" + strGljcode[i]
                                + "' and  rationID=_BBB_|";
                                else
                                    sqlupdate += " update DBO.ProjRationDetail "
                                    + " set ChangeFormula="
                                    + " ChangeFormula +'" + ChangeFormula
                                    + "' where unit<>'%' and "
                                    + " gljcode = '" + strGljcode[i]
                                    + "' and  rationID=_BBB_|";
                            }
                        }
                    }
                }
            }

            // Change codes other than *, /, + and - add nothing, so an unknown code produces no
            // statement rather than an error.
            return sqlupdate;
        }

        /// <summary>
        /// 问题:确认方案后，方案的合计是否变化
        /// 变化规则:合理利用系数会不准-因为现有算法比的是整体
        ///           1改为【A类】占的比例，但是编辑后刷新却有意外的情况出现
        /// </summary>
        /// <param name="dtRation"></param>
        /// <returns></returns>
        public Hashtable getmanulHS(DataTable dtRation)
        {
            // Maps each A-code, non-percentage line's detail code to its share of the total A-code
            // amount. The shares add up to 1 apart from decimal rounding. The method returns null
            // when the total is near zero, and a detail code listed twice makes Hashtable.Add
            // throw.
            Hashtable ht = new Hashtable();
            decimal numbermanul = new decimal(0);
            for (int i = 0; i < dtRation.Rows.Count; i++)
            {
                //A类
                if (!dtRation.Rows[i]["detailcode"].ToString().Trim().ToUpper().StartsWith("A")) continue;
                if (dtRation.Rows[i]["unit"].ToString().Trim().Equals("%")) continue;
                numbermanul += (Decimal)dtRation.Rows[i]["amount"];
            }
            if (Math.Abs(numbermanul) <= 0.00001m) return null;
            //忽略百分比
            for (int i = 0; i < dtRation.Rows.Count; i++)
            {
                //A类
                if (!dtRation.Rows[i]["detailcode"].ToString().Trim().ToUpper().StartsWith("A")) continue;
                if (dtRation.Rows[i]["unit"].ToString().Trim().Equals("%")) continue;
                decimal ratio = (Decimal)dtRation.Rows[i]["amount"] / numbermanul;
                ht.Add(dtRation.Rows[i]["detailcode"].ToString(), ratio);
            }
            return ht;
        }

        /// <summary>
        /// Adds up the amounts of base lines whose code starts with A (after trimming, in any case)
        /// and whose unit is not %. It returns 0 when there are none. getUpdateStrHS divides by
        /// this total for Manul '+' and '-' entries.
        /// </summary>
        public decimal getmanul(DataTable dtRation)
        {
            decimal numbermanul = new decimal(0);
            for (int i = 0; i < dtRation.Rows.Count; i++)
            {
                //A类
                if (!dtRation.Rows[i]["detailcode"].ToString().Trim().ToUpper().StartsWith("A")) continue;
                if (dtRation.Rows[i]["unit"].ToString().Trim().Equals("%")) continue;
                numbermanul += (Decimal)dtRation.Rows[i]["amount"];
            }
            return numbermanul;
        }
        /// <summary>
        /// Collects the main id of every data row in the parent grid into an IN list, such as
        /// '(3,5,8)'. It then returns the ids of the ticked schemes under those mains as '12|40|',
        /// with a trailing '|', or an empty string when none are ticked.
        /// </summary>
        public string getAllwayID()
        {
            // Reads the parent grid, not this grid, so the result covers every main row and not
            // only the one currently shown.
            BaseGrid parendGrid = TheGrid.ParentGrid;
            string wheresql = "(";
            for (int i = parendGrid.Rows.Fixed; i <= parendGrid.Rows.Count - 1; i++)
            {
                wheresql += parendGrid[i, parendGrid.Cols.Fixed + PrjRationChangeMainCol.CalMainID].ToString() + ",";
            }
            // Drops the trailing comma left by the loop.
            wheresql = wheresql.Remove(wheresql.Length - 1, 1);
            wheresql += ")";
            string allwayid = "";
            // Reads the stored isselect flag, so the result reflects ticks saved through the
            // update command, not unsaved grid cells.
            string sql = "select changewayid from gsfoundation.dbo.rationchangeway "
           + " where mainid in" + wheresql + " AND isselect=1";
            DataTable dtway = TheModule.ExecuteDataset(CommandType.Text, sql).Tables[0];
            if (dtway.Rows.Count < 1)
                return "";
            for (int i = 0; i < dtway.Rows.Count; i++)
            {
                allwayid += dtway.Rows[i][0].ToString() + "|";
            }

            return allwayid;
        }
        #endregion
    }
}
