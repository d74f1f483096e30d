/*
 * Backs a three-level tree grid of sort-2 price rows. It builds the stored-procedure commands that
 * load and save rows, fills defaults for new rows, and limits which nodes may be added and which
 * cells edited. A row's depth is its TreeCode length divided by 4. Edits, inserts, deletes and a
 * base-price pick all end in computeEndFee, which sets ColbaseAndPrice on level-3 rows to Colprice
 * plus ColBaseprice and aggregates the current branch. A row links to another through
 * ColBasePriceNumber holding that row's TreeId, with -1 meaning no link. Changes to the linked
 * row's total, and its deletion, are pushed into those rows.
 */
namespace Business.PrjDfShui
{
	/// <summary>
	/// 目录树类 
	/// </summary>
	public class PrjSTreeCal : PrjDataAccess
	{

		/// <summary>
		/// 按默认构造函数
		/// </summary>
		public PrjSTreeCal(): base()
		{
            // Thirteen pipe-separated captions, one per data column in order; the ID and TreeCode
            // indexes set below point at the first two of them.
            GridCaption = "TreeId|TreeCode|MaterialCode|价区名称|Spell|unit|BasepriceNumber|取水基价|计算价格|比例(%)|合价|是否手算|sort";

            m_ColIdex = new ColIdexs();
			m_ColIdex.ID = 0;
			m_ColIdex.TreeCode = 1;			
		}

		
		#region 从继承过来的方法

        public override int DataColFrozen
        {

            get
            {
                return 4;
            }

        }

		/// <summary>
		/// 取得数据集
		/// 调用存储过程: GS_FSTree_Select
		/// </summary>
		/// <returns></returns>
		public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
		{
			// Each command runs a stored procedure on the shared m_Connection, with the parameters
			// that ParameterDefine builds from the given row added in the order returned.
			System.Data.SqlClient.SqlCommand SelectCommand = new System.Data.SqlClient.SqlCommand();

			SelectCommand.Connection = m_Connection;
			SelectCommand.CommandType = System.Data.CommandType.StoredProcedure;
			SelectCommand.CommandText = "[dbo].[GS_FSTree_Select]";
			
		
			SelectCommand.Connection = m_Connection ;
			System.Data.SqlClient.SqlParameter[] ps = Business.Static.ParameterDefine.get_SELECT_STree(row);
			for(int i=0; i < ps.Length; i++)
			{
				SelectCommand.Parameters.Add(ps[i]);
			}	
			return SelectCommand;
		}

		/// <summary>
		/// 取得插入用的命令
		/// </summary>
		/// <param name="row"></param>
		/// <returns></returns>
		public override System.Data.SqlClient.SqlCommand Get_InsertCommand(object row)
		{
			System.Data.SqlClient.SqlCommand InsertCommand = new System.Data.SqlClient.SqlCommand();
		
			InsertCommand.Connection = m_Connection;
			InsertCommand.CommandType = System.Data.CommandType.StoredProcedure;
			
			InsertCommand.CommandText = "[dbo].[GS_FSTree_Insert]";

			InsertCommand.Connection = m_Connection ;
			// Parameters come from the row being inserted; update and delete follow the same
			// pattern with their own procedure and parameter builder.
			System.Data.SqlClient.SqlParameter[] ps = Business.Static.ParameterDefine.get_INSERT_STree(row);
			for(int i=0; i < ps.Length; i++)
			{
				InsertCommand.Parameters.Add(ps[i]);
			}	
			
			return InsertCommand;
		}


		/// <summary>
		/// 取得更新用的
		/// </summary>
		/// <param name="row"></param>
		/// <returns></returns>
		public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row)
		{
			System.Data.SqlClient.SqlCommand UpdateCommand = new System.Data.SqlClient.SqlCommand();
			
			UpdateCommand.CommandType = System.Data.CommandType.StoredProcedure;
			
			UpdateCommand.CommandText = "[dbo].[GS_FSTree_Update]";

			UpdateCommand.Connection = m_Connection ;
            
			System.Data.SqlClient.SqlParameter[] ps = Business.Static.ParameterDefine.get_UPDATE_STree(row);
			for(int i=0; i < ps.Length; i++)
			{
				UpdateCommand.Parameters.Add(ps[i]);
			}	
			
			return UpdateCommand;
		}


		public override System.Data.SqlClient.SqlCommand Get_DeleteCommand(object row)
		{
			System.Data.SqlClient.SqlCommand DeleteCommand = new System.Data.SqlClient.SqlCommand();
		
			DeleteCommand.Connection = m_Connection;
			DeleteCommand.CommandType = System.Data.CommandType.StoredProcedure;
		
			DeleteCommand.CommandText = "[dbo].[GS_FSTree_Delete]";

			DeleteCommand.Connection = m_Connection ;
			System.Data.SqlClient.SqlParameter[] ps = Business.Static.ParameterDefine.get_delete_STree(row);
			for(int i=0; i < ps.Length; i++)
			{
				DeleteCommand.Parameters.Add(ps[i]);
			}	
				
			return DeleteCommand;		
		}

		/// <summary>
		/// Builds the next material code for a sort-2 row by taking the highest numeric suffix
		/// already stored and adding one.
		/// </summary>
		private string getAutoGljCode()
		{
			// Characters 9 to 12 of gljcode are the four characters after the 8-character prefix
			// "C110030_", compared as text between '0000' and '9999', over sort-2 rows only.
			object ret=TheModule.ExecuteScalar(System.Data.CommandType.Text,"SELECT max(RIGHT(LEFT(gljcode, 12), 4)) AS num  FROM PriceMaterialDFS  WHERE RIGHT(LEFT(gljcode, 12),4) BETWEEN '0000' and '9999' AND sort=2");
			int maxnum=0;
			try
			{
				// If the query gives no number, for example because no sort-2 row matches, parsing
				// fails, the exception goes to the shared handler and maxnum stays 0.
				maxnum=int.Parse(ret.ToString());
			}

			catch ( System.Exception e ) 
			{
				Business.Function.ExceptionFinction.HandleOtherExption(e, null);
			}

			// Example: a highest suffix of 0041 gives 42, and format "0###" pads it to four
			// digits, returning "C110030_0042"; with no match the result is "C110030_0001".
			return "C110030_"+(maxnum+1).ToString("0###");
		}
		/// <summary>
		/// 插入之前
		/// </summary>
		/// <param name="dRow"></param>
		/// <param name="_gridRow"></param>
		/// <param name="colFixed"></param>
		/// <param name="parentGridRow"></param>
		/// <param name="parentColFixed"></param>
		public override void OnBeforeInsertFromUI(System.Data.DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow,int parentColFixed, object UserData)
		{
			base.OnBeforeInsertFromUI (dRow, _gridRow, colFixed, parentGridRow, parentColFixed, UserData);
			if(dRow==null) return;
			// Grid cells are copied into the data row first, so the defaults below replace
			// whatever the user typed in those columns.
			if(_gridRow!=null) MapC1Row2DataRow(_gridRow, dRow, colFixed);
			// The defaults mark a new sort-2 row with zero money values, not hand-calculated, and
			// ColBasePriceNumber -1, meaning it is linked to no other row.
			dRow[PrjSTreeCalCols.ColMaterialCode] = getAutoGljCode();
			dRow[PrjSTreeCalCols.Colprice] = 0;
			dRow[PrjSTreeCalCols.ColSJPercent]= 0;
			dRow[PrjSTreeCalCols.ColIsByHand]=false;
			dRow[PrjSTreeCalCols.ColSort]=2;
			dRow[PrjSTreeCalCols.ColbaseAndPrice]=0;
			dRow[PrjSTreeCalCols.ColBasePriceNumber]=-1;
            dRow[PrjSTreeCalCols.ColbaseAndPrice] = 0;
			
			// The same defaults go into the grid row so it shows them without a reload; the grid
			// row also gets ColBaseprice 0.
			_gridRow[colFixed+PrjSTreeCalCols.ColMaterialCode] = getAutoGljCode();
			_gridRow[colFixed+PrjSTreeCalCols.Colprice] = 0;
			_gridRow[colFixed+PrjSTreeCalCols.ColSJPercent]=0;
			_gridRow[colFixed+PrjSTreeCalCols.ColIsByHand]=false;
			_gridRow[colFixed+PrjSTreeCalCols.ColSort]=2;
			
			_gridRow[colFixed+PrjSTreeCalCols.ColBaseprice]=0;
			_gridRow[colFixed+PrjSTreeCalCols.ColBasePriceNumber]=-1;
			_gridRow[colFixed+PrjSTreeCalCols.ColbaseAndPrice]=0;
			

		}

		/// <summary>
		/// 节点增加前
		/// </summary>
		/// <param name="grid"></param>
		/// <param name="e"></param>
		public override void OnBeforeNodeInsertBrother(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1Command.ClickEventArgs e,ref bool canDo)
		{
			if(grid==null) return;
			// Depth is TreeCode length / 4, so a 4-character code is level 1 and a 12-character
			// code is level 3; no sibling may be added beside a level-1 node.
			int level = grid[grid.Row,grid.Cols.Fixed+PrjSTreeCalCols.ColTreeCode].ToString().Length/4;
			if(level==1)
				canDo = false;
		}

		/// <summary>
		/// 节点增加前
		/// </summary>
		/// <param name="grid"></param>
		/// <param name="e"></param>
		/// <param name="canDo"></param>
		public override void OnBeforeNodeInsertChild(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1Command.ClickEventArgs e,ref bool canDo)
		{
			if(grid==null)return;
			// No child may be added below a level-3 row, so this hook allows at most three levels.
			int level = grid[grid.Row,grid.Cols.Fixed+PrjSTreeCalCols.ColTreeCode].ToString().Length/4;
			if(level==3)
				canDo = false;
		}

		/// <summary>
		/// /编辑前
		/// </summary>
		/// <param name="grid"></param>
		/// <param name="e"></param>
		public override void OnBeforeEdit(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
            try
            {
                // Header rows and out-of-range cells are ignored; any exception in this block,
                // such as a flag cell that is not a bool, is swallowed and the edit goes ahead.
                if (e.Row < ((C1.Win.C1FlexGrid.C1FlexGridBase)grid).Rows.Fixed || e.Row >= ((C1.Win.C1FlexGrid.C1FlexGridBase)grid).Rows.Count) return;
                if (e.Col < 0 || e.Col >= ((C1.Win.C1FlexGrid.C1FlexGridBase)grid).Cols.Count) return;

                if (grid == null) return;
				
			int col0 = grid.Cols.Fixed; 
				
			int basepriceindex = col0+PrjSTreeCalCols.ColBaseprice;
			int isbyhandindex = col0+PrjSTreeCalCols.ColIsByHand;
			bool isByhand = (bool)grid[e.Row,isbyhandindex];


			// Without the hand-calculated flag neither Colprice nor ColbaseAndPrice can be edited;
			// with it only Colprice can, so ColbaseAndPrice is left to computeEndFee in both
			// cases.
			if(!isByhand && (e.Col == col0+PrjSTreeCalCols.ColbaseAndPrice || e.Col == col0+PrjSTreeCalCols.Colprice)) e.Cancel =true;

			if(isByhand && e.Col == col0+PrjSTreeCalCols.ColbaseAndPrice ) e.Cancel = true;

			
			// The base-price picker and the hand-calculated flag can be edited only on level-3
			// rows.
			if(e.Col == basepriceindex || e.Col == isbyhandindex)
			{
				int level = grid[e.Row,col0+PrjSTreeCalCols.ColTreeCode].ToString().Length/4;
				if(level!=3)
					e.Cancel = true;
			}
            }
            catch (System.Exception)
            { }
		}
		
		/// <summary>
		/// 绘制格子前
		/// </summary>
		/// <param name="grid"></param>
		/// <param name="e"></param>
		public override void OnDrawOwnerCell(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e)
		{
            try
            {
                if (e.Row < ((C1.Win.C1FlexGrid.C1FlexGridBase)grid).Rows.Fixed || e.Row >= ((C1.Win.C1FlexGrid.C1FlexGridBase)grid).Rows.Count) return;
                if (e.Col < 0 || e.Col >= ((C1.Win.C1FlexGrid.C1FlexGridBase)grid).Cols.Count) return;
				decimal num0 = 0;


			// Zero values in the four money columns are drawn blank; a value within 0.000001 of
			// zero counts as zero, and text that does not parse is drawn unchanged.
			if(e.Col == grid.Cols.Fixed+PrjSTreeCalCols.Colprice||
                e.Col == grid.Cols.Fixed + PrjSTreeCalCols.ColSJPercent || 
                e.Col == grid.Cols.Fixed + PrjSTreeCalCols.ColBaseprice  ||
				e.Col == grid.Cols.Fixed+PrjSTreeCalCols.ColbaseAndPrice)
				{
					num0 = decimal.Parse(grid[e.Row,e.Col].ToString());
					if(System.Math.Abs(num0)<0.000001M)
						e.Text = "";
				}
            }
            catch (System.Exception)
            { }
		}


		#region 功能

		/// <summary>
		/// 计算栏目1和栏目2的结尾费用
		/// </summary>
		/// <param name="grid"></param>
		private void computeEndFee(WaterCost.Ixtator.BaseGrid grid)
		{
			// col1 is the derived total, col2 the base price, col3 the percentage column handed to
			// aggregation, and col4 the price.
			int col0 = grid.Cols.Fixed;
			int col1 = col0+PrjSTreeCalCols.ColbaseAndPrice;
			int col2 = col0+PrjSTreeCalCols.ColBaseprice;
            int col3 = col0 + PrjSTreeCalCols.ColSJPercent;
			int col4 = col0+PrjSTreeCalCols.Colprice;  

			int level = 0;
			decimal num1=0,num2=0,num3=0;
			// Every row is scanned but only level-3 rows get a total: price 1.200 and base price
			// 0.800 give ColbaseAndPrice 2.000, and a cell that does not parse counts as 0.
			for(int i=0;i<grid.Rows.Count;i++)
			{
				level = grid[i,grid.Cols.Fixed+PrjSTreeCalCols.ColTreeCode].ToString().Length/4;
				
					if(level==3)
					{
						try
						{
							num1 = decimal.Parse(grid[i,col4].ToString());
						}
						catch (System.Exception)
						{
							num1 =0;
						}

						try
						{
							num2 = decimal.Parse(grid[i,col2].ToString());
						}
						catch (System.Exception)
						{
							num2 =0;
						}

						num3 = num1+num2;

						grid[i,col1,true] = num3;
					}
				
			}
			// Aggregation needs a valid current row; without one only the leaf totals are updated.
			if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
				return;
			C1.Win.C1FlexGrid.Node top = Business.Function.TreeFunction.GetTopMostParent(grid.Rows[grid.Row].Node);
			System.Collections.ArrayList array = new System.Collections.ArrayList();
			// The branch under the topmost parent of the current row is aggregated over col1 and
			// col3 with PercentSum; other branches are not aggregated by this call.
			Business.Function.TreeFunction.AggreteNode(grid,top,col1,col3,true, Business.Function.AggreteFunctionDefine.PercentSum,ref array);

		}


		private int getRow(string strSpell,WaterCost.Ixtator.BaseGrid grid)
		{
			// Returns the index of the first row whose trimmed spell cell equals strSpell exactly,
			// or -1 if none; the argument itself is not trimmed, and the column index comes from
			// PrjSParCalCols.
			int rs =-1;
			for(int i=0;i<grid.Rows.Count;i++)
			{
				string Spell = grid[i,grid.Cols.Fixed+PrjSParCalCols.ColFldEle_SPell].ToString().Trim();
				if(Spell.Equals(strSpell))
				{
					rs = i;
					break;
				}
			}
			return rs;
		}

		private void setDeletelink(WaterCost.Ixtator.BaseGrid grid,int row)
		{
			if(grid==null)return;
			int baseNum=-1;
			int treeid= -1;
			
			try
			{
				// A row whose TreeId does not parse has no links to clear.
				treeid = int.Parse(grid[row,grid.Cols.Fixed+PrjSTreeCalCols.ColTreeId].ToString());
			}
			catch (System.Exception)
			{
				return;
			}


			// Every row pointing at this one through ColBasePriceNumber gets base price 0 and
			// number -1, the same unlinked state a new row starts in.
			for(int j=0;j<grid.Rows.Count;j++)
			{
				try
				{
					baseNum = int.Parse(grid[j,grid.Cols.Fixed+PrjSTreeCalCols.ColBasePriceNumber].ToString());
				}
				catch (System.Exception)
				{
					baseNum=-1;
				}
				if(baseNum == treeid)
				{
					grid[j,grid.Cols.Fixed+PrjSTreeCalCols.ColBaseprice,true]=0;
					grid[j,grid.Cols.Fixed+PrjSTreeCalCols.ColBasePriceNumber,true]=-1;
				}
			}
		}

		private void setLinkBasePriceChange(WaterCost.Ixtator.BaseGrid grid,int level, int row)
		{
			if(grid==null)return;
			decimal baseprice=0;
			int baseNum=-1;
			int treeid= -1;

			try
			{
				// Without a parseable TreeId nothing can be linked, so nothing is pushed.
				treeid = int.Parse(grid[row,grid.Cols.Fixed+PrjSTreeCalCols.ColTreeId].ToString());
			}
			catch (System.Exception)
			{
				return;
			}

			
			try
			{
				// The value pushed is the source row's ColbaseAndPrice, or 0 if it does not parse.
				baseprice = decimal.Parse(grid[row,grid.Cols.Fixed+PrjSTreeCalCols.ColbaseAndPrice].ToString());
			}
			catch (System.Exception)
			{
				baseprice = 0;
			}


			// Example: if the row with TreeId 7 now totals 3.5, every row whose ColBasePriceNumber
			// is 7 gets ColBaseprice 3.5.
			for(int j=0;j<grid.Rows.Count;j++)
			{
				try
				{
					baseNum = int.Parse(grid[j,grid.Cols.Fixed+PrjSTreeCalCols.ColBasePriceNumber].ToString());
				}
				catch (System.Exception)
				{
					baseNum=-1;
				}
				if(baseNum == treeid)
					grid[j,grid.Cols.Fixed+PrjSTreeCalCols.ColBaseprice,true]=baseprice;
			}
		}
		#endregion


		/// <summary>
		/// 编辑后
		/// 增加或删除叶子节点后,编辑节点栏目...发生时
		/// </summary>
		/// <param name="grid"></param>
		/// <param name="e"></param>
		public override void AfterEdit(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
	
			// Editing any of the money columns recomputes the totals.
			if (e.Col == grid.Cols.Fixed+PrjSTreeCalCols.Colprice
				|| e.Col == grid.Cols.Fixed+PrjSTreeCalCols.ColSJPercent || e.Col == grid.Cols.Fixed+PrjSTreeCalCols.ColBaseprice ||
				e.Col == grid.Cols.Fixed+PrjSTreeCalCols.ColbaseAndPrice
				)
				computeEndFee(grid);

            int level = grid[e.Row, grid.Cols.Fixed + PrjSTreeCalCols.ColTreeCode].ToString().Length / 4;
			
			decimal num0 = 0;
            // The parameter grid of m_PrjSpar supplies the value copied in when the
            // hand-calculated flag changes.
            WaterCost.Ixtator.BaseGrid grid2 = TheModule.m_PrjSpar.TheGrid;
            // Changing ColIsByHand on a level-3 row, in either direction, sets its price to
            // FldEle_Num of the "_WaterFee" parameter row and recomputes; if that row is missing
            // or its value does not parse, the price becomes 0.
            if (e.Col == grid.Cols.Fixed + PrjSTreeCalCols.ColIsByHand && level == 3)
            {
                try
                {
                    int parRow = this.getRow("_WaterFee", grid2);
                    num0 = decimal.Parse(grid2[parRow, grid2.Cols.Fixed + PrjSParCalCols.ColFldEle_Num].ToString());
                }
                catch (System.Exception)
                {
                    num0 = 0;
                }
                grid[e.Row, grid.Cols.Fixed + PrjSTreeCalCols.Colprice] = num0;

                computeEndFee(grid);

            }

		}

		/// <summary>
		/// 插入行后
		/// </summary>
		/// <param name="grid"></param>
		/// <param name="row"></param>
		public override void OnAfterInsertRow(WaterCost.Ixtator.BaseGrid grid, System.Data.DataRow row)
		{
			// Setting Row to -1 and back re-selects the same row, so the grid's row-change
			// handling runs for it again before totals are recomputed.
			int rr = grid.Row;
			grid.Row=-1;
			grid.Row=rr;
			computeEndFee(grid);
		}

		/// <summary>
		/// 删除行后
		/// </summary>
		/// <param name="grid"></param>
		/// <param name="row"></param>
		public override void OnAfterDeleteRows(WaterCost.Ixtator.BaseGrid grid, int row)
		{
			// Totals are recomputed so the branch aggregate reflects only the remaining rows.
			computeEndFee(grid);
		}

		/// <summary>
		/// 数据改变
		/// </summary>
		/// <param name="grid"></param>
		/// <param name="row"></param>
		/// <param name="col"></param>
		public override void OnCellChanged(WaterCost.Ixtator.BaseGrid grid, int row, int col)
		{
			if(grid==null)return;
			// Only level-3 cells matter here: a new price recomputes totals, and a new total is
			// pushed to the rows linked to this one.
			int level = grid[row,grid.Cols.Fixed+PrjSTreeCalCols.ColTreeCode].ToString().Length/4;
			if(level==3 && col ==grid.Cols.Fixed+PrjSTreeCalCols.Colprice)
				computeEndFee(grid);
			
			if(level==3 && col == grid.Cols.Fixed+PrjSTreeCalCols.ColbaseAndPrice)
				setLinkBasePriceChange(grid,level,row);
		}

		/// <summary>
		/// 删除行前
		/// </summary>
		/// <param name="grid"></param>
		/// <param name="row"></param>
		/// <param name="canDelete"></param>
		public override void OnBeforeDelete(WaterCost.Ixtator.BaseGrid grid, int row, ref bool canDelete)
		{
			// Linked rows are unlinked before the row goes; canDelete is left unchanged, so this
			// hook does not block deletion.
			setDeletelink(grid,row);
		}

		/// <summary>
		/// 初始Grid后
		/// </summary>
		/// <param name="grid"></param>
		public override void OnBeforeShowGrid(WaterCost.Ixtator.BaseGrid grid)
		{
			// The "..." combo list gives the base-price column an ellipsis button, which raises
			// OnCellButtonClick; the money columns show three decimals.
			if(grid==null) return;
			((C1.Win.C1FlexGrid.RowCol)grid.Cols[grid.Cols.Fixed+PrjSTreeCalCols.ColBaseprice]).ComboList="...";		//1	
			((C1.Win.C1FlexGrid.C1FlexGridBase)grid).Cols[grid.ColFixed+PrjFTreeCalCols.ColBaseprice].Format="0.000";
			((C1.Win.C1FlexGrid.C1FlexGridBase)grid).Cols[grid.ColFixed+PrjFTreeCalCols.ColbaseAndPrice].Format="0.000";
			((C1.Win.C1FlexGrid.C1FlexGridBase)grid).Cols[grid.ColFixed+PrjFTreeCalCols.Colprice].Format="0.000";
		}

		public override void OnCellButtonClick(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			if(e.Row < ((C1.Win.C1FlexGrid.C1FlexGridBase)grid).Rows.Fixed || e.Row >= ((C1.Win.C1FlexGrid.C1FlexGridBase)grid).Rows.Count) return;
			if(e.Col < 0 || e.Col >= ((C1.Win.C1FlexGrid.C1FlexGridBase)grid).Cols.Count) return;
			// The row's material code and its TreeId, or -1 if that does not parse, select the
			// candidate base prices.
			string gljcode = grid[e.Row,((C1.Win.C1FlexGrid.C1FlexGridBase)grid).Cols.Fixed+PrjSTreeCalCols.ColMaterialCode].ToString();
			int treeid = -1;
			try
			{
				treeid = int.Parse(grid[e.Row,((C1.Win.C1FlexGrid.C1FlexGridBase)grid).Cols.Fixed+PrjSTreeCalCols.ColTreeId].ToString());
			}
			catch (System.Exception)
			{
			}
			System.Data.SqlClient.SqlParameter[] ps = new System.Data.SqlClient.SqlParameter[]
				{
					new System.Data.SqlClient.SqlParameter("@gljcode", System.Data.SqlDbType.VarChar, 20, System.Data.ParameterDirection.Input, false, ((System.Byte)(10)), ((System.Byte)(0)), "", System.Data.DataRowVersion.Current, gljcode),
					new System.Data.SqlClient.SqlParameter("@treeid", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, false, ((System.Byte)(10)), ((System.Byte)(0)), "", System.Data.DataRowVersion.Current, treeid)
				};
			System.Data.DataTable dataFound = TheModule.ExecuteDataset(System.Data.CommandType.StoredProcedure,
				"dbo.GS_WaterFee_SelectTOBasePrice",
				ps).Tables[0];

			// With no candidates no drop-down is shown.
			if(dataFound.Rows.Count <= 0) return;
			int colbaseprice = grid.ColFixed+PrjSTreeCalCols.ColBasePriceNumber;
			int index1 = grid.ColFixed+PrjSTreeCalCols.ColBaseprice;
			int showSearchColumnIndex = 0;			
			// The drop-down is tied to ColBaseprice and ColBasePriceNumber of the clicked row; the
			// grid is kept as ReservePar so DoWhenClosed gets it back as par.
			FlexMultiColumnDropDown.MultiColumnDropDown har = new FlexMultiColumnDropDown.MultiColumnDropDown(grid,dataFound,e.Row,index1,colbaseprice,showSearchColumnIndex,10);
			har.ReservePar = grid;
			har.TheWhenClosed = new FlexMultiColumnDropDown.WhenClosed(DoWhenClosed);
			har.Show();
		}

		private void DoWhenClosed(System.Object par,FlexMultiColumnDropDown.MultiColumnDropDown win)
		{
			WaterCost.Ixtator.BaseGrid _par = (WaterCost.Ixtator.BaseGrid )par;
			if(win.grid==null) return;
			// The chosen entry's "基价" becomes the base price and its "标示" the link number that
			// setLinkBasePriceChange and setDeletelink match against TreeId; values go to the
			// grid's current row, so that row must still be the clicked one.
			_par[_par.Row,_par.ColFixed+PrjSTreeCalCols.ColBaseprice,true] = win.grid["基价"];
			_par[_par.Row,_par.ColFixed+PrjSTreeCalCols.ColBasePriceNumber,true] = win.grid["标示"];
			this.computeEndFee(_par);
		}

		public void btnRoot_Click(object sender,System.EventArgs e)
		{
			// Only rows of sort 2 other than the root code C110030 are cleared, and the sort-2
			// parameters are then copied from GsFoundation under the root code, in place of the
			// ones an earlier click copied. The deletes have to run before the insert.
			string sqlclear="delete  from dbo.PriceMaterialDFS where Sort=2 and gljcode<>'C110030'";
			// No column list is given, so the selected columns must match the target table's
			// column order; every copied row gets gljcode C110030.
			string sqlsynch="insert into dbo.PriceMaterialDFSParMain select  'C110030',[FldEle_ID],[FldEle_Para],[FldEle_Unit],[FldEle_Num],[FldEle_Memo],[FldEle_SPell],[sort] from GsFoundation..PriceMaterialDFSparaDetail where sort=2 ";
			TheModule.ExecuteNonQuery( System.Data.CommandType.Text,sqlclear);
			TheModule.ExecuteNonQuery( System.Data.CommandType.Text,"delete from dbo.PriceMaterialDFSParMain where sort=2 and gljcode='C110030'");
			TheModule.ExecuteNonQuery( System.Data.CommandType.Text,sqlsynch);
		}

		#endregion
	}
}
