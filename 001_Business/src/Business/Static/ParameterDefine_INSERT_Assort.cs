/*
 * Copies the eight columns of a main assort DataRow into input parameters for inserting it. Each
 * value is read from the row at call time and passed unchanged, so a DBNull field is sent as a
 * database null. The update builder for main rows repeats the same eight names, types and sizes.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace Business.Static
{
	public partial class ParameterDefine
	{
		public static SqlParameter[] get_INSERT_Assort(object row)
		{
			DataRow dbRow = (DataRow)row;
			// The source column is empty and the value is given directly, so nothing here binds
			// back to the row later through a data adapter. Size caps the characters sent for each
			// VarChar value, for example at most 100 for Name.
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
