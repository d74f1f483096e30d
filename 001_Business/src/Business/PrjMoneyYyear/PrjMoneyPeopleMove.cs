/*
 * Defines column offsets and a data access class for a tree grid of line items, each with
 * quantity, unit price and total. Editing price, amount or total recalculates the row total as
 * price × amount and sums totals up from each root. It then runs a compute procedure and reloads
 * the grid. A codesort value controls what can be changed. Negative codes allow editing through
 * cando, only -1 allows deletion, and a listed set of codes locks the whole row. Tree operations
 * zero price and amount on non-leaf rows and then aggregate totals again. Reads and writes go
 * through stored procedures.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using C1.Win.C1Command;
using WaterCost.Ixtator;
using Business.Static;
using Business.Function;


namespace Business.PrjMoneyYyear
{
	/// <summary>
	/// Offsets are relative to grid.ColFixed, or to the DataRow's own indices, and follow the field
	/// order of the caption.
	/// </summary>
	public class PrjMoneyPeopleMoveCols
	{
		public static readonly int Coltreeid       =0;
		public static readonly int Coltreecode     =1;
		public static readonly int Colcode         =2;
		public static readonly int Colname         =3;
		public static readonly int ColUnit         =4;
		public static readonly int Colamount       =5;
		public static readonly int Colprice        =6;
		public static readonly int Colformula      =7;
		public static readonly int Coltotol        =8;
		public static readonly int Colmemo         =9;
		public static readonly int Colcodesort     =10;
	}

	public class PrjMoneyPeopleMove: PrjDataAccess
	{
		/// <summary>
		/// {0} is the unit-price unit and {1} is the total unit.
		/// </summary>
		private string _GridCaption = "treeid|treecode|编号|项目名称|单位|数量|单价({0}元)|formula|合计({1}元)|备注|codesort";
		public PrjMoneyPeopleMove()
		{
			// Tells the base class that the ID is in column 0 and the tree code is in column 1.
			m_ColIdex = new ColIdexs();
			m_ColIdex.ID = 0;
			m_ColIdex.TreeCode = 1;
		}

		#region 公有函数及属性

		#region 重载属性
		public override string GridCaption
		{
			get
			{
				if(Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - 1.0M) < 0.00001M)
					return string.Format(_GridCaption,"","");
				else
					return string.Format(_GridCaption,"万","万");
			}
			set
			{
				base.GridCaption = value;
			}
		}

		public override int DataColFrozen
		{
			get
			{
				return 2;
			}
		}

		#endregion

		#region 重载函数
		/// <summary>
		/// Takes no parameters, so the whole table is loaded.
		/// </summary>
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand command = new SqlCommand();
			command.Connection = m_Connection;
			command.CommandType = CommandType.StoredProcedure;
			command.CommandText = "GS_MoneyPeopleMove_Select";
			return command;
		}
		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand command = new SqlCommand();
			command.Connection = m_Connection;
			command.CommandType = CommandType.StoredProcedure;
			command.CommandText = "[DBO].[GS_MoneyPeopleMove_update]".Trim();
			SqlParameter[] myParameters = ParameterDefine.get_UPDATE_MoneyPeopleMove(row);
			for(int i=0;i<myParameters.Length;i++)
				command.Parameters.Add(myParameters[i]);
			return command;
		}

		public override SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand command = new SqlCommand();
			command.Connection = m_Connection;
			command.CommandType = CommandType.StoredProcedure;
			command.CommandText = "[DBO].[GS_MoneyPeopleMove_delete]";
			SqlParameter[] myParameters = ParameterDefine.get_DELETE_MoneyPeopleMove(row);
			for(int i=0;i<myParameters.Length;i++)
				command.Parameters.Add(myParameters[i]);
			return command;
		}

		public override SqlCommand Get_InsertCommand(object row)
		{
			SqlCommand command = new SqlCommand();
			command.Connection = m_Connection;
			command.CommandType = CommandType.StoredProcedure;
			command.CommandText = "[DBO].[GS_MoneyPeopleMove_insert]";
			SqlParameter[] myParameters = ParameterDefine.get_INSERT_MoneyPeopleMove(row);
			for(int i=0;i<myParameters.Length;i++)
				command.Parameters.Add(myParameters[i]);
			return command;
		}

		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)

		{
			if(e.Row<grid.Rows.Fixed || e.Row>=grid.Rows.Count)
				return;
			if(e.Col<0|| e.Col>=grid.Cols.Count)
				return;
			// Stays -1 if parsing fails, and -1 matches none of the fully locked codes below.
			int codesort = -1;
			try
			{
				codesort=int.Parse(grid[e.Row,grid.ColFixed+PrjMoneyPeopleMoveCols.Colcodesort].ToString());
			}
			catch(Exception)
			{
			}
			int fix=grid.ColFixed;
			// Leaf status is taken from the grid's current row, not from e.Row.
			Row row=grid.Rows[grid.Row];
			// Non-leaf rows get their values by aggregation, so quantity, price and formula are
			// locked there.
			if(!IshaveNoSon(row))
				if(e.Col==fix+PrjMoneyPeopleMoveCols.Colformula
					|| e.Col==grid.ColFixed+PrjMoneyPeopleMoveCols.Colamount
					|| e.Col==grid.ColFixed+PrjMoneyPeopleMoveCols.Colprice
					)
					e.Cancel = true;
			if(e.Col==fix+PrjMoneyPeopleMoveCols.Coltotol)
				e.Cancel = true;
			// For rows that fail cando (codesort 0 or more, or unparsable), quantity, price and
			// formula are cancelled. Every other column gets Cancel set to false, which replaces
			// the earlier non-leaf and total locks.
			if(!cando(grid,e.Row))
				if(e.Col==fix+PrjMoneyPeopleMoveCols.Colformula
					|| e.Col==grid.ColFixed+PrjMoneyPeopleMoveCols.Colamount
					|| e.Col==grid.ColFixed+PrjMoneyPeopleMoveCols.Colprice
					)
					e.Cancel = true;
				else
					e.Cancel = false;
			// Codes 0, 3, 4, 10, 14 and 15 lock every column. This is applied last.
			switch(codesort)	
			{
				case 3:
				case 14:
				case 0:
				case 10:
				case 4:
				case 15:
					e.Cancel = true;
					break;
			}
		}

		/// <summary>
		/// Unlike the other tree hooks, this one recalculates after every delete without checking
		/// cando.
		/// </summary>
		public override void OnAfterDeleteRows(BaseGrid grid,int row)
		{
			base.OnAfterDeleteRows(grid,row);
			#region 归集求和
			setNoSonZero(grid);
			computeAllEndFee(grid);
			#endregion
		}

		public override void OnAfterInsertRow(BaseGrid grid,DataRow row)
		{
			base.OnAfterInsertRow(grid,row);
			#region 归集求和
			// Recalculates only when the current row passes cando.
			if(cando(grid,grid.Row))
			{
				setNoSonZero(grid);
				computeAllEndFee(grid);
			}
			#endregion
		}
		public override void OnAfterNodeDegrade(BaseGrid grid,ClickEventArgs e)
		{
			base.OnAfterNodeDegrade(grid,e);
			#region 归集求和
			if(cando(grid,grid.Row))
			{
				setNoSonZero(grid);
				computeAllEndFee(grid);
			}
			#endregion
		}
		public override void OnAfterNodeMoveDown(BaseGrid grid,ClickEventArgs e)
		{
			base.OnAfterNodeMoveDown(grid,e);
			#region 归集求和
			if(cando(grid,grid.Row))
			{
				setNoSonZero(grid);
				computeAllEndFee(grid);
			}
			#endregion
		}

		public override void OnAfterNodeMoveUp(BaseGrid grid,ClickEventArgs e)
		{
			base.OnAfterNodeMoveUp(grid,e);
			#region 归集求和
			if(cando(grid,grid.Row))
			{
				setNoSonZero(grid);
				computeAllEndFee(grid);
			}
			#endregion
		}
		public override void OnAfterNodeInsertBrother(BaseGrid grid,Row row)
		{
			base.OnAfterNodeInsertBrother(grid,row);
			#region 归集求和
			if(cando(grid,grid.Row))
			{
				setNoSonZero(grid);
				computeAllEndFee(grid);
			}
			#endregion
		}

		public override void OnAfterNodeInsertChild(BaseGrid grid,Row row)
		{
			base.OnAfterNodeInsertChild(grid,row);
			#region 归集求和
			if(cando(grid,grid.Row))
			{
				setNoSonZero(grid);
				computeAllEndFee(grid);
			}
			#endregion
		}
		public override void OnAfterNodeUpgrade(BaseGrid grid,ClickEventArgs e)
		{
			base.OnAfterNodeUpgrade(grid,e);
			#region 归集求和
			if(cando(grid,grid.Row))
			{
				setNoSonZero(grid);
				computeAllEndFee(grid);
			}
			#endregion
		}

		public override void AfterEdit(BaseGrid grid,RowColEventArgs e)
		{
			if(e.Row<grid.Rows.Fixed || e.Row>=grid.Rows.Count)
				return;

			if(e.Col<0|| e.Col>=grid.Cols.Count)
				return;

			//相关列发生变化
			if(e.Col==grid.Cols.Fixed+PrjMoneyPeopleMoveCols.Colprice
				||e.Col==grid.Cols.Fixed+PrjMoneyPeopleMoveCols.Colamount
				||e.Col==grid.Cols.Fixed+PrjMoneyPeopleMoveCols.Coltotol)
			{
				decimal val;decimal price;decimal amount;
				//统计合计的和
				if(cando(grid,e.Row))
				{
					// If either cell fails to parse, the total becomes 0. Example: price 12.5 and
					// amount 4 give "50.00".
					val=0;price=0;amount=0;
					try
					{
						price  =decimal.Parse(grid[e.Row,grid.ColFixed+PrjMoneyPeopleMoveCols.Colprice].ToString());
						amount =decimal.Parse(grid[e.Row,grid.ColFixed+PrjMoneyPeopleMoveCols.Colamount ].ToString());
						val=price*amount;
					}
					catch(Exception)
					{val=0;}
					grid[e.Row,grid.ColFixed+PrjMoneyPeopleMoveCols.Coltotol,true]=val.ToString("0.00");

					// Sums the new total up the tree before the database is updated.
					computeAllEndFee(grid);
				}

				// Runs for any change to these three columns, whether or not cando passed.
				TheModule.ExecuteNonQuery(CommandType.Text,"GS_MoneyPeopleMove_update_compute");
				// Keeps the edited row index so the cursor can be put back after the reload.
				int locale=e.Row;
				TheGrid.UpdateData(true,null,null);
				grid.Row=locale;
			}
		}

		/// <summary>
		/// Copies the grid row into the DataRow first, then sets the defaults on both. Codesort -1
		/// marks a new row as user-made, so cando accepts it and OnBeforeDelete allows deleting it.
		/// </summary>
		public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow,int colFixed,
			Row parentGridRow,int parentColFixed,object UserData)
		{
			if(dRow==null)
				return;
			if(_gridRow!=null)
				MapC1Row2DataRow(_gridRow, dRow, colFixed);
			#region 修改缺省值	
			dRow[PrjMoneyPeopleMoveCols.Coltotol]=0;
			dRow[PrjMoneyPeopleMoveCols.Colname]="";	
			dRow[PrjMoneyPeopleMoveCols.Colmemo]="";
			dRow[PrjMoneyPeopleMoveCols.Colformula]="";	
			dRow[PrjMoneyPeopleMoveCols.Colcode]="";
			dRow[PrjMoneyPeopleMoveCols.Colcodesort]=-1;
			if(_gridRow!=null)
			{
				_gridRow[colFixed+PrjMoneyPeopleMoveCols.Coltotol]=0;
				_gridRow[colFixed+PrjMoneyPeopleMoveCols.Colname]="";
				_gridRow[colFixed+PrjMoneyPeopleMoveCols.Colmemo]="";
				_gridRow[colFixed+PrjMoneyPeopleMoveCols.Colformula]="";
				_gridRow[colFixed+PrjMoneyPeopleMoveCols.Colcode]="";
				_gridRow[colFixed+PrjMoneyPeopleMoveCols.Colcodesort]=-1;
			}
			#endregion


		}
		/// <summary>
		/// Blanks zero values, and blanks any value on rows with codesort -100 or -200, in the
		/// three money columns. If parsing fails, the default text is kept.
		/// </summary>
		public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
		{
			if(e.Row<grid.Rows.Fixed || e.Row>=grid.Rows.Count)
				return;
			if(e.Col<0|| e.Col>=grid.Cols.Count)
				return;
			if(e.Col==grid.ColFixed+PrjMoneyPeopleMoveCols.Coltotol
				||e.Col==grid.ColFixed+PrjMoneyPeopleMoveCols.Colamount
				||e.Col==grid.ColFixed+PrjMoneyPeopleMoveCols.Colprice)
			{
				try
				{
					double val=double.Parse(grid[e.Row,e.Col].ToString());
					if(Math.Abs(val)<0.0000001)
						e.Text="";

					int codesort = int.Parse(grid[e.Row,grid.ColFixed+PrjMoneyPeopleMoveCols.Colcodesort].ToString());

					if(codesort==-100 || codesort==-200)
						e.Text="";

				}
				catch(Exception)
				{}                  
			}
		}

		#endregion

		#endregion
		#region 内部函数
		private bool IshaveNoSon(Row row)
		{
			return TreeFunction.NodeIsLeaf(row.Node);
		}
		/// <summary>
		/// Sums the total column up from each root. The list passed by ref is created fresh for
		/// each root and is not read afterwards.
		/// </summary>
		private void computeAllEndFee(BaseGrid grid)
		{
			int fix=grid.ColFixed;
			ArrayList olderItems=Function.TreeFunction.GetAllRootNode(grid);
			foreach( Row row in olderItems)
			{
				Node node=row.Node;
				ArrayList al=new ArrayList();
				Function.TreeFunction.AggreteNode(grid,node,fix+PrjMoneyPeopleMoveCols.Coltotol,0,true,AggreteFunctionDefine.Sum,ref al);		 		
			}
		}

		/// <summary>
		/// Scans every data row and sets price and amount to 0 on rows that have children.
		/// </summary>
		private void setNoSonZero(BaseGrid grid)
		{
			int fix=grid.ColFixed;
			for(int i = grid.Rows.Fixed; i <grid.Rows.Count; i++)
			{
				Row row= grid.Rows[i];
				if(!IshaveNoSon(row))
				{
					grid[i,fix+PrjMoneyPeopleMoveCols.Colprice,true]=0;
					grid[i,fix+PrjMoneyPeopleMoveCols.Colamount,true]=0;
				}
			}
		}
		/// <summary>
		/// Only rows with codesort -1 can be deleted. If the code cannot be parsed, the flag is
		/// left as the base call set it.
		/// </summary>
		public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
		{
			base.OnBeforeDelete (grid, row, ref canDelete);
			try
			{
				int codesort = int.Parse(grid[row,grid.ColFixed+PrjMoneyPeopleMoveCols.Colcodesort].ToString());
				if(codesort!=-1)
					canDelete=false;
			}
			catch(Exception)
			{
			}

		}
		/// <summary>
		/// True only for a negative codesort, which includes -1, -100 and -200. An unparsable value
		/// gives false.
		/// </summary>
		private bool cando(BaseGrid grid,int row)
		{
			bool result=false;
			try
			{
				int codesort = int.Parse(grid[row,grid.ColFixed+PrjMoneyPeopleMoveCols.Colcodesort].ToString());
				if(codesort<0)
					result=true;
			}
			catch(Exception)
			{
			}
			return result;
		}
		#endregion
	}
}
