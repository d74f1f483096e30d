/*
 * Expects an object array holding the price sort and then the user name, and passes both unchanged
 * as query filters; a null argument or an array shorter than two fails before any parameter is
 * built.
 */
using System.Data;
using System.Data.SqlClient;

namespace Business.Static
{
	public partial class ParameterDefine
	{
		public static SqlParameter[] get_SELECT_Price(object row)
		{
			object[] objs = (object[])row;
			object priceSort = objs[0];
			object userName = objs[1];
			SqlParameter[] sp =  {new SqlParameter("@PriceSort", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, priceSort ),
									new SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, userName )
								};
			return sp;
		}
	}
}
