/*
 * Backs the editable grid of composite unit prices: it supplies the stored-procedure commands the
 * data-access base uses to select, insert, update and delete ProjPrice rows, and it reacts to grid
 * events. Each row carries a lock flag column, and editing and deleting go through that flag;
 * setting the flag first checks the UserName stored for the row in ProjPrice. New and imported
 * prices get a code made of a type prefix plus a four-digit counter read from the database. Paste,
 * import and export carry each price together with its rations and their detail rows, re-pointing
 * child rows to the IDs the inserts return. Message wraps the label that shows the lock messages,
 * and PrjPriceRationCols gives the column positions of ration rows.
 */
using System;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using C1.Win.C1Command;
using CommonCSharp;

using VbLibrary;
using VbLibrary.DataLayer;
using C1.Win.C1FlexGrid;
using System.Drawing;

using WaterCost.Ixtator;
using Business.Function;
using Business.Dialog;
using Business.Static;


namespace Business.EngineePrice
{
    /// <summary>
    /// 综合单价
    /// </summary>
    public class PrjPrice : PrjDataAccess
    {
        /// <summary>
        /// 明细
        /// </summary>
        public PrjRationDetail TheDetail = null;

        /// <summary>
        /// 
        /// </summary>
        public PrjPrice()
        {
            // The caption lists fourteen pipe-separated columns in data order; the leading
            // "update" column is the lock flag that PrjPriceCols.allowEdit indexes.
            base.GridCaption = "update|SmallOrder|PriceID|编号|名称|单位|单价|取费类别|ConstructPlan|ManualNum|MaterialNum|MachineNum|PriceSort|UserName";
            // The ID column is set to PriceID, so the base class identifies rows by the PriceID
            // column.
            m_ColIdex = new ColIdexs();
            this.m_ColIdex.ID = PrjPriceCols.PriceID;
        }

        /// <summary>
        /// 冰冻线
        /// </summary>
        public override int DataColFrozen
        {
            get
            {
                // Four data columns stay frozen. In caption order these are update, SmallOrder,
                // PriceID and 编号.
                return 4;
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public override SqlCommand Get_SelectCommand(object row)
        {
            // Builds the select command on the shared m_Connection. The three commands below
            // follow the same pattern, each taking its parameter list from ParameterDefine for the
            // given row.
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;    
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_ProjPrice_Select";
            SqlParameter[] prms = ParameterDefine.get_SELECT_Price(row);
            for (int i = 0; i < prms.Length; i++)
                cmd.Parameters.Add(prms[i]);
            return cmd;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public override SqlCommand Get_UpdateCommand(object row)
        {
            // The update command uses the same connection and parameter pattern as the select
            // command, with the update parameter set.
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;    
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_ProjPrice_Update";
            SqlParameter[] prms = ParameterDefine.get_UPDATE_Price(row);
            for (int i = 0; i < prms.Length; i++)
                cmd.Parameters.Add(prms[i]);
            return cmd;

        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public override SqlCommand Get_InsertCommand(object row)
        {
            // PasteFrom and ImportFile both depend on this insert command, and they read back the
            // @PriceID parameter after it runs.
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;    
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_ProjPrice_Insert";
            SqlParameter[] prms = ParameterDefine.get_INSERT_Price(row);
            for (int i = 0; i < prms.Length; i++)
                cmd.Parameters.Add(prms[i]);
            return cmd;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;    
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_ProjPrice_Delete";
            SqlParameter[] prms = ParameterDefine.get_DELETE_Price(row);
            for (int i = 0; i < prms.Length; i++)
                cmd.Parameters.Add(prms[i]);
            return cmd;
        }

        /// <summary>
        /// 解决速算税金和散单生成编号位数问题
        /// </summary>
        /// <param name="prx">特殊的编号前缀</param>
        /// <returns></returns>
        private string getPriceCode(string prx)
        {
            // The query takes the four characters that follow a prefix of the given length, keeps
            // the values that fall between '0000' and '9999', and returns their maximum across
            // every ProjPrice row. The maximum is not limited to codes that carry this prefix.
            string sql = "SELECT MAX(RIGHT(LEFT(PriceCode, {0}), 4)) AS num FROM ProjPrice WHERE (RIGHT(LEFT(PriceCode, {0}), 4) BETWEEN '0000' AND '9999')";
            // Example: for the prefix "C" the format argument is 5, so the query takes characters
            // 2 to 5. For "SSL" the argument is 7, so it takes characters 4 to 7.
            sql = string.Format(sql, 4 + prx.Length);
            object num = TheModule.ExecuteScalar(CommandType.Text, sql);
            int iNum = 0;
            try
            {
                // When the scalar result is null or not a number, this line throws. The exception
                // goes to the handler, iNum stays 0, and the new code becomes the prefix followed
                // by "0001".
                iNum = int.Parse(num.ToString());
            }
            catch (Exception e)
            {
               ExceptionFinction.HandleOtherExption(e, null);
            }
            // Example: with a maximum of "0041" and the prefix "C", the result is "C0042". A
            // maximum of 9999 yields the five-digit "C10000".
            return prx + (iNum + 1).ToString("0###");
        }

        /// <summary>
        /// 增加新的单价前
        /// </summary>
        /// <param name="dRow">dRow</param>
        /// <param name="_gridRow">_gridRow</param>
        /// <param name="colFixed">colFixed</param>
        /// <param name="parentGridRow">parentGridRow</param>
        /// <param name="parentColFixed">parentColFixed</param>
        /// <param name="UserData">UserData</param>
        public override void OnBeforeInsertFromUI(System.Data.DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
        {          
            int num = 10;//试用版限制条数
            // Once the grid holds 10 or more rows, the insert is refused: a message is shown, the
            // grid reloads its data, and the base insert handling is skipped.
            if (TheGrid.Rows.Count >= num)
            {
                MessageBox.Show("试用版单价条数限制,请购买正版!");
                TheGrid.UpdateData(true, null, null);
                return;
            }
            base.OnBeforeInsertFromUI(dRow, _gridRow, colFixed, parentGridRow, parentColFixed, UserData);
            // UserData has to hold the numeric price type of the grid. If that type matches none
            // of the four types below, the code prefix stays null and the new row is written with
            // a null code.
            int iUserData = int.Parse(UserData.ToString());
            
            string PriceCodePrefix = null;
            if (Business.Static.PriceType.IntConstruct == iUserData) PriceCodePrefix = getPriceCode("C"); //后面4个必须为数字
            if (Business.Static.PriceType.IntInsatll == iUserData) PriceCodePrefix = getPriceCode("I");
            if (Business.Static.PriceType.IntSemi == iUserData) PriceCodePrefix = getPriceCode("R");
            if (Business.Static.PriceType.IntSsl == iUserData) PriceCodePrefix = getPriceCode("SSL");
            
            if (_gridRow != null)
            {
                // The new row starts unlocked for its creator, with a price of 0 and a fee sort of
                // -1. A fee sort of -1 means "not set", which AnalyseCommand_Click later rejects.
                _gridRow[colFixed + PrjPriceCols.allowEdit] = true;
                _gridRow[colFixed + PrjPriceCols.Price] = 0;
                _gridRow[colFixed + PrjPriceCols.FeeSortID] = -1;
                _gridRow[colFixed + PrjPriceCols.PriceSort] = iUserData;
                _gridRow[colFixed + PrjPriceCols.PriceCode] = PriceCodePrefix;

                // When the grid already has data rows, the fee sort of the last row replaces the
                // -1. This way a new row inherits the fee sort of the row above it.
                if (TheGrid.Rows.Count > TheGrid.Rows.Fixed)
                {
                    object tmp = TheGrid.Rows[TheGrid.Rows.Count - 1][TheGrid.ColFixed + PrjPriceCols.FeeSortID];
                    _gridRow[TheGrid.ColFixed + PrjPriceCols.FeeSortID] = tmp;
                }
            }
            if (dRow != null)
            {
                // The DataRow receives the same defaults as the grid row. Its lock flag is stored
                // as 1, not as true.
                dRow[PrjPriceCols.allowEdit] = 1;
                dRow[PrjPriceCols.Price] = 0;
                dRow[PrjPriceCols.FeeSortID] = -1;
                dRow[PrjPriceCols.PriceSort] = iUserData;
                dRow[PrjPriceCols.PriceCode] = PriceCodePrefix;
                
                if (TheGrid.Rows.Count > TheGrid.Rows.Fixed)
                {
                    object tmp = TheGrid.Rows[TheGrid.Rows.Count - 1][TheGrid.ColFixed + PrjPriceCols.FeeSortID];
                    dRow[PrjPriceCols.FeeSortID] = tmp;
                }
            }
        }


        /// <summary>
        /// 
        /// </summary>
        /// <param name="grid"></param>
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            Cursor.Current = Cursors.WaitCursor;
            try
            {
                // Loads the fee sort list from the module and attaches it as the lookup map for
                // the fee sort column, so the cells show names instead of IDs.
                Business.Static.FetchFeeSort ff = new Business.Static.FetchFeeSort(grid.PrjDataAccess.TheModule); //取费
                grid.Cols[grid.Cols.Fixed + PrjPriceCols.FeeSortID].DataMap = ff.dic;
                grid.Cols[grid.Cols.Fixed + PrjPriceCols.FeeSortID].TextAlign = TextAlignEnum.LeftCenter;


                grid.Cols[grid.Cols.Fixed + PrjPriceCols.PriceSort].DataMap = PriceType.DicMap;				//单价分类
                grid.Cols[grid.Cols.Fixed + PrjPriceCols.PriceSort].TextAlign = TextAlignEnum.LeftCenter;

                // Prices are shown with two decimals.
                grid.Cols[grid.ColFixed + PrjPriceCols.Price].Format = "0.00";
            }
            catch (Exception e)
            {
                ExceptionFinction.HandleOtherExption(e, null);
            }
            // The catch handles any error, so the cursor is reset here in every case.
            Cursor.Current = Cursors.Default;

        }

        /// <summary>
        /// 在编辑之前要检查该行是否已经被别人锁住了
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                int FixedAllowEditCol = grid.Cols.Fixed + PrjPriceCols.allowEdit;
                // The lock flag cell must hold a bool; any other value throws, and the catch
                // cancels the edit.
                bool AllowEdit = (bool)grid[e.Row, FixedAllowEditCol];//先锁定再修改

                string find = "";
                // A locked row (flag true) can be edited in any column. An unlocked row can only
                // have its flag column edited, which is how a user takes the lock.
                e.Cancel = !AllowEdit;
                if (AllowEdit)
                    e.Cancel = false;
                else if (e.Col != FixedAllowEditCol)
                    e.Cancel = true;
                else
                {
                    //检查该行的PriceID记录别人是否已经锁定了
                    object id = grid[e.Row, grid.Cols.Fixed + PrjPriceCols.PriceID];
                    string sql = "SELECT top 1 LTRIM(RTRIM(UserName)) AS UserName FROM ProjPrice WHERE (PriceID = {0})";
                    sql = string.Format(sql, id);
                    // Reads the stored lock owner for this PriceID. The lock can be taken only
                    // when no one holds it or the current UserName already does. A null scalar
                    // result throws here, and the edit is cancelled.
                    find = (TheModule.ExecuteScalar(CommandType.Text, sql)).ToString().Trim();
                    if (find == null || find.Length == 0) e.Cancel = false;//没锁 
                    else if (find.Trim().Equals(UserName.Trim())) e.Cancel = false;//自己锁的
                }


                if (e.Cancel == true)
                {
                    // Cancelled edits are reported through the Message kept in grid.UserData2.
                    // When the lock owner is blank, the green message (err 2) asks the user to
                    // lock first. Otherwise, the red message (err 1) names the user who holds the
                    // row.
                    string strMsg = Resource.Items["RECORD_USED_BY_ANOTHER"];
                    strMsg = string.Format(strMsg, find.Trim().Length == 0 ? "无" : find);
                    ((Message)grid.UserData2).Visable = true;
                    if (find.Trim().Length == 0)
                    {
                        ((Message)grid.UserData2).err = 2;
                        ((Message)grid.UserData2).strMessage = "先锁定才能进行修改、删除！";
                    }
                    else
                    {
                        ((Message)grid.UserData2).err = 1;
                        ((Message)grid.UserData2).strMessage = strMsg + "无法锁定!";
                    }


                }
                else
                    ((Message)grid.UserData2).Visable = false;
            }
            catch (Exception)
            {
                // Any failure in the check, including a missing Message in UserData2, blocks the
                // edit.
                e.Cancel = true;
            }
            finally { Cursor.Current = Cursors.Default; }
        }

        /// <summary>
        /// 在删除之前要检查该行是否已经被锁住了
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="row"></param>
        /// <param name="canDelete"></param>
        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            int FixedAllowEditCol = grid.Cols.Fixed + PrjPriceCols.allowEdit;
            // Deleting requires the row's lock flag to be set first.
            if (!(bool)grid[row, FixedAllowEditCol])
            {
                Resource.ShowMessage("MUST_LOCK_BEFORE_DELETE");
                canDelete = false;
            }
            else
            {
                // A PriceID that cannot be converted becomes -1.
                int priceId = CommonCSharp.Function.ToInt(TheGrid[row, this.TheGrid.ColFixed + PrjPriceCols.PriceID], -1);
                // When the price is not referenced, canDelete keeps whatever value the caller
                // passed in.
                if (isUsed(priceId))
                {
                    // No is the default button, so pressing Enter keeps the price.
                    DialogResult rs = System.Windows.Forms.MessageBox.Show("删除被引用单价，点击“是”删除，点击“否”取消删除", "警告", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2);
                    if (DialogResult.No == rs)
                    {
                        canDelete = false;
                    }
                    else
                    {
                        // One batch resets every reference to this price in PriceSslTable (both
                        // priceid and priceQlid) and in ProjTable to -1 with a price of 0. It also
                        // deletes the ProjRationdetail rows whose gljcode equals this price's
                        // code. The batch must run before the price row is removed, because the
                        // last statement looks the code up in ProjPrice.
                        string strSql = @"UPDATE dbo.PriceSslTable SET priceid=-1,price=0 where priceid={0}";
                        strSql += " UPDATE dbo.PriceSslTable SET priceQlid=-1,priceQl=0 where priceQlid={0}";
                        strSql += " UPDATE dbo.ProjTable SET priceid=-1,price=0 where priceid={0}";
                        strSql += " DELETE dbo.ProjRationdetail where gljcode in(select pricecode from dbo.Projprice where  priceid={0})";
                        strSql = string.Format(strSql, priceId);
                        TheModule.ExecuteNonQuery(CommandType.Text, strSql);
                        canDelete = true;
                    }
                }
            }
        }


        /// <summary>
        /// 编辑之后
        /// </summary>
        /// <param name="e"></param>
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.AfterEdit(grid, e);            
            // Changing the fee sort recomputes the price through TheDetail. TheDetail starts as
            // null, so it must be assigned before this edit can happen.
            if (e.Col == grid.ColFixed + PrjPriceCols.FeeSortID)  //修改了取费类别，重新计算单价
                TheDetail.CalcluteEngineePrice(TheGrid.Row);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>

        public void AnalyseCommand_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            //检查取费类别
            object feeSortID = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjPriceCols.FeeSortID];
            // The cell is unboxed straight to int. A value below 0, such as the -1 given to new
            // rows, means no fee sort is set; the cursor then moves to that column with a warning.
            if ((int)feeSortID<0)
            {
                TheGrid.Col = TheGrid.ColFixed + PrjPriceCols.FeeSortID;
                BaseForm.ShowGridTip(TheGrid, "当前单价还没有设置取费！", EnumStatusMode.Warring);
                return;
            }

            // Opens the analysis dialog modally for the current row's price and fee sort, passing
            // this instance so the dialog can work back on it.
            DlgPriceAnalyse f = new DlgPriceAnalyse();
            f.PriceID = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjPriceCols.PriceID];
            
            f.TheModule = TheModule;
            f.ThePrice = this;

            f.FeeSortID = feeSortID;
          
            f.ShowDialog();
            
        }

        /// <summary>
        /// 复制到列表
        /// </summary>
        /// <param name="copyToData"></param>
        public override void CopyTo(ref object copyToData)
        {
            base.CopyTo(ref copyToData);
            DataSet pds = new DataSet();
            // The copy uses a clone of the bound table, so it has the same columns but none of the
            // rows.
            DataTable dt = TheDataTable.Clone();
            System.Collections.ArrayList dts = new System.Collections.ArrayList();
            // Copies every row in the selection range from top to bottom. Each row must be bound
            // to a DataRowView.
            for (int i = TheGrid.Selection.TopRow; i <= TheGrid.Selection.BottomRow; i++)
            {
                DataRowView row = (DataRowView)this.TheGrid.Rows[i].DataSource;
                dt.ImportRow(row.Row);              
            }

            // When nothing was copied, copyToData keeps whatever the base call set.
            if (dt.Rows.Count <= 0) return;
            pds.Tables.Add(dt);
            copyToData = pds;
        }


        /// <summary>
        /// 粘贴
        /// </summary>
        /// <param name="dt"></param>
        public override void PasteFrom(DataSet dt)
        {
            base.PasteFrom(dt);
            foreach (DataRow row in dt.Tables[0].Rows)
            {
                object old_id = row[PrjPriceCols.PriceID];
                object old_code = row[PrjPriceCols.PriceCode];
                // The pasted price gets its old code plus the suffix "_复制", so it can be told
                // apart from the source row.
                row[PrjPriceCols.PriceCode] = old_code + "_复制";
               
                //插入单价
                SqlParameter[] parms = ParameterDefine.get_INSERT_Price(row);
                try
                {
                    object new_id = null;
                    // After the insert runs, the value held by the @PriceID parameter is taken as
                    // the ID of the new price.
                    TheModule.ExecuteDataset(CommandType.StoredProcedure, "GS_ProjPrice_Insert", parms);
                    for (int i = 0; i < parms.Length; i++)
                    {
                        string strParmNames = parms[i].ParameterName;
                        if (strParmNames.Trim().Equals("@PriceID"))
                            new_id = parms[i].Value;
                    }
                    // The rations of the source price are read by its old ID together with the
                    // current user name.
                    SqlParameter[] prms = {new SqlParameter("@PriceID", SqlDbType.Int, 9, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, old_id),
                                              new SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, VbLibrary.DataLayer.FoundationConnstr.UserName)};

                    parms = prms;
                    string SelectCmd = "GS_ProjRation_Select";
                    DataTable dataRation = null;
                    DataSet dataSet = TheModule.ExecuteDataset(SelectCmd, parms);

                    if (dataRation == null)
                        dataRation = dataSet.Tables[0].Clone();

                    // Each ration row is re-pointed to the new price ID and inserted, so the copy
                    // gets its own links to the same rations.
                    foreach (DataRow rationRow in dataSet.Tables[0].Rows)
                    {
                        rationRow[PrjPriceRationCols.PriceID] = new_id;//给开始的父细目编号赋值
                        SelectCmd = "GS_ProjRation_Insert";
                        parms = ParameterDefine.get_INSERT_PriceRation(rationRow);
                        TheModule.ExecuteNonQuery(SelectCmd, parms);                     
                    }								
                }
                catch (Exception e)
                {
                    // Errors are handled row by row, so one failed price does not stop the rest of
                    // the paste.
                    ExceptionFinction.HandleOtherExption(e, this);
                }
            }

        }
        /// <summary>
        /// Maps this instance to its price type by comparing it with the four price objects of the
        /// module. Any other instance gives 0.
        /// </summary>
        private int GetPriceSort()
        {
            if (this == TheModule.m_prjPriceFoundation)
                return Business.Static.PriceType.IntConstruct;
            else if (this == TheModule.m_prjPriceSetup)
                return Business.Static.PriceType.IntInsatll;
            else if (this == TheModule.m_prjPriceSemi)
                return Business.Static.PriceType.IntSemi;
            else if (this == TheModule.m_prjPriceSsl)
                return Business.Static.PriceType.IntSsl;
            else
                return 0;
        }
        /// <summary>
        /// Imports a three-table DataSet: table 0 holds prices, table 1 holds rations keyed by
        /// PriceID, and table 2 holds detail rows keyed by RationID. Every price gets a new code,
        /// and its children are re-keyed to the IDs the inserts produce. The method returns true in
        /// every case.
        /// </summary>
        public override bool ImportFile(int RationSort, int VerInfo,DataSet dt, int ImportOption)
        {
            foreach (DataRow drSource in dt.Tables[0].Rows)
            {
                //修改编号规则            
                DataRow drTarget = dt.Tables[0].NewRow();
                for (int i = 0; i < drSource.ItemArray.Length; i++)
                    drTarget[i] = drSource[i];
                // The first command carries the incoming code. The second command is built after
                // the code is replaced with a freshly numbered one for this instance's prefix.
                SqlCommand cmd = this.Get_InsertCommand(drTarget);
                string icode = null;
                if (this == TheModule.m_prjPriceFoundation) icode = getPriceCode("C");
                if (this == TheModule.m_prjPriceSetup) icode = getPriceCode("I");
                if (this == TheModule.m_prjPriceSemi) icode = getPriceCode("R");
                if (this == TheModule.m_prjPriceSsl) icode = getPriceCode("SSL");
                drTarget[PrjPriceCols.PriceCode] = icode;                            
                SqlCommand cmd1 = this.Get_InsertCommand(drTarget);
                //导入单价
                int action = ImportExportFunction.ImportRecord(cmd, cmd1, cmd1, ref ImportOption);
                object priceId = null;
                if (action != ImportAction.Insert) //已经存在
                    priceId = cmd1.Parameters["@PriceID"].Value;
                else priceId = cmd.Parameters["@PriceID"].Value;

                //查找单价对应的子细目
                string filter = "PriceID ={0}";
                // Children are matched by the PriceID of the source row, not by the new ID.
                filter = string.Format(filter, drSource[PrjPriceCols.PriceID]);
                DataRow[] rationRows = dt.Tables[1].Select(filter);
                foreach (DataRow rationRow in rationRows)
                {
                    rationRow[PrjPriceRationCols.PriceID] = priceId;
                    cmd = TheModule.m_prjPriceRationFoundation.Get_InsertCommand(rationRow);
                    ImportExportFunction.ImportRecord(cmd, null, null, ref ImportOption);

                    //查找子细目对应的分部分项
                    filter = "RationID={0}";
                    filter = string.Format(filter, rationRow[PrjPriceRationCols.RationID]);
                    DataRow[] detailRows = dt.Tables[2].Select(filter);
                    // The new ration ID is read from the insert command after ImportRecord has
                    // run.
                    object rationId = cmd.Parameters["@RationID"].Value;
                    foreach (DataRow detailRow in detailRows)
                    {
                        detailRow[PrjRationFetailCols.RationID] = rationId;
                        cmd = TheModule.m_prjRationDetailFoundation.Get_InsertCommand(detailRow);
                         // Turns the insert command into text: the procedure name, then each
                         // parameter as name ='value', with single quotes doubled. Example:
                         // procedure P with @A=1 and @B=True becomes "P @A ='1', @B ='True',".
                         // After the replacement step it becomes "P @A ='1', @B ='1'," and the
                         // final trim gives "P @A ='1', @B ='1'".
                         string sqlInertRationDetail=cmd.CommandText;
                         foreach (SqlParameter paar in cmd.Parameters)
                         {
                             sqlInertRationDetail = sqlInertRationDetail + " " + paar.ParameterName + " ='" + Convert.ToString(paar.Value).Replace("'", "''") + "',";
                         }
                         // Every occurrence of the text True or False in the string is replaced,
                         // including any that appears inside a value.
                         sqlInertRationDetail = sqlInertRationDetail.Replace("False","0").Replace("True","1");
                         sqlInertRationDetail = sqlInertRationDetail.Substring(0, sqlInertRationDetail.Length - 1);
                         TheModule.ExecuteNonQuery(CommandType.Text, sqlInertRationDetail);
                    }
                    // Processed rows are removed from tables 2 and 1. As a result, a later row
                    // with the same RationID finds no detail rows left to insert.
                    foreach (DataRow detailRow in detailRows)
                        dt.Tables[2].Rows.Remove(detailRow);
                }
                foreach (DataRow rationRow in rationRows)
                    dt.Tables[1].Rows.Remove(rationRow);
            }
            return true;
        }
        public override DataSet ExportFile(string exportDb)
        {
            string dbName = TheModule.Connection.Database;
            try
            {
                // Three result sets come back in one batch. Table 0 holds the prices whose
                // PriceSort shares a bit with the sort of this instance; because & binds tighter
                // than <> in T-SQL, the test is (sort & PriceSort) <> 0. Every exported row has
                // its lock flag set to 1.
                string sql = "SELECT CAST(1 AS BIT) as allowEdit,SmallOrder,PriceID,PriceCode,Name,Unit,Price,FeeSortID,ConstructPlan,ManualNum, MaterialNum, MachineNum,PriceSort,UserName\tFROM {0}.DBO.ProjPrice where {1} & isnull(PriceSort,0)<>0;";
                // Table 1 holds the rations of prices whose PriceSort equals the sort exactly.
                // LinkAcount counts how many prices link to each ration. RationSort is blank and
                // GljType is -999, which fills the column order of PrjPriceRationCols. The
                // procedure call with -9999 supplies table 2.
                sql += "SELECT MAIN.*, AM.LinkAcount FROM (SELECT\tPR.PriceID,\tPR.RationID,CAST(1 AS BIT) as AllowEdit,R.[RationCode],R.[Name],R.[Spell],R.[Unit],PR.[ChangeFormula],PR.[Amount],R.[ManualNum],R.[MaterialNum],R.[MachineNum],R.[Memo],R.[SubPrice],'' as RationSort,\t-999 as GljType  FROM {0}.[dbo].[ProjPriceAndRation] AS PR, {0}.[dbo].[ProjRation] AS R WHERE PR.PriceId in (select PriceID from {0}.Dbo.ProjPrice where PriceSort={1}) AND R.RationID = PR.RationID ) AS MAIN  LEFT JOIN (SELECT RationID,COUNT(*) AS LinkAcount FROM {0}.[dbo].[ProjPriceAndRation]  GROUP BY RationID) AS AM  ON MAIN.RationID = AM.RationID ORDER BY MAIN.[RationID] ASC  exec {0}.dbo.GS_ProjRationDetail_SelectAllWRationIDLogic -9999";
                string db = "";
                // The source database is exportDb when it is non-blank, otherwise the database of
                // the current connection.
                if (exportDb != null && exportDb.Trim().Length > 0)
                    db = exportDb;
                else
                    db = TheModule.Connection.Database;
                db = QuoteDbName(db);
                sql = string.Format(sql, db, GetPriceSort());
                DataSet ds = TheModule.ExecuteDataset(CommandType.Text, sql);
                //追加分部分项
                foreach (DataRow row in ds.Tables[1].Rows)
                {
                    sql = "{0}.dbo.GS_ProjRationDetail_SelectAllWRationIDLogic {1}";
                    sql = string.Format(sql, db, row[PrjPriceRationCols.RationID]);
                    DataSet rationds = TheModule.ExecuteDataset(CommandType.Text, sql);
                    foreach (DataRow subrow in rationds.Tables[0].Rows)
                    {
                        DataRow innerRow = ds.Tables[2].NewRow();
                        for (int i = 0; i < subrow.ItemArray.Length; i++)
                            innerRow[i] = subrow[i];
                        ds.Tables[2].Rows.Add(innerRow);
                        // Accepting changes leaves the added rows in the Unchanged state.
                        innerRow.AcceptChanges();
                    }
                }
                return ds;
            }
            finally
            {
            }
        }

        private static string QuoteDbName(string name)
        {
            // Removes one pair of outer brackets, un-doubles inner ]], then doubles every ] and
            // wraps the result. Example: "[my]]db]" gives my]db, then "[my]]db]". "Cost" becomes
            // "[Cost]".
            string n = name.Trim();
            if (n.Length > 1 && n.StartsWith("[") && n.EndsWith("]"))
                n = n.Substring(1, n.Length - 2).Replace("]]", "]");
            return "[" + n.Replace("]", "]]") + "]";
        }

        public void ckbShowUsed_CheckedChanged(object sender, EventArgs e)
        {
						// UserData4 of the grid must hold the CheckBox.
						CheckBox ck = (CheckBox)TheGrid.UserData4;
            if (ck.Checked)
            {
                // Walks from the last row upward, so removing a row does not shift the rows still
                // to be visited. Rows whose PriceID cannot be converted stay in the grid.
                for (int i = this.TheGrid.Rows.Count - 1; i >= this.TheGrid.Rows.Fixed; i--)
                {
                    int id = CommonCSharp.Function.ToInt(TheGrid[i, TheGrid.ColFixed + PrjPriceCols.PriceID], -1);
                    if (id == -1) { continue; }
                    // Each isUsed call runs the used-price query again.
                    if (!isUsed(id))
                        TheGrid.RemoveItem(i);
                }
            }
            else
            {
                // Unchecking reloads the grid with its price type, taken from UserData, and the
                // current user name.
                object[] arg = { int.Parse(TheGrid.UserData.ToString()), this.UserName };
                TheGrid.UpdateData(true, arg, null);
            }
        }

        /// <summary>
        /// Returns true when the ID appears in the first column of the used-price table. It scans
        /// the rows one by one and stops at the first match.
        /// </summary>
        public bool isUsed(int id)
        {
            bool rtn = false;
            DataTable dt = GetUsedPrice();
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                if (id == int.Parse(dt.Rows[i][0].ToString()))
                {
                    rtn = true;
                    break;
                }
            }
            return rtn;
        }

        public DataTable GetUsedPrice()
        {
            //查询已用单价
            string sql = "select priceid from dbo.PriceSslTable where priceid<>-1 union select priceQlid from dbo.PriceSslTable where priceQlid<>-1 union select priceid from dbo.ProjTable where priceid<>-1 union select priceid from dbo.ProjPrice where pricecode in( select gljcode from dbo.ProjRationdetail where gljcode like'R%')";
            DataTable dtUsed = TheModule.ExecuteDataset(CommandType.Text, sql).Tables[0];
            return dtUsed;
        }
    }
    /// <summary>
    /// 提示消息类，适用于gridCopy.CS文件中消息提示。
    /// </summary>
    public class Message
    {
        /// <summary>
        /// 设置消息类型。
        /// </summary>
        public int err
        {
            // Setting err to 2 makes the label green, 1 makes it red and 0 makes it black. Any
            // other value leaves the color as it is. The property is write-only.
            set
            {
				if (2 == value) this.labelMessage.ForeColor = Color.Green;
                if (1 == value) this.labelMessage.ForeColor = Color.Red;
                if (value == 0) this.labelMessage.ForeColor = Color.Black;
            }
        }
 
        /// <summary>
        /// Every setter of this class writes straight through to this label.
        /// </summary>
        private Label labelMessage;
        /// <summary>
        /// The label is required, because the setters use it without a null check.
        /// </summary>
        public Message(Label label)
        {
            this.labelMessage = label;
        }
        /// <summary>
        /// Shows or hides the label.
        /// </summary>
        public bool Visable
        {
            set
            {
                this.labelMessage.Visible =value;
            }
        }
        /// <summary>
        /// Replaces the label text.
        /// </summary>
        public string strMessage
        {
            set { this.labelMessage.Text = value; }
        }
        }

        /// <summary>
        /// 
        /// </summary>
    public class PrjPriceRationCols
    {
        /// <summary>
        /// 
        /// </summary>
        public static readonly int PriceID = 0;
        /// <summary>
        /// 
        /// </summary>
        public static readonly int RationID = 1;
        /// <summary>
        /// 
        /// </summary>
        public static readonly int AllowEdit = 2;
        /// <summary>
        /// 
        /// </summary>
        public static readonly int RationCode = 3;
        /// <summary>
        /// 
        /// </summary>
        public static readonly int Name = 4;
        /// <summary>
        /// 
        /// </summary>
        public static readonly int Spell = 5;
        /// <summary>
        /// 
        /// </summary>
        public static readonly int Unit = 6;
        /// <summary>
        /// 
        /// </summary>
        public static readonly int ChangeFormula = 7;
        /// <summary>
        /// 
        /// </summary>
        public static readonly int Amount = 8;
        /// <summary>
        /// 
        /// </summary>
        public static readonly int ManualNum = 9;
        /// <summary>
        /// 
        /// </summary>
        public static readonly int MaterialNum = 10;
        /// <summary>
        /// 
        /// </summary>
        public static readonly int MachineNum = 11;
        /// <summary>
        /// 
        /// </summary>
        public static readonly int Memo = 12;
        /// <summary>
        /// 
        /// </summary>
        public static readonly int SubPrice = 13;
		/// <summary>
		/// 
		/// </summary>
		public static readonly int RationSort =14;
		/// <summary>
		/// 
		/// </summary>
		public static readonly int GljType=15;
        /// <summary>
        /// 
        /// </summary>
        public static readonly int LinkCount = 16;
    }
}
