/*
 * Builds the price-ID and user-name parameters for a query from an optional two-element object
 * array.
 */
using System.Data;
using System.Data.SqlClient;

namespace Business.Static
{
	public partial class ParameterDefine
	{
		public static SqlParameter[] get_SELECT_PriceRation(object row)
		{
			object[] objs = (object[])row;
			// If the array is null, these defaults of -999 and an empty user name are sent.
			int priceID = -999;
			string username = "";
			if(objs != null)
			{
				// objs[0] must be a boxed int exactly; a boxed long or decimal throws
				// InvalidCastException when unboxed.
				priceID = (int)objs[0];
				username = (string)objs[1];
			}

			SqlParameter[] sp =  {new SqlParameter("@PriceID", SqlDbType.Int, 9, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, priceID ),
									new SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, username )
								};
			return sp;
		}
	}
}
