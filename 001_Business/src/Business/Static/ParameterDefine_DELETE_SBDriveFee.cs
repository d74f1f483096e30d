/*
 * Turns a DataRow into the single Int parameter @SBDriveID used to delete one drive-fee record;
 * the argument must be a DataRow, and its value is read when this runs.
 */
using System.Data;
using System.Data.SqlClient;

namespace Business.Static
{
	public partial class ParameterDefine
	{
		public static SqlParameter[] get_DELETE_SBDriveFee(object row)
		{
			DataRow dbRow = (DataRow)row;
			SqlParameter[] sp =  {new SqlParameter("@SBDriveID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.SBDriveFee.PrjSBDriveFeeCols.colSBDriveID] )
								};
			return sp;
		}
	}
}
