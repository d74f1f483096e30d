/*
 * Copies the nine columns of an assort detail DataRow into input parameters for updating it.
 * GljCode and DetailCode come first, followed by the name, unit, price, amount and formula fields.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace Business.Static
{
	public partial class ParameterDefine
	{
		public static SqlParameter[] get_UPDATE_AssortDetail(object row)
		{
			DataRow dbRow = (DataRow)row;
			// Price, LimitPrice, OldAmount and NewAmount declare precision 0 and scale 3, so each
			// parameter describes values with three digits after the decimal point, for example
			// 12.345; the insert builder passes scale 0 for the same fields. The two VarChar(20)
			// keys and the 50-character Name and ChangeFormula cap how much text is sent.
			SqlParameter[] sp =  {new SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.GljCode] ),
									new SqlParameter("@DetailCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.DetailCode] ),
									new SqlParameter("@Name", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.Name] ),
									new SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.Unit] ),
									new SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 3,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.Price] ),
									new SqlParameter("@LimitPrice", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 3,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.LimitPrice] ),
									new SqlParameter("@OldAmount", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 3,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.OldAmount] ),
									new SqlParameter("@ChangeFormula", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.ChangeFormula] ),
									new SqlParameter("@NewAmount", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 3,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortDetailCols.NewAmount] )
								};
			return sp;
		}
	}
}
