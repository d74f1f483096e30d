/*
 * Wraps the GljCode of a main assort DataRow in a single VarChar(20) parameter for deletion; an
 * argument that is not a DataRow fails at the cast.
 */
using System.Data;
using System.Data.SqlClient;

namespace Business.Static
{
	public partial class ParameterDefine
	{
		public static SqlParameter[] get_Delete_Assort(object row)
		{
			DataRow dbRow = (DataRow)row;
			SqlParameter[] sp =  {new SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortMainCols.GljCode] )
								};
			return sp;
		}
	}
}
