/*
 * Manages fee categories: each grid row is one category with an ID, a name, a formula and three
 * adjustment factors, loaded and saved through the stored procedures built in the Get_*Command
 * methods. The fee items of a category belong to PrjFetchFeedetailCal and are linked by FeeSortID,
 * so copying, pasting, importing and exporting here always carry the category's items along.
 * PasteFrom inserts the category first and then uses the FeeSortID returned by that insert to
 * clone its items. ImportFile does the same through the @FeeSortID parameter. Grid drawing hides
 * any adjustment factor equal to 1.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using CommonCSharp;
using C1.Win.C1FlexGrid;
using WaterCost.Ixtator;
using Business.Function;
using Business.Static;
using CustomFormula;

namespace Business.FetchFee
{
	/// <summary>
	/// Column positions counted from the first non-fixed grid column; PasteFrom and ImportFile use
	/// the same numbers to index DataRow columns directly, so they must match both GridCaption and
	/// the columns returned by the select procedure.
	/// </summary>
	public class PrjFetchFeeCols
	{
        public readonly static int ColFeeSortID=0;
        public readonly static int ColFeeSort=1;
        public readonly static int ColCalFormula=2;
        public readonly static int ColManualNum =3;
        public readonly static int ColMaterialNum =4;
        public readonly static int ColMachineNum=5;
    }

    public class PrjFetchFeeCal : PrjDataAccess
    {
        public PrjFetchFeeCal()
        {    
            // Two caption rows are separated by a newline: the three factor columns share one top
            // caption and are told apart only on the second row.
            GridCaption = "FeeSortID|取费类别|CalFormula|调整系数|调整系数|调整系数\nFeeSortID|取费类别|CalFormula|人工|材料|机械";
           
            // Tells the base class that column 0, FeeSortID, holds the row ID.
            m_ColIdex = new ColIdexs();
            m_ColIdex.ID = 0;
        }


        public override  int DataColFrozen 
        { 
            get 
            {
                // Reports two data columns as frozen.
                return 2;
            }
        }

        #region 数据库操作命令

        /// <summary>
        /// This select takes no row parameters and loads every category.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_ItemFetchFeeSort_SelectAll";
            return cmd;

        }

        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_ItemFetchFeeSort_Delete";
            // ParameterDefine builds the parameter array, and the command copies it in order.
            SqlParameter[] pars= ParameterDefine.get_Delete_FeeMain(row);
            for(int i=0;i<pars.Length;i++)
                cmd.Parameters.Add(pars[i]);
            return cmd;
        }

        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_ItemFetchFeeSort_Insert";
            SqlParameter[] pars= ParameterDefine.get_Insert_FeeMain(row);
            for(int i=0;i<pars.Length;i++)
                cmd.Parameters.Add(pars[i]);
            return cmd;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_ItemFetchFeeSort_Update";
            SqlParameter[] pars= ParameterDefine.get_Update_FeeMain(row);
            for(int i=0;i<pars.Length;i++)
                cmd.Parameters.Add(pars[i]);
            return cmd;
        }

        #endregion

        public override void  OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;

                if (e.Col < 0 || e.Col >= grid.Cols.Count)
                    return;

                // Converts the grid column to a PrjFetchFeeCols index.
                int col = e.Col - grid.ColFixed;

                if ((col == PrjFetchFeeCols.ColMachineNum) ||(col == PrjFetchFeeCols.ColManualNum)||(col == PrjFetchFeeCols.ColMaterialNum) )
                {
                    // A blank or non-numeric cell fails to parse and stays 0, so it is drawn
                    // unchanged.
                    double value = 0;
                    try
                    {
                        value = double.Parse(grid[e.Row, e.Col].ToString());
                    }
                    catch (Exception) { }
                    // Blanks a factor within 1e-7 of 1: 1.00000001 shows empty, while 1.05 is
                    // still shown.
                    if (Math.Abs(value - 1) < 1e-7)
                        e.Text = "";
                }
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleBaseGridExption(grid, ex);
            }
        }

		public override void CopyTo(ref object copyToData)
		{
			base.CopyTo(ref copyToData);

			DataSet ds=new DataSet();
			// Clone copies only the schema, so the new table holds just the selected rows.
			DataTable dt=this.TheDataTable.Clone();
			ArrayList al=new ArrayList();
		
			// Walks the selection from its top row to its bottom row; each grid row must be bound
			// to a DataRowView.
			for(int i=TheGrid.Selection.TopRow;i<=TheGrid.Selection.BottomRow;i++)		
			{
				DataRowView drv=(DataRowView)TheGrid.Rows[i].DataSource;	
				dt.ImportRow(drv.Row);
			}

			// If nothing is selected, copyToData keeps whatever base.CopyTo put there.
			if(dt.Rows.Count<=0) return;

			ds.Tables.Add(dt);			
			copyToData=ds;		
		}

		public override void PasteFrom(DataSet dt)
		{
			base.PasteFrom (dt);
			foreach(DataRow drNew in dt.Tables[0].Rows)
			{
				// A failure on one row is caught inside the loop, so the remaining rows are still
				// pasted.
				try
				{
					// Appends "_复制" to the category name so the pasted copy can be told apart from
					// its source.
					drNew[PrjFetchFeeCols.ColFeeSort]=drNew[PrjFetchFeeCols.ColFeeSort]+"_复制";
					// Inserts the row as a new record. The first returned parameter carries the
					// new FeeSortID, which must exist before the items can be cloned below.
					IList sqlps=this.UpdateData(true,drNew,DataRowState.Added);
					SqlParameter sqlp_feesort=(SqlParameter)sqlps[0];
					long newFeeSortID = Convert.ToInt64(sqlp_feesort.Value);
					long oldFeeSortID = Convert.ToInt64(drNew[PrjFetchFeeCols.ColFeeSortID]);
					// Copies every item of the old category into the new one with a single INSERT
					// ... SELECT, keeping all item columns except FeeSortID.
					string sql="INSERT INTO ItemFetchFee (FeeSortID, TreeCode, UserCode, Name, Unit, CalBase, Fee, IsShow) " + 
						" SELECT " + newFeeSortID + " AS Expr1, TreeCode, UserCode, Name, Unit, CalBase, Fee, IsShow FROM ItemFetchFee WHERE (FeeSortID = " + oldFeeSortID + ")";
					TheModule.ExecuteNonQuery(CommandType.Text,sql);
				}
				catch(Exception)
				{

				}
			}
		}

		
		#region 导入导出
		public override bool ImportFile(int RationSort, int VerInfo, DataSet dt, int ImportOption)
		{

			foreach(DataRow dr in dt.Tables[0].Rows)
			{
				// Copies the values into a new row that is not attached to the table, so the
				// insert command gets its own row object.
				DataRow dr1 = dt.Tables[0].NewRow();
				for(int j = 0;j<dr.ItemArray.Length;++j)
					dr1[j] = dr[j];
				SqlCommand insertcmd1 = Get_InsertCommand(dr1);
				object obj = null;
				// ImportOption is passed by reference, so a choice made while importing one record
				// carries over to the records that follow.
				int ret = ImportExportFunction.ImportRecord(insertcmd1, null, null, ref ImportOption, ref obj);
				// Items in Tables[1] are matched by the category's old FeeSortID from the file.
				DataRow[] colFileRows = dt.Tables[1].Select("FeeSortID='" + dr[PrjFetchFeeCols.ColFeeSortID].ToString() + "'");
				foreach(DataRow drChild in colFileRows)
				{
					// Points each item at the ID that the category insert left in @FeeSortID.
					drChild[PrjFetchFeedetailCols.ColFeeSortID] = insertcmd1.Parameters["@FeeSortID"].Value;
					SqlCommand insertCmd2 = TheModule.m_PrjFetchFeeDetail.Get_InsertCommand(drChild);
					ImportExportFunction.ImportRecord(insertCmd2, null, null, ref ImportOption, ref obj);
				}
				// Removing matched items stops them from matching a later category. For example,
				// after old ID 5 becomes new ID 9, a file category with old ID 9 would otherwise
				// pick up those re-pointed items.
				foreach(DataRow drRemove in colFileRows) 
					dt.Tables[1].Rows.Remove(drRemove);
			}

			// Returns true whatever ImportRecord reported.
			return true;
		}

		public override DataSet ExportFile(string exportDb)
		{
            #region 业务操作
			string oldDB=TheModule.Connection.Database;
			try
			{
				// Runs two statements in one batch, the category procedure and a query over all
				// items. The result has categories in table 0 and items in table 1, the layout
				// that ImportFile reads. Fee is kept only for "%" items and exported as 100 for
				// all others.
				string strProcSql = "{0}.Dbo.GS_ItemFetchFeeSort_SelectAll;SELECT [TreeID],[TreeCode],[UserCode],[Name],[Unit],[CalBase],Fee=CASE WHEN Unit='%' THEN [Fee] ELSE 100 END,[IsShow],[FeeSortID] FROM {0}.[dbo].[ItemFetchFee]";
				string dbName = "";
				// An empty or blank exportDb falls back to the database of the current connection.
				if(exportDb != null && exportDb.Trim().Length > 0)
					dbName = exportDb;
				else
					dbName = TheModule.Connection.Database;
			    // Wraps the database name in brackets and doubles any "]" so it is quoted as a
			    // single identifier; for example, db]x becomes [db]]x].
			    strProcSql=string.Format(strProcSql,"[" + dbName.Replace("]","]]") + "]");
				DataSet ds=TheModule.ExecuteDataset(CommandType.Text,strProcSql);			
				return ds;
			}
			finally
			{
			}
            #endregion
		}

		#endregion
	}
}
