/*
 * Loads the adjustment schemes offered for one ration into a read-only grid: the select command
 * calls a stored procedure with the global ration sort and the ration code held in the grid's
 * UserData, and OnBeforeEdit cancels every edit.
 */
using System.Data;
using System.Data.SqlClient;
using Business;
using C1.Win.C1FlexGrid;

namespace WaterCost.Ixtator.Dialog
{
    /// <summary>
    /// Indexes of the ID, name and memo columns, matching the three caption segments.
    /// </summary>
    public class PrjRationChangeMainCol
    {
        public static readonly int CalMainID = 0;//RationChangeMainID
        public static readonly int Calname = 1;//Name
        public static readonly int calmemo = 2;//备注
    }

    public class PrjRationChangeMain : PrjDataAccess
    {
        public PrjRationChangeMain()
        {
            this.GridCaption = "编号|调整方案|备注";
        }

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand dbCommand = new SqlCommand();
            dbCommand.Connection = m_Connection;
            dbCommand.CommandType = CommandType.StoredProcedure;
            dbCommand.CommandText = "GS_000RationChangeMain_Select";                   
            
            // Both parameters are inputs; the ration code is sized at 20 characters, and
            // TheGrid.UserData must be non-null before this runs or ToString throws.
            SqlParameter[] dbParameters = new SqlParameter[]{
                new SqlParameter(
                "@RationSort",
                SqlDbType.Int,
                4,
                ParameterDirection.Input,
                true,
                10,
                0,
                "",
                DataRowVersion.Current,
                TheGlobalRationSort.ID),
                new SqlParameter(
                "@RationCode",
                SqlDbType.NVarChar,
                20,
                ParameterDirection.Input,
                true,
                0,
                0,
                "",
                DataRowVersion.Current,
                TheGrid.UserData.ToString())};

            foreach (SqlParameter p in dbParameters)
                dbCommand.Parameters.Add(p);

            return dbCommand;
        }

        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            // Cancelling here blocks in-grid editing of every cell.
            e.Cancel = true;
        }
    }
}
