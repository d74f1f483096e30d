/*
 * Builds ready-to-use arrays of SqlParameter for the select, insert, update and delete commands on
 * the drive-fee, drive-main, drive-detail and machine-main data. Row-based methods cast their
 * object argument to a DataRow and read each value through the column-name constants of
 * PrjMaterialCal and PrjMachine. Select methods take a boxed key, a key array or a tree code
 * instead, and turn null into a placeholder key. No state is shared: every call builds a new array
 * from the argument alone, so calls can come in any order.
 */
using System;
using System.Data;
using System.Data.SqlClient;
namespace Business.Static
{
    public partial class ParameterDefine
    {
        /// <summary>
        /// 更新地铁机械费
        /// </summary>
        /// <param name="row">row.[数据行]</param>
        /// <returns>array of SqlParameter</returns>
        public static SqlParameter[] get_UPDATE_MATERIALDRIVEFEE(object row)
        {
            // A non-DataRow argument throws InvalidCastException here; a null argument casts to
            // null and then fails with NullReferenceException at the first column read below.
            DataRow Row = (DataRow)row;
            // Each value is read from the row at build time, so later edits to the row do not
            // reach these parameters; a DBNull column is passed on as DBNull. The decimal
            // parameters use precision 0 and scale 4. A column name missing from the row's table
            // throws when it is read.
            SqlParameter[] result =  new SqlParameter[]
            {
				new SqlParameter("@driveSortName ",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveFeeCols.ColdriveSortName] ),new SqlParameter("@driveunit ",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveFeeCols.Coldriveunit] ),new SqlParameter("@driveSortID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveFeeCols.ColdriveSortID] ),new SqlParameter("@Price",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveFeeCols.ColPrice] ),new SqlParameter("@TranGoodGride",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveFeeCols.ColTranGoodGride] ),new SqlParameter("@BoatGoodGrid",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveFeeCols.ColBoatGoodGrid] ),new SqlParameter("@CarGoodGrid",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveFeeCols.ColCarGoodGrid] ),new SqlParameter("@OtherGoodGride",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveFeeCols.ColOtherGoodGride] ),new SqlParameter("@TranGoodNum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveFeeCols.ColTranGoodNum] ),new SqlParameter("@CarGoodNum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveFeeCols.ColCarGoodNum] ),new SqlParameter("@BoatGoodNum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveFeeCols.ColBoatGoodNum] ),new SqlParameter("@OtherGoodNum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveFeeCols.ColOtherGoodNum] ),new SqlParameter("@TranAllPercent",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveFeeCols.ColTranAllPercent] ),new SqlParameter("@TranPartPercent",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveFeeCols.ColTranPartPercent] )
            };
            // The array is new on each call, so the caller may change or keep it without affecting
            // other calls.
            return result;
        }
        /// <summary>
        /// 删除地铁机械费
        /// </summary>
        /// <param name="row">row.[数据行]</param>
        /// <returns>array of SqlParameter</returns>
        public static SqlParameter[] get_DELETE_MATERIALDRIVEFEE(object row)
        {
            // The cast has the same rules as in the update method: it needs a DataRow, and null
            // fails at the column read.
            DataRow Row = (DataRow)row;
            // The key is the only value needed, read from the same drive-fee column constant that
            // the update method uses for @driveSortID.
            SqlParameter[] result =  new SqlParameter[]
            {
				new SqlParameter("@driveSortID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveFeeCols.ColdriveSortID] )
            };
            // The single-element array is returned fresh, like every other builder here.
            return result;
        }
        /// <summary>
        /// 地铁机械编码SELECT
        /// </summary>
        /// <param name="row">row.[uniqueId:driveSortFee:<driveSortID>]</param>
        /// <returns>array of SqlParameter</returns>
        public static SqlParameter[] get_SELECT_MATERIALDRIVEMAIN(object row)
        {
            // Null maps to -1 as a placeholder key; anything else must be a boxed int, because a
            // long, short or string throws InvalidCastException on unboxing. For example, 7 gives
            // @driveSortID = 7, and null gives -1.
            int driveSortID = row==null?-1:(int)row;
            // The key goes straight in as the value; no DataRow is involved in this select.
            SqlParameter[] result =  new SqlParameter[]
            {
				new SqlParameter("@driveSortID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,driveSortID )
            };
            // The caller gets exactly one parameter, named @driveSortID.
            return result;
        }
        /// <summary>
        /// 插入地铁机械编码
        /// </summary>
        /// <param name="row">row.[数据行]</param>
        /// <returns>array of SqlParameter</returns>
        public static SqlParameter[] get_INSERT_MATERIALDRIVEMAIN(object row)
        {
            // The argument must be a DataRow whose table has the drive-main columns named by
            // PrjMaterialCal.PrjMaterialDriveMainCols.
            DataRow Row = (DataRow)row;
            // Insert and update share the same seven parameters in the same order and with the
            // same types; a change to one list usually needs the matching change in the other.
            SqlParameter[] result =  new SqlParameter[]
            {
				new SqlParameter("@driveSortID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveMainCols.ColdriveSortID] ),new SqlParameter("@ConditionID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveMainCols.ColConditionID] ),new SqlParameter("@ConditionCode",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveMainCols.ColConditionCode] ),new SqlParameter("@Condition",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveMainCols.ColCondition] ),new SqlParameter("@ConditionAdress",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveMainCols.ColConditionAdress] ),new SqlParameter("@ConditionPercent",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveMainCols.ColConditionPercent] ),new SqlParameter("@ConditionNum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveMainCols.ColConditionNum] )
            };
            // The values are fixed when the array is built; the row is not read again.
            return result;
        }
        /// <summary>
        /// 更新地铁机械编码
        /// </summary>
        /// <param name="row">row.[数据行]</param>
        /// <returns>array of SqlParameter</returns>
        public static SqlParameter[] get_UPDATE_MATERIALDRIVEMAIN(object row)
        {
            // The argument must be a drive-main DataRow; casting any other object throws.
            DataRow Row = (DataRow)row;
            // The parameter list matches the insert builder, so the command text must expect
            // @driveSortID and @ConditionID among the values it writes.
            SqlParameter[] result =  new SqlParameter[]
            {
				new SqlParameter("@driveSortID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveMainCols.ColdriveSortID] ),new SqlParameter("@ConditionID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveMainCols.ColConditionID] ),new SqlParameter("@ConditionCode",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveMainCols.ColConditionCode] ),new SqlParameter("@Condition",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveMainCols.ColCondition] ),new SqlParameter("@ConditionAdress",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveMainCols.ColConditionAdress] ),new SqlParameter("@ConditionPercent",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveMainCols.ColConditionPercent] ),new SqlParameter("@ConditionNum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveMainCols.ColConditionNum] )
            };
            // A new array is returned for each call.
            return result;
        }
        /// <summary>
        /// 删除地铁机械编码
        /// </summary>
        /// <param name="row">row.[数据行]</param>
        /// <returns>array of SqlParameter</returns>
        public static SqlParameter[] get_DELETE_MATERIALDRIVEMAIN(object row)
        {
            // The argument must be a drive-main DataRow; both key columns are read from it.
            DataRow Row = (DataRow)row;
            // Drive-main rows are keyed by the pair driveSortID and ConditionID, so delete sends
            // both values and no others.
            SqlParameter[] result =  new SqlParameter[]
            {
				new SqlParameter("@driveSortID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveMainCols.ColdriveSortID] ),new SqlParameter("@ConditionID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveMainCols.ColConditionID] )
            };
            // The two-element array follows the order of the key pair.
            return result;
        }
        /// <summary>
        /// 地铁机械编码SELECT
        /// </summary>
        /// <param name="row">row.[uniqueId:driveSortID:<driveSortID>,ConditionID:<conditionID>]</param>
        /// <returns>array of SqlParameter</returns>
        public static SqlParameter[] get_SELECT_MATERIALDRIVEDETAIL(object row)
        {
            // Null casts to a null array; any non-null argument must be an object[], or the cast
            // throws.
            object[] values = (object[])row;
            // For a null array both keys become -1. Otherwise element 0 must be a boxed int; for
            // example, new object[]{3, 12} gives driveSortID = 3.
            int driveSortID = values==null?-1: (int)values[0];
            // Element 1 holds ConditionID, so a non-null array needs at least two elements, or
            // this line throws IndexOutOfRangeException. With {3, 12} it gives 12.
            int ConditionID = values == null ? -1 : (int)values[1];
            // The parameter order matches the array order: sort id first, then condition id.
            SqlParameter[] result =  new SqlParameter[]
            {
				new SqlParameter("@driveSortID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,driveSortID ),new SqlParameter("@ConditionID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,ConditionID )
            };
            // A new array is returned for each call.
            return result;
        }
        /// <summary>
        /// 插入地铁机械编码
        /// </summary>
        /// <param name="row">row.[数据行]</param>
        /// <returns>array of SqlParameter</returns>
        public static SqlParameter[] get_INSERT_MATERIALDRIVEDETAIL(object row)
        {
            // The argument must be a DataRow from the drive-detail table, whose columns come from
            // PrjMaterialCal.PrjMaterialDriveDetailCols.
            DataRow Row = (DataRow)row;
            // @DriveDtailID is an Output parameter with a null value, so its value is never read
            // from the row. After execution the command writes the reported key into it, so the
            // caller has to keep this array to read it back. The decimal fields here use precision
            // 0 and scale 0, unlike the scale-4 decimals elsewhere in the class.
            SqlParameter[] result =  new SqlParameter[]
            {
				new SqlParameter("@DriveDtailID",SqlDbType.Int,4,ParameterDirection.Output,true,0,0,"",DataRowVersion.Proposed,null ),new SqlParameter("@driveSortID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveDetailCols.ColdriveSortID] ),new SqlParameter("@ConditionID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveDetailCols.ColConditionID] ),new SqlParameter("@DriveFeeSortName",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveFeeSortName] ),new SqlParameter("@DriveBEAdress",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveBEAdress] ),new SqlParameter("@DriveLenght",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveLenght] ),new SqlParameter("@DriveFeeFormula",SqlDbType.VarChar,80,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveFeeFormula] ),new SqlParameter("@DriveFeeFormulaOther",SqlDbType.VarChar,80,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveFeeFormulaOther] ),new SqlParameter("@DriveFeeSUM",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveFeeSUM] )
            };
            // This returned array is the one the caller reads @DriveDtailID from after the command
            // runs.
            return result;
        }
        /// <summary>
        /// 更新地铁机械编码
        /// </summary>
        /// <param name="row">row.[数据行]</param>
        /// <returns>array of SqlParameter</returns>
        public static SqlParameter[] get_UPDATE_MATERIALDRIVEDETAIL(object row)
        {
            // The argument must be a drive-detail DataRow that already holds a DriveDtailID value.
            DataRow Row = (DataRow)row;
            // The layout matches the insert list, except that @DriveDtailID is an Input read from
            // the row. The update can name its target only after the insert's output key has been
            // stored in the row.
            SqlParameter[] result =  new SqlParameter[]
            {
				new SqlParameter("@DriveDtailID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveDtailID] ),new SqlParameter("@driveSortID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveDetailCols.ColdriveSortID] ),new SqlParameter("@ConditionID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveDetailCols.ColConditionID] ),new SqlParameter("@DriveFeeSortName",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveFeeSortName] ),new SqlParameter("@DriveBEAdress",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveBEAdress] ),new SqlParameter("@DriveLenght",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveLenght] ),new SqlParameter("@DriveFeeFormula",SqlDbType.VarChar,80,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveFeeFormula] ),new SqlParameter("@DriveFeeFormulaOther",SqlDbType.VarChar,80,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveFeeFormulaOther] ),new SqlParameter("@DriveFeeSUM",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveFeeSUM] )
            };
            // A new array is returned for each call.
            return result;
        }
        /// <summary>
        /// 删除地铁机械编码
        /// </summary>
        /// <param name="row">row.[数据行]</param>
        /// <returns>array of SqlParameter</returns>
        public static SqlParameter[] get_DELETE_MATERIALDRIVEDETAIL(object row)
        {
            // The argument must be a drive-detail DataRow; only its detail id column is read.
            DataRow Row = (DataRow)row;
            // Detail rows are removed by @DriveDtailID alone, unlike drive-main rows, which need
            // the driveSortID and ConditionID pair.
            SqlParameter[] result =  new SqlParameter[]
            {
				new SqlParameter("@DriveDtailID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveDtailID] )
            };
            // The caller gets exactly one parameter.
            return result;
        }
        /// <summary>
        /// 机械名称（分类汇总数据里面的）_SELECT
        /// </summary>
        /// <param name="row">row.[uniqueIdStr:TreeCoad:<TreeCode>,是否分类汇总]</param>
        /// <returns>array of SqlParameter</returns>
        public static SqlParameter[] get_SELECT_MACHINEMAIN(object row)
        {
            // Null becomes the placeholder string "unknow"; any other object is passed through
            // ToString(). For example, the string "0102" stays "0102", and a boxed int 5 becomes
            // "5".
            string TreeCode = row == null ? "unknow" : row.ToString();
            // The tree code is declared as VarChar of size 100.
            SqlParameter[] result =  new SqlParameter[]
            {
				new SqlParameter("@TreeCode",SqlDbType.VarChar,100,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,TreeCode )
            };
            // The single-element array is returned fresh, like every other builder here.
            return result;
        }
        /// <summary>
        /// 更新机械费用
        /// </summary>
        /// <param name="row">row.[数据行]</param>
        /// <returns>array of SqlParameter</returns>
        public static SqlParameter[] get_UPDATE_MACHINEMAIN(object row)
        {
            // The argument must be a DataRow whose table has the PrjMachine.PrjMachineMainCols
            // columns; this builder does not use the PrjMaterialCal constants.
            DataRow Row = (DataRow)row;
            // Three groups of total, limit and count values go in order one, two and three, all
            // Decimal with scale 4. @ToPrinter is a Bit, so its column should hold a bool or
            // DBNull. @GLJCodeOld is filled from the same code column as @GLJCode, read at the
            // same moment.
            SqlParameter[] result =  new SqlParameter[]
            {
				new SqlParameter("@GLJCode",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMachine.PrjMachineMainCols.ColGLjCode] ),new SqlParameter("@Name",SqlDbType.VarChar,100,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMachine.PrjMachineMainCols.ColName] ),new SqlParameter("@Unit",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMachine.PrjMachineMainCols.ColUnit] ),new SqlParameter("@GGName",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMachine.PrjMachineMainCols.ColGGName] ),new SqlParameter("@GGNumeric",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMachine.PrjMachineMainCols.ColGGNumeric] ),new SqlParameter("@OneTotol",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMachine.PrjMachineMainCols.ColOneTotol] ),new SqlParameter("@OneTotolLimit",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMachine.PrjMachineMainCols.ColOneTotolLimit] ),new SqlParameter("@OneNum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMachine.PrjMachineMainCols.ColOneNum] ),new SqlParameter("@TwoTotol",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMachine.PrjMachineMainCols.ColTwoTotol] ),new SqlParameter("@TwoTotolLimit",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMachine.PrjMachineMainCols.ColTwoTotolLimit] ),new SqlParameter("@TwoNum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMachine.PrjMachineMainCols.ColTwoNum] ),new SqlParameter("@ThreeTotol",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMachine.PrjMachineMainCols.ColThreeTotol] ),new SqlParameter("@ThreeTotolLimit",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMachine.PrjMachineMainCols.ColThreeTotolLimit] ),new SqlParameter("@ThreeNum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMachine.PrjMachineMainCols.ColThreeNum] ),new SqlParameter("@Memo",SqlDbType.VarChar,200,ParameterDirection.Input,true,0,4,"",DataRowVersion.Proposed,Row[PrjMachine.PrjMachineMainCols.ColMemo] ),new SqlParameter("@ToPrinter",SqlDbType.Bit,1,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMachine.PrjMachineMainCols.ColToPrinter] ),new SqlParameter("@GLJCodeOld",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,Row[PrjMachine.PrjMachineMainCols.ColGLjCode] )
            };
            // The machine-main update parameters are returned in the order built above.
            return result;
        }
    }
}
