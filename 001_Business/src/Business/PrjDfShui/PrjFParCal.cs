using System;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;

using WaterCost.Ixtator;
using Business.Static;

namespace Business.PrjDfShui
{
	/// <summary>
	/// Columns of the compressed-air parameter grid: the same layout as the electricity one.
	/// </summary>
	public class PrjFParCalCols : PrjDParCalCols
	{
	}

	/// <summary>
	/// 施工用风参数表 of the leaf selected in the air tree (sort DFS.FCal):
	/// _WindFee = ((_WindMachinefee + _WindWaterMachineFee) ÷ (_WindMachineNum×60×_K)) ÷ (1-_WindLost%) + _WindForCoolfee + _WindmachineRepare.
	/// Unless the leaf's price is by hand, the leaf takes _WindFee as its price.
	/// </summary>
	public class PrjFParCal : PrjDParCal
	{
		public PrjFParCal()
			: base()
		{
		}

		protected override string[] ComputedSpells
		{
			get { return new string[] { "_WindFee", "_WindMachinefee", "_WindWaterMachineFee", "_WindMachineNum" }; }
		}

		protected override string[] FedSpells
		{
			get { return new string[] { "_WindMachinefee", "_WindWaterMachineFee", "_WindMachineNum" }; }
		}

		protected override SqlParameter[] SelectParameters(object row)
		{
			return ParameterDefine.get_SELECT_FPar(row);
		}

		protected override SqlParameter[] UpdateParameters(object row)
		{
			return ParameterDefine.get_UPDATE_FPar(row);
		}

		/// <summary>
		/// The parameters of the tree row now selected are loaded, found by its material code.
		/// </summary>
		public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
		{
			if (grid == null || grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
				return;
			try
			{
				TheGrid.UpdateData(true, grid[grid.Row, grid.ColFixed + PrjFTreeCalCols.ColMaterialCode], null);
			}
			catch (Exception ex)
			{
				Business.Function.ExceptionFinction.HandleOtherExption(ex);
			}
		}

		/// <summary>
		/// A hand-entered price on the tree row locks its parameters.
		/// </summary>
		protected override bool IsLocked(BaseGrid grid)
		{
			BaseGrid tree = grid.ParentGrid;
			bool byHand;
			return tree != null && tree.Row >= tree.Rows.Fixed && tree.Row < tree.Rows.Count
				&& bool.TryParse(Convert.ToString(tree[tree.Row, tree.Cols.Fixed + PrjFTreeCalCols.ColIsByHand]), out byHand) && byHand;
		}

		protected override void Compute(BaseGrid grid)
		{
			double k = Value(grid, "_K");
			// A zero coefficient would divide by zero, so it falls back to 0.8, written back.
			if (Math.Abs(k) <= 0.0000001)
			{
				k = 0.8;
				SetValue(grid, "_K", k);
			}
			double lost = Value(grid, "_WindLost");
			if (lost >= 100.0)
				lost = 0;
			double windFee = Divide(Value(grid, "_WindMachinefee") + Value(grid, "_WindWaterMachineFee"), Value(grid, "_WindMachineNum") * 60 * k)
				/ (1 - lost / 100) + Value(grid, "_WindForCoolfee") + Value(grid, "_WindmachineRepare");
			SetValue(grid, "_WindFee", windFee);

			BaseGrid tree = grid.ParentGrid;
			if (tree == null || tree.Row < tree.Rows.Fixed || tree.Row >= tree.Rows.Count || IsLocked(grid))
				return;
			double basePrice;
			if (!double.TryParse(Convert.ToString(tree[tree.Row, tree.Cols.Fixed + PrjFTreeCalCols.ColBaseprice]), out basePrice))
				basePrice = 0;
			tree[tree.Row, tree.Cols.Fixed + PrjFTreeCalCols.Colprice, true] = Math.Round(windFee, 4);
			tree[tree.Row, tree.Cols.Fixed + PrjFTreeCalCols.ColbaseAndPrice, true] = Math.Round(windFee + basePrice, 4);
		}
	}
}
