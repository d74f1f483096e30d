/*
 * Describes a read-only grid of material categories loaded from one parameterless stored
 * procedure, with column indexes that match the three-part GridCaption.
 */
using System.Data;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;

namespace Business.PrjMaterialCal
{
	/// <summary>
	/// 材料系数工料材料分类数据列描述
	/// </summary>
	public class PrjMaterialSortCols
	{
		/// <summary>字段：索引号</summary>
		public static int ColTreeID=0;
		/// <summary>字段：树形编码</summary>
		public static int ColTreeCode=1;
		/// <summary>字段：工料机名称</summary>
		public static int ColGLjName=2;
	}

	public class PrjMaterialSort:PrjDataAccess
	{
		


		public PrjMaterialSort()
		{
			GridCaption ="TreeID|TreeCode|材料分类";
			// Marks column 0 as the row ID and column 1 as the tree code, matching ColTreeID and
			// ColTreeCode.
			m_ColIdex =new ColIdexs();
			m_ColIdex.ID =0;
			m_ColIdex.TreeCode =1;
		}
     	public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand cmd =new SqlCommand();
			cmd.Connection =m_Connection;
			cmd.CommandType=CommandType.StoredProcedure;
			cmd.CommandText ="GS_Material_SelectSort";
			return cmd;
		}
		public override void OnBeforeEdit(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			base.OnBeforeEdit(grid, e);
			// Every edit is cancelled after the base handler runs, whatever the column.
			e.Cancel =true;
		}

		public override void OnBeforeShowGrid(WaterCost.Ixtator.BaseGrid grid)
		{
			base.OnBeforeShowGrid (grid);
		}
	}
}
