/*
 * Sets up a child grid of manual-calculation items under a parent grid. Each item has a name, a
 * formula and a computed price. Selecting a parent row reloads the child rows for that row's
 * GljCode. Editing a formula expands it and evaluates it. Constants come from the Hashtable in the
 * parent row's UserData, and item names are replaced by their current prices. The rounded result
 * goes into the price column and is summed up the tree. The price of whichever row is flagged
 * IsPrice is then copied into the parent row's Price cell. The CRUD commands are built from four
 * stored procedures, with parameters taken from ParameterDefine.
 */
namespace Business.PrjManualCal
{
	using System;
	using System.Collections;
	using System.Data.SqlClient;
	using System.Data;
	using System.Windows.Forms;
	using WaterCost.Ixtator;
	using C1.Win.C1FlexGrid;
	using VbLibrary;
	using Business.Static;
	using Business.Function;


	/// <summary>
	/// Column offsets relative to grid.ColFixed, in the order of the GridCaption fields. They also
	/// index the columns of the loaded DataTable.
	/// </summary>
	public class PrjManualCalCols
	{
		public static int ColTreeID = 0;
		public static int ColTreeCode = 1;
		public static int ColGLjCode = 2;
		public static int ColUserCode = 3;
		public static int ColName = 4;
		public static int ColUnit = 5;
		public static int ColFormula = 6;
		public static int ColCalBase = 7;
		public static int ColPrice = 8;
		public static int ColIsPrice = 9;
		public static int ColMemo = 10;

		public PrjManualCalCols()
		{
		}
	}

	public class PrjManualCal : PrjDataAccess
	{
		public PrjManualCal()
			: base()
		{
			// Eleven pipe-separated captions, one for each PrjManualCalCols index from 0 to 10.
			GridCaption = "TreeID|TreeCode|GljCode|编号|名称|单位|计算公式|计算式|单价|是否计价|备注";

			// Tells the base class which columns hold the row ID, the tree code, the formula and
			// the formula's result (the price).
			m_ColIdex = new ColIdexs();
			m_ColIdex.ID = PrjManualCalCols.ColTreeID;
			m_ColIdex.TreeCode = PrjManualCalCols.ColTreeCode;
			m_ColIdex.Formual = PrjManualCalCols.ColFormula;
			m_ColIdex.Result = PrjManualCalCols.ColPrice;
		}

		public override int DataColFrozen
		{
			get
			{
				return 4;
			}
		}



		public System.Data.DataColumn TreeID
		{
			get
			{
				// Returns null until a table has been loaded into m_DataSet.
				if (m_DataSet.Tables.Count < 1)
					return null;
				else
					return m_DataSet.Tables[0].Columns[PrjManualCalCols.ColTreeID];
			}
		}

		/// <summary>
		/// 和父控件的事件关联
		/// </summary>
		/// <param name="grid"></param>
		/// <param name="theGrid"></param>
		public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
		{
			if (grid == null)
			{
				return;
			}

			// 通过父表格刷新子表格

			try
			{
				// Ignores selections on header rows or outside the row range, so the child grid is
				// not reloaded for them.
				if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
					return;

				Row parentRow = grid.Rows[grid.Row];
				// NewRow creates a detached row that is never added to the table. It only carries
				// the parent's GljCode into UpdateData.
				DataRow dRow = TheModule.m_PrjManual.TheDataTable.NewRow();
				dRow[PrjManualCols.GljCode] = parentRow[grid.ColFixed + PrjManualCols.GljCode];
				TheGrid.UpdateData(true, dRow, null);
			}
			catch (System.Exception)
			{
			}
		}



		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = m_Connection;
			cmd.CommandType = System.Data.CommandType.StoredProcedure;
			cmd.CommandText = "[dbo].[GS_ManualCal_Select]";
			cmd.Connection = m_Connection;

			// ParameterDefine builds the parameters from the row. The update, insert and delete
			// commands follow the same pattern.
			SqlParameter[] parameters = ParameterDefine.get_SELECT_MANUALCAL(row);

			for (int i = 0; i < parameters.Length; i++)
			{
				cmd.Parameters.Add(parameters[i]);
			}

			return cmd;
		}


		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.CommandType = System.Data.CommandType.StoredProcedure;
			cmd.CommandText = "[dbo].[GS_ManualCal_Update]";
			cmd.Connection = m_Connection;

			SqlParameter[] parameters = ParameterDefine.get_UPDATE_MANUALCAL(row);
			for (int i = 0; i < parameters.Length; i++)
			{
				cmd.Parameters.Add(parameters[i]);
			}
			return cmd;
		}

		public override SqlCommand Get_InsertCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.CommandType = System.Data.CommandType.StoredProcedure;
			cmd.CommandText = "[dbo].[GS_ManualCal_Insert]";
			cmd.Connection = m_Connection;

			SqlParameter[] parameters = ParameterDefine.get_INSERT_MANUALCAL(row);
			for (int i = 0; i < parameters.Length; i++)
			{
				cmd.Parameters.Add(parameters[i]);
			}
			return cmd;
		}

		public override SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.CommandType = System.Data.CommandType.StoredProcedure;
			cmd.CommandText = "[dbo].[GS_ManualCal_Delete]";
			cmd.Connection = m_Connection;

			SqlParameter[] parameters = ParameterDefine.get_DELETE_MANUALCAL(row);
			for (int i = 0; i < parameters.Length; i++)
			{
				cmd.Parameters.Add(parameters[i]);
			}
			return cmd;
		}

		public override void OnBeforeInsertFromUI(DataRow dRow, Row gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
		{
			if (dRow == null)
				return;
			// New rows are tied to the parent's GljCode. Rows typed into the grid also get the
			// unit 工时 and are not priced (IsPrice 0).
			if (gridRow != null)	//直接输入
			{
				gridRow[colFixed + PrjManualCols.Unit] = "工时";
				MapC1Row2DataRow(gridRow, dRow, colFixed);
			}
			// parentGridRow must not be null here, unlike gridRow, or this line throws.
			dRow[PrjManualCalCols.ColGLjCode] = parentGridRow[parentColFixed + PrjManualCols.GljCode];

			if (gridRow != null)
				gridRow[PrjManualCalCols.ColIsPrice + colFixed] = 0;
		}


		private void ReplaceConstAfterFormulaChanged(ref object formula, int row)
		{
			// The parent's current row must carry a Hashtable in UserData. Otherwise the cast
			// throws, and FormulaChanged's catch marks the formula as an error.
			System.Collections.Hashtable ConstTable = (System.Collections.Hashtable)TheGrid.ParentGrid.Rows[TheGrid.ParentGrid.Row].UserData;
			foreach (object key in ConstTable.Keys)
			{
				// This is a plain substring replace, applied in Hashtable enumeration order. A key
				// that is contained in another key, or in an item name, can replace part of that
				// longer text.
				formula = formula.ToString().Replace(key.ToString(), CommonCSharp.Function.FormatToDouble(ConstTable[key], 4).ToString());
			}
			object gljCode = TheGrid.ParentGrid[TheGrid.ParentGrid.Row, TheGrid.ParentGrid.ColFixed + PrjManualCols.GljCode];
			// Substitution normally scans all data rows. For A5000 it starts at the row of the
			// edited row's root node, so names above that node are not replaced.
			int Summarow = TheGrid.Rows.Fixed;
			//如果是人材机,应计算相见人、材、机的单价之和		
			if(gljCode.ToString().Trim().ToUpper().Equals("A5000"))
			{
				Node node = TheGrid.Rows[row].Node.GetNode(NodeTypeEnum.Root);
				if(node!=null)
					Summarow =node.Row.Index;
			}
			//因为增加的A.6.5.1,A.6.5.2,A.6.5.3对其有影响先计算它
			for(int i = Summarow;i<TheGrid.Rows.Count;i++)
			{
				try
				{
					// A row with an empty name makes Replace throw on its empty search string. The
					// catch skips that row, and it also skips rows with null cells.
					string itemName = ((TheGrid[i, TheGrid.ColFixed + PrjManualCalCols.ColName]).ToString()).Trim();
					string strPrice = ((TheGrid[i, TheGrid.ColFixed + PrjManualCalCols.ColPrice]).ToString()).Trim();
				formula = formula.ToString().Replace(itemName, CommonCSharp.Function.FormatToDouble(strPrice, 4).ToString());
				}
				catch( System.Exception)
				{
				}
			}
			(TheGrid)[row, TheGrid.ColFixed + PrjManualCalCols.ColCalBase,true] = formula;
		}

		public void FormulaChanged(BaseGrid grid, int row)
		{
			int colFormula = grid.ColFixed + PrjManualCalCols.ColFormula;
			int colIsPrice = grid.ColFixed + PrjManualCalCols.ColIsPrice;
			int colPrice = grid.ColFixed + PrjManualCalCols.ColPrice;
			int col = grid.ColFixed + PrjManualCalCols.ColFormula;

			try
			{
				Cursor.Current = Cursors.WaitCursor;

				object varFormula = grid[row, col];
				// The price is cleared before anything else. An empty formula leaves 0, and a
				// failed parse leaves 0 as well.
				grid[row, colPrice] = 0;

				//目前只对单价进行编辑
				if (varFormula == null || varFormula.ToString().Trim().Length <= 0)
					return;

				ReplaceConstAfterFormulaChanged(ref varFormula, row);
				// A formula that still contains unresolved names or bad syntax throws here and
				// goes to the catch block.
				double result = CustomFormula.CalcluteNormalExpress.Calclute(varFormula.ToString());

				// For example, 3.14159 is stored as 3.14. This matches the "0.00" format set in
				// OnBeforeShowGrid.
				result = Math.Round(result,2);
				grid[row, colPrice, true] = result;
				grid.GetCellRange(row, col).StyleNew.BackColor = grid.Colors.CellBackNormal;

				varFormula = grid.Rows[row][colIsPrice];
				// The IsPrice cell must hold a bool, or this cast throws.
				if ((bool)varFormula)
					grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjManualCols.Price, true] = grid.Rows[row][colPrice];

				// Aggregation starts at the edited row's topmost ancestor, so its whole tree is
				// summed again into the price column.
				Node aNode = TreeFunction.GetTopMostParent(grid.Rows[row].Node);
				ArrayList rows = new ArrayList();
				int colPrecent = colPrice;

				object gljCode = this.TheGrid.ParentGrid[this.TheGrid.ParentGrid.Row, this.TheGrid.ParentGrid.ColFixed + PrjManualCols.GljCode];
				if (!gljCode.ToString().Trim().ToUpper().Equals("A5000")) //由于A5000的单价A.6.5.1 暂时不参与根结点价格的归集
					TreeFunction.AggreteNode(grid, aNode, colPrecent, 0, true, AggreteFunctionDefine.Sum, ref rows);
				else
				{
					//					如果是A5000，则A6.5.1/A6.5.2/A6.5.3采取特殊归集的方式
					//					除了上述三项，其他项目都归集。
					AggreteFunction agFunction = new AggreteFunction(AggreteA5000Sum);
					TreeFunction.AggreteNode(grid, aNode, colPrecent, 0, true,agFunction , ref rows);
				}
				// Every node that AggreteNode returns and that is flagged IsPrice writes its price
				// to the parent. If several are flagged, the last one wins.
				for (int i = 0; i < rows.Count; i++)
				{
					Node node = (Node)rows[i];
					varFormula = node.Row[colIsPrice];
					if ((bool) varFormula)
						grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjManualCols.Price, true] =
							node.Row[colPrecent];
				}
			}
			catch (System.Exception err)
			{
				ExceptionFinction.HandleOtherExption(err, null);
				// On failure, a priced row sets the parent price to 0, shows a tip and colours the
				// formula cell as an error.
				object varFormula = grid[row, colIsPrice];
				if ((bool)varFormula)
					grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjManualCols.Price, true] = 0;
				WaterCost.Ixtator.BaseForm.ShowGridTip(grid, Resource.Items["FORMULA_CANOT_PARSED"], EnumStatusMode.Warring);
				grid.GetCellRange(row, col).StyleNew.BackColor = grid.Colors.CellBackFormulaError;
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}



		/// <summary>
		/// A5000 aggregation: level-1 nodes add 0, and every other node adds its own value. A
		/// value that fails to parse adds 0. A null
		/// list gives 0.
		/// </summary>
		static double AggreteA5000Sum(System.Collections.ArrayList _rows, int col, int colPercent)
		{
			if (_rows == null) return 0;
			try
			{
				int count = _rows.Count;
				double dblResult = 0;
				for (int i = 0; i < count; i++)
				{
					C1.Win.C1FlexGrid.Row dr = ((Node)_rows[i]).Row;
					try
					{
						if (dr.Node.Level != 1)					//A类取该节点自身的人材机均价
						{
							// dr[col] is parsed as text. A null cell or non-numeric text throws
							// and adds 0 in the inner catch.
							double dblTemp = double.Parse(dr[col].ToString());
							dblResult += dblTemp;
						}
						else									//B类取该节点叶子节点的和(人材机各自均价之和)
							dblResult += 0;
					}
					catch (System.Exception)
					{
						dblResult += 0;
					}
				}
				return dblResult;
			}
			catch (System.Exception err)
			{
				ExceptionFinction.HandleOtherExption(err, null);
				return 0;
			}
		}


		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			base.OnBeforeShowGrid(grid);
			// Prices are shown with two decimals, the same precision that FormulaChanged rounds
			// to.
			TheGrid.Cols[grid.ColFixed + PrjManualCalCols.ColPrice].Format = "0.00";
		}

		private void IsPriceChanged(BaseGrid grid, RowColEventArgs e)
		{
			int colFormula = grid.ColFixed + PrjManualCalCols.ColFormula;
			int colIsPrice = grid.ColFixed + PrjManualCalCols.ColIsPrice;
			int colPrice = grid.ColFixed + PrjManualCalCols.ColPrice;
			// At most one row is priced: the edited row gets 1, and all others get 0. The
			// parent price is then taken from the edited row.
			for (int i = grid.Rows.Fixed; i < grid.Rows.Count; i++)
			{
				if (i != e.Row)
					grid[i, colIsPrice,true] = 0;
				else
					grid[i, colIsPrice, true] = 1;
			}
			// The parent price is taken from the edited row's current price. That price is not
			// recomputed first.
			grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjManualCols.Price, true] = grid[e.Row, colPrice];
		}

		public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
		{
			int colFormula = grid.ColFixed + PrjManualCalCols.ColFormula;
			int colIsPrice = grid.ColFixed + PrjManualCalCols.ColIsPrice;
			int colPrice = grid.ColFixed + PrjManualCalCols.ColPrice;

			if (e.Col == colFormula)
			{
				// Any formula edit recomputes every row from top to bottom. A row that names a
				// later row sees that row's price from before this pass.
				for (int i = grid.Rows.Fixed; i < grid.Rows.Count; i++)
				{
					FormulaChanged(grid, i);
				}
			}

			if (e.Col == colIsPrice)
				IsPriceChanged(grid, e);
		}

		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			//手工输入A.6.5的不允许编辑
			if ((bool)grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjManualCols.isbyhand])
				e.Cancel = true;
			int colPrice = grid.ColFixed + PrjManualCalCols.ColPrice;
			if (e.Col == colPrice)
				e.Cancel = true;

			//单位不允许编辑
			int colunit = grid.ColFixed + PrjManualCalCols.ColUnit;
			if (e.Col == colunit)
				e.Cancel = true;

			int colFormula = grid.ColFixed + PrjManualCalCols.ColFormula;
			// A non-leaf formula cannot be edited because its price comes from summing its
			// children.
			if (!Function.TreeFunction.NodeIsLeaf((grid.Rows[e.Row].Node)) && e.Col == colFormula)
				e.Cancel = true;
			if (e.Col == grid.ColFixed + PrjManualCalCols.ColCalBase)
				e.Cancel = true;
		}

		public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
		{
			decimal dValue = new decimal(0);
			try
			{
				if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;
				if (e.Col < 0 || e.Col >= grid.Cols.Count) return;
				int col = e.Col - grid.ColFixed;
				if (col == PrjManualCalCols.ColPrice)
				{
					try
					{
						dValue = decimal.Parse(grid[e.Row, e.Col].ToString());
					}
					catch (System.Exception)
					{
						dValue = new decimal(0);
					}
					// The limit is decimal(1,0,0,false,4), which equals 0.0001. For example, a
					// price of 0 or 0.00005, or a cell that fails to parse, is drawn blank.
					if (Math.Abs(dValue) < new decimal(1, 0, 0, false, 4)) e.Text = "";
				}
			}
			catch (System.Exception)
			{
			}
		}
	}
}
