/*
 * Builds the update parameters for one price row. @UpdatorName carries the current user name as
 * is, and @UserName is trimmed or empty depending on the row's allowEdit flag. The row's price
 * fields and its existing PriceID follow.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using VbLibrary.DataLayer;

namespace Business.Static
{
	public partial class ParameterDefine
	{
		public static SqlParameter[] get_UPDATE_Price(object row)
		{
			DataRow dbRow = (DataRow)row;
			// Defaults to true, so a row without a usable allowEdit value still sends the current
			// user name, provided the handler returns.
			bool withUser = true;
			try
			{
				withUser = (bool)dbRow["allowEdit"];
			}
			catch(Exception ex)
			{
				Function.ExceptionFinction.HandleOtherExption(ex);
			}
			// Example: with allowEdit false, @UserName is an empty string while @UpdatorName still
			// carries the full, untrimmed user name.
			string username = withUser ? FoundationConnstr.UserName.Trim() : "";
			
			// Here @PriceID is an Input taken from the row, unlike the insert builder, where it is
			// an Output.
			SqlParameter[] sp =  {
									new SqlParameter("@UpdatorName", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, FoundationConnstr.UserName),
									new SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, username),
									new SqlParameter("@PriceCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.EngineePrice.PrjPriceCols.PriceCode] ),
									new SqlParameter("@Name", SqlDbType.VarChar, 200, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.EngineePrice.PrjPriceCols.Name] ),
									new SqlParameter("@Unit", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.EngineePrice.PrjPriceCols.Unit] ),
									new SqlParameter("@Price", SqlDbType.Decimal, 19, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.EngineePrice.PrjPriceCols.Price] ),
									new SqlParameter("@FeeSortID", SqlDbType.Int, 9, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.EngineePrice.PrjPriceCols.FeeSortID] ),
									new SqlParameter("@ConstructPlan", SqlDbType.VarChar, 500, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.EngineePrice.PrjPriceCols.ConstructPlan] ),
									new SqlParameter("@PriceID", SqlDbType.Int, 9, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.EngineePrice.PrjPriceCols.PriceID] ),
									new SqlParameter("@PriceSort", SqlDbType.Int, 9, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.EngineePrice.PrjPriceCols.PriceSort] )
								};
			return sp;
		}
	}
}
