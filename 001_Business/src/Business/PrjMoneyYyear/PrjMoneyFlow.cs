using System.Data;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using WaterCost.Ixtator;

namespace Business.PrjMoneyYyear
{
	/// <summary>
	/// Columns of the money-flow tree, in the order of its caption.
	/// </summary>
	public class PrjMoneyFlowCols
	{
		public static int colSortID = 0;
		public static int colTreeID = 1;
		public static int colTreecode = 2;
		public static int colcode = 3;
		public static int colname = 4;
		public static int coltotalMoney = 5;
	}

	/// <summary>
	/// 资金流量: the tree of the investment items (sort and item of the annual investment)
	/// whose money flow the detail grid shows. It is read only.
	/// </summary>
	public class PrjMoneyFlow : PrjDataAccess
	{
		public PrjMoneyFlow()
		{
			GridCaption = "SortID|TreeID|TreeCode|编号|工程或费用名称|投资合计";
			m_ColIdex = new ColIdexs();
			m_ColIdex.ID = PrjMoneyFlowCols.colTreeID;
			m_ColIdex.TreeCode = PrjMoneyFlowCols.colTreecode;
		}

		public override int DataColFrozen
		{
			get { return 5; }
		}

		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand command = new SqlCommand();
			command.Connection = m_Connection;
			command.CommandType = CommandType.StoredProcedure;
			command.CommandText = "GS_MoneyFlow_Select";
			return command;
		}

		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			e.Cancel = true;
		}

		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			if (grid == null) return;
			grid.Cols[grid.ColFixed + PrjMoneyFlowCols.coltotalMoney].Format = "0.00";
		}
	}
}
