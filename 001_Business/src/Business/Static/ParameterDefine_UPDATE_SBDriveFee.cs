/*
 * Copies sixteen columns of a drive-fee DataRow into input parameters for updating one record,
 * starting with @SBDriveID. Text fields go as VarChar, with the fee formula capped at 100
 * characters and the other-fee notes at 500. Amounts go as Decimal and the by-hand flag as a Bit.
 * Every value is read from the row at call time.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace Business.Static
{
	public partial class ParameterDefine
	{
		public static SqlParameter[] get_UPDATE_SBDriveFee(object row)
		{
			// The argument must be a DataRow; any other object throws InvalidCastException, and a
			// null argument leads to a NullReferenceException at the first column lookup.
			DataRow dbRow = (DataRow)row;
			// The eight Decimal parameters declare size 18, precision 0 and scale 4, describing
			// values with four digits after the decimal point, such as 1.2345. Column constants
			// are used as they stand, including coldSBCarAndTrain and ColSBisByhand, so a renamed
			// column must be changed here too; a missing column makes the indexer throw before the
			// array is built.
			SqlParameter[] sp =  {new SqlParameter("@SBDriveID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.SBDriveFee.PrjSBDriveFeeCols.colSBDriveID] ),
									new SqlParameter("@SBUserCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.SBDriveFee.PrjSBDriveFeeCols.colSBUserCode] ),
									new SqlParameter("@SBName", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.SBDriveFee.PrjSBDriveFeeCols.colSBName] ),
									new SqlParameter("@SBType", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.SBDriveFee.PrjSBDriveFeeCols.colSBtype] ),
									new SqlParameter("@SBFrom", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.SBDriveFee.PrjSBDriveFeeCols.colSBFrom] ),
									new SqlParameter("@SBFeeformula", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.SBDriveFee.PrjSBDriveFeeCols.colSBFeeformula] ),
									new SqlParameter("@SBfeeOther", SqlDbType.VarChar, 500, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.SBDriveFee.PrjSBDriveFeeCols.colSBfeeOther] ),
									new SqlParameter("@SBTrainlength", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4,string.Empty,DataRowVersion.Proposed, dbRow[Business.SBDriveFee.PrjSBDriveFeeCols.colSBTrainlength] ),
									new SqlParameter("@SBCarlength", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4,string.Empty,DataRowVersion.Proposed, dbRow[Business.SBDriveFee.PrjSBDriveFeeCols.colSBCarlength] ),
									new SqlParameter("@SBCarAndTrain", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4,string.Empty,DataRowVersion.Proposed, dbRow[Business.SBDriveFee.PrjSBDriveFeeCols.coldSBCarAndTrain] ),
									new SqlParameter("@SBDriveBXFee", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4,string.Empty,DataRowVersion.Proposed, dbRow[Business.SBDriveFee.PrjSBDriveFeeCols.colSBDriveBXFee] ),
									new SqlParameter("@SBBuyBGFee", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4,string.Empty,DataRowVersion.Proposed, dbRow[Business.SBDriveFee.PrjSBDriveFeeCols.colSBBuyBGFee] ),
									new SqlParameter("@SBBigAddFee", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4,string.Empty,DataRowVersion.Proposed, dbRow[Business.SBDriveFee.PrjSBDriveFeeCols.colSBBigAddFee] ),
									new SqlParameter("@SBnumforFee", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4,string.Empty,DataRowVersion.Proposed, dbRow[Business.SBDriveFee.PrjSBDriveFeeCols.colSBnumforFee] ),
									new SqlParameter("@SBIsByhand", SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0,string.Empty,DataRowVersion.Proposed, dbRow[Business.SBDriveFee.PrjSBDriveFeeCols.ColSBisByhand] ),
									new SqlParameter("@SBAllFee", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4,string.Empty,DataRowVersion.Proposed, dbRow[Business.SBDriveFee.PrjSBDriveFeeCols.colSBAllFee] )
								};
			// The returned array holds the sixteen parameters in the order above, with @SBAllFee
			// last.
			return sp;
		}
	}
}
