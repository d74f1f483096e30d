/*
 * Builds the two leading key parameters for deleting one assort detail row, @GljCode and
 * @DetailCode, reading both through the detail column constants of the given DataRow.
 */
using System.Data;
using System.Data.SqlClient;

namespace Business.Static
{
	public partial class ParameterDefine
	{
		public static SqlParameter[] get_Delete_AssortDetail(object row)
		{
			DataRow dbRow = (DataRow)row;
			SqlParameter[] sp =  {new SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.GljCode] ),
									new SqlParameter("@DetailCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.DetailCode] )
								};
			return sp;
		}
	}
}
