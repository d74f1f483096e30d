/*
 * Edits the machines of one leaf in a water or air price tree and keeps that leaf's parameter grid
 * in step with them. Selecting a tree row reloads the grid for that row's material code. Adding or
 * deleting a row, or editing its quantity or capacity, recomputes two sums, which setParGrid
 * writes into the parameter rows named by FeeSpell and CapacitySpell. Each subclass supplies the
 * machine sort, the parameter grid and the parameter sets, while the stored procedures are shared.
 * A tree row flagged by hand blocks both edits and additions.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;

using WaterCost.Ixtator;
using WaterCost.Ixtator.Dialog.DlgInsertDetail;
using Business.Static;

namespace Business.PrjDfShui
{
	/// <summary>
	/// Machines (PriceMaterialDFSMachine, one sort) of the leaf selected in a water or air price
	/// tree, laid out as PrjDMachineCalCols. Their totals feed the leaf's parameter grid: the sum of
	/// the line totals goes to FeeSpell, the sum of rated capacity × number to CapacitySpell.
	/// </summary>
	public abstract class PrjDfsLeafMachineCal : PrjDataAccess
	{
		/// <summary>
		/// The captions give the grid's column order, with the row ID in column 0.
		/// </summary>
		protected PrjDfsLeafMachineCal()
		{
			GridCaption = "ColID|ColMaterialCode|机械代号|机械名称|单位|额定容量|单价|数量|合价|sort";
			m_ColIdex = new ColIdexs();
			m_ColIdex.ID = 0;
		}

		/// <summary>DFSMachine sort of the rows.</summary>
		protected abstract int MachineSort { get; }
		/// <summary>The parameter grid's data access (of the same page).</summary>
		protected abstract PrjDataAccess ParData { get; }
		/// <summary>
		/// Spell of the parameter row that receives the sum of the line totals.
		/// </summary>
		protected abstract string FeeSpell { get; }
		/// <summary>Null when the capacity feeds no parameter.</summary>
		protected abstract string CapacitySpell { get; }
		/// <summary>
		/// Named for the leaf's material code, which OnParentGrid_SelChange hands to UpdateData;
		/// the other three take the row being saved.
		/// </summary>
		protected abstract SqlParameter[] SelectParameters(object materialCode);
		protected abstract SqlParameter[] InsertParameters(object row);
		protected abstract SqlParameter[] UpdateParameters(object row);
		protected abstract SqlParameter[] DeleteParameters(object row);

		public override int DataColFrozen
		{
			get { return 4; }
		}

		#region GetCommand
		public override SqlCommand Get_SelectCommand(object row)
		{
			return Command("[dbo].[GS_DFS_selectMachine]", SelectParameters(row));
		}

		public override SqlCommand Get_InsertCommand(object row)
		{
			return Command("[dbo].[GS_DFS_MachineInsert]", InsertParameters(row));
		}

		public override SqlCommand Get_UpdateCommand(object row)
		{
			return Command("[dbo].[GS_DFS_updateMachine]", UpdateParameters(row));
		}

		public override SqlCommand Get_DeleteCommand(object row)
		{
			return Command("[dbo].[GS_DFS_DeleteMachine]", DeleteParameters(row));
		}

		/// <summary>
		/// Shared by all four commands: a stored procedure on this module's connection with the
		/// given parameters.
		/// </summary>
		private SqlCommand Command(string procedure, SqlParameter[] parameters)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText = procedure;
			cmd.Parameters.AddRange(parameters);
			return cmd;
		}
		#endregion GetCommand

		/// <summary>
		/// The material code of the tree row now selected, or null.
		/// </summary>
		private object LeafCode(BaseGrid tree)
		{
			if (tree == null || tree.Row < tree.Rows.Fixed || tree.Row >= tree.Rows.Count)
				return null;
			return tree[tree.Row, tree.ColFixed + PrjSTreeCalCols.ColMaterialCode];
		}

		private bool LeafByHand(BaseGrid tree)
		{
			// A cell whose text is not a boolean counts as not by hand, and so does a tree with no
			// selected data row.
			bool byHand;
			return LeafCode(tree) != null
				&& bool.TryParse(Convert.ToString(tree[tree.Row, tree.ColFixed + PrjSTreeCalCols.ColIsByHand]), out byHand) && byHand;
		}

		public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
		{
			// A selection outside the tree's data rows leaves the machine rows as they are.
			// Otherwise the leaf's code goes to UpdateData, and any failure goes to the shared
			// exception handler.
			if (LeafCode(grid) == null)
				return;
			try
			{
				TheGrid.UpdateData(true, LeafCode(grid), null);
			}
			catch (Exception ex)
			{
				Business.Function.ExceptionFinction.HandleOtherExption(ex);
			}
		}

		/// <summary>
		/// Quantity and rated capacity are typed in; code, name, price and total are not, and a
		/// leaf priced by hand locks its machines.
		/// </summary>
		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			// The by-hand check applies to every column, so a leaf priced by hand blocks quantity
			// and capacity too.
			if (e.Col == grid.ColFixed + PrjDMachineCalCols.ColMachineCode || e.Col == grid.ColFixed + PrjDMachineCalCols.Colname
				|| e.Col == grid.ColFixed + PrjDMachineCalCols.Colprice || e.Col == grid.ColFixed + PrjDMachineCalCols.Colpricetotol
				|| LeafByHand(grid.ParentGrid))
				e.Cancel = true;
		}

		public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
		{
			// Only quantity and rated capacity change the sums. The line total uses quantity
			// alone, e.g. price 12.5 × quantity 4 = 50; capacity only enters setParGrid.
			if (e.Col != grid.Cols.Fixed + PrjDMachineCalCols.Colnumber && e.Col != grid.Cols.Fixed + PrjDMachineCalCols.ColNumberGG)
				return;
			grid[e.Row, grid.Cols.Fixed + PrjDMachineCalCols.Colpricetotol] =
				Number(grid, e.Row, PrjDMachineCalCols.Colprice) * Number(grid, e.Row, PrjDMachineCalCols.Colnumber);
			setParGrid(grid);
		}

		public override void OnAfterInsertRow(BaseGrid grid, DataRow row)
		{
			setParGrid(grid);
		}

		public override void OnAfterDeleteRows(BaseGrid grid, int row)
		{
			setParGrid(grid);
		}

		/// <summary>
		/// Machines are picked from the machine list for the selected leaf.
		/// </summary>
		public override DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd, ref string GljCode)
		{
			// With no selected leaf, or a leaf priced by hand, nothing is added. Otherwise
			// batchAdd and GljCode return to the caller, GljCode set to the leaf code.
			object leaf = LeafCode(grid.ParentGrid);
			if (leaf == null || LeafByHand(grid.ParentGrid))
				return null;
			batchAdd = true;
			GljCode = leaf.ToString();
			DlgInsertDetail dlg = DlgInsertDetail.TheDialog;
			dlg.Name = "添加机械";
			dlg.PageVisible = ShowPageFlag.Machine;
			StructForSelect selectFlag = new StructForSelect();
			selectFlag.gljCode = GljCode;
			selectFlag.selfTableGlJcode = "gljcode";
			selectFlag.ISLike = 0;
			selectFlag.ISZero = 1;
			selectFlag.SelectType = 1;
			selectFlag.SelWhere = null;
			selectFlag.TableColGlj = "MachineCode";
			selectFlag.TableName = "PriceMaterialDFSMachine";
			dlg.SelectFlag = selectFlag;
			dlg.TheModule = TheModule;
			dlg.ShowDialog();
			// The picked rows are returned only when the dialog closes with OK; a cancel yields
			// null.
			return dlg.DialogResult == DialogResult.OK ? dlg.TheSelectedTable : null;
		}

		public override void MapCustRow2C1Row(ref Row gridRow, int colFixed, DataRow _row)
		{
			try
			{
				// Both numbers are parsed before any cell is set, so a row with a bad 数量 or 预算单价
				// stays empty and the error goes to the shared handler.
				decimal number = decimal.Parse(_row["数量"].ToString());
				decimal price = decimal.Parse(_row["预算单价"].ToString());
				gridRow[colFixed + PrjDMachineCalCols.ColMaterialCode] = _row["parentGljCode"];
				gridRow[colFixed + PrjDMachineCalCols.ColMachineCode] = _row["代号"];
				gridRow[colFixed + PrjDMachineCalCols.Colname] = _row["名称"];
				gridRow[colFixed + PrjDMachineCalCols.Colunit] = _row["单位"];
				gridRow[colFixed + PrjDMachineCalCols.Colprice] = price;
				gridRow[colFixed + PrjDMachineCalCols.Colnumber] = number;
				// Rated capacity starts at 0, so a newly added machine adds nothing to the
				// capacity sum until a value is typed in.
				gridRow[colFixed + PrjDMachineCalCols.ColNumberGG] = 0;
				gridRow[colFixed + PrjDMachineCalCols.Colsort] = MachineSort;
				gridRow[colFixed + PrjDMachineCalCols.Colpricetotol] = number * price;
			}
			catch (Exception e)
			{
				Business.Function.ExceptionFinction.HandleOtherExption(e);
			}
		}

		private static decimal Number(BaseGrid grid, int row, int col)
		{
			decimal value;
			// Empty or non-numeric cells count as 0.
			return decimal.TryParse(Convert.ToString(grid[row, grid.Cols.Fixed + col]), out value) ? value : 0;
		}

		/// <summary>
		/// Writes the sums over the machine rows into the parameter grid.
		/// </summary>
		public void setParGrid(BaseGrid grid)
		{
			BaseGrid parGrid = ParData.TheGrid;
			if (parGrid == null)
				return;
			decimal fee = 0, capacity = 0;
			// Starts at the first data row so header rows add nothing. E.g. rows with capacity 20
			// and quantity 3, and capacity 10 and quantity 2, give 20×3 + 10×2 = 80.
			for (int i = grid.Rows.Fixed; i < grid.Rows.Count; i++)
			{
				fee += Number(grid, i, PrjDMachineCalCols.Colpricetotol);
				capacity += Number(grid, i, PrjDMachineCalCols.ColNumberGG) * Number(grid, i, PrjDMachineCalCols.Colnumber);
			}
			SetParameter(parGrid, FeeSpell, fee);
			SetParameter(parGrid, CapacitySpell, capacity);
		}

		private static void SetParameter(BaseGrid parGrid, string spell, decimal value)
		{
			// A null spell ends the loop at once, so a subclass with no capacity parameter writes
			// nothing. Only the first row with the spell is written, and a missing spell writes
			// nothing.
			for (int row = 0; spell != null && row < parGrid.Rows.Count; row++)
				if (System.Convert.ToString(parGrid[row, parGrid.Cols.Fixed + PrjDParCalCols.ColFldEle_SPell]).Trim().Equals(spell))
				{
					parGrid[row, parGrid.Cols.Fixed + PrjDParCalCols.ColFldEle_Num, true] = value;
					return;
				}
		}
	}
}
