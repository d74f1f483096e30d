/*
 * Lists machine entries for the ration-change dialog: the constructor sets a three-column caption
 * and Get_SelectCommand builds a query filtered by the current global ration sort.
 */
using System.Data.SqlClient;
using System.Data;
using C1.Win.C1FlexGrid;

namespace WaterCost.Ixtator.Dialog
{
    public class PrjRationChangeAddMachinecol
    {
        /// <summary>
        /// Column indexes follow the SELECT order gljcode, name, spell and the caption's
        /// pipe-separated order.
        /// </summary>
        public static readonly int colgljcode = 0;
        public static readonly int Colname = 1;
        public static readonly int Colspell = 2;
    }

    public class PrjRationChangeAddMachine : Business.PrjDataAccess
    {
        public PrjRationChangeAddMachine()
        {
            this.GridCaption = "代号|名称|spell";
        }

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand dbCommand = new SqlCommand();

            dbCommand.Connection = m_Connection;
            dbCommand.CommandType = System.Data.CommandType.Text;
            dbCommand.CommandText = " Select gljcode ,name,spell from  gsfoundation.dbo.GljMachine where rationsort=@RationSort";
            // The ration sort is bound as a parameter rather than concatenated into the SQL text.
            dbCommand.Parameters.AddWithValue("@RationSort", TheGlobalRationSort.ID);

            return dbCommand;
        }
    }
}
