/*
 * Builds the parameters for inserting one price row: the current user name, seven input values
 * read from the DataRow, and an output @PriceID whose value the procedure sets.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using VbLibrary.DataLayer;

namespace Business.Static
{
	public partial class ParameterDefine
	{
		public static SqlParameter[] get_INSERT_Price(object row)
		{
			DataRow dbRow = (DataRow)row;
			
			// Unlike the delete and update builders, insert does not consult allowEdit, so the
			// trimmed current user name is always sent.
			string username = FoundationConnstr.UserName.Trim();
			// @PriceID is an Output parameter at index 7 and starts as DBNull; after the command
			// runs, its Value holds what the procedure wrote, so any caller that reads it by
			// position depends on this order. Price uses Size 19 here, against 9 in the assort
			// builders.
			SqlParameter[] sp =  {
									new SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, username),
									new SqlParameter("@PriceCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.EngineePrice.PrjPriceCols.PriceCode] ),
									new SqlParameter("@Name", SqlDbType.VarChar, 200, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.EngineePrice.PrjPriceCols.Name] ),
									new SqlParameter("@Unit", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.EngineePrice.PrjPriceCols.Unit] ),
									new SqlParameter("@Price", SqlDbType.Decimal, 19, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.EngineePrice.PrjPriceCols.Price] ),
									new SqlParameter("@FeeSortID", SqlDbType.Int, 9, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.EngineePrice.PrjPriceCols.FeeSortID] ),
									new SqlParameter("@ConstructPlan", SqlDbType.VarChar, 500, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.EngineePrice.PrjPriceCols.ConstructPlan] ),
									new SqlParameter("@PriceID", SqlDbType.Int, 9, ParameterDirection.Output, true, 0, 0,string.Empty,DataRowVersion.Proposed, DBNull.Value ),
									new SqlParameter("@PriceSort", SqlDbType.Int, 9, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.EngineePrice.PrjPriceCols.PriceSort] )
								};
			return sp;
		}
	}
}
