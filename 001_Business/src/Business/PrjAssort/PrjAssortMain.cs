/*
 * Manages assort records. It builds the stored-procedure commands that read, insert, update and
 * delete them, and gives each new record an automatic code based on the highest numeric segment
 * stored in PriceAssort. It also moves records, together with their detail rows, through copy and
 * paste, file import and export. CopyTo and ExportFile both produce a DataSet whose first table
 * holds master rows and whose second holds detail rows keyed by AssortCode, and PasteFrom and
 * ImportFile read that same two-table shape. Detail rows are written through
 * TheModule.m_PrjAssortDetail, so master and detail codes must be changed together.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using WaterCost.Ixtator;

using C1.Win.C1FlexGrid;

using Business.Static;
using Business.Function;
using System.Windows.Forms;
using Business.Dialog.Assort;

namespace Business.PrjAssort
{
    public class PrjAssortMain:PrjDataAccess
    {
        public PrjAssortMain()
        {
            // Column captions separated by '|', one per grid data column, eight in all.
            GridCaption = "代号|名称|Spell|单位|预算单价|基价|备注|ToPrinter";
        
        }
        #region 列定义
        public override int DataColFrozen
        {
            get { return 2; }
        }

        #endregion

        /// <summary>
        /// No parameters are attached, so the row argument has no effect on what is loaded.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection   = m_Connection;
            cmd.CommandType  = CommandType.StoredProcedure;
            cmd.CommandText  =  "GS_Assort_Select";

            return    cmd;
        }
        /// <summary>
        /// Parameter values come from the row through ParameterDefine. ImportFile calls this twice
        /// per row: once while the row still has its source code, and once after the code is
        /// replaced by a generated one.
        /// </summary>
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();	
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_Assort_Insert]"; 
           

            SqlParameter[] parameters = ParameterDefine.get_INSERT_Assort(row);
            for(int i=0;i<parameters.Length;++i)
                cmd.Parameters.Add(parameters[i]);

            return cmd;
        }
        public override SqlCommand Get_UpdateCommand(object row)
        {        
            SqlCommand cmd = new SqlCommand();	
            cmd.Connection = m_Connection;

            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_Assort_Update]".Trim();
           

            SqlParameter[] parameters = ParameterDefine.get_UPDATE_Assort(row);
            for(int i=0;i<parameters.Length;++i)
                cmd.Parameters.Add(parameters[i]);

            return cmd;
        }
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();	
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_Assort_Delete]";

            SqlParameter[] parameters = ParameterDefine.get_Delete_Assort(row);
            for(int i=0;i<parameters.Length;++i)
                cmd.Parameters.Add(parameters[i]);

            return cmd;
            

        }
        /// <summary>
        /// Returns the next automatic code. It reads the largest four-character segment at
        /// positions 5 to 8 of AssortCode (LEFT 8, then RIGHT 4), adds one, and formats the result
        /// with at least four digits after the CHNT prefix. For example, a stored maximum of '0041'
        /// gives 'CHNT0042', and '9999' gives 'CHNT10000'. The BETWEEN test compares strings, not
        /// numbers.
        /// </summary>
        private string getAutoGljCode()
        {
            object sValue=TheModule.ExecuteScalar(CommandType.Text,"SELECT max(RIGHT(LEFT(AssortCode, 8), 4)) AS num " 
                                                + " FROM PriceAssort " 
                            + " WHERE RIGHT(LEFT(AssortCode, 8),4) BETWEEN '0000' and '9999'");

            // If the scalar is null or not an integer, the parse inside the try throws and the
            // exception goes to the handler. If that handler returns, num stays 0, so the first
            // code is CHNT0001.
            int num = 0;
            try
            {
                num = int.Parse(sValue.ToString());
            }
            catch (Exception e)
            {
                ExceptionFinction.HandleOtherExption(e, null);
            }
            return "CHNT" + (num + 1).ToString("0###");
        }

        /// <summary>
        /// Writes the generated code into both the grid row, offset by colFixed, and the data row.
        /// Either of them may be null, and each is filled only when present.
        /// </summary>
        public override void OnBeforeInsertFromUI(DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            string GljCode = getAutoGljCode();
            if (_gridRow != null)
                _gridRow[colFixed + PrjAssortMainCols.GljCode] = GljCode;
          
            if (dRow != null)
                dRow[PrjAssortMainCols.GljCode] = GljCode;
        }

        /// <summary>
        /// The code column is read-only in the grid because codes are generated on insert rather
        /// than typed.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            if (e.Col == grid.ColFixed + PrjAssortMainCols.GljCode)
                e.Cancel = true;
        }

        /// <summary>
        /// Imports base ration items chosen in DlgBaseRationAssort. For each data row ticked in the
        /// IsImport column, it calls GS_PriceAssort_ImportsRation with the global ration sort ID
        /// and that row's code, then recomputes all prices and reloads the main grid. Nothing
        /// happens unless the dialog closes with OK.
        /// </summary>
        public  void COMM_IMPORT_FROMBASERATION_Click(System.Object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            DlgBaseRationAssort d = new DlgBaseRationAssort();
            d.TheModule = TheModule;
          

            if (System.Windows.Forms.DialogResult.OK != d.ShowDialog())
                return;

            foreach(Row r in d.m_GridAssortMain.Rows)
            {
                // Skips the fixed header rows, which hold captions rather than data.
                if (r.Index < d.m_GridAssortMain.Rows.Fixed)
                    continue;
                
                bool bUsed =false;
                try
                {
                    int colFixed =d.m_GridAssortMain.ColFixed;
                    // A null or non-Boolean cell makes this cast throw. The catch reports it and
                    // the loop moves on, so one bad row does not stop the remaining rows.
                    bUsed = (System.Boolean)r[colFixed+PrjPrjAssortMainCols.IsImport];
                    if (bUsed == false)
                    {
                        continue;
                    }
                    
                    object gljCode = r[colFixed + PrjPrjAssortMainCols.GljCode];
                    SqlParameter param1 = new SqlParameter("@RationId", SqlDbType.Int, 10, 
                        ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, TheGlobalRationSort.ID);
                    SqlParameter param2 = new SqlParameter("@AssortCode",SqlDbType.NVarChar,20,
                        ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, gljCode);
                    //导入基价定额后，重新计算栏位材料表
                    TheModule.ExecuteNonQuery("GS_PriceAssort_ImportsRation",param1,param2);
                   
                }
                catch(Exception exp)
                {
                    ExceptionFinction.HandleOtherExption(exp,this);
                }
            }
            //对基价定额表进行计算
            try
            {
                // Runs once, after every ticked row is imported. The current row of the main grid
                // is saved before UpdateData and set back afterwards so the cursor stays where it
                // was.
                TheModule.ExecuteNonQuery(CommandType.Text,"Gs_Assort_ComputeAllPrice");
                int iCurRow  = TheModule.m_PrjAssortMain.TheGrid.Row;
                TheModule.m_PrjAssortMain.TheGrid.UpdateData();
                TheModule.m_PrjAssortMain.TheGrid.Row = iCurRow;
            }
            catch(Exception exp )
            {
                ExceptionFinction.HandleOtherExption(exp,this);
            }
            // Sets the row to Count minus Fixed; with one fixed row and five rows in total, that
            // is row 4, the last one.
            TheGrid.Row = TheGrid.Rows.Count - TheGrid.Rows.Fixed;
        }

        /// <summary>
        /// Builds the copy data for the selected grid rows. The master rows are copied into a clone
        /// of TheDataTable, then each row's details are fetched with GS_AssortDetail_Select and
        /// gathered into one table. Tables[0] is masters and Tables[1] is details, the order
        /// PasteFrom reads.
        /// </summary>
        public override void CopyTo(ref object copyToData)
        {
            base.CopyTo(ref copyToData);
            DataSet masterDs = new DataSet();
            DataTable masterTable = TheDataTable.Clone();
            ArrayList alVerInfo = new System.Collections.ArrayList();
          
            int iRow = TheGrid.Selection.TopRow;
            // Walks the selection from top row to bottom row inclusive. Each grid row's DataSource
            // is its bound DataRowView, whose Row is imported into the clone.
            while (iRow <= TheGrid.Selection.BottomRow)
            {
                DataRowView rowView = (DataRowView)(TheGrid.Rows[iRow].DataSource);
                masterTable.ImportRow(rowView.Row);
                iRow++;
            }

            // With no rows gathered, copyToData keeps whatever base.CopyTo put there.
            if(masterTable.Rows.Count <=0)
                return;

            masterDs.Tables.Add(masterTable);

            DataTable childrenTable = null;
            foreach (DataRow row in masterTable.Rows)
            {
                 string strCommand =  "GS_AssortDetail_Select";
                 object gljCode =row[PrjAssortMainCols.GljCode];
                SqlParameter[] param = new SqlParameter[]{ 
                     new SqlParameter("@GljCode",SqlDbType.NVarChar,20,
					 ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, gljCode)
				 };
                 DataSet ds  = TheModule.ExecuteDataset(strCommand, param);
                 // The details table takes its schema from the first query result, and the rows of
                 // every later result are imported into it.
                 if(childrenTable == null )
                    childrenTable = ds.Tables[0].Clone();
                 
                foreach (DataRow d in ds.Tables[0].Rows)
                {
                    childrenTable.ImportRow(d);
                }
           }

          masterDs.Tables.Add(childrenTable);
          copyToData = masterDs;
        }
        /// <summary>
        /// Appends the same suffix to the code of every pasted master row and every pasted detail
        /// row, so the copies differ from the originals and each detail still matches its master.
        /// Both are then saved as Added rows. For example, a master 'CHNT0042' and its details all
        /// become 'CHNT0042' followed by the suffix.
        /// </summary>
        public override void PasteFrom(DataSet dt)
        {
            base.PasteFrom(dt);
            foreach (DataRow row in dt.Tables[0].Rows)
            {
                row[PrjAssortMainCols.GljCode] = row[PrjAssortMainCols.GljCode] + "_复制"; 
                  
                UpdateData(true, row,DataRowState.Added);
           }

            foreach (DataRow row in dt.Tables[1].Rows)
            {
                row[PrjAssortDetailCols.GljCode] = row[PrjAssortDetailCols.GljCode]+"_复制" ;
                TheModule.m_PrjAssortDetail.UpdateData(true,row,DataRowState.Added);
            }
           
        }

         /// <summary>
         /// Imports master rows from dt.Tables[0] and their details from dt.Tables[1]. For each
         /// master it prepares three commands: an insert and an update carrying the source code,
         /// and an insert carrying a freshly generated code. ImportExportFunction.ImportRecord
         /// chooses among them and returns the action taken, which decides how that master's
         /// details are written. ImportOption is passed by reference, so a value it sets carries
         /// into later rows.
         /// </summary>
         public override bool ImportFile(int RationSort, int VerInfo, DataSet dt, int ImportOption)
         {
             DataRow tempRow;
             int i=0;
             SqlCommand cmdInsert;
             SqlCommand cmdUpdate;
             string newGljCode;
             SqlCommand cmdNew;
             object errKey=null;

             foreach (DataRow row in dt.Tables[0].Rows)
             {
                 // Works on a copy so that the source row keeps its original code, which is used
                 // below to find its detail rows.
                 tempRow = dt.Tables[0].NewRow();
                 for (i = 0; i < row.ItemArray.Length; i++)
                     tempRow[i] = row[i];
                 
                 cmdInsert = Get_InsertCommand(tempRow);
                 cmdUpdate =Get_UpdateCommand(tempRow);
                 // A new code is generated on every pass, whichever action ImportRecord later
                 // chooses.
                 newGljCode = getAutoGljCode();
                 tempRow[PrjAssortMainCols.GljCode] = newGljCode;
                 cmdNew = Get_InsertCommand(tempRow);
                 errKey = null;
                 int iRet = ImportExportFunction.ImportRecord(cmdInsert, cmdUpdate, cmdNew, ref ImportOption, ref errKey);

                 // Details are matched on the master's original code, taken from row rather than
                 // tempRow.
                 DataRow[] childRows = dt.Tables[1].Select("AssortCode='" + row[PrjAssortMainCols.GljCode].ToString()+ "'");
                 foreach (DataRow childRow in childRows)
                 {
                     // Insert: each detail is added as it is, still carrying the original code.
                     if (iRet == ImportAction.Insert)
                     {
                        cmdInsert = TheModule.m_PrjAssortDetail.Get_InsertCommand(childRow);
                        ImportExportFunction.ImportRecord(cmdInsert, null, null, ref ImportOption, ref errKey);
                     }
                     // Replace: any stored detail with the same AssortCode and DetailCode is
                     // deleted before the incoming one is inserted. Single quotes are doubled in
                     // both values.
                     if (iRet == ImportAction.Replace)
                     {
                         cmdInsert = TheModule.m_PrjAssortDetail.Get_InsertCommand(childRow);
                         string str = "delete from [dbo].[PriceAssortDetail] where AssortCode='{0}' and DetailCode='{1}'";
                         str = string.Format(str, row[PrjAssortMainCols.GljCode].ToString().Replace("'", "''"), childRow[PrjAssortDetailCols.DetailCode].ToString().Replace("'", "''"));
                         int fef = Convert.ToInt32(TheModule.ExecuteScalar(CommandType.Text, str));
                        ImportExportFunction.ImportRecord(cmdInsert, null, null, ref ImportOption, ref errKey);
                     }
                     // New: each detail is re-keyed to the generated code so it belongs to the
                     // newly inserted master.
                     if (iRet == ImportAction.New)
                     {
                         childRow[PrjAssortDetailCols.GljCode] = newGljCode;
                         cmdInsert = TheModule.m_PrjAssortDetail.Get_InsertCommand(childRow);
                         ImportExportFunction.ImportRecord(cmdInsert, null, null, ref ImportOption, ref errKey);
                     }

                 }
                 // The matched details are removed from Tables[1] whatever the action was,
                 // including actions that write none of them.
                 foreach (DataRow childRow in childRows)
                     dt.Tables[1].Rows.Remove(childRow);

            }
            return true;

         }
         /// <summary>
         /// Reads master and detail rows from exportDb, or from the connection's current database
         /// when exportDb is null or blank, as one two-statement batch. The first statement runs
         /// GS_Assort_Select. The second inner-joins PriceAssortDetail with PriceMaterial to add
         /// each detail's Name, so details without a matching material code are left out.
         /// </summary>
         public override DataSet ExportFile(string exportDb)
         {
             string preDB = this.TheModule.Connection.Database;
             
             try
             {
                 string strCmd = "{0}.Dbo.GS_Assort_Select;SELECT a.AssortCode, a.DetailCode, b.Name, a.Unit, a.Price, a.LimitPrice, a.OldAmount, a.ChangeFormula, a.NewAmount"                                                                              
                                 + "  FROM {0}.Dbo.PriceAssortDetail a, {0}.Dbo.PriceMaterial B"
                                 + " WHERE a.detailcode=b.gljcode";
                 string strDb = "";
                 if (exportDb != null && exportDb.Trim().Length > 0)
                     strDb = exportDb;
                 else
                     strDb = TheModule.Connection.Database;
                 strCmd = string.Format(strCmd,strDb);
                 
                 //导出库的基价定额项目
                 DataSet ds = TheModule.ExecuteDataset(CommandType.Text, strCmd);
                 return ds;

             }
             finally
             {
                 
             }
        }
    }
}
