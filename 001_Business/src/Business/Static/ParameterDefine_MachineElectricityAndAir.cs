/*
 * Builds the SqlParameter arrays for machine, calculation-parameter, tree and machine-list
 * commands, with one static builder per command. Row-based builders cast their argument to a
 * DataRow and copy the named columns, keyed by the PrjMachine and PrjDfShui column classes, into
 * parameters. Select builders either wrap a code passed in as the argument or send fixed values.
 * Sort values come from DFS and DFSMachine. Values are read once, when the builder runs. The two
 * insert builders that declare an output parameter put it at index 0, and the caller reads it
 * after the command executes.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using VersionControl;


namespace Business.Static
{
    public partial class ParameterDefine
    {
        #region Machine
        /// <summary>
        /// Maps one machine main row to 17 parameters: the tree id, the code and text fields, nine
        /// decimal amounts, a memo and a bit flag. The decimals are declared with scale 4, and a
        /// DBNull column value is sent as SQL NULL.
        /// </summary>
        public static SqlParameter[] get_INSERT_MACHINEMAIN(object row)
        {
            // The argument must be a DataRow, or the cast throws InvalidCastException. A null
            // argument passes the cast but then throws NullReferenceException at the first column
            // read.
            DataRow r = (DataRow)row;
            // Each value argument is read through the row indexer right here, so later edits to
            // the row do not change the returned parameters. Every parameter is marked nullable,
            // with an empty source column and the Proposed version.
            SqlParameter[] p ={
			new SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineMainCols.ColTreeID]),
			new SqlParameter("@GLJCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineMainCols.ColGLjCode]),
			new SqlParameter("@Name", SqlDbType.NVarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineMainCols.ColName]),
			new SqlParameter("@Unit", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineMainCols.ColUnit]),
			new SqlParameter("@GGName", SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineMainCols.ColGGName]),

			new SqlParameter("@GGNumeric", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineMainCols.ColGGNumeric]),
			new SqlParameter("@OneTotol", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineMainCols.ColOneTotol]),
			new SqlParameter("@OneTotolLimit", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineMainCols.ColOneTotolLimit]),
			new SqlParameter("@OneNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineMainCols.ColOneNum]),
			new SqlParameter("@TwoTotol", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineMainCols.ColTwoTotol]),
			new SqlParameter("@TwoTotolLimit", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineMainCols.ColTwoTotolLimit]),
			new SqlParameter("@TwoNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineMainCols.ColTwoNum]),
			new SqlParameter("@ThreeTotol", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineMainCols.ColThreeTotol]),
			new SqlParameter("@ThreeTotolLimit", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineMainCols.ColThreeTotolLimit]),
			new SqlParameter("@ThreeNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineMainCols.ColThreeNum]),
			new SqlParameter("@Memo", SqlDbType.NVarChar, 200, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineMainCols.ColMemo]),
			new SqlParameter("@ToPrinter", SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineMainCols.ColToPrinter])
			};
            return p;
        }
        /// <summary>
        /// Sends only the GLJCode column, so the delete command can match the main record by that
        /// code alone.
        /// </summary>
        public static SqlParameter[] get_DELETE_MACHINEMAIN(object row)
        {
            DataRow r = (DataRow)row;
            SqlParameter[] p ={
			new SqlParameter("@GLJCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineMainCols.ColGLjCode])

			};
            return p;
        }
        /// <summary>
        /// Unlike the row-based builders, this one takes the code value itself as its argument and
        /// converts it with ToString.
        /// </summary>
        public static SqlParameter[] get_SELECT_MACHINEDETAIL(object row)
        {
            // A null argument becomes the literal text "unknow", so the query still runs, with
            // that text as its code instead of NULL.
            string strParam = row == null ? "unknow" : row.ToString();
            SqlParameter[] p ={
			new SqlParameter("@GljCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, strParam)
			};
            return p;
        }
        /// <summary>
        /// Sends the two code columns GljCode and DetailCode together with the new amount, the
        /// change formula and the type. The parameter names match those of
        /// get_INSERT_MACHINEDETAIL, so the update and insert SQL can share the same names.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MACHINEDETAIL(object row)
        {
            DataRow r = (DataRow)row;
            SqlParameter[] p ={
			new SqlParameter("@GljCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineDetailCols.ColGLjCode]),
			new SqlParameter("@DetailCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineDetailCols.ColDetailCode]),
			new SqlParameter("@NewAmount", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineDetailCols.ColNewAmount]),
			new SqlParameter("@ChangeFormula", SqlDbType.NVarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineDetailCols.ColChangeFormula]),
			new SqlParameter("@Type", SqlDbType.Int, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineDetailCols.ColType])
			};
            return p;
        }
        /// <summary>
        /// Builds nine parameters from a machine detail row: the same code pair as the update
        /// builder, plus unit, price, limit price, old and new amounts, formula and type. The
        /// decimal values are declared with scale 4.
        /// </summary>
        public static SqlParameter[] get_INSERT_MACHINEDETAIL(object row)
        {
            DataRow r = (DataRow)row;
            SqlParameter[] p ={
			new SqlParameter("@GljCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineDetailCols.ColGLjCode]),
			new SqlParameter("@DetailCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineDetailCols.ColDetailCode]),
			new SqlParameter("@Unit", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineDetailCols.ColUnit]),
			new SqlParameter("@Price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineDetailCols.ColPrice]),
			new SqlParameter("@LimitPrice", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineDetailCols.ColLimitPrice]),

			new SqlParameter("@OldAmount", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineDetailCols.ColOldAmount]),
			new SqlParameter("@NewAmount", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineDetailCols.ColNewAmount]),
			new SqlParameter("@ChangeFormula", SqlDbType.NVarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineDetailCols.ColChangeFormula]),
			new SqlParameter("@Type", SqlDbType.Int, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineDetailCols.ColType])
			};
            return p;
        }
        /// <summary>
        /// Identifies the detail record by the same GljCode and DetailCode pair that the insert and
        /// update builders send, so a row used to insert can later be used to delete.
        /// </summary>
        public static SqlParameter[] get_DELETE_MACHINEDETAIL(object row)
        {
            DataRow r = (DataRow)row;
            SqlParameter[] p ={
			new SqlParameter("@GljCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineDetailCols.ColGLjCode]),
			new SqlParameter("@DetailCode", SqlDbType.NVarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjMachine.PrjMachineDetailCols.ColDetailCode])
			};
            return p;
        }
        #endregion
        #region dfshui
        /// <summary>
        /// The argument is never read, so every call returns the same two values.
        /// </summary>
        public static SqlParameter[] get_SELECT_DPar(object row)
        {
            // This is a fixed code constant. get_SELECT_DMachine sends the same literal, bound
            // there as @MaterialCode.
            string strParam = "C110010";
            SqlParameter[] p ={
			        new SqlParameter("@GljCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, strParam),
			    new SqlParameter("@Sort", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, DFS.DCal)
			};
            return p;
        }
        /// <summary>
        /// Sends the FldEle_Num decimal and the parID key from a PrjDParCalCols row. Both
        /// parameters here are marked nullable, unlike get_UPDATE_FPar, which marks them
        /// non-nullable.
        /// </summary>
        public static SqlParameter[] get_UPDATE_DPar(object row)
        {
            DataRow r = (DataRow)row;
            SqlParameter[] p ={
			new SqlParameter("@FldEle_Num", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjDfShui.PrjDParCalCols.ColFldEle_Num]),
			new SqlParameter("@parID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjDParCalCols.ColparID])

			};
            return p;
        }
        /// <summary>
        /// The argument is ignored. The material code literal and the DFSMachine.CYJ sort are
        /// fixed, so every call selects the same set.
        /// </summary>
        public static SqlParameter[] get_SELECT_DMachine(object row)
        {
            SqlParameter[] p ={
			        new SqlParameter("@MaterialCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, "C110010"),
			        new SqlParameter("@Sort", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, DFSMachine.CYJ)
			    };
            return p;
        }
        /// <summary>
        /// Deletes by the single ID column of a PrjDMachineCalCols row. get_DELETE_FMachineKYJ
        /// reads the same column.
        /// </summary>
        public static SqlParameter[] get_DELETE_DMachine(object row)
        {
            DataRow r = (DataRow)row;
            SqlParameter[] p ={
			new SqlParameter("@id", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjDMachineCalCols.ColID])

			};
            return p;
        }
        /// <summary>
        /// The id locates the record, and the two decimals, number and numberGG, carry the new
        /// values at scale 4.
        /// </summary>
        public static SqlParameter[] get_update_DMachine(object row)
        {
            DataRow r = (DataRow)row;
            SqlParameter[] p ={
			new SqlParameter("@id", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjDMachineCalCols.ColID]),
			new SqlParameter("@number", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjDfShui.PrjDMachineCalCols.Colnumber]),
			new SqlParameter("@numberGG", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjDfShui.PrjDMachineCalCols.ColNumberGG])

			};
            return p;
        }
        public static SqlParameter[] get_insert_DMachine(object row)
        {
            DataRow r = (DataRow)row;
            // The @id output parameter sits first and starts null. After the command runs, its
            // Value holds what the command assigned. The caller must therefore pass this same
            // array instance to the command and read element 0 afterwards.
            SqlParameter[] p ={
			new SqlParameter("@id", SqlDbType.Int, 4, ParameterDirection.Output, true, 0, 0, "", DataRowVersion.Proposed, null),
			new SqlParameter("@MaterialCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjDMachineCalCols.ColMaterialCode]),
			new SqlParameter("@name", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjDMachineCalCols.Colname]),
			new SqlParameter("@unit", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjDMachineCalCols.Colunit]),
			new SqlParameter("@MachineCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjDMachineCalCols.ColMachineCode]),
			new SqlParameter("@numberGG", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjDfShui.PrjDMachineCalCols.ColNumberGG]),


			new SqlParameter("@price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjDfShui.PrjDMachineCalCols.Colprice]),
			new SqlParameter("@number", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjDMachineCalCols.Colnumber]),
			new SqlParameter("@sort", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjDMachineCalCols.Colsort])
			};
            return p;
        }
        #endregion
        #region dGTree
        /// <summary>
        /// Sends only the price decimal and the IsByHand bit from a PrjDNotgridCols row.
        /// </summary>
        public static SqlParameter[] get_UPDATE_DTree(object row)
        {
            DataRow r = (DataRow)row;
            SqlParameter[] p ={
			new SqlParameter("@price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjDfShui.PrjDNotgridCols.Colprice]),
			new SqlParameter("@isbyhand", SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjDNotgridCols.ColIsByHand])
			};
            return p;
        }
        #endregion
        #region fountdation
        /// <summary>
        /// The argument is ignored. The only parameter is the DFS.FCal sort, so every call returns
        /// the same filter.
        /// </summary>
        public static SqlParameter[] get_SELECT_FTree(object row)
        {
            SqlParameter[] p ={
			    new SqlParameter("@Sort", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, DFS.FCal)
			    };
            return p;
        }
        /// <summary>
        /// Inserts a tree node under the DFS.FCal sort. get_SELECT_FTree uses the same sort, so
        /// nodes inserted here fall into the set that select returns.
        /// </summary>
        public static SqlParameter[] get_INSERT_FTree(object row)
        {
            DataRow r = (DataRow)row;
            // The level is the tree code length divided by 4, using integer division. For example,
            // a code of 8 characters gives 2, a code of 6 characters gives 1 because the remainder
            // is dropped, and a DBNull code becomes an empty string and gives 0.
            int iLvl = r[PrjDfShui.PrjFTreeCalCols.ColTreeCode].ToString().Length / 4;
            // The @TreeID output comes first with a null value. After execution, element 0 carries
            // the TreeID the command returns. The sort is fixed rather than read from the row.
            SqlParameter[] p ={
			        new SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Output, true, 0, 0, "", DataRowVersion.Proposed, null),
			        new SqlParameter("@Sort", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed,DFS.FCal ),
			        new SqlParameter("@GljCode",SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjFTreeCalCols.ColMaterialCode]),
			        new SqlParameter("@TreeCode", SqlDbType.NVarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjFTreeCalCols.ColTreeCode]),
			        new SqlParameter("@Level", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, iLvl)
			    };
            return p;
        }
        /// <summary>
        /// Sends ten parameters from a PrjFTreeCalCols row, keyed by TreeId: the code, name, unit,
        /// several decimal prices at scale 4, an integer count and the IsByHand bit. The trailing
        /// comma after the last element is allowed in a C# array initializer.
        /// </summary>
        public static SqlParameter[] get_UPDATE_FTree(object row)
        {
            DataRow r = (DataRow)row;
            SqlParameter[] p ={
			        new SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjFTreeCalCols.ColTreeId]),
			        new SqlParameter("@MaterialCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjFTreeCalCols.ColMaterialCode]),
			        new SqlParameter("@Name", SqlDbType.NVarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjFTreeCalCols.ColName]),
			        new SqlParameter("@unit", SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjFTreeCalCols.ColUnit]),
			        new SqlParameter("@price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjDfShui.PrjFTreeCalCols.Colprice]),
			        new SqlParameter("@SJPercent", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjDfShui.PrjFTreeCalCols.ColSJPercent]),
			        new SqlParameter("@BasePriceNumber", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjFTreeCalCols.ColBasePriceNumber]),
			        new SqlParameter("@baseandprice", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjDfShui.PrjFTreeCalCols.ColbaseAndPrice]),
			        new SqlParameter("@basePrice", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed, r[PrjDfShui.PrjFTreeCalCols.ColBaseprice]),
			        new SqlParameter("@isbyhand", SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjFTreeCalCols.ColIsByHand]),
			    };
            return p;
        }
        /// <summary>
        /// Deletes by TreeId only, the same column the update builder uses as its key.
        /// </summary>
        public static SqlParameter[] get_delete_FTree(object row)
        {
            DataRow r = (DataRow)row;
            SqlParameter[] p ={
				new SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjFTreeCalCols.ColTreeId])

			    };
            return p;
        }
        #endregion
        #region FParCal
        /// <summary>
        /// The argument is the code itself, not a DataRow. It is paired with the DFS.FCal sort, as
        /// used by the tree select and insert.
        /// </summary>
        public static SqlParameter[] get_SELECT_FPar(object row)
        {
            // As in get_SELECT_MACHINEDETAIL, a null argument becomes the literal text "unknow".
            string strParam = row == null ? "unknow" : row.ToString();
            SqlParameter[] p ={
			        new SqlParameter("@GljCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, strParam),
			        new SqlParameter("@Sort", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, DFS.FCal)
			    };
            return p;
        }
        /// <summary>
        /// Both parameters here are declared with isNullable set to false, while the matching DPar
        /// builder marks them nullable. The value is still read straight from the row.
        /// </summary>
        public static SqlParameter[] get_UPDATE_FPar(object row)
        {
            DataRow r = (DataRow)row;
            SqlParameter[] p ={
			        new SqlParameter("@FldEle_Num", SqlDbType.Decimal, 18, ParameterDirection.Input, false, 0, 4, "", DataRowVersion.Proposed, r[PrjDfShui.PrjFParCalCols.ColFldEle_Num]),
			        new SqlParameter("@parID", SqlDbType.Int, 4, ParameterDirection.Input, false, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjFParCalCols.ColparID])
			    };
            return p;
        }
        #endregion
        #region f shebeicailiao
        /// <summary>
        /// The argument is the material code itself. It is paired with the DFSMachine.KYJ sort, so
        /// only records of that sort are selected.
        /// </summary>
        public static SqlParameter[] get_SELECT_FMachineKYJ(object row)
        {
            // A null argument becomes the literal "unknow", following the same pattern as the
            // other code-taking selects.
            string strParam = row == null ? "unknow" : row.ToString();
            SqlParameter[] p ={
			        new SqlParameter("@MaterialCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, strParam),
			        new SqlParameter("@Sort", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, DFSMachine.KYJ)
			    };
            return p;
        }

        /// <summary>
        /// Reads the ID through the PrjDMachineCalCols keys, the same as get_DELETE_DMachine, so
        /// the row passed in must carry that column.
        /// </summary>
        public static SqlParameter[] get_DELETE_FMachineKYJ(object row)
        {
            DataRow r = (DataRow)row;
            SqlParameter[] p ={
			        new SqlParameter("@id", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjDfShui.PrjDMachineCalCols.ColID])
			        };
            return p;
        }
        #endregion
    }
}
