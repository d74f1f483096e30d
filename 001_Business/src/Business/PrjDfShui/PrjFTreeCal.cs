using System;
using System.Data;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;

using WaterCost.Ixtator;
using Business.Static;

namespace Business.PrjDfShui
{
	/// <summary>
	/// Columns of the compressed-air tree: the same layout as the water tree.
	/// </summary>
	public class PrjFTreeCalCols : PrjSTreeCalCols
	{
	}

	/// <summary>
	/// 施工用风目录树 (PriceMaterialDFS, sort DFS.FCal): the water tree's behaviour, with the air
	/// procedures' parameters, leaf codes C110020_nnnn, and _WindFee as the leaf's computed price.
	/// </summary>
	public class PrjFTreeCal : PrjSTreeCal
	{
		public PrjFTreeCal()
			: base()
		{
			GridCaption = "TreeId|TreeCode|MaterialCode|价区名称|Spell|unit|BasepriceNumber|基价|计算价格|比例(%)|合价|是否手算|sort";
		}

		#region GetCommand
		public override SqlCommand Get_SelectCommand(object row)
		{
			return Command("[dbo].[GS_FSTree_Select]", ParameterDefine.get_SELECT_FTree(row));
		}

		public override SqlCommand Get_InsertCommand(object row)
		{
			return Command("[dbo].[GS_FSTree_Insert]", ParameterDefine.get_INSERT_FTree(row));
		}

		public override SqlCommand Get_UpdateCommand(object row)
		{
			return Command("[dbo].[GS_FSTree_Update]", ParameterDefine.get_UPDATE_FTree(row));
		}

		public override SqlCommand Get_DeleteCommand(object row)
		{
			return Command("[dbo].[GS_FSTree_Delete]", ParameterDefine.get_delete_FTree(row));
		}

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
		/// The next free code of the air leaves: one more than the highest four-digit suffix.
		/// </summary>
		private string getAutoGljCode()
		{
			object ret = TheModule.ExecuteScalar(CommandType.Text,
				"SELECT max(RIGHT(LEFT(gljcode, 12), 4)) AS num FROM PriceMaterialDFS WHERE RIGHT(LEFT(gljcode, 12),4) BETWEEN '0000' and '9999' AND sort=@Sort",
				new SqlParameter("@Sort", DFS.FCal));
			int maxnum;
			if (ret == null || !int.TryParse(ret.ToString(), out maxnum))
				maxnum = 0;
			return "C110020_" + (maxnum + 1).ToString("0000");
		}

		/// <summary>
		/// A new row is an air leaf with its own material code, priced automatically.
		/// </summary>
		public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
		{
			if (dRow == null) return;
			if (_gridRow != null) MapC1Row2DataRow(_gridRow, dRow, colFixed);
			object[] values = { getAutoGljCode(), 0, 0, false, DFS.FCal, 0, -1, 0 };
			int[] cols = { PrjFTreeCalCols.ColMaterialCode, PrjFTreeCalCols.Colprice, PrjFTreeCalCols.ColSJPercent, PrjFTreeCalCols.ColIsByHand,
							 PrjFTreeCalCols.ColSort, PrjFTreeCalCols.ColBaseprice, PrjFTreeCalCols.ColBasePriceNumber, PrjFTreeCalCols.ColbaseAndPrice };
			for (int i = 0; i < cols.Length; i++)
			{
				dRow[cols[i]] = values[i];
				if (_gridRow != null) _gridRow[colFixed + cols[i]] = values[i];
			}
		}

		/// <summary>
		/// Switching a leaf's by-hand flag resets its price to the _WindFee of its parameters; the
		/// tree's totals follow through OnCellChanged.
		/// </summary>
		public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
		{
			int level = Convert.ToString(grid[e.Row, grid.Cols.Fixed + PrjFTreeCalCols.ColTreeCode]).Length / 4;
			if (e.Col != grid.Cols.Fixed + PrjFTreeCalCols.ColIsByHand || level != 3)
			{
				base.AfterEdit(grid, e);
				return;
			}
			BaseGrid parGrid = TheModule.m_PrjFpar.TheGrid;
			decimal windFee = 0;
			int parRow = parGrid == null ? -1 : TheModule.m_PrjFpar.getRow("_WindFee", parGrid);
			if (parRow >= 0 && !decimal.TryParse(Convert.ToString(parGrid[parRow, parGrid.Cols.Fixed + PrjFParCalCols.ColFldEle_Num]), out windFee))
				windFee = 0;
			grid[e.Row, grid.Cols.Fixed + PrjFTreeCalCols.Colprice, true] = windFee;
		}

		/// <summary>
		/// Only the number formats; the air tree has no base-price lookup.
		/// </summary>
		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			if (grid == null) return;
			grid.Cols[grid.ColFixed + PrjFTreeCalCols.ColBaseprice].Format = "0.000";
			grid.Cols[grid.ColFixed + PrjFTreeCalCols.ColbaseAndPrice].Format = "0.000";
			grid.Cols[grid.ColFixed + PrjFTreeCalCols.Colprice].Format = "0.000";
		}
	}
}
