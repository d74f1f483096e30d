/*
 * Builds the SqlParameter arrays sent with stored commands for machine rows (columns from
 * PrjDMachineCalCols), tree nodes (PrjSTreeCalCols), SPar rows (PrjSParCalCols), and append-ration
 * headers and details (the AppendRation column classes). Insert, update and delete builders take a
 * DataRow passed as object and copy its cell values into the parameters at the time of the call;
 * because each source column is an empty string, a DataAdapter will not re-read the values from
 * the row later. Select builders take a key object instead and send it as text. The insert
 * builders that return a generated key put an Output id parameter first. All methods are static
 * and share no state, so they can be called in any order.
 */
using System;
using System.Data;
using System.Data.SqlClient;

using Business.PrjDfShui;

namespace Business.Static
{
    public partial class ParameterDefine
    {
        #region FMachine 
        // FMachine update
        public static SqlParameter[] get_update_FMachineKYJ(object row)
        {
            // The cast throws InvalidCastException for anything that is not a DataRow. A null
            // argument passes the cast but fails with NullReferenceException at the first indexer
            // read.
            DataRow r = (DataRow)row;

            // Only the key and the two quantity columns are sent, so an update through this array
            // cannot change name, unit, price or codes. Each Decimal parameter declares scale 4
            // with precision left at 0.
            SqlParameter[] ret = new SqlParameter[] {
				new SqlParameter("@id",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed,r[PrjDMachineCalCols.ColID]),
				new SqlParameter("@number",SqlDbType.Decimal, 18, ParameterDirection.Input, true, ((byte)(0)), ((byte)(4)), "", DataRowVersion.Proposed, r[PrjDMachineCalCols.Colnumber]),
				new SqlParameter("@numberGG",SqlDbType.Decimal, 18, ParameterDirection.Input, true, ((byte)(0)), ((byte)(4)), "", DataRowVersion.Proposed, r[PrjDMachineCalCols.ColNumberGG])
		};
            return ret;
        }
        // FMachine insert
        public static SqlParameter[] get_insert_FMachineKYJ(object row)
        {
            // Every value is read through the row's default indexer when the method runs. A DBNull
            // cell is passed through unchanged and reaches the server as SQL NULL.
            DataRow r = (DataRow)row;

            // @id is an Output parameter created with a null value. The executed command writes
            // the new key into it, and the caller reads it back from ret[0] afterwards.
            SqlParameter[] ret = new SqlParameter[] {
				new SqlParameter("@id",SqlDbType.Int, 4, ParameterDirection.Output, true, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed,null),
				new SqlParameter("@MaterialCode",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                    DataRowVersion.Proposed, r[PrjDMachineCalCols.ColMaterialCode]),
				new SqlParameter("@name",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                    DataRowVersion.Proposed, r[PrjDMachineCalCols.Colname]),
				new SqlParameter("@unit",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                    DataRowVersion.Proposed, r[PrjDMachineCalCols.Colunit]),
				new SqlParameter("@MachineCode",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "", 
                                    DataRowVersion.Proposed, r[PrjDMachineCalCols.ColMachineCode]),
				new SqlParameter("@numberGG",SqlDbType.Decimal, 18, ParameterDirection.Input, true, ((byte)(0)), ((byte)(4)), "", 
                                    DataRowVersion.Proposed, r[PrjDMachineCalCols.ColNumberGG]),
				new SqlParameter("@price",SqlDbType.Decimal, 18, ParameterDirection.Input, true, ((byte)(0)), ((byte)(4)), "", 
                                    DataRowVersion.Proposed, r[PrjDMachineCalCols.Colprice]),
				new SqlParameter("@number",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed, r[PrjDMachineCalCols.Colnumber]),
				new SqlParameter("@sort",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed,r[PrjDMachineCalCols.Colsort])
		};

            return ret;
        }
        #endregion

        #region SMachine
        // FMachineSB  Select
        public static SqlParameter[] get_SELECT_FMachineSB(object row)
        {
            // Select builders take a key rather than a DataRow. Any object is turned into text
            // with ToString, so an int key 1024 is sent as "1024". A null argument is replaced by
            // the literal "unknow", so the parameter still carries a string.
            string lsMaterialCode = row == null ? "unknow" : row.ToString();
            // @Sort does not come from the argument. It is always DFSMachine.SB, so every call
            // sends the same sort value alongside whatever material code was passed.
            SqlParameter[] ret = new SqlParameter[] {
			new SqlParameter("@MaterialCode",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                DataRowVersion.Proposed, lsMaterialCode),
            new SqlParameter("@Sort",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                DataRowVersion.Proposed, DFSMachine.SB)
            };

            return ret;
        }
        // FMachineSB  Delete
        public static SqlParameter[] get_DELETE_FMachineSB(object row)
        {
            // A delete needs only the key, read from the ID column. If the row has already been
            // marked Deleted in its table, the default indexer throws
            // DeletedRowInaccessibleException. The array must therefore be built before Delete is
            // called on the row.
            DataRow r = (DataRow)row;

            SqlParameter[] ret = new SqlParameter[] {
				new SqlParameter("@id",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed, r[PrjDMachineCalCols.ColID])
			};

            return ret;
        }

        // FMachineSB update
        public static SqlParameter[] get_update_FMachineSB(object row)
        {
            // Same shape as get_update_FMachineKYJ: the ID key plus the number and numberGG
            // quantities as scale-4 decimals, all read from PrjDMachineCalCols.
            DataRow r = (DataRow)row;

            SqlParameter[] ret = new SqlParameter[] {
				new SqlParameter("@id",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed, r[PrjDMachineCalCols.ColID]),
				new SqlParameter("@number",SqlDbType.Decimal, 18, ParameterDirection.Input, true, ((byte)(0)), ((byte)(4)), "",
                                    DataRowVersion.Proposed, r[PrjDMachineCalCols.Colnumber]),
				new SqlParameter("@numberGG",SqlDbType.Decimal, 18, ParameterDirection.Input, true, ((byte)(0)), ((byte)(4)), "", 
                                    DataRowVersion.Proposed, r[PrjDMachineCalCols.ColNumberGG])
		    };
            return ret;
        }

        // FMachineSB insert
        public static SqlParameter[] get_insert_FMachineSB(object row)
        {
            // Produces the same nine parameters as get_insert_FMachineKYJ, in the same order and
            // with the same types and sizes. A change to one insert usually has to be mirrored in
            // the other.
            DataRow r = (DataRow)row;

            // The Output @id is first, so the generated key is found at ret[0] once the command
            // has run.
            SqlParameter[] ret = new SqlParameter[] {
				new SqlParameter("@id",SqlDbType.Int, 4, ParameterDirection.Output, true, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed,null),
				new SqlParameter("@MaterialCode",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                    DataRowVersion.Proposed, r[PrjDMachineCalCols.ColMaterialCode]),
				new SqlParameter("@name",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                    DataRowVersion.Proposed, r[PrjDMachineCalCols.Colname]),
				new SqlParameter("@unit",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                    DataRowVersion.Proposed, r[PrjDMachineCalCols.Colunit]),
				new SqlParameter("@MachineCode",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed,
                                    r[PrjDMachineCalCols.ColMachineCode]),
				new SqlParameter("@numberGG",SqlDbType.Decimal, 18, ParameterDirection.Input, true, ((byte)(0)), ((byte)(4)), "", 
                                    DataRowVersion.Proposed, r[PrjDMachineCalCols.ColNumberGG]),
				new SqlParameter("@price",SqlDbType.Decimal, 18, ParameterDirection.Input, true, ((byte)(0)), ((byte)(4)), "",
                                    DataRowVersion.Proposed, r[PrjDMachineCalCols.Colprice]),
				new SqlParameter("@number",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                    DataRowVersion.Proposed, r[PrjDMachineCalCols.Colnumber]),
				new SqlParameter("@sort",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed, r[PrjDMachineCalCols.Colsort])
		    };

            return ret;
        }
        #endregion

        #region STree
        // STree  Select
        public static SqlParameter[] get_SELECT_STree(object row)
        {
            // The row argument is never read. The only parameter is the DFS.SCal sort constant, so
            // each call returns a new array with the same content, and null is an acceptable
            // argument.
            SqlParameter[] ret = new SqlParameter[] {
			new SqlParameter("@Sort",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed,DFS.SCal)
		};
            return ret;
        }
        // STree insert
        public static SqlParameter[] get_INSERT_STree(object row)
        {
            // The cast has the same preconditions as the other row builders: a non-DataRow
            // argument throws on the cast, and a null one throws on the first column read.
            DataRow r = (DataRow)row;

            // The level is the tree code's length divided by 4, using integer division. For
            // example, "00010002" gives 8 / 4 = 2, and a 10-character code also gives 2 because
            // the remainder is dropped. A DBNull cell becomes an empty string and so gives level
            // 0.
            int liLevel = r[PrjSTreeCalCols.ColTreeCode].ToString().Length / 4;

            // @TreeID is Output and is filled by the command. @GljCode takes its value from the
            // MaterialCode column, and @Sort is the DFS.SCal constant rather than a row value.
            // @TreeCode allows 100 characters, while the code columns elsewhere allow 20.
            SqlParameter[] ret = new SqlParameter[] {
				new SqlParameter("@TreeID",SqlDbType.Int, 4, ParameterDirection.Output, true, ((byte)(0)), ((byte)(0)), "",DataRowVersion.Proposed,null),
				new SqlParameter("@Sort",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",DataRowVersion.Proposed,DFS.SCal),
				new SqlParameter("@GljCode",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",DataRowVersion.Proposed,r[PrjSTreeCalCols.ColMaterialCode]),
				new SqlParameter("@TreeCode",SqlDbType.VarChar, 100, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",DataRowVersion.Proposed,r[PrjSTreeCalCols.ColTreeCode]),
				new SqlParameter("@Level",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",DataRowVersion.Proposed,liLevel)

			};

            return ret;
        }

        // STree update
        public static SqlParameter[] get_UPDATE_STree(object row)
        {
            DataRow r = (DataRow)row;

            // Unlike the insert, @TreeID is an Input here, read from the TreeId column to identify
            // the node. Neither the tree code nor the level is sent, so this update leaves the
            // node's place in the tree as it is. @isbyhand is a single Char taken unchanged from
            // ColIsByHand.
            SqlParameter[] ret = new SqlParameter[] {
				new SqlParameter("@TreeID",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",DataRowVersion.Proposed,r[PrjSTreeCalCols.ColTreeId]),
				new SqlParameter("@MaterialCode",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",DataRowVersion.Proposed,r[PrjSTreeCalCols.ColMaterialCode]),
				new SqlParameter("@Name",SqlDbType.VarChar, 100, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",DataRowVersion.Proposed,r[PrjSTreeCalCols.ColName]),
				new SqlParameter("@unit",SqlDbType.VarChar, 50, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",DataRowVersion.Proposed,r[PrjSTreeCalCols.ColUnit]),
				new SqlParameter("@price",SqlDbType.Decimal, 18, ParameterDirection.Input, true, ((byte)(0)), ((byte)(4)), "",DataRowVersion.Proposed,r[PrjSTreeCalCols.Colprice]),
				new SqlParameter("@SJPercent",SqlDbType.Decimal, 18, ParameterDirection.Input, true, ((byte)(0)), ((byte)(4)), "",DataRowVersion.Proposed,r[PrjSTreeCalCols.ColSJPercent]),
				new SqlParameter("@BasePriceNumber",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",DataRowVersion.Proposed,r[PrjSTreeCalCols.ColBasePriceNumber]),
				new SqlParameter("@basePrice",SqlDbType.Decimal, 18, ParameterDirection.Input, true, ((byte)(0)), ((byte)(4)), "",DataRowVersion.Proposed, r[PrjSTreeCalCols.ColBaseprice]),
				new SqlParameter("@baseandprice",SqlDbType.Decimal, 18, ParameterDirection.Input, true, ((byte)(0)), ((byte)(4)), "",DataRowVersion.Proposed, r[PrjSTreeCalCols.ColbaseAndPrice]),
				new SqlParameter("@isbyhand",SqlDbType.Char, 1, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",DataRowVersion.Proposed,r[PrjSTreeCalCols.ColIsByHand])
			};
            return ret;
        }

        // STree delete
        public static SqlParameter[] get_delete_STree(object row)
        {
            // The node is identified by TreeId alone. As with the other deletes, the value must be
            // read before the row is marked Deleted, or the indexer throws.
            DataRow r = (DataRow)row;

            SqlParameter[] ret = new SqlParameter[] {
				new SqlParameter("@TreeID",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",DataRowVersion.Proposed,r[PrjSTreeCalCols.ColTreeId])
			};

            return ret;
        }
        #endregion

        #region SPar
        // SMaterialPrj Select
        public static SqlParameter[] get_SELECT_SPar(object row)
        {
            // Uses the same key handling as the other selects: ToString on the argument, with
            // "unknow" substituted when it is null.
            string lsGljCode = row == null ? "unknow" : row.ToString();
            // @GljCode carries the key, and @Sort carries DFS.SCal, the same sort constant the
            // STree select and insert send.
            SqlParameter[] ret = new SqlParameter[] {
			new SqlParameter("@GljCode",SqlDbType.VarChar, 20, 
                                ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",DataRowVersion.Proposed,lsGljCode),
            new SqlParameter("@Sort",SqlDbType.Int, 4, 
                                ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",DataRowVersion.Proposed,DFS.SCal)
		};

            return ret;
        }

        // SMaterialPrj update
        public static SqlParameter[] get_UPDATE_SPar(object row)
        {
            DataRow r = (DataRow)row;

            // These two parameters are the only ones in the file built with isNullable set to
            // false. The value parameter comes first and the parID key last.
            SqlParameter[] ret = new SqlParameter[] {
				new SqlParameter("@FldEle_Num",SqlDbType.Decimal, 18, ParameterDirection.Input, false, ((byte)(0)), ((byte)(4)), "",
                                    DataRowVersion.Proposed, r[PrjSParCalCols.ColFldEle_Num]),
				new SqlParameter("@parID",SqlDbType.Int, 4, ParameterDirection.Input, false, ((byte)(0)), ((byte)(0)), "", 
                                    DataRowVersion.Proposed, r[PrjSParCalCols.ColparID])
			};

            return ret;
        }
        // SMachineSB  Select
        public static SqlParameter[] get_SELECT_SMachineSB(object row)
        {
            // Builds exactly the same two parameters as get_SELECT_FMachineSB: the key as text,
            // the "unknow" fallback for null, and the DFSMachine.SB sort value.
            string lsMaterialCode = row == null ? "unknow" : row.ToString();
            SqlParameter[] ret = new SqlParameter[] {
			new SqlParameter("@MaterialCode",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed, lsMaterialCode),
            new SqlParameter("@Sort",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",DataRowVersion.Proposed, DFSMachine.SB)
            };

            return ret;
        }
        // SMachineSB  Delete
        public static SqlParameter[] get_DELETE_SMachineSB(object row)
        {
            // Reads the key from PrjDMachineCalCols.ColID, the same column the FMachineSB delete
            // uses, so both work on rows of the same layout.
            DataRow r = (DataRow)row;

            SqlParameter[] ret = new SqlParameter[] {
				new SqlParameter("@id",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed, r[PrjDMachineCalCols.ColID])
			};

            return ret;
        }

        // SMachineSB update
        public static SqlParameter[] get_update_SMachineSB(object row)
        {
            DataRow r = (DataRow)row;

            // Same key and two scale-4 quantity parameters as get_update_FMachineSB, all read from
            // PrjDMachineCalCols.
            SqlParameter[] ret = new SqlParameter[] {
				new SqlParameter("@id",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed, r[PrjDMachineCalCols.ColID]),
				new SqlParameter("@number",SqlDbType.Decimal, 18, ParameterDirection.Input, true, ((byte)(0)), ((byte)(4)), "", DataRowVersion.Proposed, r[PrjDMachineCalCols.Colnumber]),
				new SqlParameter("@numberGG",SqlDbType.Decimal, 18, ParameterDirection.Input, true, ((byte)(0)), ((byte)(4)), "",DataRowVersion.Proposed, r[PrjDMachineCalCols.ColNumberGG])
		    };
            return ret;
        }

        // SMachineSB insert
        public static SqlParameter[] get_insert_SMachineSB(object row)
        {
            DataRow r = (DataRow)row;

            // Another nine-parameter insert, identical in order and types to the FMachineSB and
            // FMachineKYJ inserts. The generated key again comes back in the leading Output @id.
            SqlParameter[] ret = new SqlParameter[] {
				new SqlParameter("@id",SqlDbType.Int, 4, ParameterDirection.Output, true, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed,null),
				new SqlParameter("@MaterialCode",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed, r[PrjDMachineCalCols.ColMaterialCode]),
				new SqlParameter("@name",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed, r[PrjDMachineCalCols.Colname]),
				new SqlParameter("@unit",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed, r[PrjDMachineCalCols.Colunit]),
				new SqlParameter("@MachineCode",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed,r[PrjDMachineCalCols.ColMachineCode]),
				new SqlParameter("@numberGG",SqlDbType.Decimal, 18, ParameterDirection.Input, true, ((byte)(0)), ((byte)(4)), "",DataRowVersion.Proposed, r[PrjDMachineCalCols.ColNumberGG]),
				new SqlParameter("@price",SqlDbType.Decimal, 18, ParameterDirection.Input, true, ((byte)(0)), ((byte)(4)), "",DataRowVersion.Proposed, r[PrjDMachineCalCols.Colprice]),
				new SqlParameter("@number",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",DataRowVersion.Proposed, r[PrjDMachineCalCols.Colnumber]),
				new SqlParameter("@sort",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",DataRowVersion.Proposed, r[PrjDMachineCalCols.Colsort])
		    };

            return ret;
        }
        #endregion

        #region /应用定额
        // INSERT_AppendRationMain insert
        public static SqlParameter[] get_INSERT_AppendRationMain(object row)
        {
            // The header insert has no Output parameter. The AppendRationCode read from the row is
            // the record's own key, so nothing needs to be read back after execution.
            DataRow r1 = (DataRow)row;

            // The code and unit allow 20 characters and the name allows 100. The values come from
            // AppendRation.PrjAppendrationCols, not from the machine or tree column classes.
            SqlParameter[] ret = new SqlParameter[] {
			new SqlParameter("@AppendRationCode",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                DataRowVersion.Proposed,r1[AppendRation.PrjAppendrationCols.ColAppendRationCode]),
			new SqlParameter("@Name",SqlDbType.VarChar, 100, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                DataRowVersion.Proposed,r1[AppendRation.PrjAppendrationCols.ColName]),
			new SqlParameter("@Unit",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                DataRowVersion.Proposed,r1[AppendRation.PrjAppendrationCols.ColUnit])
		
		    };

            return ret;
        }
        //AppenRation  Update
        public static SqlParameter[] get_UPDATE_AppenRationMain(object row)
        {
            // @AppendRationCodeOld is filled from the same column as @AppendRationCode; a grid edit
            // gets the code from before the edit from PrjAppendration.Get_UpdateCommand.
            DataRow r1 = (DataRow)row;

            SqlParameter[] ret = new SqlParameter[] {
			new SqlParameter("@AppendRationCode",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                DataRowVersion.Proposed,r1[AppendRation.PrjAppendrationCols.ColAppendRationCode]),
			new SqlParameter("@Name",SqlDbType.VarChar, 100, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                DataRowVersion.Proposed,r1[AppendRation.PrjAppendrationCols.ColName]),
			new SqlParameter("@Unit",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                DataRowVersion.Proposed,r1[AppendRation.PrjAppendrationCols.ColUnit]),
            new SqlParameter("@AppendRationCodeOld",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                DataRowVersion.Proposed,r1[AppendRation.PrjAppendrationCols.ColAppendRationCode])
		
		    };

            return ret;
        }

        //AppenRationMain  Delete
        public static SqlParameter[] get_Delete_AppendRationMain(object row)
        {
            // The header is deleted by its AppendRationCode. The row must not yet be marked
            // Deleted when this runs, because reading the cell would then throw.
            DataRow r = (DataRow)row;

            SqlParameter[] ret = new SqlParameter[] {
				new SqlParameter("@AppendRationCode",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                    DataRowVersion.Proposed,r[AppendRation.PrjAppendrationCols.ColAppendRationCode])
		        };

            return ret;
        }
        // AppendRationDetail  Select
        public static SqlParameter[] get_SELECT_appdrationdetail(object row)
        {
            // The key is treated the same way as in the other selects, but the resulting text is
            // sent as @AppendRationCode rather than as a material code.
            string lsMaterialCode = row == null ? "unknow" : row.ToString();
            // A single parameter with no @Sort, unlike the machine, STree and SPar selects.
            SqlParameter[] ret = new SqlParameter[] {
			new SqlParameter("@AppendRationCode",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                DataRowVersion.Proposed, lsMaterialCode)
            };

            return ret;
        }
        // AppendRationDetail  Update
        public static SqlParameter[] get_UPDATE_appdrationdetail(object row)
        {
            // A non-DataRow argument fails on this cast, and a null one fails at the first indexer
            // read.
            DataRow r = (DataRow)row;

            // @GljId identifies the detail line, and the other three parameters carry its editable
            // values: unit, a scale-4 amount and an Int type code. All four are read from
            // AppendRation.PrjAppendrationDetailCols.
            SqlParameter[] ret = new SqlParameter[] {
				new SqlParameter("@GljId",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                    DataRowVersion.Proposed, r[AppendRation.PrjAppendrationDetailCols.ColGljId]),
				new SqlParameter("@Unit",SqlDbType.VarChar, 20, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                    DataRowVersion.Proposed, r[AppendRation.PrjAppendrationDetailCols.ColUnit]),
				new SqlParameter("@Amount",SqlDbType.Decimal, 18, ParameterDirection.Input, true, ((byte)(0)), ((byte)(4)), "",
                                    DataRowVersion.Proposed, r[AppendRation.PrjAppendrationDetailCols.ColAmount]),
				new SqlParameter("@GljType",SqlDbType.Int, 4, ParameterDirection.Input, true, ((byte)(0)), ((byte)(0)), "",
                                    DataRowVersion.Proposed, r[AppendRation.PrjAppendrationDetailCols.ColGljType])
			};

            return ret;
        }
        #endregion
    }
}
