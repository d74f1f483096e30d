/*
 * Keeps AppendRation main records (code, name, spell, unit) in step with the database through the
 * base class's save cycle, where UpdateData and _UpdateRow pick one of the four stored-procedure
 * commands built here by row state. getAutoGljCode produces new codes as BC plus at least four
 * digits, used both for rows inserted from the grid and for imported rows. OnBeforeEdit has to run
 * before a grid save so that the update can find the record by its old code. Paste, export and
 * import also carry the matching rows of AppendRationDetail, linked by the main code.
 */
using System;
using System.Data;
using System.Data.SqlClient;


using WaterCost.Ixtator;
using VbLibrary;
using VbLibrary.DataLayer;
using Business.Static;
using Business.Function;
using System.Collections;
namespace Business.AppendRation
{
	public class PrjAppendration : PrjDataAccess
	{
		public PrjAppendration()
		{
			GridCaption = "定额编号|名称|Spell|单位";
		}
		public override int DataColFrozen
		{
			get{
				return 1;}
		}
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand command = new SqlCommand();
			command.Connection = m_Connection;
			command.CommandType = CommandType.StoredProcedure;
			// No parameters are added, so the argument passed in is not used.
			command.CommandText = "GS_AppendRation_SelectAll";
			return command;
		}

		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand command = new SqlCommand();
			command.Connection = m_Connection;
			command.CommandType = CommandType.StoredProcedure;
			command.CommandText = "[DBO].[GS_AppendRation_Update]".Trim();
			SqlParameter[] paramlist = ParameterDefine.get_UPDATE_AppenRationMain(row);		
			for (int i=0;i<paramlist.Length;i++)
				command.Parameters.Add(paramlist[i]);
			// A row saved from the grid is found by the code it had before the edit.
			if (((DataRow)row).Table == TheDataTable)
				command.Parameters["@AppendRationCodeOld"].Value = codeBeforeEdit;
		
			return command;
		}

		/// <summary>
		/// The code cell captured when a grid edit begins; only the latest value is kept, and
		/// Get_UpdateCommand sends it for any row of TheDataTable.
		/// </summary>
		private object codeBeforeEdit;
		public override void OnBeforeEdit(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			codeBeforeEdit = grid[e.Row, grid.ColFixed + (int)PrjAppendrationCols.ColAppendRationCode];
		}

		public override SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand command = new SqlCommand();
			command.Connection = m_Connection;
			command.CommandType = CommandType.StoredProcedure;
			command.CommandText = "[DBO].[GS_AppendRation_Delete]";
			
			SqlParameter[] paramlist = ParameterDefine.get_Delete_AppendRationMain(row);
			
			for (int i=0;i<paramlist.Length;i++)
				command.Parameters.Add(paramlist[i]);
		        	   
			
			return command;
		}

		public override SqlCommand Get_InsertCommand(object row)
		{
			SqlCommand command = new SqlCommand();
			command.Connection = m_Connection;
			command.CommandType = CommandType.StoredProcedure;			
			command.CommandText = "[DBO].[GS_AppendRation_Insert]";
					
			SqlParameter[] paramlist = ParameterDefine.get_INSERT_AppendRationMain(row);
			for (int i=0;i<paramlist.Length;i++)
				command.Parameters.Add(paramlist[i]);
		        
			return command;
		}		
		
		private string getAutoGljCode()
		{
			// Takes the four characters after the first two of each code (BC0041 gives 0041),
			// keeps those that compare as text between '0000' and '9999', and reads the largest.
			object obj =TheModule.ExecuteScalar(CommandType.Text,
				@"SELECT max(RIGHT(LEFT(AppendRationCode, 6), 4)) AS num " + 
				" FROM dbo.AppendRation " + 
				" WHERE RIGHT(LEFT(AppendRationCode, 6),4) BETWEEN '0000' and '9999'");
			
			// If the result is missing or not a number, the error goes to the handler and num
			// stays 0, so the next code is BC0001.
			int num = 0;
			try
			{
				num = int.Parse(obj.ToString());
			}
			catch (System.Exception err)
			{
				ExceptionFinction.HandleOtherExption(err, null);
			}
			// The 0### format pads to four digits: 41 gives BC0042, while 9999 gives the
			// five-digit BC10000.
			return "BC" + (num+1).ToString("0###");
		}

		public override void OnBeforeInsertFromUI(DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
		{
			// Each call runs one query; the same code goes into the grid row and the data row, and
			// the unit is blanked. The base grid-to-row mapping is not called.
			string newCode = getAutoGljCode();
			if(_gridRow!= null)
			{
				_gridRow[colFixed + (int)PrjAppendrationCols.ColAppendRationCode] = newCode;
				_gridRow[colFixed + (int)PrjAppendrationCols.ColUnit] = "";
			}
			if(dRow!=null)
			{
				dRow[(int)PrjAppendrationCols.ColAppendRationCode] = newCode;
				dRow[(int)PrjAppendrationCols.ColUnit] = "";
			}
		}

		public override void CopyTo(ref object copyToData)
		{
			base.CopyTo (ref copyToData);
			// Each grid row in the selection, from top to bottom, must be bound to a DataRowView,
			// and its row is imported into a clone of TheDataTable's schema.
			System.Data.DataSet ds = new DataSet();
			System.Data.DataTable dt = TheDataTable.Clone();
			System.Collections.ArrayList theColList = new System.Collections.ArrayList();
			for(int i=TheGrid.Selection.TopRow;i<=TheGrid.Selection.BottomRow;i++)
			{
				System.Data.DataRowView curRow = (System.Data.DataRowView)TheGrid.Rows[i].DataSource;				
				dt.ImportRow(curRow.Row);
			}
			if (dt.Rows.Count<=0) return ;
			ds.Tables.Add(dt);
			copyToData = ds;
		}
		

		public override void PasteFrom(System.Data.DataSet dt)
		{
			base.PasteFrom (dt);
			// Each pasted row keeps its source code, then has _复制 appended in the passed data set
			// itself (A01 becomes A01_复制), and is saved as Added through UpdateData.
			foreach(System.Data.DataRow row in dt.Tables[0].Rows)
			{
				object SourceCode=row[(int)PrjAppendrationCols.ColAppendRationCode];
				row[(int)PrjAppendrationCols.ColAppendRationCode] = row[(int)PrjAppendrationCols.ColAppendRationCode] + "_复制";
				IList list =  this.UpdateData(true,row,DataRowState.Added);
				// The source record's detail rows are then copied in SQL under the new code, with
				// single quotes doubled in both codes.
				string sql = "insert into AppendRationDetail(AppendRationCode,DetailCode,Unit,Amount,GljType) "+
							" SELECT '" + row[(int)PrjAppendrationCols.ColAppendRationCode].ToString().Replace("'", "''") + "',DetailCode,Unit,Amount,GljType FROM AppendRationDetail where AppendRationCode='"+SourceCode.ToString().Replace("'", "''")+"'";

				TheModule.ExecuteNonQuery(CommandType.Text,sql);
			}
		}

		public override System.Data.DataSet ExportFile(string exportDb)
		{
			string currentDb = TheModule.Connection.Database;
			try
			{
				// A two-statement batch: the first result set comes from the select procedure in
				// the chosen database, and the second lists the detail rows with Name as an empty
				// string, so its columns fall at the PrjAppendrationDetailCols indexes 0 to 6.
				string strSql="{0}.Dbo.GS_AppendRation_SelectAll;"+
							"SELECT M.[GljID],M.[AppendRationCode],M.[DetailCode],'' as Name,M.[Unit],M.[Amount],M.[GljType] "+
							"FROM {0}.[dbo].[AppendRationDetail] AS M ";
				string db ="";
				if (exportDb!=null && exportDb.Trim().Length>0)
					db = exportDb;
				else
					db = TheModule.Connection.Database;
				strSql = string.Format(strSql, db);
				DataSet dt = TheModule.ExecuteDataset(CommandType.Text, strSql);
				return dt;
			}
			finally{}
		}

		public override bool ImportFile(int RationSort, int VerInfo, System.Data.DataSet dt, int ImportOption)
		{
			System.Data.DataRow row;
			int i;
			System.Data.SqlClient.SqlCommand insertCmd_OfMain,existCmd_OfMain,newInsertCmd_OfMain;
			System.Data.SqlClient.SqlCommand insertCmd_OfDetail;
			// Each row is copied into a new detached row of the same table, so it is not in
			// TheDataTable and the update command keeps the old-code value that ParameterDefine
			// gave it.
			foreach(System.Data.DataRow rowTemp  in dt.Tables[0].Rows)
			{
				row = dt.Tables[0].NewRow();
				for (i = 0 ; i< rowTemp.ItemArray.Length ;i++)
					row[i] = rowTemp[i];

				// The insert and update commands are built while the row still has its imported
				// code; only then is the code replaced with a generated one and the third command
				// built.
				insertCmd_OfMain = Get_InsertCommand(row);
				existCmd_OfMain = Get_UpdateCommand(row);
				string newGljCode = getAutoGljCode();
				row[(int)PrjAppendrationCols.ColAppendRationCode] = (object)newGljCode;
				newInsertCmd_OfMain = Get_InsertCommand(row);
				int action;
				object actionValue=null;
				// ImportRecord chooses among the three commands and returns the action;
				// ImportOption and actionValue are passed by reference, so its changes carry over
				// to the detail imports and later rows.
				action = ImportExportFunction.ImportRecord(insertCmd_OfMain, existCmd_OfMain, newInsertCmd_OfMain, ref ImportOption,ref actionValue);
				
				System.Data.DataRow[] selRows = dt.Tables[1].Select("AppendRationCode='"+rowTemp[(int)PrjAppendrationCols.ColAppendRationCode].ToString() +"'");
				foreach(System.Data.DataRow detailRow in selRows)
				{
					// Insert adds the details unchanged; Replace first deletes the stored detail
					// with the same main and detail code; New moves each detail onto the generated
					// code. Any other action imports no details, since the lookup above used the
					// imported code.
					if (action == ImportAction.Insert)
					{
						insertCmd_OfDetail = TheModule.m_Prjappendrationdetail.Get_InsertCommand(detailRow);
						ImportExportFunction.ImportRecord(insertCmd_OfDetail, null, null, ref ImportOption,ref actionValue);
					}
					if (action == ImportAction.Replace)
					{
						insertCmd_OfDetail = TheModule.m_Prjappendrationdetail.Get_InsertCommand(detailRow);
						string tempSql = "delete from [dbo].[AppendRationDetail] where "+
							"AppendRationCode='{0}' and DetailCode='{1}'";
								tempSql = string.Format(tempSql, rowTemp[(int)PrjAppendrationCols.ColAppendRationCode].ToString().Replace("'", "''"),detailRow[(int)PrjAppendrationDetailCols.ColDetailCode].ToString().Replace("'", "''"));
								TheModule.ExecuteNonQuery(CommandType.Text,tempSql);
						ImportExportFunction.ImportRecord(insertCmd_OfDetail, null, null, ref ImportOption,ref actionValue);
					}
					if (action == ImportAction.New)
					{
						detailRow[(int)PrjAppendrationDetailCols.ColAppendRationCode] = (object)newGljCode;
						insertCmd_OfDetail = TheModule.m_Prjappendrationdetail.Get_InsertCommand(detailRow);
						ImportExportFunction.ImportRecord(insertCmd_OfDetail, null, null, ref ImportOption,ref actionValue);
					}
				}

				//[为数据库导入表日数据源接口传入数据,但同时删除源数据,传出时是新数据],因此基本需要保证dt.Tables[0]比dt.Tables[1]更加详细或相等
				foreach(System.Data.DataRow detailRow in selRows)
				{
					dt.Tables[1].Rows.Remove(detailRow);
				}
			}
			
			return true;
		}

	}
}
