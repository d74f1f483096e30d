/*
 * Supplies a read-only machine category grid. It sets a four-column pipe-separated caption and
 * marks columns 0 and 1 as the ID and tree code. Rows are selected by a parameterless stored
 * procedure on the shared connection.
 */
using System.Data;
using System.Data.SqlClient;
using WaterCost.Ixtator;
using C1.Win.C1FlexGrid;
using C1.Win.C1FlexGrid.Util;
using Business.Static;

namespace Business.PrjMachine
{
	public class PrjMachineSort:PrjDataAccess
	{
		public PrjMachineSort()
		{
			GridCaption="TreeID|TreeCode|机械分类|ItemPriceNum";
			m_ColIdex=new ColIdexs();
			m_ColIdex.ID=0;
			m_ColIdex.TreeCode=1;
		}
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand comm=new SqlCommand();
			comm.Connection=m_Connection;
			comm.CommandType=CommandType.StoredProcedure;
			comm.CommandText="GS_Machine_SelectSort";
			return comm;
		}

		public override void OnBeforeEdit(BaseGrid grid,RowColEventArgs e)
		{
			base.OnBeforeEdit (grid, e);
			// Setting Cancel after the base call keeps every cell out of edit mode, whatever the
			// base handler left in e.Cancel.
			e.Cancel=true;
		}
	}
}
