/*
 * Takes the parent GljCode value itself rather than a DataRow; a null argument becomes the literal
 * "unknown", so the query still receives a non-null filter value.
 */
using System.Data;
using System.Data.SqlClient;

namespace Business.Static
{
	public partial class ParameterDefine
	{
		public static SqlParameter[] get_SELECT_AssortDetail(object row)
		{

			SqlParameter[] sp =  {new SqlParameter("@ParentGljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, row == null ? "unknown" : row)
								};
			return sp;
		}
	}
}
