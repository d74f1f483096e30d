using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;

using WaterCost.Ixtator;
using Business.Static;

namespace Business.PrjDfShui
{
	/// <summary>
	/// 施工用电参数表 (PriceMaterialDFSParMain, sort DFS.DCal). Each row is one parameter found by
	/// its spell; the prices follow the parameters:
	/// 电网电价 _DnetFee = _baseDFee ÷ ((1-_HighpressLineLost%)×(1-_Change35KVLost%)) + _RepareFeeWithoutChanged,
	/// 自发电价 _EngineDfee = _EngineTotalFee ÷ (_EngineSelfNumber×_K×(1-_FactoryUsedNum%)×(1-_ChangeLost%)) + _DfeeforCooling + _RepareFeeWithChanged,
	/// 综合电价 _DFeeAll = _DnetFee×_DnetFeeNum% + _EngineDfee×_EngineDFeeNum%.
	/// The grid's UserData is the total box and UserData2 the by-hand check box of the page.
	/// </summary>
	public class PrjDParCal : PrjDataAccess
	{
		public PrjDParCal()
			: base()
		{
			// The order here must match the column indexes in PrjDParCalCols.
			GridCaption = "parID|GljCode|FldEleID|参数名称|单位|数量|备注|FldEleSPell|sort";
			m_ColIdex = new ColIdexs();
			m_ColIdex.ID = 0;
		}

		public override int DataColFrozen
		{
			get { return 4; }
		}

		/// <summary>
		/// Rows whose number is computed here or by the machine grids, so they are not typed in.
		/// </summary>
		protected virtual string[] ComputedSpells
		{
			get { return new string[] { "_DnetFee", "_EngineDfee", "_DFeeAll", "_EngineSelfNumber", "_EngineTotalFee" }; }
		}

		/// <summary>
		/// Rows the machine grids write; a change there computes the prices again.
		/// </summary>
		protected virtual string[] FedSpells
		{
			get { return new string[] { "_EngineSelfNumber", "_EngineTotalFee" }; }
		}

		#region GetCommand
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText = "[dbo].[GS_FSpar_Select]";
			cmd.Parameters.AddRange(SelectParameters(row));
			return cmd;
		}

		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText = "[dbo].[GS_DPar_Update]";
			cmd.Parameters.AddRange(UpdateParameters(row));
			return cmd;
		}

		protected virtual SqlParameter[] SelectParameters(object row)
		{
			return ParameterDefine.get_SELECT_DPar(row);
		}

		protected virtual SqlParameter[] UpdateParameters(object row)
		{
			return ParameterDefine.get_UPDATE_DPar(row);
		}
		#endregion GetCommand

		#region Events
		public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
		{
			if (e.Col == grid.Cols.Fixed + PrjDParCalCols.ColFldEle_Num)
				Compute(grid);
		}

		public override void OnCellChanged(BaseGrid grid, int row, int col)
		{
			foreach (string spell in FedSpells)
				if (row >= 0 && row == getRow(spell, grid))
				{
					Compute(grid);
					return;
				}
		}

		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			if (IsLocked(grid))
			{
				e.Cancel = true;
				return;
			}
			if (e.Col != grid.Cols.Fixed + PrjDParCalCols.ColFldEle_Num)
				return;
			foreach (string spell in ComputedSpells)
				if (e.Row == getRow(spell, grid))
					e.Cancel = true;
		}

		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			if (grid == null)
				return;
			grid.Cols[grid.ColFixed + PrjDParCalCols.ColFldEle_Num].Format = "0.000";
		}

		public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
		{
			try
			{
				if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count || e.Col != grid.ColFixed + PrjDParCalCols.ColFldEle_Num)
					return;
				// Zero quantities show as blank.
				if (Math.Abs(decimal.Parse(grid[e.Row, e.Col].ToString())) <= 0.00001m)
					e.Text = "";
			}
			catch (Exception)
			{
			}
		}
		#endregion Events

		/// <summary>
		/// A ticked by-hand box on the page locks the electricity parameters.
		/// </summary>
		protected virtual bool IsLocked(BaseGrid grid)
		{
			CheckBox byHand = grid.UserData2 as CheckBox;
			return byHand != null && byHand.Checked;
		}

		/// <summary>
		/// Computes the three electricity prices; unless the price is typed by hand, the page's
		/// total box takes the combined price.
		/// </summary>
		protected virtual void Compute(BaseGrid grid)
		{
			double netFee = Divide(Value(grid, "_baseDFee"),
				(1 - Value(grid, "_HighpressLineLost") / 100) * (1 - Value(grid, "_Change35KVLost") / 100))
				+ Value(grid, "_RepareFeeWithoutChanged");
			double engineFee = 0;
			double engineCapacity = Value(grid, "_EngineSelfNumber");
			if (Math.Abs(engineCapacity) > 0.0000001)
				engineFee = Divide(Value(grid, "_EngineTotalFee"),
					engineCapacity * Value(grid, "_K") * (1 - Value(grid, "_FactoryUsedNum") / 100) * (1 - Value(grid, "_ChangeLost") / 100))
					+ Value(grid, "_DfeeforCooling") + Value(grid, "_RepareFeeWithChanged");
			double allFee = netFee * Value(grid, "_DnetFeeNum") / 100 + engineFee * Value(grid, "_EngineDFeeNum") / 100;

			SetValue(grid, "_DnetFee", netFee);
			SetValue(grid, "_EngineDfee", engineFee);
			SetValue(grid, "_DFeeAll", allFee);

			TextBox total = grid.UserData as TextBox;
			if (total != null && !IsLocked(grid))
				total.Text = allFee.ToString("0.000");
		}

		/// <summary>
		/// The row whose spell equals strSpell (trimmed), or -1; the first match wins.
		/// </summary>
		public int getRow(string strSpell, BaseGrid grid)
		{
			for (int row = 0; row < grid.Rows.Count; row++)
				if (Convert.ToString(grid[row, grid.Cols.Fixed + PrjDParCalCols.ColFldEle_SPell]).Trim().Equals(strSpell))
					return row;
			return -1;
		}

		/// <summary>
		/// The number of the parameter; 0 when it is missing or not a number.
		/// </summary>
		protected double Value(BaseGrid grid, string spell)
		{
			int row = getRow(spell, grid);
			double value;
			if (row < 0 || !double.TryParse(Convert.ToString(grid[row, grid.Cols.Fixed + PrjDParCalCols.ColFldEle_Num]), out value))
				return 0;
			return value;
		}

		protected void SetValue(BaseGrid grid, string spell, double value)
		{
			int row = getRow(spell, grid);
			if (row >= 0)
				grid[row, grid.Cols.Fixed + PrjDParCalCols.ColFldEle_Num, true] = Math.Round(value, 4);
		}

		/// <summary>
		/// a/b, or 0 when b is (nearly) 0.
		/// </summary>
		protected static double Divide(double a, double b)
		{
			return Math.Abs(b) <= 0.0000001 ? 0 : a / b;
		}
	}
}
