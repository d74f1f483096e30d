/*
 * Lists machine sort entries (treecode and name) for the ration-change dialog, using a query
 * limited to the current global ration sort; column indexes match both the caption and the SELECT
 * order.
 */
using System.Data.SqlClient;
using System.Data;

namespace WaterCost.Ixtator.Dialog
{
    public class PrjRationChangeAddMachineSortcol
    {
        public static readonly int coltreecode = 0;
        public static readonly int Colname = 1;
    }

    public class PrjRationChangeAddMachineSort : Business.PrjDataAccess
    {
        public PrjRationChangeAddMachineSort()
        {
            this.GridCaption = "代号|名称";
        }

        /// <summary>
        /// The row argument is not used; the filter comes only from TheGlobalRationSort.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand dbCommand = new SqlCommand();

            dbCommand.Connection = m_Connection;
            dbCommand.CommandType = System.Data.CommandType.Text;
            dbCommand.CommandText = " Select treecode,name from  gsfoundation.dbo.GljMachinesort where rationsort=@RationSort";
            dbCommand.Parameters.AddWithValue("@RationSort", TheGlobalRationSort.ID);

            return dbCommand;
        }
    }
}
