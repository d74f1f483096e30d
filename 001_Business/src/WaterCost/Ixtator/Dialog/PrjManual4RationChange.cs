/*
 * Supplies manual entries for the ration-change dialog: a three-column grid caption plus a select
 * command over gsfoundation.dbo.GljManual filtered by the global ration sort ID.
 */
using System.Data.SqlClient;
using System.Data;

namespace WaterCost.Ixtator.Dialog
{
    public class PrjRationChangeAddManualcol
    {
        /// <summary>
        /// Indexes 0 to 2 line up with gljcode, name and spell in the SELECT and with the caption
        /// segments.
        /// </summary>
        public static readonly int colgljcode = 0;
        public static readonly int Colname = 1;
        public static readonly int Colspell = 2;
    }

    public class PrjRationChangeAddManual : Business.PrjDataAccess
    {
        public PrjRationChangeAddManual()
        {
            this.GridCaption = "代号|名称|spell";
        }

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand dbCommand = new SqlCommand();

            dbCommand.Connection = m_Connection;
            dbCommand.CommandType = System.Data.CommandType.Text;
            dbCommand.CommandText = " Select gljcode ,name,spell from  gsfoundation.dbo.GljManual where rationsort=@RationSort";
            dbCommand.Parameters.AddWithValue("@RationSort", TheGlobalRationSort.ID);

            return dbCommand;
        }
    }
}
