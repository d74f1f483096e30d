/*
 * Shows and edits the settlement table that a stored procedure builds from the money flow. The
 * caption adapts to the project's money unit and to the number of plan years. After ComputEnd
 * fills the table, year amounts and text columns can be edited. Each year edit recomputes the
 * row's total from all 25 year columns.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Text.RegularExpressions;
using C1.Win.C1FlexGrid;
using WaterCost.Ixtator;
using Business.Static;

namespace Business.PrjMoneyYyear
{
	/// <summary>
	/// 资金结算表 (PrjMoneyFinal), laid out as PrjMoneyFinalCol. ComputEnd builds it again from the
	/// money flow; afterwards the year amounts, names and memo can be edited, and a row's total
	/// follows its years.
	/// </summary>
	public class PrjMoneyFinal : PrjDataAccess
	{
		public PrjMoneyFinal()
		{
			m_ColIdex = new ColIdexs();
			m_ColIdex.ID = PrjMoneyFinalCol.colTreeID;
		}

		/// <summary>
		/// The years of the investment plan are captioned 第n年.
		/// </summary>
		public override string GridCaption
		{
			get
			{
				// The unit reads 元 when CalcluteUnit is 1 and 万元 otherwise. The first GYSyear
				// placeholders YPn are then renamed 第n年, e.g. 3 years give 第1年 to 第3年 and leave
				// YP4 to YP25.
				string caption = "TreeID|编号|工程或费用名称|合计({0}元)";
				for (int i = 1; i <= 25; i++)
					caption += "|YP" + i;
				caption += "|备注";
				caption = string.Format(caption, Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - 1.0M) < 0.00001M ? "" : "万");
				int years = TheModule.m_PrjMoneyYearInfo.GYSyear;
				MatchCollection matches = Regex.Matches(caption, @"YP[0-9]+");
				// Works from the last match back, so a replacement never shifts the index of a
				// match still to be done.
				for (int i = Math.Min(matches.Count, years) - 1; i >= 0; i--)
					caption = caption.Substring(0, matches[i].Index) + "第" + (i + 1) + "年" + caption.Substring(matches[i].Index + matches[i].Length);
				return caption;
			}
		}

		public override int DataColFrozen
		{
			get { return 3; }
		}

		/// <summary>
		/// Takes no parameters; the procedure is called for the whole table.
		/// </summary>
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand command = new SqlCommand();
			command.Connection = m_Connection;
			command.CommandType = CommandType.StoredProcedure;
			command.CommandText = "GS_MoneyFinal_Select";
			return command;
		}

		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand command = new SqlCommand();
			command.Connection = m_Connection;
			command.CommandType = CommandType.StoredProcedure;
			command.CommandText = "GS_MoneyFinal_Update";
			command.Parameters.AddRange(ParameterDefine.get_UPDATE_MoneyFinal(row));
			return command;
		}

		/// <summary>
		/// 计算结算表: fills PrjMoneyFinal from the money flow and the final settings.
		/// </summary>
		public void ComputEnd()
		{
			TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "GS_MoneyFinal_ComputeEnd");
		}

		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			// Locks every column up to and including the tree ID, and also the total, which
			// AfterEdit maintains.
			if (e.Col <= grid.ColFixed + PrjMoneyFinalCol.colTreeID || e.Col == grid.ColFixed + PrjMoneyFinalCol.coltotalMoney)
				e.Cancel = true;
		}

		public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
		{
			if (e.Col < grid.ColFixed + PrjMoneyFinalCol.colYP1 || e.Col > grid.ColFixed + PrjMoneyFinalCol.colYP25)
				return;
			decimal total = 0, value;
			// Cells that do not parse are skipped, e.g. 100, 250.5 and a blank give 350.5.
			for (int col = PrjMoneyFinalCol.colYP1; col <= PrjMoneyFinalCol.colYP25; col++)
				if (decimal.TryParse(Convert.ToString(grid[e.Row, grid.ColFixed + col]), out value))
					total += value;
			grid[e.Row, grid.ColFixed + PrjMoneyFinalCol.coltotalMoney, true] = total;
		}

		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			if (grid == null) return;
			for (int col = PrjMoneyFinalCol.coltotalMoney; col <= PrjMoneyFinalCol.colYP25; col++)
				grid.Cols[grid.ColFixed + col].Format = "0.00";
		}

		public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
		{
			decimal value;
			// Zero amounts show as blank.
			if (e.Row >= grid.Rows.Fixed && e.Col >= grid.ColFixed + PrjMoneyFinalCol.coltotalMoney && e.Col <= grid.ColFixed + PrjMoneyFinalCol.colYP25
				&& decimal.TryParse(Convert.ToString(grid[e.Row, e.Col]), out value) && Math.Abs(value) < 0.00001M)
				e.Text = "";
		}
	}
}
