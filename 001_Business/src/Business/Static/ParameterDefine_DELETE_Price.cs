/*
 * Builds the two parameters for deleting one price row: the row's PriceID, and a user name that is
 * either the trimmed current user or empty, depending on the row's allowEdit flag.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using VbLibrary.DataLayer;

namespace Business.Static
{
	public partial class ParameterDefine
	{
		public static SqlParameter[] get_DELETE_Price(object row)
		{
			DataRow dbRow = (DataRow)row;
			bool withUser = true;
			try
			{
				// A missing allowEdit column or a DBNull value makes this cast throw; once the
				// handler returns, withUser keeps its default of true.
				withUser = (bool)dbRow["allowEdit"];
			}
			catch(Exception ex)
			{
				Function.ExceptionFinction.HandleOtherExption(ex);
			}
			string username = withUser ? FoundationConnstr.UserName.Trim() : "";
			SqlParameter[] sp =  {
									new SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, username),
									new SqlParameter("@PriceID", SqlDbType.Int, 9, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dbRow[Business.EngineePrice.PrjPriceCols.PriceID])
								};
			return sp;
		}
	}
}
