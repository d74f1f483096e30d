/*
 * Describes a read-only grid of report categories, built like the material category grid: one
 * parameterless stored procedure, the ID in column 0 and the tree code in column 1.
 */
using System.Data;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;

namespace Business.PrjReportSort
{
	/// <summary>
	/// 报表分类数据列描述
	/// </summary>
	public class PrjReportSortCols
	{
		/// <summary>字段：索引号</summary>
		public static int ColTreeID=0;
		/// <summary>字段：树形编码</summary>
		public static int ColTreeCode=1;
		/// <summary>字段：名称</summary>
		public static int ColName=2;
	}

	public class PrjReportSort:PrjDataAccess
	{
		

		public PrjReportSort()
		{
			GridCaption ="TreeID|TreeCode|报表分类";
			m_ColIdex =new ColIdexs();
			m_ColIdex.ID =0;
			m_ColIdex.TreeCode =1;
		}




		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand cmd =new SqlCommand();
			cmd.Connection =m_Connection;
			cmd.CommandType=CommandType.StoredProcedure;
			cmd.CommandText ="GS_Report_SELECT_Sort";
			return cmd;
		}
		public override void OnBeforeEdit(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			base.OnBeforeEdit(grid, e);
			// Cancels every edit, whatever the base handler decided.
			e.Cancel =true;
		}

	}
}
