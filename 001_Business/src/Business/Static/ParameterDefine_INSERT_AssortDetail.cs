/*
 * Copies the nine columns of an assort detail DataRow into input parameters for inserting it,
 * starting with the parent GljCode and the row's own DetailCode. Values are taken from the row
 * when the method runs, so later edits to the row do not reach the returned array.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace Business.Static
{
	public partial class ParameterDefine
	{
		public static SqlParameter[] get_INSERT_AssortDetail(object row)
		{
			DataRow dbRow = (DataRow)row;
			// The four Decimal parameters pass precision and scale as 0, while the update builder
			// for detail rows passes a scale of 3. ChangeFormula is sent as text of at most 50
			// characters and is not evaluated here.
			SqlParameter[] sp =  {new SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.GljCode] ),
									new SqlParameter("@DetailCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.DetailCode] ),
									new SqlParameter("@Name", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.Name] ),
									new SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.Unit] ),
									new SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.Price] ),
									new SqlParameter("@LimitPrice", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.LimitPrice] ),
									new SqlParameter("@OldAmount", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.OldAmount] ),
									new SqlParameter("@ChangeFormula", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.ChangeFormula] ),
									new SqlParameter("@NewAmount", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.NewAmount] )
								};
			return sp;
		}
	}
}
