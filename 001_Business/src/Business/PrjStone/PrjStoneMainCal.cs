/*
 * Maintains the master list of sand-and-gravel (砂石料) unit prices: stored procedures read, insert,
 * update and delete its rows, and grid hooks fill defaults, lock columns and blank out zero
 * prices. New master rows get a GljCode made of C06SSL plus three digits, one above the highest
 * such suffix already in PriceMaterial. Copy, paste, import and export move a two-table DataSet:
 * Tables[0] holds master rows and Tables[1] holds the matching mix-ratio detail rows, linked by
 * GljCode and written through TheModule.m_PrjStoneTree. Paste, and the New import action, rewrite
 * GljCode in both tables together so detail rows stay attached to their master row.
 */
using System;
using System.Data;
using System.Data.SqlClient;

using C1.Win.C1FlexGrid;

using Business.Function;
using WaterCost.Ixtator;
namespace Business.PrjStone
{
    public class PrjStoneMainCal : PrjDataAccess
    {
        public PrjStoneMainCal()
        {
            GridCaption = "代号|单价名称|spell|单位|单价|基价|备注|allowdelete|treeid";

        }
        /// <summary>
        /// Returns 2, the number of leading data columns the base grid class treats as frozen.
        /// </summary>
        public override int DataColFrozen
        {
            get
            {
                return 2;
            }
        }
        /// <summary>
        /// The row argument is unused; the procedure is called with no parameters.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand command = new SqlCommand();
            command.Connection = m_Connection;

            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "GS_SSLPriceMain_select";
            return command;
        }
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand command = new SqlCommand();
            command.Connection = m_Connection;

            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "GS_SSLPriceMain_Delete";
            // ParameterDefine builds the delete parameters from the row, and each one is attached
            // in array order; update and insert below follow the same pattern.
            SqlParameter[] arrSP = Business.Static.ParameterDefine.get_DELETE_StoneMain(row);

            for (int i = 0; i < arrSP.Length; i++)
            {
                command.Parameters.Add(arrSP[i]);
            }
            return command;
        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand command = new SqlCommand();
            command.Connection = m_Connection;

            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "GS_SSLPriceMain_update";
            SqlParameter[] arrSP = Business.Static.ParameterDefine.get_UPDATE_StoneMain(row);

            for (int i = 0; i < arrSP.Length; i++)
            {
                command.Parameters.Add(arrSP[i]);
            }
            return command;
        }
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand command = new SqlCommand();
            command.Connection = m_Connection;
            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "GS_SSLPriceMain_Insert";
            SqlParameter[] arrSP = Business.Static.ParameterDefine.get_INSERT_StoneMain(row);

            for (int i = 0; i < arrSP.Length; i++)
            {
                command.Parameters.Add(arrSP[i]);
            }
            return command;
        }
        //生成 GljCode 码为 C06SSLXXX
        private string getAutoGljCode()
        {
            // Takes the largest suffix in characters 7 to 9 among codes starting with C06SSL; the
            // BETWEEN filter compares those three characters as strings.
            object objCount = TheModule.ExecuteScalar(CommandType.Text, "SELECT max(RIGHT(LEFT(GljCode, 9), 3)) AS num " +
                " FROM dbo.PriceMaterial " +
                " WHERE RIGHT(LEFT(GljCode, 9),3) BETWEEN '000' and '999' AND LEFT(GljCode, 6)='C06SSL'");

            int iCount = 0;
            try
            {
                // A null, empty or non-numeric scalar makes this throw, and iCount stays 0, so
                // numbering starts from 1.
                iCount = int.Parse(objCount.ToString());
            }
            catch (System.Exception ex)
            {
                System.Diagnostics.Debug.WriteLine(ex.Message);
            }

            // Example: a highest suffix of '041' gives iCount 41 and the code C06SSL042; the "0##"
            // format pads to three digits, so with no match the result is C06SSL001.
            return "C06SSL" + (iCount + 1).ToString("0##");
        }
        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
        {
            // The code is generated once so the grid row and the DataRow receive the same value,
            // while the tree id lookup runs once for each.
            string GljCode = getAutoGljCode();
            // Grid cells are addressed with the colFixed offset, DataRow columns without it;
            // either target may be null and is then skipped.
            if (_gridRow != null)
            {
                _gridRow[colFixed + PrjStoneMainCols.ColGljCode] = GljCode;
                _gridRow[colFixed + PrjStoneMainCols.ColLimitPrice] = 0;//限价
                _gridRow[colFixed + PrjStoneMainCols.ColPrice] = 0;
                _gridRow[colFixed + PrjStoneMainCols.colTreeid] = getSSLtreeId();
                _gridRow[colFixed + PrjStoneMainCols.ColAllowdelete] = 1;
            }
            if (dRow != null)
            {
                dRow[PrjStoneMainCols.ColGljCode] = GljCode;
                dRow[PrjStoneMainCols.ColLimitPrice] = 0;//限价
                dRow[PrjStoneMainCols.ColPrice] = 0;
                dRow[PrjStoneMainCols.colTreeid] = getSSLtreeId();
                dRow[PrjStoneMainCols.ColAllowdelete] = 1;
            }
        }
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            //当树节点行不可编辑时，也就不能增加砂石料配比项
            BaseGrid gridRes = TheModule.m_PrjStoneTree.TheGrid;
            bool _allowDelete = false;//标记可否做编辑
            try
            {
                // Only cell text that parses as a boolean can grant editing; null, empty or any
                // other text throws and leaves the row locked.
                _allowDelete = bool.Parse(grid[e.Row, grid.ColFixed + PrjStoneMainCols.ColAllowdelete].ToString());
            }
            catch (System.Exception)
            {
                _allowDelete = false;
            }
            //判断当前节点是否可编辑
            if (!_allowDelete)
            {
                if (gridRes.Rows.Count > gridRes.Rows.Fixed)
                {//配比界面有数据时
                    if (e.Col == grid.ColFixed + PrjStoneMainCols.ColPrice ||
                        e.Col == grid.ColFixed + PrjStoneMainCols.ColName ||
                        e.Col == grid.ColFixed + PrjStoneMainCols.ColGljCode)
                        e.Cancel = true;
                }
                else
                {
                    if (e.Col == grid.ColFixed + PrjStoneMainCols.ColPrice ||
                        e.Col == grid.ColFixed + PrjStoneMainCols.ColName ||
                        e.Col == grid.ColFixed + PrjStoneMainCols.ColGljCode)
                        e.Cancel = true;
                }
            }//当前节点可编辑时
            else
            {
                if (gridRes.Rows.Count > gridRes.Rows.Fixed)
                {//配比界面有数据时
                    if (e.Col == grid.ColFixed + PrjStoneMainCols.ColPrice ||
                        e.Col == grid.ColFixed + PrjStoneMainCols.ColGljCode)
                        e.Cancel = true;
                }
                else
                {
                    if (e.Col == grid.ColFixed + PrjStoneMainCols.ColPrice ||
                        e.Col == grid.ColFixed + PrjStoneMainCols.ColGljCode)
                        e.Cancel = true;
                }
            }
        }
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            // The base setup runs first, then the price column is given a two-decimal display
            // format.
            base.OnBeforeShowGrid(grid);
            grid.Cols[grid.ColFixed + PrjStoneMainCols.ColPrice].Format = "0.00";
        }
        public override void OnDrawOwnerCell(BaseGrid grid, C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e)
        {
            try
            {
                // Fixed header rows and out-of-range coordinates are left to default drawing.
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count) return;

                int nColNo = e.Col - grid.ColFixed;

                if (PrjStoneMainCols.ColPrice == nColNo ||
                    PrjStoneMainCols.ColLimitPrice == nColNo)
                {
                    double amount = 0;
                    amount = Double.Parse(grid[e.Row, e.Col].ToString());
                    // Price and limit price values within 1e-7 of zero are drawn as an empty cell
                    // instead of 0.00; a null or non-numeric cell throws and is passed to the
                    // shared exception handler.
                    if (System.Math.Abs(amount) < 0.0000001)
                        e.Text = "";
                }
            }
            catch (System.Exception ex)
            {
                Business.Function.ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        private int getSSLtreeId()
        {
            // Looks up the tree id of the material named 砂石料, which new master rows receive; no
            // matching row or a non-numeric value yields -1.
            string sql = "select top 1 [treeid] from [dbo].[pricematerial] where name='砂石料'";
            DataTable dt = TheModule.ExecuteDataset(CommandType.Text, sql).Tables[0];
            int iRes = -1;
            try
            {
                iRes = int.Parse(dt.Rows[0].ItemArray[0].ToString());
            }
            catch (System.Exception)
            {
                iRes = -1;
            }
            return iRes;
        }
        public override void CopyTo(ref object copyToData)
        {
            // copyToData keeps whatever the base copy produced unless at least one selected row is
            // copied below, in which case it is replaced.
            base.CopyTo(ref copyToData);

            DataSet newds = new DataSet();
            DataTable newdt = this.TheDataTable.Clone();
            // Every grid row from the selection's top row to its bottom row is copied through its
            // bound DataRowView to the underlying DataRow.
            for (int i = TheGrid.Selection.TopRow; i <= TheGrid.Selection.BottomRow; i++)
            {
                DataRowView drv = (System.Data.DataRowView)TheGrid.Rows[i].DataSource;
                newdt.ImportRow(drv.Row);//imports DataRow 
            }

            if (newdt.Rows.Count <= 0) return;

            newds.Tables.Add(newdt);
            /*
             * 添加砂石料配比组数据源
             */
            DataTable subdt = null;
            foreach (DataRow dr in newdt.Rows)
            {
                object GljCode = dr[PrjStoneMainCols.ColGljCode];

                string preSelectProc = "GS_SSLPriceTree_Select";//单价表
                SqlParameter[] preSPs =
                  {
					 new SqlParameter("@GljCode",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,GljCode)
                  };
                // Each copied master row's detail rows are fetched by its GljCode and appended to
                // one shared table, whose schema is cloned from the first result.
                DataSet preTreeData = TheModule.ExecuteDataset(preSelectProc, preSPs);

                if (subdt == null)
                    subdt = preTreeData.Tables[0].Clone();
                foreach (DataRow _dr in preTreeData.Tables[0].Rows)
                {
                    subdt.ImportRow(_dr);
                }
            }
            // Table order matters: PasteFrom reads master rows from Tables[0] and detail rows from
            // Tables[1].
            subdt.TableName = "detail";
            newds.Tables.Add(subdt);

            copyToData = newds;
        }
        public override void PasteFrom(DataSet dt)
        {
            base.PasteFrom(dt);
            foreach (DataRow dr in dt.Tables[0].Rows)
            {
                // The same suffix is appended to master and detail GljCode, so pasted detail rows
                // still point at their pasted master; for example C06SSL042 becomes C06SSL042_复制
                // in both tables.
                dr[PrjStoneMainCols.ColGljCode] = dr[PrjStoneMainCols.ColGljCode] + "_复制";
                UpdateData(true, dr, DataRowState.Added);
            }

            /*添加砂石料配比组数据源*/

            foreach (DataRow dr in dt.Tables[1].Rows)
            {
                dr[PrjStoneTreeCols.ColGljCode] = dr[PrjStoneTreeCols.ColGljCode] + "_复制";
                TheModule.m_PrjStoneTree.UpdateData(true, dr, DataRowState.Added);
            }
        }
        /// 导入砂石料数据
        /// dt.Tables[0]里存的是main层数据，dt.Tables[1]里存的是tree层数据
        public override bool ImportFile(int RationSort, int VerInfo, DataSet dt, int ImportOption)
        {
            //main
            foreach (DataRow dr in dt.Tables[0].Rows)
            {
                DataRow newdr = dt.Tables[0].NewRow();
                newdr[PrjStoneMainCols.ColAllowdelete] = 1;
                for (int i = 0; i < dr.ItemArray.Length; i++)
                    newdr[i] = dr[i];
                // InsertCommand and UpdateCommand are built while newdr still carries the imported
                // GljCode, InsertCommand1 after it is replaced by a freshly generated one;
                // ImportRecord receives all three and returns the ImportAction that decides how
                // the detail rows follow.
                SqlCommand InsertCommand = this.Get_InsertCommand(newdr);
                SqlCommand UpdateCommand = this.Get_UpdateCommand(newdr);
                //获取可用的GljCode
                string GljCode = getAutoGljCode();
                newdr[PrjStoneMainCols.ColGljCode] = GljCode;
                SqlCommand InsertCommand1 = this.Get_InsertCommand(newdr);

                object arg = null;
                int iResult = ImportExportFunction.ImportRecord(InsertCommand, UpdateCommand, InsertCommand1, ref ImportOption, ref arg);
                // Detail rows are picked by the imported GljCode, with single quotes doubled for
                // the DataTable filter expression.
                DataRow[] rowsTree = dt.Tables[1].Select("GljCode='" + dr[PrjStoneMainCols.ColGljCode].ToString().Replace("'", "''") + "'");
                foreach (DataRow item in rowsTree)
                {
                    // Insert: detail rows are inserted unchanged.
                    if (iResult == ImportAction.Insert)
                    {
                        InsertCommand = TheModule.m_PrjStoneTree.Get_InsertCommand(item);
                        Business.Function.ImportExportFunction.ImportRecord(InsertCommand, null, null, ref ImportOption, ref arg);
                    }
                    if (iResult == ImportAction.Replace)
                    { 
                        InsertCommand = TheModule.m_PrjStoneTree.Get_InsertCommand(item);
                        string deleteSql_tree = "delete from [dbo].[PriceSslTable] where GljCode='{0}' and Name='{1}' and TreeCode='{2}'";
                        deleteSql_tree = string.Format(deleteSql_tree,
                            Convert.ToString(dr[PrjStoneMainCols.ColGljCode]).Replace("'", "''"),
                            Convert.ToString(item[PrjStoneTreeCols.ColName]).Replace("'", "''"),
                            Convert.ToString(item[PrjStoneTreeCols.ColTreeCode]).Replace("'", "''"));
                        TheModule.ExecuteNonQuery(CommandType.Text, deleteSql_tree);
                        Business.Function.ImportExportFunction.ImportRecord(InsertCommand, null, null, ref ImportOption, ref arg);
                    }
                    if (iResult == ImportAction.New)
                    {
                        // New: detail rows are switched to the generated code so they belong to
                        // the newly numbered master row.
                        item[PrjStoneTreeCols.ColGljCode] = GljCode;
                        InsertCommand = TheModule.m_PrjStoneTree.Get_InsertCommand(item);
                        Business.Function.ImportExportFunction.ImportRecord(InsertCommand, null, null, ref ImportOption, ref arg);
                    }
                }
                // Handled detail rows are dropped from Tables[1], so a later master row with the
                // same imported code finds none of them to import again.
                foreach (DataRow item in rowsTree)
                {
                    dt.Tables[1].Rows.Remove(item);
                }
            }
            // Always returns true.
            return true;
        }
        public override DataSet ExportFile(string exportDb)
        {
            try
            {
                //main
                string sql = "{0}.Dbo.GS_SSLPriceMain_select;"+
                    "select TreeID,TreeCode,GljCode,UserCode,Name,Unit,Amount,PriceID,Price,pricenum,PriceCode,QcNum,PriceQlID,PriceQl,PriceQlCode,priceQLNum,PriceZSNum,totalpercent,Total,Memo "+
                    "from {0}.Dbo.PriceSslTable";
                // The batch yields two result sets in order, master rows then PriceSslTable rows
                // with columns in PrjStoneTreeCols order, matching the Tables[0]/Tables[1] layout
                // ImportFile reads; a null or blank database name falls back to the module
                // connection's own database.
                string _exportDb = "";
                if (exportDb != null && exportDb.Trim().Length > 0)
                    _exportDb = exportDb;
                else
                    _exportDb = this.TheModule.Connection.Database;

                sql = string.Format(sql, _exportDb);
                DataSet ds = this.TheModule.ExecuteDataset(CommandType.Text, sql);
                return ds;
            }
            finally
            {

            }
        }

    }
}
