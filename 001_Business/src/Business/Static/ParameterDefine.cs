/*
 * Turns one table row, or one key value, into an array of typed SqlParameter objects for a single
 * database command, with one static method per command: project properties, fee-detail and
 * fee-main insert, update, delete and select, and manual-material records. Each method reads its
 * values from the row at the moment it is called, through the column-name constants of the
 * matching Cols class. A later change to the row is not reflected in an array already built. The
 * methods share no state and can be called in any order; none of them opens a connection or runs a
 * command, they only return the array.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using Business.PrjManage;
using Business.FetchFee;
using Business.PrjManualCal;
namespace Business.Static
{
    public partial class ParameterDefine
    {
        /// <summary>
        /// Every parameter here uses the ten-argument SqlParameter constructor: name, type, size,
        /// direction, nullable flag, precision, scale, source column, source version and value.
        /// Because the source column is the empty string, a DataAdapter maps nothing from the row,
        /// and the Proposed version argument has no effect. The value argument is what gets sent. A
        /// DBNull in a column is passed through as SQL NULL.
        /// </summary>
        public static SqlParameter[] get_UPDATE_PROPERTY(DataRow _row)
        {
            // String fields are capped by their declared size: an input string longer than Size is
            // sent as only its first Size characters. So a 120-character ItemName reaches the
            // server as its first 100, while Memo keeps up to 2000. The quantity fields declare
            // precision 18 and scale 4; TotalFee declares scale 0. The two Bit fields take the
            // row's boolean values.
            SqlParameter[] parameters = { 
				                        new SqlParameter("@ItemName", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManage.PrjPropertyCols.ColItemName]),
                                        new SqlParameter("@EditerName", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManage.PrjPropertyCols.ColEditerName]),
                                        new SqlParameter("@CheckerName",SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManage.PrjPropertyCols.ColCheckerName]),
                                        new SqlParameter("@EditerCode",SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManage.PrjPropertyCols.ColEditerCode]),
                                        new SqlParameter("@CheckerCode",SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManage.PrjPropertyCols.ColCheckerCode]),
                                        new SqlParameter("@EditUnit",SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManage.PrjPropertyCols.ColEditUnit]),
                                        new SqlParameter("@EditTime",SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManage.PrjPropertyCols.ColEditTime]),
                                        new SqlParameter("@BuildUnit",SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManage.PrjPropertyCols.ColBuildUnit]),
                                        new SqlParameter("@CheckUnit",SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManage.PrjPropertyCols.ColCheckUnit]),
                                        new SqlParameter("@ConstructUnit",SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManage.PrjPropertyCols.ColConstructUnit]),
                                        new SqlParameter("@WatchUnit",SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManage.PrjPropertyCols.ColWatchUnit]),
                                        new SqlParameter("@ItemPlace",SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManage.PrjPropertyCols.ColItemPlace]),
                                        new SqlParameter("@TotalFee",SqlDbType.Decimal, 9, ParameterDirection.Input, true, 18, 0, "", DataRowVersion.Proposed, _row[PrjManage.PrjPropertyCols.ColTotalFee]),
                                        new SqlParameter("@ManualNum",SqlDbType.Decimal, 9, ParameterDirection.Input, true, 18, 4, "", DataRowVersion.Proposed, _row[PrjManage.PrjPropertyCols.ColManualNUm]),
                                        new SqlParameter("@MaterialNum",SqlDbType.Decimal, 9, ParameterDirection.Input, true, 18, 4, "", DataRowVersion.Proposed, _row[PrjManage.PrjPropertyCols.ColMaterialNum]),
                                        new SqlParameter("@MachineNum",SqlDbType.Decimal, 9, ParameterDirection.Input, true, 18, 4, "", DataRowVersion.Proposed, _row[PrjManage.PrjPropertyCols.ColMachineNum]),
                                        new SqlParameter("@LimitMaterialPrice",SqlDbType.Bit, 1, ParameterDirection.Input, true, 1, 0, "", DataRowVersion.Proposed,  _row[PrjManage.PrjPropertyCols.ColLimitMaterialPrice]),
                                        new SqlParameter("@MaterialCalFormula",SqlDbType.VarChar, 250, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManage.PrjPropertyCols.ColMaterialCalFormula]),
                                        new SqlParameter("@Memo",SqlDbType.VarChar, 2000, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManage.PrjPropertyCols.ColMemo]),
                                        new SqlParameter("@GysNum",SqlDbType.Decimal, 9, ParameterDirection.Input, true, 18, 4, "", DataRowVersion.Proposed,  _row[PrjManage.PrjPropertyCols.ColGysNum]),
                                        new SqlParameter("@ISGys",SqlDbType.Bit, 1, ParameterDirection.Input, true, 1, 0, "", DataRowVersion.Proposed,  _row[PrjManage.PrjPropertyCols.ColckbISGys]),
                                        new SqlParameter("@CalcluteUnit",SqlDbType.Decimal, 9, ParameterDirection.Input, true, 18, 4, "", DataRowVersion.Proposed,  _row[PrjManage.PrjPropertyCols.ColCalcluteUnit]),
                                       };
            return parameters;
        }
        public static SqlParameter[] get_SELECT_FeeDetail(object row)
        {
            // -1 is the key sent whenever the argument is not a boxed int.
            int TreeID = -1;
            try
            {
                // Unboxing with (int) succeeds only for an object that is exactly a boxed Int32.
                // For example, 7 gives 7, but 7L, (short)7, "7" and DBNull.Value all throw
                // InvalidCastException. A null argument throws NullReferenceException.
                TreeID = (int)row;
            }
            catch (Exception)
            {
                // Every failure is swallowed, so the method always returns a one-parameter array
                // instead of throwing, with -1 as the key in the failing cases.
                TreeID = -1;
            }
            SqlParameter[] parameters = { 
				new SqlParameter("@FeeSortID", SqlDbType.Int , 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, TreeID),
                                        };
            return parameters;
        }
        /// <summary>
        /// Builds the parameters for inserting one fee-detail record; the row's own TreeID column
        /// is not read here.
        /// </summary>
        public static SqlParameter[] get_Insert_FeeDetail(object row)
        {
            // The cast throws InvalidCastException when the argument is not a DataRow. None of the
            // insert, update or delete methods catch it, unlike the two select methods.
            DataRow _row = (DataRow)row;
            // @TreeID is an Output parameter with a null starting value and sits at index 0.
            // Whatever value the command assigns to it can be read afterwards from
            // parameters[0].Value. The Decimal field @Fee declares precision 0, which lets the
            // provider infer precision from the value, and scale 4.
            SqlParameter[] parameters = { 
				                        new SqlParameter("@TreeID", SqlDbType.Int , 4, ParameterDirection.Output, true, 0, 0, "", DataRowVersion.Proposed, null),
                                        new SqlParameter("@FeeSortID", SqlDbType.Int , 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeedetailCols.ColFeeSortID]),
                                        new SqlParameter("@TreeCode", SqlDbType.VarChar , 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeedetailCols.ColTreeCode]),
                                        new SqlParameter("@UserCode", SqlDbType.VarChar , 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeedetailCols.ColUserCode]),
                                        new SqlParameter("@Name", SqlDbType.VarChar , 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeedetailCols.ColName]),
                                        new SqlParameter("@CalBase", SqlDbType.VarChar , 200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeedetailCols.ColCalBase]),
                                        new SqlParameter("@Unit", SqlDbType.VarChar , 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeedetailCols.ColUnit]),
                                        new SqlParameter("@Fee", SqlDbType.Decimal , 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, _row[PrjFetchFeedetailCols.ColFee]),
                                        new SqlParameter("@IsShow", SqlDbType.Bit , 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeedetailCols.ColIsShow])                                        
                                        };
            return parameters;
        }
        public static SqlParameter[] get_Update_FeeDetail(object row)
        {
            DataRow _row = (DataRow)row;
            // @TreeID comes first here as an input. If the row's TreeID is DBNull, for instance on
            // a row whose key was never filled in, NULL is sent as the key.
            SqlParameter[] parameters = { 	
				                        new SqlParameter("@TreeID", SqlDbType.Int , 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeedetailCols.ColTreeID]),
                                        new SqlParameter("@TreeCode", SqlDbType.VarChar , 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeedetailCols.ColTreeCode]),
                                        new SqlParameter("@UserCode", SqlDbType.VarChar , 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeedetailCols.ColUserCode]),
                                        new SqlParameter("@Name", SqlDbType.VarChar , 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeedetailCols.ColName]),
                                        new SqlParameter("@CalBase", SqlDbType.VarChar , 200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeedetailCols.ColCalBase]),
                                        new SqlParameter("@Unit", SqlDbType.VarChar , 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeedetailCols.ColUnit]),
                                        new SqlParameter("@Fee", SqlDbType.Decimal , 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, _row[PrjFetchFeedetailCols.ColFee]),
                                        new SqlParameter("@IsShow", SqlDbType.Bit , 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeedetailCols.ColIsShow])                                        
                                        };
            return parameters;
        }
        public static SqlParameter[] get_Delete_FeeDetail(object row)
        {
            DataRow _row = (DataRow)row;
            SqlParameter[] parameters = { 
				                        new SqlParameter("@TreeID", SqlDbType.Int , 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeedetailCols.ColTreeID])
                                        };
            return parameters;
        }
        public static SqlParameter[] get_Insert_FeeMain(object row)
        {
            DataRow _row = (DataRow)row;
            // The three quantity fields use size 18, precision 0 (inferred from the value) and
            // scale 4. @FeeSort and @CalFormula are limited to 50 and 200 characters.
            SqlParameter[] parameters = { 
				                        new SqlParameter("@FeeSortID", SqlDbType.Int , 4, ParameterDirection.Output, true, 0, 0, "", DataRowVersion.Proposed, null),
                                        new SqlParameter("@FeeSort", SqlDbType.VarChar , 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeeCols.ColFeeSort]),
                                        new SqlParameter("@CalFormula", SqlDbType.VarChar , 200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeeCols.ColCalFormula]),
                                        new SqlParameter("@ManualNum", SqlDbType.Decimal , 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, _row[PrjFetchFeeCols.ColManualNum]),
                                        new SqlParameter("@MaterialNum", SqlDbType.Decimal , 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, _row[PrjFetchFeeCols.ColMaterialNum]),
                                        new SqlParameter("@MachineNum", SqlDbType.Decimal , 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, _row[PrjFetchFeeCols.ColMachineNum]),
                                        };
            return parameters;
        }
        public static SqlParameter[] get_Update_FeeMain(object row)
        {
            DataRow _row = (DataRow)row;
            SqlParameter[] parameters = { 
				                        new SqlParameter("@FeeSortID", SqlDbType.Int , 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeeCols.ColFeeSortID]),
                                        new SqlParameter("@FeeSort", SqlDbType.VarChar , 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeeCols.ColFeeSort]),
                                        new SqlParameter("@CalFormula", SqlDbType.VarChar , 200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeeCols.ColCalFormula]),
                                        new SqlParameter("@ManualNum", SqlDbType.Decimal , 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, _row[PrjFetchFeeCols.ColManualNum]),
                                        new SqlParameter("@MaterialNum", SqlDbType.Decimal , 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, _row[PrjFetchFeeCols.ColMaterialNum]),
                                        new SqlParameter("@MachineNum", SqlDbType.Decimal , 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, _row[PrjFetchFeeCols.ColMachineNum]),
                                        };
            return parameters;
        }
        public static SqlParameter[] get_Delete_FeeMain(object row)
        {
            DataRow _row = (DataRow)row;
            SqlParameter[] parameters = { 
				                        new SqlParameter("@FeeSortID", SqlDbType.Int , 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjFetchFeeCols.ColFeeSortID])
                                        };
            return parameters;
        }
        //保存切换
        public static SqlParameter[] get_UPDATE_MANUAL(object row)
        {
            // Update for a manual-material record. It sends twelve fields, one more than the
            // insert: @isbyhand, which the insert never sends.
            DataRow _row = (DataRow)row;
            // @AllowDelete declares size 0 here and 1 in the insert. For fixed-length types such
            // as Bit and Int, SqlParameter ignores Size, so neither that difference nor the size
            // 10 on the Int fields changes what is sent.
            SqlParameter[] parameters = { 
				                        new SqlParameter("@AllowDelete", SqlDbType.Bit , 0, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.AllowDelete]),
                                        new SqlParameter("@GljCode", SqlDbType.VarChar , 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.GljCode]),
                                        new SqlParameter("@Name", SqlDbType.VarChar , 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.Name]),
                                        new SqlParameter("@Spell", SqlDbType.VarChar , 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.Spell]),
                                        new SqlParameter("@Unit", SqlDbType.VarChar , 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.Unit]),
                                        new SqlParameter("@Price", SqlDbType.Decimal , 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.Price]),
                                        new SqlParameter("@AreaKind", SqlDbType.Int , 10, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.AreaKind]),
                                        new SqlParameter("@EngineeType", SqlDbType.Int , 10, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.EngineeType]),
                                        new SqlParameter("@Grade", SqlDbType.Int , 10, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.Grade]),
                                        new SqlParameter("@LimitPrice", SqlDbType.Decimal , 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.LimitPrice]),
                                        new SqlParameter("@Memo", SqlDbType.VarChar , 200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.Memo]),
                                        new SqlParameter("@isbyhand", SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.isbyhand])
                                        };
            string tmpstr = _row[PrjManualCal.PrjManualCols.GljCode].ToString();
            return parameters;
        }
        //删除切换
        public static SqlParameter[] get_DELETE_MANUAL(object row)
        {
            // Delete sends only @GljCode as a VarChar of 20. A code longer than 20 characters
            // would be cut to its first 20 before being sent.
            DataRow _row = (DataRow)row;
            SqlParameter[] parameters = { 
				                        new SqlParameter("@GljCode", SqlDbType.VarChar , 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.GljCode])
                                        };
            return parameters;
        }
        //新增切换
        public static SqlParameter[] get_INSERT_MANUAL(object row)
        {
            // Insert for a manual-material record. Unit and Price come after Grade here, not after
            // Spell as in the update, and @isbyhand is absent. SqlClient passes parameters by
            // name, so the order matters only to code that reads the array by index.
            DataRow _row = (DataRow)row;
            // The row is read as-is: a DBNull in any of these columns becomes SQL NULL, because
            // every parameter is declared nullable.
            SqlParameter[] parameters = { 
				                        new SqlParameter("@AllowDelete", SqlDbType.Bit , 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.AllowDelete]),
                                        new SqlParameter("@GljCode", SqlDbType.VarChar , 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.GljCode]),
                                        new SqlParameter("@Name", SqlDbType.VarChar , 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.Name]),
                                        new SqlParameter("@Spell", SqlDbType.VarChar , 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.Spell]),
                                        new SqlParameter("@AreaKind", SqlDbType.Int , 10, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.AreaKind]),
                                        new SqlParameter("@EngineeType", SqlDbType.Int , 10, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.EngineeType]),
                                        new SqlParameter("@Grade", SqlDbType.Int , 10, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.Grade]),
                                        new SqlParameter("@Unit", SqlDbType.VarChar , 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.Unit]),
                                        new SqlParameter("@Price", SqlDbType.Decimal , 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.Price]),
                                        new SqlParameter("@LimitPrice", SqlDbType.Decimal , 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.LimitPrice]),
                                        new SqlParameter("@Memo", SqlDbType.VarChar , 200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjManualCal.PrjManualCols.Memo])
                                        };
            return parameters;
        }
        //查询手工材料机切换
        public static SqlParameter[] get_SELECT_MANUALCAL(object row)
        {
            // "unknown" is the code sent whenever the argument cannot supply one.
            string GjCode = "unknown";
            try
            {
                // The try covers three failures, and each leaves the fallback in place: a
                // non-DataRow argument throws InvalidCastException, a null argument throws
                // NullReferenceException at the indexer, and a table without the GljCode column
                // throws ArgumentException.
                DataRow _row = (DataRow)row;
                // ToString on a DBNull value does not throw, so a row whose code is DBNull does
                // not take the fallback path.
                GjCode = _row[PrjManualCal.PrjManualCols.GljCode].ToString();
            }
            catch (Exception)
            {
                GjCode = "unknown"; ;
            }
            // Only one input parameter, a VarChar of 20, is sent. A code read from the row that is
            // longer than 20 characters is cut to its first 20.
            SqlParameter[] parameters = { 
				                        new SqlParameter("@GLjCode", SqlDbType.VarChar , 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, GjCode)
                                        };
            return parameters;
        }
    }
}
