/*
 * Builds the SqlParameter arrays for the insert, update, delete and select commands behind
 * supplementary material details, stone main entries, stone tree nodes and SBDriveFee records.
 * Every builder except get_SELECT_StoneTree casts its object argument to a DataRow and reads each
 * value by the column-name constants of PrjAppendrationDetailCols, PrjStoneMainCols,
 * PrjStoneTreeCols or PrjSBDriveFeeCols. Each call returns a new array and the class holds no
 * fields, so arrays from separate calls never share parameter objects. Three inserts declare the
 * new key as an output parameter that the caller reads after the command runs, while
 * get_INSERT_StoneMain sends its key, @GljCode, as input and gets nothing back.
 */
using System;
using System.Data.SqlClient;
using System.Data;

using Business.AppendRation;
using Business.PrjStone;
using Business.SBDriveFee;

namespace Business.Static
{
    public partial class ParameterDefine
    {
        #region 工料机补充数据

        /// <summary>
        /// Builds parameters for inserting a supplementary material detail row. The row must be a
        /// DataRow holding every column named below, or the cast or column lookup throws.
        /// </summary>
        public static SqlParameter[] get_INSERT_appdrationdetail(object row)
        {
            // Empty cells in the row come back from the indexer as DBNull.Value, and that value is
            // sent to the server as SQL NULL, not as an empty string or zero.
            DataRow dr = (DataRow)row;
            // @GljId is an output parameter, so the command fills it with the new key after
            // execution and the caller reads it back from this array.
            SqlParameter[] Output =
			{
				new SqlParameter("@GljId", SqlDbType.Int, 4, ParameterDirection.Output, true, 0, 0, string.Empty, DataRowVersion.Proposed, null),
				new SqlParameter("@Unit", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjAppendrationDetailCols.ColUnit]),
				new SqlParameter("@Amount", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjAppendrationDetailCols.ColAmount]),
				new SqlParameter("@GljType", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjAppendrationDetailCols.ColGljType]),
				new SqlParameter("@AppendRationCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjAppendrationDetailCols.ColAppendRationCode]),
				new SqlParameter("@DetailCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjAppendrationDetailCols.ColDetailCode])
			};

            // The array keeps declaration order, so @GljId stays at index 0 for any caller that
            // reads the new key by position rather than by name.
            return Output;
        }

        /// <summary>
        /// Builds the single key parameter for deleting a supplementary material detail row.
        /// </summary>
        public static SqlParameter[] get_DELETE_appdrationdetail(object row)
        {
            // Only the GljId column is read, so a row needs no other detail columns for a delete
            // to be built.
            DataRow dr = (DataRow)row;
            // @GljId is declared here as NVarChar(20), while the insert declares it as Int; the
            // row value is sent as text through this parameter.
            SqlParameter[] Output =
			{
				new SqlParameter("@GljId", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjAppendrationDetailCols.ColGljId])
			};

            return Output;
        }

        #endregion

        #region 石材设置
        public static SqlParameter[] get_UPDATE_StoneMain(object row)
        {
            // If the row's table lacks any of the six PrjStoneMainCols columns used here, the
            // string indexer throws an ArgumentException before the array is built.
            DataRow dr = (DataRow)row;
            // Decimal parameters use precision 18 and scale 4, so a price such as 12.34567 is sent
            // rounded to four decimal places.
            SqlParameter[] Output =
			{
				new SqlParameter("@GljCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneMainCols.ColGljCode]),
				new SqlParameter("@Unit", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneMainCols.ColUnit]),
				new SqlParameter("@name", SqlDbType.NVarChar,50, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneMainCols.ColName]),
				new SqlParameter("@price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneMainCols.ColPrice]),
				new SqlParameter("@limitprice", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneMainCols.ColLimitPrice]),
				new SqlParameter("@memo", SqlDbType.NVarChar, 200, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneMainCols.ColMemo])
			};

            // This array has six parameters and no @treeid, so the tree id held in the row is not
            // sent on update; get_INSERT_StoneMain adds it as a seventh parameter.
            return Output;
        }
        public static SqlParameter[] get_INSERT_StoneMain(object row)
        {
            // No output parameter is declared, so the caller receives no generated key. The entry
            // is named by the @GljCode it sends, the same column that get_DELETE_StoneMain keys
            // on.
            DataRow dr = (DataRow)row;
            // The comma after the last element is allowed in a C# array initializer and adds no
            // element, so the array holds exactly seven parameters.
            SqlParameter[] Output =
			{
				new SqlParameter("@GljCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneMainCols.ColGljCode]),
				new SqlParameter("@Unit", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneMainCols.ColUnit]),
				new SqlParameter("@name", SqlDbType.NVarChar,50, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneMainCols.ColName]),
				new SqlParameter("@price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneMainCols.ColPrice]),
				new SqlParameter("@limitprice", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneMainCols.ColLimitPrice]),
				new SqlParameter("@memo", SqlDbType.NVarChar, 200, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneMainCols.ColMemo]),
                new SqlParameter("@treeid", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneMainCols.colTreeid]),
			};

            // @treeid is the only Int in this array. A row value that cannot convert to a 32-bit
            // integer fails when the command executes, not when this method builds the array.
            return Output;
        }
        /// <summary>
        /// Builds the key parameter for deleting a stone main entry by its material code.
        /// </summary>
        public static SqlParameter[] get_DELETE_StoneMain(object row)
        {
            // Only the GljCode column is read, so a row that holds the code is enough for this
            // delete.
            DataRow dr = (DataRow)row;
            SqlParameter[] Output =
			{
				new SqlParameter("@Gljcode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneMainCols.ColGljCode])
			};

            return Output;
        }
	
        /// <summary>
        /// Builds the lookup parameter for reading a stone tree by material code. The argument is a
        /// plain value, not a DataRow.
        /// </summary>
        public static SqlParameter[] get_SELECT_StoneTree(object row)
        {
            // A null row becomes the literal "unknow" so the parameter is never null; any other
            // object is passed as its ToString() text, not read as a DataRow.
            string dr = row == null ? "unknow" : row.ToString();
            // The parameter size is 20, so a longer ToString() result is cut to 20 characters when
            // sent. The fallback "unknow" has 6 characters and fits.
            SqlParameter[] Output =
			{
				new SqlParameter("@GljCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr)
			};

            // The array has one parameter, so the lookup goes by material code alone, with no
            // fixed sort value such as the STree and SPar selects send.
            return Output;
        }


        /// <summary>
        /// Builds the key parameter for deleting one stone tree node by its tree id.
        /// </summary>
        public static SqlParameter[] get_DELETE_StoneTree(object row)
        {
            // Only ColTreeId is read. Neither the node's tree code nor any child node is part of
            // this parameter set.
            DataRow dr = (DataRow)row;
            // @treeid is Int, so the row value must convert to a 32-bit integer or be DBNull by
            // the time the command runs.
            SqlParameter[] Output =
			{
				new SqlParameter("@treeid", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColTreeId])
			};

            return Output;
        }

        /// <summary>
        /// Builds parameters for inserting a stone tree node. The row must carry every
        /// PrjStoneTreeCols column used here.
        /// </summary>
        public static SqlParameter[] get_INSERT_StoneTree(object row)
        {
            // Twenty parameters are built from nineteen row columns. @TreeID is the only one that
            // takes no value from the row.
            DataRow dr = (DataRow)row;
            // @TreeID is an output parameter started as DBNull, and the command returns the new
            // node id through it. The update passes the same name as input, so callers must not
            // share one array between both calls.
            SqlParameter[] Output =
			{
				new SqlParameter("@GljCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColGljCode]),
				new SqlParameter("@Unit", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColUnit]),
				new SqlParameter("@name", SqlDbType.NVarChar,50, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColName]),
				new SqlParameter("@price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColPrice]),
				new SqlParameter("@pricenum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColPricenum]),
				new SqlParameter("@totalpercent", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.Coltotalpercent]),
				new SqlParameter("@PriceQl", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColPriceQl]),
				new SqlParameter("@memo", SqlDbType.NVarChar, 500, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColMemo]),
				new SqlParameter("@Amount", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColAmount]),
				new SqlParameter("@QcNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColQcNum]),
				new SqlParameter("@Total", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColTotal]),
				new SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Output, true, 0, 0, string.Empty, DataRowVersion.Proposed, DBNull.Value),
				new SqlParameter("@PriceID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColPriceID]),
				new SqlParameter("@PriceQlID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColPriceQlID]),
				new SqlParameter("@TreeCode", SqlDbType.NVarChar, 100, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColTreeCode]),
				new SqlParameter("@UserCode", SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColUserCode]),
			    new SqlParameter("@priceQLNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColpriceQLNum]),
			    new SqlParameter("@PriceZSNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColPriceZSNum]),
				new SqlParameter("@pricecode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColPriceCode]),
				new SqlParameter("@priceqlcode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColPriceQlcode])


			};
            // After execution the new node id is in @TreeID at index 11 of this array, not at
            // index 0 as in get_INSERT_appdrationdetail and get_INSERT_SBDriveFee.
            return Output;
        }

        public static SqlParameter[] get_UPDATE_StoneTree(object row)
        {
            // Unlike get_UPDATE_STree, this update sends @TreeCode, so the tree code held in the
            // row is passed along with the node's other fields.
            DataRow dr = (DataRow)row;
            // @memo allows 500 characters here, while the stone main commands allow 200 for @memo.
            SqlParameter[] Output =
			{
				new SqlParameter("@GljCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColGljCode]),
				new SqlParameter("@Unit", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColUnit]),
				new SqlParameter("@name", SqlDbType.NVarChar,50, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColName]),
				new SqlParameter("@price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColPrice]),
				new SqlParameter("@pricenum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColPricenum]),
				new SqlParameter("@PriceQl", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColPriceQl]),
				new SqlParameter("@memo", SqlDbType.NVarChar, 500, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColMemo]),
				new SqlParameter("@Amount", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColAmount]),
				new SqlParameter("@QcNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColQcNum]),
				new SqlParameter("@Total", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColTotal]),
				new SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColTreeId]),
				new SqlParameter("@PriceID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColPriceID]),
				new SqlParameter("@PriceQlID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColPriceQlID]),
				new SqlParameter("@TreeCode", SqlDbType.NVarChar, 100, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColTreeCode]),
				new SqlParameter("@UserCode", SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColUserCode]),
			    new SqlParameter("@priceQLNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColpriceQLNum]),
			    new SqlParameter("@PriceZSNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColPriceZSNum]),
				new SqlParameter("@pricecode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColPriceCode]),
				new SqlParameter("@totalpercent", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.Coltotalpercent]),
                new SqlParameter("@priceqlcode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjStoneTreeCols.ColPriceQlcode])			
            };
            return Output;
        }
        #endregion

        #region 超大件运费
        /// <summary>
        /// Builds the insert set for one SBDriveFee record. The new SBDriveID comes back through
        /// the first parameter.
        /// </summary>
        public static SqlParameter[] get_INSERT_SBDriveFee(object row)
        {
            // Fifteen columns are read from the row. A null argument passes the cast and then
            // fails with a NullReferenceException at the first lookup, colSBUserCode.
            DataRow dr = (DataRow)row;
            // @SBIsByhand is a Bit, so the row value must convert to a boolean or DBNull. The
            // formula and other fee fields are sent as text (100 and 500 characters), not as
            // numbers.
            SqlParameter[] Output =
			{
				new SqlParameter("@SBDriveID", SqlDbType.Int, 4, ParameterDirection.Output, true, 0, 0, string.Empty, DataRowVersion.Proposed, null),
				new SqlParameter("@SBUserCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjSBDriveFeeCols.colSBUserCode]),
				new SqlParameter("@SBName", SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjSBDriveFeeCols.colSBName]),
				new SqlParameter("@SBType", SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjSBDriveFeeCols.colSBtype]),
				new SqlParameter("@SBFrom", SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjSBDriveFeeCols.colSBFrom]),
				new SqlParameter("@SBFeeformula", SqlDbType.NVarChar, 100, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjSBDriveFeeCols.colSBFeeformula]),
				new SqlParameter("@SBfeeOther", SqlDbType.NVarChar, 500, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjSBDriveFeeCols.colSBfeeOther]),
				new SqlParameter("@SBTrainlength", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjSBDriveFeeCols.colSBTrainlength]),
				new SqlParameter("@SBCarlength", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjSBDriveFeeCols.colSBCarlength]),
				new SqlParameter("@SBCarAndTrain", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjSBDriveFeeCols.coldSBCarAndTrain]),
				new SqlParameter("@SBDriveBXFee", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjSBDriveFeeCols.colSBDriveBXFee]),
				new SqlParameter("@SBBuyBGFee", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjSBDriveFeeCols.colSBBuyBGFee]),
				new SqlParameter("@SBBigAddFee", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjSBDriveFeeCols.colSBBigAddFee]),
				new SqlParameter("@SBnumforFee", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjSBDriveFeeCols.colSBnumforFee]),
				new SqlParameter("@SBIsByhand", SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, dr[PrjSBDriveFeeCols.ColSBisByhand]),
				new SqlParameter("@SBAllFee", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, string.Empty, DataRowVersion.Proposed, dr[PrjSBDriveFeeCols.colSBAllFee])
			};

            // The array holds sixteen entries, and @SBDriveID stays at index 0, where its value
            // can be read once the command has run.
            return Output;
        }
        #endregion

    }
}
