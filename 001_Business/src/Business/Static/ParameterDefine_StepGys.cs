/*
 * Builds the SQL parameter arrays used to insert, update and delete one row of the PrjStepGys
 * table, taking every value from a DataRow that callers pass as a plain object. Each of the three
 * methods casts the row, reads the columns named by Business.PrjStepGys.PrjStepGysCols and wraps
 * each value in a typed SqlParameter, so the caller only has to attach the array to a command.
 * Insert and update send the same twenty fields. On insert, the @TreeID parameter is an output
 * whose value the caller reads back after the command runs. Delete sends only the row's TreeID.
 */
using System;

namespace Business.Static
{
    public partial class ParameterDefine
    {
        #region SetpGys

        /// <summary>
        /// 计价项目工料机新增参数
        /// </summary>
        public static System.Data.SqlClient.SqlParameter[] get_INSERT_SetpGys(object row)
        {
            // The cast throws InvalidCastException when row is not a DataRow. A null row gets
            // through the cast but makes the first column read below throw.
            System.Data.DataRow dr = (System.Data.DataRow)row;
            // Each value is read through the row's indexer without a version, so a row in the
            // middle of an edit supplies its proposed values and any other row supplies its
            // current ones. Empty cells come back as DBNull.Value and go to the server as SQL
            // NULL. The source column is empty, so the Proposed setting has no effect and only the
            // value taken here is sent. VarChar values longer than their size are cut down before
            // sending; for example, a 60-character Name would be sent as its first 50 characters.
            System.Data.SqlClient.SqlParameter[] parameter = new System.Data.SqlClient.SqlParameter[]{
				 new System.Data.SqlClient.SqlParameter("@SortID",System.Data.SqlDbType.Int,4,System.Data.ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colSortID]),
                     new System.Data.SqlClient.SqlParameter("@TreeID",System.Data.SqlDbType.Int,4,System.Data.ParameterDirection.Output,false,0,0,"",System.Data.DataRowVersion.Proposed,null),
                     new System.Data.SqlClient.SqlParameter("@TreeCode",System.Data.SqlDbType.VarChar,50,System.Data.ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colTreeCode]),
                     new System.Data.SqlClient.SqlParameter("@Code",System.Data.SqlDbType.VarChar,10,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colCode]),
                     new System.Data.SqlClient.SqlParameter("@Name",System.Data.SqlDbType.VarChar,50,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colName]),
                     new System.Data.SqlClient.SqlParameter("@GGxh",System.Data.SqlDbType.VarChar,100,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colGGxh]),
                     new System.Data.SqlClient.SqlParameter("@Unit",System.Data.SqlDbType.VarChar,10,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colUnit]),
                     new System.Data.SqlClient.SqlParameter("@Amount",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,true,0,4,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colAmount]),
                     new System.Data.SqlClient.SqlParameter("@CalBase",System.Data.SqlDbType.VarChar,200,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colCalBase]),
                     new System.Data.SqlClient.SqlParameter("@Price",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,true,0,4,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colPrice]),
                     new System.Data.SqlClient.SqlParameter("@PriceID",System.Data.SqlDbType.Int,4,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colPriceID]),
                     new System.Data.SqlClient.SqlParameter("@FixturePrice",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,true,0,4,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colFixturePrice]),
                     new System.Data.SqlClient.SqlParameter("@Total",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,true,0,4,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colTotal]),
                     new System.Data.SqlClient.SqlParameter("@FixtureTotal",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,true,0,4,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colFixtureTotal]),
                     new System.Data.SqlClient.SqlParameter("@TypeName",System.Data.SqlDbType.Int,4,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colTypeName]),
                     new System.Data.SqlClient.SqlParameter("@Memo",System.Data.SqlDbType.VarChar,100,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colMemo]),
                     new System.Data.SqlClient.SqlParameter("@IsMainFixture",System.Data.SqlDbType.Bit,1,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colIsMainFixture]),
                     new System.Data.SqlClient.SqlParameter("@PriceCode",System.Data.SqlDbType.VarChar,50,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colPriceCode]),
                     new System.Data.SqlClient.SqlParameter("@IsSum",System.Data.SqlDbType.Bit,1,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colIsSum]),
                     new System.Data.SqlClient.SqlParameter("@SBdriveID",System.Data.SqlDbType.Int,4,System.Data.ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colDriveFeeID])
            };
            // @TreeID sits at index 1 with no input value, so after the command runs the caller
            // can read what the server wrote into parameter[1].Value. Every call builds new
            // parameter objects. A SqlParameter can belong to only one command's collection at a
            // time, so the array has to be rebuilt for each command.
            return parameter;
        }

        /// <summary>
        /// 删除耗材
        /// </summary>
        public static System.Data.SqlClient.SqlParameter[] get_DELETE_StepGys(object row)
        {
            // As in the insert method, a row that is not a DataRow fails the cast, and a null row
            // fails when its column is read.
            System.Data.DataRow dr = (System.Data.DataRow)row;
            // Only TreeID is read from the row, so the other columns may hold anything. A row that
            // has already been deleted from its DataTable cannot be read through the
            // default-version indexer, so callers need to build these parameters before the row is
            // deleted.
            System.Data.SqlClient.SqlParameter[] parameter = new System.Data.SqlClient.SqlParameter[]{
                    new System.Data.SqlClient.SqlParameter("@TreeID",System.Data.SqlDbType.Int,4,System.Data.ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Proposed, dr[Business.PrjStepGys.PrjStepGysCols.colTreeID])
            };
            // The one-element array goes to a single command, and each call returns a new array.
            return parameter;

        }

        /// <summary>
        /// 计价项目工料机编辑参数
        /// </summary>
        public static System.Data.SqlClient.SqlParameter[] get_UPDATE_StepGys(object row)
        {
            // The cast has the same failure cases as in the insert and delete methods.
            System.Data.DataRow dr = (System.Data.DataRow)row;
            // Here @TreeID is an input read from the row and identifies the record, while the
            // other nineteen names, types, sizes and scales match the insert array one for one. A
            // change to a column's size or type therefore has to be made in both methods.
            // @SBdriveID again takes its value from the colDriveFeeID column.
            System.Data.SqlClient.SqlParameter[] parameter = new System.Data.SqlClient.SqlParameter[]{
                     new System.Data.SqlClient.SqlParameter("@TreeID",System.Data.SqlDbType.Int,4,System.Data.ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Proposed, dr[Business.PrjStepGys.PrjStepGysCols.colTreeID]),
				 new System.Data.SqlClient.SqlParameter("@SortID",System.Data.SqlDbType.Int,4,System.Data.ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colSortID]),
                     new System.Data.SqlClient.SqlParameter("@TreeCode",System.Data.SqlDbType.VarChar,50,System.Data.ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colTreeCode]),
                     new System.Data.SqlClient.SqlParameter("@Code",System.Data.SqlDbType.VarChar,10,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colCode]),
                     new System.Data.SqlClient.SqlParameter("@Name",System.Data.SqlDbType.VarChar,50,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colName]),
                     new System.Data.SqlClient.SqlParameter("@GGxh",System.Data.SqlDbType.VarChar,100,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colGGxh]),
                     new System.Data.SqlClient.SqlParameter("@Unit",System.Data.SqlDbType.VarChar,10,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colUnit]),
                     new System.Data.SqlClient.SqlParameter("@Amount",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,true,0,4,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colAmount]),
                     new System.Data.SqlClient.SqlParameter("@CalBase",System.Data.SqlDbType.VarChar,200,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colCalBase]),
                     new System.Data.SqlClient.SqlParameter("@Price",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,true,0,4,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colPrice]),
                     new System.Data.SqlClient.SqlParameter("@PriceID",System.Data.SqlDbType.Int,4,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colPriceID]),
                     new System.Data.SqlClient.SqlParameter("@FixturePrice",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,true,0,4,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colFixturePrice]),
                     new System.Data.SqlClient.SqlParameter("@Total",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,true,0,4,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colTotal]),
                     new System.Data.SqlClient.SqlParameter("@FixtureTotal",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,true,0,4,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colFixtureTotal]),
                     new System.Data.SqlClient.SqlParameter("@TypeName",System.Data.SqlDbType.Int,4,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colTypeName]),
                     new System.Data.SqlClient.SqlParameter("@Memo",System.Data.SqlDbType.VarChar,100,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colMemo]),
                     new System.Data.SqlClient.SqlParameter("@IsMainFixture",System.Data.SqlDbType.Bit,1,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colIsMainFixture]),
                     new System.Data.SqlClient.SqlParameter("@PriceCode",System.Data.SqlDbType.VarChar,50,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colPriceCode]),
                     new System.Data.SqlClient.SqlParameter("@IsSum",System.Data.SqlDbType.Bit,1,System.Data.ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colIsSum]),
                     new System.Data.SqlClient.SqlParameter("@SBdriveID",System.Data.SqlDbType.Int,4,System.Data.ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Proposed,dr[Business.PrjStepGys.PrjStepGysCols.colDriveFeeID])
            };
            // The returned array lists @TreeID first rather than second as in the insert array, so
            // callers that pick parameters by position rather than by name must account for the
            // different order.
            return parameter;
        }

        #endregion
    }
}
