/*
 * Copies the eight columns of a main assort DataRow into input parameters for updating it. GljCode
 * comes first, and the rest mirror the names, types and sizes used by the insert builder.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace Business.Static
{
	public partial class ParameterDefine
	{
		public static SqlParameter[] get_UPDATE_Assort(object row)
		{
			DataRow dbRow = (DataRow)row;
			// Every value comes straight from the row's indexer at call time; because the source
			// column is empty, a data adapter would not refresh these values from the row. A
			// DBNull field is sent as a database null, and ToPrinter goes as a Bit.
			SqlParameter[] sp =  {new SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortMainCols.GljCode] ),
									new SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortMainCols.Name] ),
									new SqlParameter("@Spell", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortMainCols.Spell] ),
									new SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortMainCols.Unit] ),
									new SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortMainCols.Price] ),
									new SqlParameter("@LimitPrice", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortMainCols.LimitPrice] ),
									new SqlParameter("@Memo", SqlDbType.VarChar, 200, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortMainCols.Memo] ),
									new SqlParameter("@ToPrinter", SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.PrjAssort.PrjAssortMainCols.ToPrinter] )
								};
			return sp;
		}
	}
}
