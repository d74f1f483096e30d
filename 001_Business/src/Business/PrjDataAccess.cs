/*
 * Base for objects that bind one grid to the database: a subclass supplies select, insert, update
 * and delete commands, and UpdateData either fills the first table of _set with the select command
 * or saves a single row through _UpdateRow, which picks a command by the row's state or by a given
 * action. Every command runs on the connection of TheModule, which must be set before any database
 * call and cannot be replaced once set. A single adapter holds whichever command the last call
 * assigned. The grid and tree hooks are empty here so that a subclass overrides only what it
 * needs; DoAfterEdit, OnAfterInsertRow, OnAfterParentDataBind and UpdateCommandsStatus have
 * default behaviour.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using System.Text;
using System.Windows.Forms;


using WaterCost.Ixtator;
using VbLibrary;
using VbLibrary.DataLayer;

using Business.Static;
using Business.Function;
using Business.PrjManage;

namespace Business
{
	/// <summary>
	/// PrjDataAccess 标段级数据访问基础类.
	/// </summary>
	/// 
	public class PrjDataAccess
	{
		public object _UserData;
		public object _UserData2;
		public object _UserData3;
        public object _UserData4;

		public System.Data.DataTable TheDataTable
		{
			get{
				// Null while _set holds no table, such as before the first select; after
				// UpdateData's select it is the table named first.
				try
				{
					return _set.Tables[0];
				}
				catch (System.Exception)
				{
					return null;
				}					
			}
		}
		public ColIdexs m_ColIdex = null;
		/// <summary>
		/// Default of 0; PrjAppendration returns 1.
		/// </summary>
		public virtual int DataColFrozen
		{
			get{
				return 0;}}
		/// <summary>
		/// Pipe-separated headers; MapC1Row2DataRow assumes the data columns follow the same order.
		/// </summary>
		public virtual string GridCaption{get{return _GridCaption;}set{_GridCaption = value;}}
		public virtual bool DisplayLimitPrice{set{}}
		private string _GridCaption = "";

		public bool AutoSave = false;
		/// <summary>
		/// One adapter serves both selects and saves: each call assigns the command it needs and
		/// disposes of it after use.
		/// </summary>
		protected SqlDataAdapter _Adapter;
		protected System.Data.DataSet _set = new DataSet();
		public BaseGrid TheGrid = null;


		public PrjManage.PrjProperty ModuleProperty
		{
			get{
				return TheModule.m_PrjProperty;}
		}

		private PrjModule _theModule = null;
		public virtual PrjModule TheModule
		{
			get{return _theModule;}
			set{
				// Only the first non-null module takes effect and later assignments are ignored,
				// so the object is added to TheDataAccessList once. Assigning null first still
				// leaves room for a later module.
				if (_theModule!=null) return;
				_theModule= value;
				if (value!=null) value.TheDataAccessList.Add(this);
			}
		}
		public  WaterCost.Ixtator.FormItem TheItemForm
		{
			get{
				if (TheModule==null)
					return null;
				else
					return TheModule.TheItemForm;
			}
		}
		/// <summary>
		/// 全局定额类别
		/// </summary>	
		private CRationSort _RationSort = null;
		public CRationSort TheGlobalRationSort
		{
			get{
				// Cached after the first success. With no ItemSetup row, or a NULL name from the
				// left join, the reader's Get calls throw; the handler is then called, null is
				// returned, and the next call queries again.
				if (_RationSort!=null) return _RationSort;
				SqlDataReader reader=null;
				try
				{
					string strSql = "select top 1 a.rationsort,b.name from dbo.ItemSetup a left join GsFoundation.. FoundationRationSort b on a.rationsort=b.rationsort";
					reader = SqlHelper.ExecuteReader(m_Connection, CommandType.Text,strSql);
					reader.Read();
					_RationSort = new CRationSort(reader.GetString(1),reader.GetInt32(0)) ;
					return _RationSort;
				}
				catch (System.Exception err)
				{
					
					ExceptionFinction.HandleOtherExption(err, null);
				}
				finally
				{
					if(reader!=null) reader.Close();
				}
				return null;
				
			}
		}

		public string UserName
		{
			get{
				return FoundationConnstr.UserName.Trim();}
		}

		public SqlDataAdapter m_DataAdapter{get{return _Adapter;}}
		public DataSet m_DataSet{get{return _set;}}
		/// <summary>
		/// Dereferences TheModule, so a database call made before the module is set throws
		/// NullReferenceException.
		/// </summary>
		public SqlConnection m_Connection{get{return TheModule.Connection;}}
		/// <summary>
		/// First row of the first table; throws when that table is empty or absent.
		/// </summary>
		public System.Data.DataRow m_Row{get{return _set.Tables[0].Rows[0];}}


		public PrjDataAccess()
		{
			
			// Only the adapter is created here; the module, grid and data come from later
			// assignments and from UpdateData.
			_Adapter = new SqlDataAdapter();

		}

        
       
        
        #region 所有接口
		/// <summary>
		/// 从标段当前明细中获得选中行数据，并返回一个数据集.
		/// </summary>
		public virtual void CopyTo(ref object copyToData)
		{
			//全局数据集限制使用,标段级之间数据集复制可以使用
		}

		/// <summary>
		/// 粘贴数据集到当前数据库中.
		/// </summary>
		/// <param name="dt">数据集</param>
		public virtual void PasteFrom(System.Data.DataSet dt)
		{
			//全局数据集限制使用,标段级之间数据集复制可以使用,可以用来导入
		}

		/// <summary>
		/// 导入定额到该定额整理类型
		/// </summary>
		/// <param name="RationSort">指定的定额类别</param>
		/// <param name="VerInfo">指定向上版本</param>
		/// <param name="dt">传入数据无源的对应表</param>
		/// <param name="ImportOption">传入导入模式</param>
		/// <returns>导入是否完成</returns>
		public virtual bool ImportFile(int RationSort,int VerInfo,System.Data.DataSet dt,int ImportOption)
		{
			return false;
		}
		/// <summary>
		/// 导出定额,
		/// </summary>
		/// <param name="exportDb">导出的连接库(定额库)default=null</param>
		/// <returns>数据集第一个表包含PrjAppendrationCols,第二个表包含PrjAppendrationDetailCols</returns>
		public virtual System.Data.DataSet ExportFile(string exportDb)
		{
			return null;
		}

		/// <summary>
		/// 根据行状态或指定的动作保存Row到数据库.
		/// </summary>
		/// <param name="row">待保存的信息</param>
		/// <param name="action">指定的DataRowState,为空时取行的状态</param>
		/// <returns>返回所用命令的参数列表</returns>
		private System.Collections.IList _UpdateRow(DataRow row,object action)
		{
			// Modified uses Get_UpdateCommand, Added uses Get_InsertCommand and Deleted uses
			// Get_DeleteCommand; an Unchanged or Detached row with no action runs nothing and
			// returns an empty list. Parameters are collected before the command runs and, being
			// the same objects, carry any output values afterwards.
			try
			{
                if (row == null)
                    return null;
                
                System.Data.DataRowState rowState = row.RowState;
                try
                {
                    // An action that cannot be unboxed as a DataRowState, such as a string, is
                    // reported, and the row's own state is used instead.
                    if (action != null)
                        rowState = (System.Data.DataRowState)action;
                }
                catch (Exception err)
                {
                    ExceptionFinction.HandleOtherExption(err, null);
                    rowState = row.RowState;
                }

				IList paramlist = new ArrayList();
				DataRow[] v_rows = new DataRow[]{row};
				if (System.Data.DataRowState.Modified == rowState)
				{
					_Adapter.UpdateCommand = FitDecimals(Get_UpdateCommand(row));
					if (_Adapter.UpdateCommand!=null)
					{
						foreach(SqlParameter param in _Adapter.UpdateCommand.Parameters)
							paramlist.Add(param);
					}
					//Update
					if (_Adapter.UpdateCommand!=null)
						if (row.RowState==DataRowState.Modified)
						{
							// The adapter is used only when the row's real state matches, because
							// it skips rows in other states; a forced action on, for example, an
							// Unchanged row runs the command directly and leaves the row's state
							// alone.
							_Adapter.Update(v_rows);
                            v_rows[0].AcceptChanges();
						}
						else
							_Adapter.UpdateCommand.ExecuteNonQuery();
				
					_Adapter.UpdateCommand.Dispose();
				}//modified
				else
					if ((System.Data.DataRowState.Added)==rowState)
				{
					_Adapter.InsertCommand = FitDecimals(Get_InsertCommand(row));
					if (_Adapter.InsertCommand!= null)
					{
						foreach(SqlParameter param in _Adapter.InsertCommand.Parameters)
							paramlist.Add(param);
					}


					//Insert
					if (_Adapter.InsertCommand != null)
					{
						if (row.RowState == DataRowState.Added)
						{
							_Adapter.Update(v_rows);
                            v_rows[0].AcceptChanges();
						}
						else
							_Adapter.InsertCommand.ExecuteNonQuery();

						_Adapter.InsertCommand.Dispose();
					}
				}//added
				else
					if ((System.Data.DataRowState.Deleted)==rowState)
				{
					_Adapter.DeleteCommand = FitDecimals(Get_DeleteCommand(row));
					if (_Adapter.DeleteCommand!=null)
					{
						foreach(SqlParameter param in _Adapter.DeleteCommand.Parameters)
							paramlist.Add(param);
					}

					if (_Adapter.DeleteCommand!=null)
					{
						if (row.RowState == DataRowState.Deleted)
							_Adapter.Update(v_rows);
						else
							_Adapter.DeleteCommand.ExecuteNonQuery();

						// A Modified row saved with the Deleted action is also deleted and
						// accepted locally, so it leaves its table.
						if(v_rows[0].RowState == System.Data.DataRowState.Modified)
						{
							v_rows[0].Delete();
                            v_rows[0].AcceptChanges(); 
						}
						
						_Adapter.DeleteCommand.Dispose();
					}
				}
				return paramlist;
			}
			catch(Exception e)
			{
				
				
				// A database error whose message is exactly "used" means the record is still
				// referenced; the user is told, and the error is rethrown either way. Mono's
				// SqlException.Message repeats the text of its errors, so a single error is read
				// by itself.
				SqlException sqlError = e as SqlException;
				string message = sqlError != null && sqlError.Errors.Count == 1 ? sqlError.Errors[0].Message : e.Message;
				if (message.ToLower().Equals("used"))
					System.Windows.Forms.MessageBox.Show( "该记录在项目中已经被使用，无法删除!",
						"提示",MessageBoxButtons.OK,MessageBoxIcon.Information);
				throw e;
			}
			finally
			{
			}
		}

		/// <summary>
		/// Mono's SqlClient infers the precision of a decimal parameter declared with precision 0
		/// from its value and then refuses the value once padded to the declared scale (100 at
		/// scale 4); decimal parameters with a scale are given the largest precision instead.
		/// </summary>
		private static SqlCommand FitDecimals(SqlCommand cmd)
		{
			// Null commands pass through unchanged; decimal parameters with scale 0, and
			// parameters of other types, keep their precision.
			if (cmd != null)
				foreach (SqlParameter p in cmd.Parameters)
					if (p.SqlDbType == SqlDbType.Decimal && p.Scale > 0)
						p.Precision = 38;
			return cmd;
		}

		/// <summary>
		/// 根据结果集处理数据库数据;
		/// </summary>
		/// <param name="save">为真时保存para指定的行，否则进行查询</param>		
		/// <param name="para">save为真时:待保存的DataRow;
		/// 			save为假时:传给Get_SelectCommand的参数</param>
		/// <param name="action">保存时使用的DataRowState,为空时取行的状态</param>
		/// <returns>返回IList包含表的输出参数(para)</returns>
		public virtual System.Collections.IList UpdateData(bool save,System.Object para,System.Object action)
		{	
			try
			{
				Cursor.Current = Cursors.WaitCursor;
				// The connection stays locked for the whole call and is unlocked in finally, also
				// when a save returns early or a command throws.
				TheModule.LockConnection();

				System.Collections.IList collList = new System.Collections.ArrayList();
				if (save)
				{//以UpdateCommand进行更新
					if (para == null)
						return collList;
					DataRow currow = (DataRow)para;
					System.Collections.IList paramList = _UpdateRow(currow,action);
					// Only Output parameters are returned; InputOutput and ReturnValue parameters
					// are dropped.
					if (paramList !=null && paramList.Count>0)
					{
						foreach(SqlParameter param in paramList)
							if (ParameterDirection.Output == param.Direction)
							collList.Add(param);
					}
				}//if
				else
				{//以Select进行查询
					_Adapter.SelectCommand = Get_SelectCommand(para);
					// Every table is dropped before the fill, so TheDataTable becomes a new table
					// named first, and rows of the previous table no longer belong to it.
					_set.Tables.Clear();
					_Adapter.Fill(_set,"first");
					_Adapter.SelectCommand.Dispose();
                }//select
                return collList;
            }
            catch (System.Exception err)
            {
                throw err;
            }
            finally
            {
                TheModule.UnLockConnection();
                Cursor.Current = Cursors.Default;
            }
        }

        #endregion

        #region 虚事件
		//需要重载的表单内部定义的事件
		public virtual void OnParentGrid_SelChange(BaseGrid parendGrid,BaseGrid theGrid)
		{
		}
		public virtual void OnParentGrid_AfterEdit(BaseGrid parentGrid,BaseGrid theGrid,C1.Win.C1FlexGrid.RowColEventArgs e)
		{
		}
        #endregion

        #region 取得更新语句
        public void SetAllSqlCommand()
		{
		}
		//由于有子类继承，所以全部为虚
		public virtual SqlCommand Get_SelectCommand(object row)
		{
			// The base returns null, and Fill needs a select command, so a subclass that loads
			// data has to override it; _UpdateRow checks the other three for null before
			// collecting parameters.
			return null;
		}
		public virtual SqlCommand Get_InsertCommand(object row)
		{
			return null;
		}
		public virtual SqlCommand Get_DeleteCommand(object row)
		{
			return null;		
		}
		public virtual SqlCommand Get_UpdateCommand(object row)
		{
			return null;
		}
		#endregion

        #region 数据导入导出映射方法
        public virtual void MapC1Row2DataRow(C1.Win.C1FlexGrid.Row _C1Row,DataRow _DataRow,int colFixed)
		{
			if (_C1Row ==null || _DataRow == null)
				return;
			// Grid cell i+colFixed fills data column i, so with colFixed 1 grid column 3 fills
			// data column 2; a null cell leaves that data column unchanged.
			for (int i=0;i<_DataRow.ItemArray.Length;i++)
				//主意：后后台必须对应GRIDCAPTION的顺序
				if (_C1Row[i+colFixed]!=null)
					_DataRow[i] =  (_C1Row[i+colFixed]==null)?System.DBNull.Value:_C1Row[i+colFixed];
		}

		/// <summary>
		/// By default the new data row is filled from the grid row; an override that does not call
		/// base skips this mapping.
		/// </summary>
		public virtual void OnBeforeInsertFromUI(System.Data.DataRow dRow,C1.Win.C1FlexGrid.Row _gridRow,int colFixed,
			 C1.Win.C1FlexGrid.Row parentGridRow,int parentColFixed, object UserData)
		{
			//将界面上的属性传递。

			MapC1Row2DataRow(_gridRow,dRow,colFixed);
		}

        #endregion

        #region *************对Grid界面操作的回调方法*************
        public virtual void OnDrawOwnerCell(BaseGrid grid, C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e)
		{
		}

		public virtual void AfterEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
		{			
		}

		public void DoAfterEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			// Row Fixed-1 is the last fixed row, read here as the column's header; only columns
			// whose header ends in 单位 (unit) or 名称 (name) are rewritten.
			object obj = grid[grid.Rows.Fixed-1,e.Col];
			if (obj!=null)
			{
				if (obj.ToString().Trim().EndsWith("单位") || obj.ToString().Trim().EndsWith("名称"))
				{
					obj = grid[e.Row,e.Col];
					// The whole value is trimmed and lowercased before m2 becomes U+E001 and m3
					// becomes U+E000, so '5 M2' is written back as '5 ' followed by U+E001.
					if (obj!=null && obj.ToString().Trim().ToLower().IndexOf("m2")>-1)
						grid[e.Row,e.Col,true] = obj.ToString().Trim().ToLower().Replace("m2","\uE001");
					if (obj!=null && obj.ToString().Trim().ToLower().IndexOf("m3")>-1)						
						grid[e.Row,e.Col,true] = obj.ToString().Trim().ToLower().Replace("m3","\uE000");						
				}
			}

			// The subclass hook runs after any rewrite, whatever column was edited.
			AfterEdit(grid,e);
		}
		
		public virtual void OnCellChanged(BaseGrid grid, int row, int col)
		{
		}
		public virtual void OnCellChanged(BaseGrid grid, int row, string col)
		{
		}

		public virtual void OnBeforeShowGrid(BaseGrid grid)
		{
		}

		public virtual void OnAfterSetUIElement(ref UI.UIElement uiElement)
		{
		}

		/// <summary>
		/// By default returns null and leaves batchAdd and GljCode as given.
		/// </summary>
		public virtual System.Data.DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd,ref string GljCode)
		{
			return null;
		}

		public virtual void OnAfterBatchInserted(BaseGrid grid, System.Data.DataRowCollection custRows)
		{			
		}
		public virtual void MapCustRow2C1Row(ref C1.Win.C1FlexGrid.Row gridRow,int colFixed,System.Data.DataRow _row)
		{
		}
		/// <summary>
		/// canDelete is passed by reference so that an override can change it; the default leaves
		/// it as given.
		/// </summary>
		public virtual void OnBeforeDelete(BaseGrid grid,int row, ref bool canDelete)
		{
		}

		public virtual void OnAfterDeleteRows(BaseGrid grid,int row)
		{
		}

		public virtual void OnBeforeEdit(BaseGrid grid,C1.Win.C1FlexGrid.RowColEventArgs e)
		{
		}

		public virtual void OnCellButtonClick(BaseGrid grid,C1.Win.C1FlexGrid.RowColEventArgs e)
		{
		}

		/// <summary>
		/// By default, adding is allowed in every case.
		/// </summary>
		public virtual bool IsCanAddNewRecord(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e)
		{
			return true;
		}

		public virtual void OnAfterInsertRow(BaseGrid grid,System.Data.DataRow row)
		{
			if (grid.GridType == EnumGridType.COMMON && grid.Rows.Count>= grid.Rows.Fixed)
			{
				// With one fixed row and five rows in all, _r_ is 4, the last data row.
				int _r_ = grid.Rows.Count - grid.Rows.Fixed;
				// 重新强制刷新一次数据
				grid.Row =-1;
				grid.Row = _r_;
			}
		}

		public virtual void OnCellClick(BaseGrid grid)
		{
		}

        public virtual void OnAfterParentDataBind(BaseGrid grid)
        {
            try
            {
                // A current row outside the data rows, such as -1, empties the first table; if
                // there is no table, the error goes to the handler.
                if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
                    _set.Tables[0].Rows.Clear();
            }
            catch (System.Exception err)
            {
                ExceptionFinction.HandleOtherExption(err, this);
            }
        }

        public virtual void UpdateCommandsStatus()
        {
            try
            {
                bool bbHasRow = TheGrid.Rows.Count <= TheGrid.Rows.Fixed;
                // On tree grids, Add is enabled only while there are no data rows.
                if (TheGrid.GridType == EnumGridType.TREE)
                    TheGrid.UIElement.COMM_ADD.Enabled = TheGrid.Rows.Count <= TheGrid.Rows.Fixed;
                // Copy, delete, sum and price analysis are enabled exactly when the grid's
                // selection is valid.
                bbHasRow = TheGrid.IsSelectionValid();
                TheGrid.UIElement.COMM_ANALYSE_PRICE.Enabled = bbHasRow;
                TheGrid.UIElement.COMM_COPY.Enabled = bbHasRow;
                TheGrid.UIElement.COMM_DELETE.Enabled = bbHasRow;
                TheGrid.UIElement.COMM_SUM.Enabled = bbHasRow;

                // Tree moves also need a valid selection: down needs a next sibling, up needs a
                // previous one, degrade needs either, and upgrade needs a parent.
                if (TheGrid.GridType != EnumGridType.TREE || !bbHasRow)
                    return;

                C1.Win.C1FlexGrid.Node nextNode = TheGrid.Rows[TheGrid.Row].Node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.NextSibling);
                TheGrid.UIElement.COMM_TREE_MOVEDOWN.Enabled = !(nextNode == null);
                C1.Win.C1FlexGrid.Node prevNode = TheGrid.Rows[TheGrid.Row].Node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.PreviousSibling);
                TheGrid.UIElement.COMM_TREE_MOVEUP.Enabled = !(prevNode == null);

                TheGrid.UIElement.COMM_TREE_DEGRADE.Enabled = (nextNode != null || !(prevNode == null));

                C1.Win.C1FlexGrid.Node parentNode = TheGrid.Rows[TheGrid.Row].Node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.Parent);
                TheGrid.UIElement.COMM_TREE_UPGRADE.Enabled = !(parentNode == null);
            }
            catch (System.Exception err)
            {
                ExceptionFinction.HandleBaseGridExption(TheGrid, err);
            }
        }
        #endregion

        #region ===对层次关系的定额表进行交互的触发方法===

        /// <summary>
        /// The Before tree hooks receive canDo by reference for an override to set; the After hooks
        /// take no flag.
        /// </summary>
        public virtual void OnBeforeNodeInsertChild(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)
		{
		}
		public virtual void OnBeforeNodeUpgrade(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)
		{
		}
		public virtual void OnBeforeNodeDegrade(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)
		{
		}

		public virtual void OnBeforeNodeMoveUp(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)
		{
		}

		public virtual void OnBeforeNodeMoveDown(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)
		{
		}

		public virtual void OnBeforeNodeInsertBrother(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)
		{
		}

		public virtual void OnAfterNodeInsertChild(BaseGrid grid,C1.Win.C1FlexGrid.Row row)
		{
		}
		public virtual void OnAfterNodeUpgrade(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e)
		{
		}

		public virtual void OnAfterNodeDegrade(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e)
		{
		}

		public virtual void OnAfterNodeMoveUp(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e)
		{
		}

		public virtual void OnAfterNodeMoveDown(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e)
		{
		}

		public virtual void OnAfterNodeInsertBrother(BaseGrid grid, C1.Win.C1FlexGrid.Row row)
		{
		}
		public virtual void OnAfterTreeStructChanged(C1.Win.C1FlexGrid.Node root,EnumTreeOperate op)
		{
		}
		#endregion 
	}
}
