/*
 * Loads, edits and saves the norm rows that belong to the price item selected in a parent grid,
 * using stored-procedure commands built per row and extra SQL run through TheModule. Adding rows
 * starts in OnAfterAddButtonClicked, which shows a selection dialog and sets up a temporary table
 * through resource SQL. MapC1Row2DataRow then sorts each saved row into lists by GljType, and
 * OnAfterInsertRow writes base, appended and sub-price details and may open change and replacement
 * dialogs. OnAfterBatchInserted then recalculates prices through TheDetail. curParentInfo, which
 * holds the parent PriceID and user name, is shared by these steps and must be set before rows are
 * mapped.
 */
using System;
using System.Data;
using System.Drawing;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using WaterCost.Ixtator;
using WaterCost.Ixtator.Dialog.DlgInsertDetail;
using Business.Static;
using Business.Function;
using System.Windows.Forms;
using System.Collections;
namespace Business.EngineePrice
{
	/// <summary>
	/// PrjPriceRation
	/// </summary>
	public class PrjPriceRation : PrjDataAccess
	{
		/// <summary>
		/// Set to false when the add dialog returns OK, and set back to true at the start of
		/// OnAfterBatchInserted.
		/// </summary>
		public bool FiredChildWhenSelChanded=true;
		/// <summary>
		/// Reset to false for each accepted add and set to true in ReplaceRetionGlj when the change
		/// dialog is shown. OnAfterBatchInserted reads it to decide whether formulas are re-run for
		/// the new rows.
		/// </summary>
		public bool ISChangeRation = false;
		/// <summary>
		/// Must be assigned before rows are deleted, batch-inserted or edited, because those
		/// handlers call it without a null check.
		/// </summary>
		public PrjRationDetail TheDetail =null;

		//开始插入定额标识
		private object[] curParentInfo=null;
		/// <summary>
		/// These three lists are created fresh only when the add dialog returns OK.
		/// MapC1Row2DataRow adds to them, so mapping before an accepted add would hit a null list.
		/// </summary>
		private ArrayList InsertedBaseRationRows=null;
		private ArrayList InsertedAppendRationRows=null;
		private ArrayList InsertedSubpriceRows=null;
		/// <summary>
		/// Keys are the RationCode values of sub-price rows whose grid UserData was boolean true.
		/// It is cleared on every press of the add button, and InsertSubPriceDetail uses it to
		/// choose between linking and copying.
		/// </summary>
		private Hashtable linkedRationTable=new Hashtable();

		public override int DataColFrozen{get{return 5;}}
		public PrjPriceRation()
		{
			// One caption per column, separated by '|', giving 17 columns.
			GridCaption="PriceID|RationID|AllowEdit|编号|名称|Spell|单位|数量|Amount|ManualNum|MaterialNum|MachineNum|Note|子单价|RationSort|GljType|LinkCount";
			m_ColIdex= new ColIdexs();
			// Rows are identified by the RationID column.
			m_ColIdex.ID = PrjPriceRationCols.RationID;
		}
		#region Branch New Methods
		/// <summary>
		/// Each of the four command builders creates a stored-procedure command on m_Connection and
		/// adds every parameter that ParameterDefine derives from the given row.
		/// </summary>
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand cmd= new SqlCommand();
			cmd.Connection=m_Connection;
			cmd.CommandType= CommandType.StoredProcedure;
			cmd.CommandText="GS_ProjRation_Select";
			SqlParameter[] prams=ParameterDefine.get_SELECT_PriceRation(row);
			for(int i=0;i<prams.Length;i++)
				cmd.Parameters.Add(prams[i]);
			return cmd;
		}
		public override SqlCommand Get_InsertCommand(object row)
		{
			SqlCommand cmd= new SqlCommand();
			cmd.Connection=m_Connection;
			cmd.CommandType= CommandType.StoredProcedure;
			cmd.CommandText="GS_ProjRation_Insert";
			SqlParameter[] prams=ParameterDefine.get_INSERT_PriceRation(row);
			for(int i=0;i<prams.Length;i++)
				cmd.Parameters.Add(prams[i]);
			return cmd;
		}
		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand cmd= new SqlCommand();
			cmd.Connection=m_Connection;
			cmd.CommandType= CommandType.StoredProcedure;
			cmd.CommandText="GS_ProjRation_Update";
			SqlParameter[] prams=ParameterDefine.get_UPDATE_PriceRation(row);
			for(int i=0;i<prams.Length;i++)
				cmd.Parameters.Add(prams[i]);
			return cmd;
		}
		public override SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand cmd= new SqlCommand();
			cmd.Connection=m_Connection;
			cmd.CommandType= CommandType.StoredProcedure;
			cmd.CommandText="GS_ProjRation_Delete";
			SqlParameter[] prams=ParameterDefine.get_DELETE_PriceRation(row);
			for(int i=0;i<prams.Length;i++)
				cmd.Parameters.Add(prams[i]);
			return cmd;
		}
		#endregion

		#region New/Save/Delete

		/// <summary>
		/// Reads the parent's current row and returns {PriceID, user name}. The user name is
		/// UserName when the row's allowEdit cell is true and "" otherwise. The result is also
		/// cached in curParentInfo.
		/// </summary>
		private object[] getParentInfo(BaseGrid grid)
		{
			try
			{
				int allowEditCol = grid.Cols.Fixed + PrjPriceCols.allowEdit;
				int priceIdCol = grid.Cols.Fixed + PrjPriceCols.PriceID;
				string  userName = (bool)grid[grid.Row,allowEditCol]?UserName:"";
				object objPriceId = grid[grid.Row, priceIdCol];
				object[] pi= new object[]{objPriceId,userName};
				this.curParentInfo = pi;
				return pi;
			}
			catch(Exception e)
			{
				// Any failure, such as a non-bool allowEdit cell, returns null and leaves the
				// previous curParentInfo in place.
				return null;
			}
		}

		//是不是否允许编辑
		private bool IsParentAllowEdit(BaseGrid parentGrid)
		{
			//父表可编辑判定
			int allowEditCol = parentGrid.Cols.Fixed + PrjPriceCols.allowEdit;
			// The unboxing cast throws if the cell is null or not a bool.
			bool allowEdit = (bool)parentGrid[parentGrid.Row,allowEditCol];
			return allowEdit;
		}
		//渲染列
		public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
		{
			// Fixed rows and rows past the end are left to default drawing.
			if(e.Row<grid.Rows.Fixed || e.Row>=grid.Rows.Count)
				return;
			try
			{
				// The column just left of the first data column acts as the row header. Rows that
				// cannot be edited get resource image 3 there.
				int titleFixed = grid.Cols.Fixed - 1;
				if(e.Col == titleFixed)
				{
					if(e.Row>=grid.Rows.Fixed)
						if(!(bool)grid[e.Row,grid.Cols.Fixed+PrjPriceRationCols.AllowEdit])
							e.Image = (Image)Business.ResourceMange.Images[3];
				}
				// The formula column is drawn with the Amount value, so the user sees the computed
				// amount while the cell itself keeps the formula.
				if(e.Col == grid.Cols.Fixed + PrjPriceRationCols.ChangeFormula)
					e.Text=grid[e.Row,grid.Cols.Fixed + PrjPriceRationCols.Amount].ToString();
			}
			catch (System.Exception ee)
			{
				// On failure the grid is reloaded with no parent info, and the header image is
				// still set before the error is reported.
				TheGrid.UpdateData(true,null,null);
				e.Image = (Image)Business.ResourceMange.Images[3];
				ExceptionFinction.HandleOtherExption(ee,this);
			}
		}
		//开始编辑
		public override void OnBeforeEdit(WaterCost.Ixtator.BaseGrid grid, RowColEventArgs e)
		{
			int titleFixed = grid.Cols.Fixed - 1;
			if(e.Row<grid.Rows.Fixed || e.Row>=grid.Rows.Count || e.Col<grid.ColFixed || e.Col>= grid.Cols.Count)
				return;
			// A row that is not editable blocks edits in every column.
			if(!(bool)grid[e.Row,grid.Cols.Fixed+PrjPriceRationCols.AllowEdit])
				e.Cancel=true;
			else
			{
			 // This is the position relative to the first data column. For example, with
			 // Cols.Fixed 1 and e.Col 9, it is 8.
			 int colPhysicID = e.Col-grid.Cols.Fixed;
				// Only these six columns accept edits. Every other column is cancelled.
				if(colPhysicID!=PrjPriceRationCols.MachineNum
					&& colPhysicID!=PrjPriceRationCols.ManualNum
					&& colPhysicID!=PrjPriceRationCols.MaterialNum
					&& colPhysicID!=PrjPriceRationCols.Amount
					&& colPhysicID!=PrjPriceRationCols.SubPrice
					&& colPhysicID!=PrjPriceRationCols.ChangeFormula
					)
					e.Cancel=true;
			}
		}


		/// <summary>
		/// Setting Row to -1 and then back changes the selection twice, so selection-change
		/// handling runs again for the same row.
		/// </summary>
		public override void OnParentGrid_AfterEdit(BaseGrid parentGrid, BaseGrid theGrid, RowColEventArgs e)
		{
			int currRow= parentGrid.Row;
			parentGrid.Row=-1;//起到刷新作用
			parentGrid.Row=currRow;
		}
		public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
		{
			if(grid==null)
				return;
			if(grid.Row <grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
				return;
			// pi may be null if the parent cells could not be read. The reload then runs with no
			// parent info.
			object[] pi = this.getParentInfo(grid);
			TheGrid.UpdateData(true,pi,null);
		}
		/// <summary>
		/// Whether a row can be deleted depends on the parent row's allowEdit flag, not on the
		/// child row.
		/// </summary>
		public override void OnBeforeDelete(WaterCost.Ixtator.BaseGrid grid, int row, ref bool canDelete)
		{
			bool allowEdit = IsParentAllowEdit(grid.ParentGrid);
			canDelete=allowEdit;
		}
		//删除行动作
		public override void OnAfterDeleteRows(WaterCost.Ixtator.BaseGrid grid, int row)
		{
			base.OnAfterDeleteRows (grid, row);
			// After the base class removes the rows, the price for the parent's current row is
			// recalculated.
			TheDetail.CalcluteEngineePrice(TheGrid.ParentGrid.Row);
		}

		//当弹出增加窗口动作
		public override System.Data.DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd,ref string GljCode)
		{
			DlgInsertDetail dlg=null;
			try
			{
				// Cleared on every add attempt, even one that is later cancelled or refused.
				linkedRationTable.Clear();
				// batchAdd is set to true even when null is returned.
				batchAdd=true;
				if(!IsParentAllowEdit(grid.ParentGrid))
					return null;
				// The code from the parent's current row is passed back by ref and used to filter
				// the dialog.
				GljCode = grid.ParentGrid[grid.ParentGrid.Row,grid.ParentGrid.Cols.Fixed+PrjMachine.PrjMachineMainCols.ColGLjCode].ToString();
				if(dlg==null)
				{
					// The dialog is a shared instance, so its pages, sort and filters are set
					// again before each showing.
					dlg=DlgInsertDetail.TheDialog;
					dlg.PageVisible=ShowPageFlag.FoundationRation|ShowPageFlag.AppendRation|ShowPageFlag.SubPrice;
					dlg.Name="定额";
					dlg.RationSort=this.TheGlobalRationSort;
					StructForSelect sf= new StructForSelect();
					sf.gljCode=GljCode;
					sf.selfTableGlJcode="gljcode";
					sf.ISZero=0;
					sf.ISLike=1;
					sf.TableName="PriceMachineDetail";
					sf.SelectType=1;
					sf.TableColGlj="detailcode";
					sf.SelWhere=null;
					dlg.SelectFlag=sf;
					if(dlg.TheModule==null)
						dlg.TheModule=this.TheModule;

					StructSelectedColsFilter cf= new StructSelectedColsFilter();
					cf.ShowEdrl=false;
					cf.ShowType=false;
					cf.ShowPrice=false;
					dlg.SelectedColsFilter=cf;
				}
				dlg.ShowDialog();
			   
				if(dlg.DialogResult==DialogResult.OK)
				{
					Application.DoEvents();
					//必须进行以下操作
					int currRow= grid.ParentGrid.Row;
					grid.ParentGrid.Row=-1;
					grid.ParentGrid.Row=currRow;

					ISChangeRation=false;
					InsertedBaseRationRows = new ArrayList();
					InsertedAppendRationRows=new ArrayList();
					InsertedSubpriceRows= new ArrayList();
					try
					{
						// A failure here is only reported, and the create statement still runs
						// afterwards.
						TheModule.ExecuteNonQuery(CommandType.Text,VbLibrary.Resource.Items["DELETE_BASERATION_TEMP_TABLE"]);
					}
					catch(Exception e)
					{
						ExceptionFinction.HandleOtherExption(e);
					}

					string sql = VbLibrary.Resource.Items["CREATE_BASERATION_TEMP_TABLE"];

					// A failure here is caught by the outer handler, and the method returns null.
					TheModule.ExecuteNonQuery(CommandType.Text,sql);
					FiredChildWhenSelChanded=false;
					// Returns the selected rows. The method returns null on cancel, on a parent
					// row that cannot be edited, or on any error.
					return dlg.TheSelectedTable;
				}
			}
			catch(Exception e)
			{
				ExceptionFinction.HandleOtherExption(e);
			}
			return null;
		}

		//每行要保存的数据参数化
		public override void MapCustRow2C1Row(ref C1.Win.C1FlexGrid.Row gridRow,int colFixed,DataRow _row)
		{
			// Copies one row of the dialog's selection into a new grid row. New rows are always
			// editable, have all three coefficients at 1, an empty memo and SubPrice false. The
			// formula starts as the quantity so that formula and amount agree. If curParentInfo is
			// null, reading PriceID throws, and the error is reported with the row only partly
			// filled.
			try
			{
				gridRow[colFixed+PrjPriceRationCols.AllowEdit] = true;
				gridRow[colFixed+PrjPriceRationCols.PriceID]= this.curParentInfo[0];
				gridRow[colFixed+PrjPriceRationCols.RationCode] = _row["代号"];
				gridRow[colFixed+PrjPriceRationCols.Name]= _row["名称"];
				gridRow[colFixed+PrjPriceRationCols.Unit] = _row["单位"];
				gridRow[colFixed+PrjPriceRationCols.Amount]     = _row["数量"];
				gridRow[colFixed+PrjPriceRationCols.ManualNum] = 1;
				gridRow[colFixed+PrjPriceRationCols.MaterialNum] = 1;
				gridRow[colFixed+PrjPriceRationCols.MachineNum] = 1;
				gridRow[colFixed+PrjPriceRationCols.Memo] = "";
                gridRow[colFixed + PrjPriceRationCols.SubPrice] = false;
				gridRow[colFixed+PrjPriceRationCols.ChangeFormula] = _row["数量"];
				gridRow[colFixed+PrjPriceRationCols.RationSort]= _row["parentGljCode"];
				gridRow[colFixed+PrjPriceRationCols.GljType]= _row["GljType"];
				((RowCol)gridRow).UserData = _row["UserData"];
			}
			catch(Exception e)
			{
				ExceptionFinction.HandleOtherExption(e);
			}
		}
		//从数据库映射数据
		public override void MapC1Row2DataRow(C1.Win.C1FlexGrid.Row _C1Row, DataRow _DataRow, int colFixed)
		{
			base.MapC1Row2DataRow (_C1Row, _DataRow,colFixed);
			object unit = _DataRow[PrjPriceRationCols.Unit];
			object currUnit = TheGrid.ParentGrid[TheGrid.ParentGrid.Row,TheGrid.ParentGrid.ColFixed+PrjPriceCols.Unit];
			// The parent's unit is filled only when it is empty or blank. For example, an empty
			// parent unit takes the first saved row's unit "m3", and later rows leave it
			// unchanged.
			if(currUnit == null || currUnit.ToString().Trim().Length<=0)
				TheGrid.ParentGrid[TheGrid.ParentGrid.Row,TheGrid.ParentGrid.ColFixed+PrjPriceCols.Unit] =unit;

			// Throws if GljType is null or not an integer.
			int gljtype=int.Parse(_DataRow["GljType"].ToString());

			// Each row goes into at most one list by its GljType. A row whose type matches none of
			// the three is in no list.
			if((int)Business.Static.GljType.BaseRation == gljtype)
				this.InsertedBaseRationRows.Add(_DataRow);

			if((int)Business.Static.GljType.Append  == gljtype)
				this.InsertedAppendRationRows.Add(_DataRow);

			if((int)Business.Static.GljType.SubPrice == gljtype)
			{
				// Only a boolean true UserData marks the code as linked. Any other value falls
				// through to the copy path in InsertSubPriceDetail.
				if(((RowCol)_C1Row).UserData!=null && ((RowCol)_C1Row).UserData is bool && (bool)((RowCol)_C1Row).UserData)					
					this.linkedRationTable[_DataRow[PrjPriceRationCols.RationCode]]=true;
				
				this.InsertedSubpriceRows.Add(_DataRow);
			}
		}
		public override void OnAfterInsertRow(BaseGrid grid, DataRow row)
		{
			try
			{
				// Base detail and any replacement run first. Appended and sub-price details are
				// then written for the rows gathered so far, and the lists are cleared so the next
				// insert does not process these rows again.
				this.ReplaceRetionGlj(row);
				
				this.InsertAppendRationDetail(this.InsertedAppendRationRows);
				this.InsertSubPriceDetail(this.InsertedSubpriceRows);
				this.InsertedAppendRationRows.Clear();
				this.InsertedSubpriceRows.Clear();

				#region 遍历sql，插入章节名称到施工方案列
				string sql = "SELECT a.Content FROM {0}..FoundationRationChapter a INNER JOIN {0}..FoundationRation b ON a.TreeID = b.TreeID WHERE (b.RationCode = '{1}')";
				object rationCode = row[PrjPriceRationCols.RationCode];
				// {0} is the database name and {1} is the ration code with single quotes doubled.
				sql = string.Format(sql,"GsFoundation", Convert.ToString(rationCode).Replace("'","''"));
				// If no chapter is found, chapName is null and the ToString below throws, which is
				// reported through HandleBaseGridExption.
				object chapName = TheModule.ExecuteScalar(CommandType.Text,sql);
				BaseGrid parentGrid = grid.ParentGrid;
				string oldChaperName = parentGrid[parentGrid.Row,parentGrid.ColFixed+PrjPriceCols.ConstructPlan].ToString();
				// The chapter text is appended with no separator, and only if it is not already
				// present. For example, old "A" and chapter "B" give "AB", while old "AB" stays
				// "AB".
				if(oldChaperName.IndexOf(chapName.ToString())<0)
				{
					// The same text is mirrored into the TextBox held in TheGrid.UserData4.
					parentGrid[parentGrid.Row,parentGrid.ColFixed+PrjPriceCols.ConstructPlan,true] = oldChaperName + chapName.ToString();
					((TextBox)TheGrid.UserData4).Text = oldChaperName + chapName.ToString();
				}
				#endregion s
			}
			catch(System.Exception e)
			{
				ExceptionFinction.HandleBaseGridExption(grid,e);
			}
		}

		public override void OnAfterBatchInserted(BaseGrid grid, DataRowCollection custRows)
		{
			// Read before anything else. It needs curParentInfo to have been set during this
			// batch.
			object priceId = this.curParentInfo[0];
			FiredChildWhenSelChanded=true;
			// Each norm inserted now has its adjusted formulas evaluated first; detail prices are
			// then recomputed in the database before the item price is recalculated. The last row
			// is then selected.
			if(ISChangeRation)
				for(int r=grid.Rows.Count-custRows.Count;r<grid.Rows.Count;r++)
				{
					// The new rows are the last custRows.Count rows. For example, with 10 rows and
					// 3 inserted, r runs 7, 8, 9. Setting Row to -1 and then back makes each one
					// the current row before its formulas are updated.
					grid.Row=-1;
					grid.Row=r;
					TheDetail.updateformular();
				}
			SqlParameter[] param = new System.Data.SqlClient.SqlParameter[]{new SqlParameter("@PriceId",SqlDbType.Int,9,ParameterDirection.Input,false,0,0,"",DataRowVersion.Original,priceId)};
			TheModule.ExecuteNonQuery(CommandType.StoredProcedure,"GS_ProjRationDetail_UpdatePrice",param);
			TheDetail.CalcluteEngineePrice(TheGrid.ParentGrid.Row);
			// Ends with the last row selected, again resetting to -1 first so the selection change
			// fires.
			grid.Row=-1;
			grid.Row=grid.Rows.Count-1;
		}
		//插入附属定额
		public void InsertAppendRationDetail(ArrayList InsertedRows)
		{
			// Each appended norm gets its own stored-procedure call with its id and code. A
			// failure is reported and the loop moves on to the next row.
			for(int i=0;i<InsertedRows.Count;i++)
			{
				try
				{
					DataRow row = (DataRow)InsertedRows[i];
					object rationId = row[PrjPriceRationCols.RationID];
					object rationCode = row[PrjPriceRationCols.RationCode];
					SqlParameter[] param = new System.Data.SqlClient.SqlParameter[]{new SqlParameter("@RationId",SqlDbType.Int,9,ParameterDirection.Input,false,0,0,"",DataRowVersion.Original,rationId),new System.Data.SqlClient.SqlParameter("@RationCode",SqlDbType.NVarChar,20,ParameterDirection.Input,false,0,0,"",DataRowVersion.Original,rationCode)};
					
					TheModule.ExecuteNonQuery("dbo.GS_InsertRationDetail_Append",param);
				}
				catch(Exception e)
				{
					ExceptionFinction.HandleOtherExption(e);
				}
			}
		}		
		//插入子目
		public void InsertSubPriceDetail(ArrayList InsertedRows)
		{
			// For each sub-price row, finds the RationID of a ProjRation row with the same code
			// and SubPrice = 1. newID is null when there is none.
			for(int i=0;i<InsertedRows.Count;i++)
			{
				try
				{
					DataRow row = (DataRow)InsertedRows[i];
					object rationId = row[PrjPriceRationCols.RationID];
					object rationCode = row[PrjPriceRationCols.RationCode];
					string sql="";
					//执行调差，获取源定额，覆盖rationID
					sql="SELECT RationID FROM ProjRation WHERE (RationCode = '{0}') AND (SubPrice = 1)";
					sql = string.Format(sql,Convert.ToString(rationCode).Replace("'","''"));
					object newID= TheModule.ExecuteScalar(CommandType.Text,sql);
					// For a linked code, the ProjRation record of the new row is deleted. The
					// price is then tied directly to the found ration, with formula 1 and amount
					// 1. A missing newID is stored as DBNull.
					if(this.linkedRationTable[rationCode]!=null)
					{
						sql = "delete FROM ProjRation WHERE RationID=@RationID";
						SqlParameter[] delParam = new SqlParameter[]{
							new SqlParameter("@RationID",rationId)
						};
						TheModule.ExecuteNonQuery(CommandType.Text,sql,delParam);

						sql="INSERT INTO ProjPriceAndRation (PriceID, RationID, ChangeFormula, Amount) VALUES (@PriceID, @RationID, 1, 1)";
						SqlParameter[] insParam = new SqlParameter[]{
							new SqlParameter("@PriceID",row[PrjPriceRationCols.PriceID]),
							new SqlParameter("@RationID",newID ?? (object)DBNull.Value)
						};
						TheModule.ExecuteNonQuery(CommandType.Text,sql,insParam);
						continue;
					}
					// For an unlinked code, the procedure receives the new row's id and the found
					// id, so the detail is taken from the existing sub-price ration.
					SqlParameter[] param = new System.Data.SqlClient.SqlParameter[]{
																					   new SqlParameter("@NewRationId",SqlDbType.Int,9,ParameterDirection.Input,false,0,0,"",DataRowVersion.Original,rationId),
																					   new SqlParameter("@FromRationId",SqlDbType.NVarChar,20,ParameterDirection.Input,false,0,0,"",DataRowVersion.Original,newID)
																				   };
					TheModule.ExecuteNonQuery("dbo.GS_InsertRationDetail_SubPrice",param);
				}
				catch(Exception e)
				{
					ExceptionFinction.HandleOtherExption(e);
				}
			}
		}
		//替换定额
		private void ReplaceRetionGlj(DataRow row)
		{
			// Works in two phases. First it writes the base detail for the inserted row, with an
			// optional change dialog. Then it offers the replacement dialog. A failure in the
			// first phase is reported, and the second phase still runs.
			if(curParentInfo==null)
				return;
			 
			string sql= null ;

#region 默认分类替换
			try
			{
			    
				Object defaultSortId = TheGlobalRationSort.ID ;

				sql=VbLibrary.Resource.Items["INSERT_BASERATION_NEED_REPLACE"];
				DataRow  curParentRowInfo= row; 
				object parentPriceId =curParentInfo[0];
				object RationId= curParentRowInfo[PrjPriceRationCols.RationID];
				object RationCode= curParentRowInfo[PrjPriceRationCols.RationCode];
				object RationSort = curParentRowInfo[PrjPriceRationCols.RationSort];
				// Sorts are compared as trimmed strings. For example, id 3 and RationSort "3 "
				// match and take the stored-procedure path, while any other sort uses the
				// formatted resource SQL below.
				if(RationSort.ToString().Trim().Equals(defaultSortId.ToString().Trim()))
				{
					SqlParameter[] param = new System.Data.SqlClient.SqlParameter[]{
																					   new SqlParameter("@RationId",SqlDbType.Int,9,ParameterDirection.Input,false,0,0,"",DataRowVersion.Original,RationId),
																					   new SqlParameter("@RationSort",SqlDbType.Int,9,ParameterDirection.Input,false,0,0,"",DataRowVersion.Original,defaultSortId),
																					   new SqlParameter("@RationCode",SqlDbType.NVarChar,20,ParameterDirection.Input,false,0,0,"",DataRowVersion.Original,RationCode)
																				   };
					TheModule.ExecuteNonQuery("dbo.GS_InsertRationDetail_Base",param);



					// The change dialog opens only for codes that isShow finds inside a change
					// range.
					if(isShow(RationCode.ToString()))
					{
						ISChangeRation=true;
						Business.Dialog.DlgInsertDetail.DlgRationChangeAction dlg=new Business.Dialog.DlgInsertDetail.DlgRationChangeAction();
						dlg.RationCode = RationCode.ToString();
						dlg.TheModule=this.TheModule;
						dlg.ShowDialog();
						// Entries of -1 are skipped. Every other way id is recorded against this
						// ration and the default sort.
						int[] id= dlg.getwayID;
						for(int i=0;i<id.Length;i++)
						{
							if(id[i]==-1)
								continue;
							SqlParameter[] param1 = new System.Data.SqlClient.SqlParameter[]{
							   new SqlParameter("@rationid",SqlDbType.Int,9,ParameterDirection.Input,false,0,0,"",DataRowVersion.Original,RationId),
							   new SqlParameter("@rationsort",SqlDbType.Int,9,ParameterDirection.Input,false,0,0,"",DataRowVersion.Original,defaultSortId),
							   new SqlParameter("@changewayid",SqlDbType.Int,9,ParameterDirection.Input,false,0,0,"",DataRowVersion.Original,id[i])
													 };
							TheModule.ExecuteNonQuery(CommandType.StoredProcedure,"dbo.GS_000RationChange_insertNo",param1);
							

						}
						string sql1=dlg.getSQL;
						// getSQL holds statements separated by '|'. Blank parts are skipped, and
						// _BBB_ is replaced by the ration id. For example, "A| |B" runs A and then
						// B.
						string[] s=sql1.Split('|');
						for(int j=0;j<s.Length;j++)
						{
							try
							{
								if(s[j].Trim().Equals(""))
									continue;
								string sqlc1=s[j].Replace("_BBB_",RationId.ToString());

								// Each statement's failure is swallowed, so one bad statement does
								// not stop the rest.
								TheModule.ExecuteNonQuery(CommandType.Text,sqlc1);
							}
							catch
							{

							}
						}
						dlg.Close();
					}
					

				}
				else
				{
					// The resource SQL takes the ration id, its sort and the quote-escaped code as
					// placeholders {0}, {1} and {2}.
					sql=string.Format(sql, RationId, RationSort, Convert.ToString(RationCode).Replace("'","''"));
					TheModule.ExecuteNonQuery(CommandType.Text,sql);
				}
			}
			catch(Exception e)
			{
				ExceptionFinction.HandleOtherExption(e);
			}
#endregion
#region 默认分类替换
		// The replacement candidates for the global sort are loaded into the dialog's grid.
		try{
		  DataSet ds= null;
		 
		  SqlParameter[] param = new System.Data.SqlClient.SqlParameter[]{
  																			 new SqlParameter("@RationSort",SqlDbType.Int,9,ParameterDirection.Input,false,0,0,"",DataRowVersion.Original,	TheGlobalRationSort.ID)
																	   };
		  try
		  {
			  ds = TheModule.ExecuteDataset("GS_Replace_GetNeedReplace",param);
		  }
		  catch(Exception ex)
		  {
			  ExceptionFinction.HandleOtherExption(ex);
		  }

		  Business.Dialog.DlgInsertDetail.DlgRationReplace dlg = new Business.Dialog.DlgInsertDetail.DlgRationReplace();
		  Business.Dialog.DlgInsertDetail.PrjRationReplace pd = new Business.Dialog.DlgInsertDetail.PrjRationReplace();
		  pd.TheModule=TheModule;
		  dlg.m_GridMain.InitialBaseGrid(null,pd);
		  dlg.m_GridMain.GridName="定额替换";
		  dlg.m_GridMain.UpdateData(true,this.TheGlobalRationSort.ID,null);
		  dlg.m_GridMain.BindData(null);
		  // The dialog is shown only when the grid loaded at least one candidate. With zero rows
		  // nothing happens.
		  if(pd.m_DataSet.Tables[0].Rows.Count>0)
		  {
			  dlg.ShowDialog();
			  if(DialogResult.OK == dlg.DialogResult)
				  this.SaveRationAll(dlg);
		  };
		}
		catch(Exception e)
		{
			ExceptionFinction.HandleOtherExption(e);
		}
#endregion
		}
		#region 替换定额子程序
		private void SaveRationAll(Business.Dialog.DlgInsertDetail.DlgRationReplace replaceDlg )
		{
			// Works on #T. Rows with a blank new code are dropped from the dialog table. Every
			// other row rewrites the matching #T entries to the new code, unit and type, and
			// multiplies Amount by Number. For example, Amount 2 and Number 1.5 give 3.
			DataTable table = replaceDlg.m_GridMain.PrjDataAccess.m_DataSet.Tables[0];
			object RationSort = this.TheGlobalRationSort.ID;
			
			string sql=null;
			for(int i=0;i<table.Rows.Count;i++)
			{
				DataRow row= table.Rows[i];
				object oldRationSort = row["RationSort"];
				object oldDetailCode= row["GljCode"];
				object newDetailCode  = row["GljCodeNew"];
				object num = row["Number"];
				if( newDetailCode==null || newDetailCode.ToString().Trim().Length==0)
				{
				 
					table.Rows.Remove(row);
					// Removing a row shifts the later rows down, so the same index is checked
					// again. For example, after removing row 2, the old row 3 is read as row 2.
					i--;
				}
				else
				{
					object newUnit= row["UnitNew"];
					object GljSort = row["GljSort"];

					sql="update #T set RationSort=@RationSort,DetailCode=@DetailCode,Unit=@Unit,Amount=Amount*@Number,GljType=@GljType where RationSort=@OldRationSort and DetailCode=@OldDetailCode";
					SqlParameter[] param = new SqlParameter[]{
						new SqlParameter("@RationSort",RationSort),
						new SqlParameter("@DetailCode",newDetailCode),
						new SqlParameter("@Unit",newUnit),
						new SqlParameter("@Number",num),
						new SqlParameter("@GljType",GljSort),
						new SqlParameter("@OldRationSort",oldRationSort),
						new SqlParameter("@OldDetailCode",oldDetailCode)
					};
					TheModule.ExecuteNonQuery(CommandType.Text,sql,param);
				}
			}

			// Entries whose code is found in either lookup table are moved to the current sort.
			// The next statement then deletes every entry still in another sort.
			sql = @"UPDATE #T SET RationSort = {0} WHERE DetailCode IN (SELECT GljCode FROM GsFoundation..GljMaterial  Union SELECT GljCode FROM GsFoundation..GljConst ) ";
			sql = string.Format(sql,RationSort);
			
			TheModule.ExecuteNonQuery(CommandType.Text,sql);
			sql="delete #T where RationSort<>{0}";
			sql= string.Format(sql,RationSort);
			TheModule.ExecuteNonQuery(CommandType.Text,sql);
			sql="dbo.GS_InsertRationDetail_Replaced";
			// The procedure runs as a text batch with no parameters.
			TheModule.ExecuteNonQuery(CommandType.Text,sql);

			// When saving is checked, each remaining mapping is stored for later use. Rows with a
			// blank new code were removed above and are not saved.
			if(replaceDlg.checkBoxSave.Checked)
			{
				foreach(System.Data.DataRow newrow in table.Rows)
				{
					sql= "GsFoundation..PR_GljReplace_Update @OldRationSort, @RationSort, @GljCode, @GljCodeNew, @Number";
					SqlParameter[] param = new SqlParameter[]{
						new SqlParameter("@OldRationSort",newrow["RationSort"]),
						new SqlParameter("@RationSort",RationSort),
						new SqlParameter("@GljCode",newrow["GljCode"]),
						new SqlParameter("@GljCodeNew",newrow["GljCodeNew"]),
						new SqlParameter("@Number",newrow["Number"])
					};
					TheModule.ExecuteNonQuery(CommandType.Text, sql, param);
				}
			}
		}
		#endregion

		//更改定额和数量
		public override void AfterEdit(WaterCost.Ixtator.BaseGrid grid, RowColEventArgs e)
		{
			if(grid==null)
				return;
			// An edit to the formula column is evaluated into Amount. If evaluation fails, the
			// formula cell is set back to the current Amount.
			if(e.Col == grid.ColFixed + PrjPriceRationCols.ChangeFormula)
			{
				string express ;
				try
				{
					express=grid[e.Row,grid.ColFixed + PrjPriceRationCols.ChangeFormula].ToString();
					grid[e.Row,grid.ColFixed + PrjPriceRationCols.Amount,true]= CustomFormula.CalcluteNormalExpress.Calclute(express);
				}
				catch(Exception exp)
				{
					grid[e.Row,e.Col,true]=grid[e.Row,grid.ColFixed + PrjPriceRationCols.Amount];
				}
			}

			BaseGrid theparent=TheDetail.TheGrid;

			// Every edit, in any column, recalculates the price of the parent's current row.
			TheDetail.CalcluteEngineePrice(TheGrid.ParentGrid.Row);
		}
		#endregion
		/// <summary>
		/// Counts RationChangeRange rows whose rationcode1..rationcode2 range includes the code,
		/// compared inclusively as strings. It returns true for one or more matches. A null code is
		/// compared as an empty string, and the result is converted with 0 as the fallback.
		/// </summary>
		public bool isShow(string RationCode)
		{
			string code = RationCode==null?null:RationCode.Replace("'","''");
			string sql="select count(*) from gsfoundation.dbo.RationChangeRange " +
				" where  rationcode1<='"+code +"'" +
				"  and rationcode2 >='"+code +"'";
			object obj=TheModule.ExecuteScalar(CommandType.Text,sql);
			int count= CommonCSharp.Function.ToInt(obj,0);
			return count>0;


		}
	}
}
