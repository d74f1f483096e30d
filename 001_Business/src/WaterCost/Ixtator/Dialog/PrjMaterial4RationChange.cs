/*
 * Supplies material entries for the ration-change dialog with the same code, name and spell layout
 * as the other lists here.
 */
using System.Data.SqlClient;
using System.Data;

namespace WaterCost.Ixtator.Dialog
{
    public class PrjRationChangeAddmaterialcol
    {
        public static readonly int colgljcode = 0;
        public static readonly int Colname = 1;
        public static readonly int Colspell = 2;
    }

    public class PrjRationChangeAddmaterial : Business.PrjDataAccess
    {
        public PrjRationChangeAddmaterial()
        {
            this.GridCaption = "代号|名称|spell";
        }

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand dbCommand = new SqlCommand();

            dbCommand.Connection = m_Connection;
            dbCommand.CommandType = System.Data.CommandType.Text;
            // No WHERE clause or parameter is used, so every row of gljmaterial is returned
            // whatever the ration sort.
            dbCommand.CommandText = " Select gljcode ,name,spell from  gsfoundation.dbo.gljmaterial ";

            return dbCommand;
        }
    }
}
