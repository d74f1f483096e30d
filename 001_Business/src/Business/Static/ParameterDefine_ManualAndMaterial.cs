/*
 * Builds the SqlParameter arrays used to write manual quantity rows, several manual fee rows, and
 * material and material transport fee rows. Each method takes an object and casts it to what it
 * expects: a DataRow, a plain value, or an object array. It then reads columns through the
 * constants in PrjManualCal, ManualConst and PrjMaterialCal and wraps each value in a parameter
 * named for the command the caller runs. get_UPDATE_MATERIAL is the only method that queries the
 * database itself, to put together a formula string. get_SELECT_MATERIALDRIVEFEE returns null
 * without reading its argument. The methods share no state, so they can be called in any order.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Business.Dialog;
using ManualConst = Business.Dialog.ManualConst;

namespace Business.Static
{
    /// <summary>
    /// 参数定义
    /// </summary>
    public partial class ParameterDefine
    {
        /// <summary>
        /// 修改工程量
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_UPDATE_MANUALCAL(object row)
        {
            // The argument must be a DataRow; any other object throws InvalidCastException here.
            DataRow sRow = (DataRow)row;
            // The tree id is read once into a local and becomes the value of @TreeID below.
            object treeid = sRow[PrjManualCal.PrjManualCalCols.ColTreeID];

            // The constructor arguments are name, type, size, direction, nullable, precision,
            // scale, source column, source version and value. The source column is empty, so the
            // DataRowVersion argument selects nothing and the values read from sRow are what gets
            // sent. The update carries @CalBase but no @GLjCode, while the insert carries @GLjCode
            // but no @CalBase.
            SqlParameter[] prams =
				{
					new SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "",DataRowVersion.Proposed , treeid),
					new SqlParameter("@TreeCode", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjManualCal.PrjManualCalCols.ColTreeCode]),
					new SqlParameter("@UserCode", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjManualCal.PrjManualCalCols.ColUserCode]),
					new SqlParameter("@Name", SqlDbType.VarChar, 150, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjManualCal.PrjManualCalCols.ColName]),
                    new SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjManualCal.PrjManualCalCols.ColUnit]),
					new SqlParameter("@Formula", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjManualCal.PrjManualCalCols.ColFormula]),                    
                    new SqlParameter("@CalBase", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjManualCal.PrjManualCalCols.ColCalBase]),
                    new SqlParameter("@Price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjManualCal.PrjManualCalCols.ColPrice]),
					new SqlParameter("@IsPrice", SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjManualCal.PrjManualCalCols.ColIsPrice]),
                    new SqlParameter("@Memo", SqlDbType.VarChar, 250, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjManualCal.PrjManualCalCols.ColMemo])
				};

            // The caller attaches this array to its command, so the parameter names here must
            // match the ones that command declares.
            return prams;
        }//end get_UPDATE_MANUALCAL

        /// <summary>
        /// 插入工程量 
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_INSERT_MANUALCAL(object row)
        {
            // The argument must be a DataRow, the same as for the update.
            DataRow sRow = (DataRow)row;

            // @TreeID is an Output parameter with a null value, so the command is expected to fill
            // it in. After execution the caller can read the new id from the first element of this
            // array.
            SqlParameter[] prams =
				{
					new SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Output, true, 0, 0,"",DataRowVersion.Proposed,null),
                    new SqlParameter("@GLjCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjManualCal.PrjManualCalCols.ColGLjCode]),
                    new SqlParameter("@TreeCode", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjManualCal.PrjManualCalCols.ColTreeCode]),
					new SqlParameter("@UserCode", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjManualCal.PrjManualCalCols.ColUserCode]),
					new SqlParameter("@Name", SqlDbType.VarChar, 150, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjManualCal.PrjManualCalCols.ColName]),
                    new SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjManualCal.PrjManualCalCols.ColUnit]),
					new SqlParameter("@Formula", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjManualCal.PrjManualCalCols.ColFormula]),					
                    new SqlParameter("@Price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjManualCal.PrjManualCalCols.ColPrice]),
					new SqlParameter("@IsPrice", SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjManualCal.PrjManualCalCols.ColIsPrice]),
                    new SqlParameter("@Memo", SqlDbType.VarChar, 250, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjManualCal.PrjManualCalCols.ColMemo])
				};

            // The output parameter stays at index 0 of the returned array.
            return prams;
        }

        /// <summary>
        /// 删除目录下用户手工计算信息
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_DELETE_MANUALCAL(object row)
        {
            // Only the tree id column is read, so the row needs no other fields filled in.
            DataRow sRow = (DataRow)row;

            // The tree id alone selects what the delete removes.
            SqlParameter[] prams =
				{
					new SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Proposed,sRow[PrjManualCal.PrjManualCalCols.ColTreeID]),
				};

            // The array holds a single element.
            return prams;
        }

        /// <summary>
        /// 插入费用计算
        /// </summary>
        /// <param name="row"></param>
        public static SqlParameter[] get_UPDATE_MANUAL_Append(object row)
        {
            // The argument must be a DataRow whose columns follow ManualConst.PrjManualAppendCols.
            DataRow sRow = (DataRow)row;



            // Four values are sent: the id, the item, and two decimals, each declared with size 9,
            // precision 6 and scale 0.
            SqlParameter[] prams =
				{
      					new SqlParameter("@id", SqlDbType.Int			, 4, ParameterDirection.Input, true	, 0	, 0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualAppendCols.ID]),
					new SqlParameter("@item", SqlDbType.VarChar	, 20, ParameterDirection.Input, true , 0	, 0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualAppendCols.Item]),
					new SqlParameter("@GzAndAdvance", SqlDbType.Decimal,9,ParameterDirection.Input,true , 6	, 0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualAppendCols.GzAndAdvance]),
					new SqlParameter("@Cj", SqlDbType.Decimal	, 9, ParameterDirection.Input, true , 6	, 0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualAppendCols.Cj])
				};

            // The caller decides whether the command inserts or updates; this method only supplies
            // the values.
            return prams;
        }

        /// <summary>
        /// Turns an area row into three parameters: its id, its name, and its AreaQuotiety value.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MANUAL_Area(object row)
        {
            // The argument must be a DataRow laid out by ManualConst.PrjManualAreaCols.
            DataRow sRow = (DataRow)row;

            // AreaQuotiety is declared as a decimal with precision 6 and scale 0, the same as the
            // other ManualConst decimal fields.
            SqlParameter[] prams =
				{
      					new SqlParameter("@id", SqlDbType.Int			, 4, ParameterDirection.Input, true	, 0	, 0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualAreaCols.ID]),
					new SqlParameter("@AreaName", SqlDbType.VarChar, 20, ParameterDirection.Input, true	, 0	, 0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualAreaCols.AreaName]),
					new SqlParameter("@AreaQuotiety", SqlDbType.Decimal, 9, ParameterDirection.Input, true	, 6	, 0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualAreaCols.AreaQuotiety]),
				};

            // The array always has three elements, in the order id, name, quotiety.
            return prams;

        }//end get_UPDATE_MANUAL_Area

        /// <summary>
        /// 插入辅助材料费用计算
        /// </summary>
        /// <param name="row"></param>
        public static SqlParameter[] get_UPDATE_MANUAL_Auxiliary(object row)
        {
            // The argument must be a DataRow laid out by ManualConst.PrjManualAuxiliaryCols.
            DataRow sRow = (DataRow)row;

            // The Hinge and WaterAndRiver values go out as decimals here, whereas the base-wage
            // method sends columns with the same names as Float.
            SqlParameter[] prams =
				{
      					new SqlParameter("@id", SqlDbType.Int,4, ParameterDirection.Input, true,0, 0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualAuxiliaryCols.ID]),
					new SqlParameter("@item", SqlDbType.VarChar,20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualAuxiliaryCols.Item]),
					new SqlParameter("@Hinge", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 6,0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualAuxiliaryCols.Hinge]),
                    new SqlParameter("@WaterAndRiver", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 6,0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualAuxiliaryCols.WaterAndRiver])
				};
            // Four parameters are returned, id first.
            return prams;
        }//end get_UPDATE_MANUAL_Auxiliary

        /// <summary>
        /// 插入基本工资费用计算
        /// </summary>
        /// <param name="row"></param>
        public static SqlParameter[] get_UPDATE_MANUAL_Base(object row)
        {
            // The argument must be a DataRow laid out by ManualConst.PrjManualBaseCols.
            DataRow sRow = (DataRow)row;

            // @hinge and @WaterAndRiver use SqlDbType.Float with size 20, not the decimal type
            // used for the same names in the auxiliary method. The text fields are each limited to
            // 20 characters.
            SqlParameter[] prams =
				{
      					new SqlParameter("@id", SqlDbType.Int,4, ParameterDirection.Input, true,0, 0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualBaseCols.ID]),
					new SqlParameter("@GljCode", SqlDbType.VarChar,20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualBaseCols.GljCode]),
					new SqlParameter("@name", SqlDbType.VarChar,20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualBaseCols.Name]),
					new SqlParameter("@unit", SqlDbType.VarChar,20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualBaseCols.Unit]),
					new SqlParameter("@hinge", SqlDbType.Float,20, ParameterDirection.Input, true,6, 0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualBaseCols.Hinge]),
					new SqlParameter("@WaterAndRiver", SqlDbType.Float,20, ParameterDirection.Input, true,6, 0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualBaseCols.WaterAndRiver])
				};
            // Six parameters are returned, id first.
            return prams;
        }//end get_UPDATE_MANUAL_Base

        /// <summary>
        /// 插入其他护费用计算
        /// </summary>
        /// <param name="row"></param>
        public static SqlParameter[] get_UPDATE_MANUAL_Other(object row)
        {
            // The argument must be a DataRow laid out by ManualConst.PrjManualOtherCols.
            DataRow sRow = (DataRow)row;

            // Each other-fee row is a name and value pair keyed by id. The value is a decimal with
            // precision 6 and scale 0.
            SqlParameter[] prams =
				{
      					new SqlParameter("@id", SqlDbType.Int,4, ParameterDirection.Input, true,0, 0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualOtherCols.ID]),
					new SqlParameter("@name", SqlDbType.VarChar,20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualOtherCols.Name]),
					new SqlParameter("@value", SqlDbType.Decimal,9, ParameterDirection.Input, true, 6,0, "", DataRowVersion.Proposed ,sRow[ManualConst.PrjManualOtherCols.Value])
				};

            // Three parameters are returned.
            return prams;
        }//end get_UPDATE_MANUAL_Other

        /// <summary>
        /// This method takes the tree code value itself rather than a row, and turns it into a
        /// string with ToString.
        /// </summary>
        public static SqlParameter[] get_SELECT_MATERIAL(object row)
        {
            // A null argument becomes the literal text "unknow", so the query gets that string
            // instead of DBNull. For example, passing the int 12 sends "12".
            string progID = ((row == null) ? "unknow" : row.ToString());

            // The tree code may be up to 100 characters, which is wider than the 50 used for
            // TreeCode in the manual quantity methods.
            SqlParameter[] prams =
				{
					new SqlParameter("@TreeCode", SqlDbType.VarChar,100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed ,progID),
				};
            // The array always has exactly one element.
            return prams;
        }

        /// <summary>
        /// 修改材料
        /// </summary>
        /// <param name="row"></param>
        public static SqlParameter[] get_UPDATE_MATERIAL(object row)
        {
            // The argument is an object array in a fixed order: [0] a PrjModule, [1] the material
            // DataRow, [2] an int array of column positions, [3] an int. A different layout throws
            // when it is cast.
            object[] inputData = (object[])row;
            PrjModule db = (PrjModule)inputData[0];
            DataRow sRow = (DataRow)inputData[1];
            int[] driveFeeColLoc = (int[])inputData[2];
            int driveFeeColNum = (int)inputData[3];

            // The item names come back in ItemID order. The i-th name is paired with the column at
            // driveFeeColLoc[i], so that array must be in the same order and hold at least as many
            // entries as this table has rows; otherwise the index throws.
            string strSql = "select ItemName from PriceMaterialCalFormula order by ItemID";
            // This runs a query through db every time the method is called, so each material
            // update costs one extra round trip.
            DataSet ds = db.ExecuteDataset(CommandType.Text, strSql);

            // Collects pairs in the form name=value, each followed by a comma.
            string ItemFormulaValue = "";
            DataTable Table = ds.Tables[0];
            for (int i = 0; i < Table.Rows.Count; i++)
            {
                string strValue = "";
                // An empty cell is sent as "0". DBNull also turns into an empty string, so null
                // cells become 0 as well.
                if (sRow[driveFeeColLoc[i]].ToString().Equals(""))
                    strValue = "0";
                else
                    strValue = sRow[driveFeeColLoc[i]].ToString();

                // For example, item names A and B with cell values 5 and blank give "A=5,B=0,".
                ItemFormulaValue += Table.Rows[i][0] + "=" + strValue + ",";
            }
            // Removes the trailing comma, so the example becomes "A=5,B=0". If the formula table
            // has no rows, the string stays empty and is sent as "".
            if (ItemFormulaValue.Trim().Length > 0)
                ItemFormulaValue = ItemFormulaValue.Substring(0, ItemFormulaValue.Length - 1);

            // The decimal money fields use precision 0 and scale 4. @ItemFormulaValue carries the
            // string built above, up to 200 characters.
            SqlParameter[] prams =
				{
					new SqlParameter("@AllowDelete", SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed ,sRow[PrjMaterialCal.PrjMaterialDetailCols.ColAllowDelete]),
					new SqlParameter("@TreeId", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed ,sRow[PrjMaterialCal.PrjMaterialDetailCols.ColTreeId]),
					new SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjMaterialCal.PrjMaterialDetailCols.ColGLjCode]),
					new SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjMaterialCal.PrjMaterialDetailCols.ColName]),
					new SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjMaterialCal.PrjMaterialDetailCols.ColUnit]),
					new SqlParameter("@Price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed ,sRow[PrjMaterialCal.PrjMaterialDetailCols.ColPrice]),
					new SqlParameter("@driveSortID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed ,sRow[PrjMaterialCal.PrjMaterialDetailCols.ColDriveSortID]),
					new SqlParameter("@driveSortFee", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed ,sRow[PrjMaterialCal.PrjMaterialDetailCols.ColDriveFee]),
					new SqlParameter("@driveSortFeename", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjMaterialCal.PrjMaterialDetailCols.ColDriveSortFeeName]),
					new SqlParameter("@LimitPrice", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed ,sRow[PrjMaterialCal.PrjMaterialDetailCols.ColLimitPrice]),
					new SqlParameter("@IsMainMaterial", SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed ,sRow[PrjMaterialCal.PrjMaterialDetailCols.ColIsMainMaterial]),
					new SqlParameter("@MasterGive", SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed ,sRow[PrjMaterialCal.PrjMaterialDetailCols.MasterGive]),
					new SqlParameter("@NotAdjust", SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed ,sRow[PrjMaterialCal.PrjMaterialDetailCols.NotAdjust]),
					new SqlParameter("@Memo", SqlDbType.VarChar, 200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed ,sRow[PrjMaterialCal.PrjMaterialDetailCols.ColMemo]),
                    new SqlParameter("@ItemFormulaValue", SqlDbType.VarChar, 200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed ,ItemFormulaValue )
				};

            // Fifteen parameters are returned. The last one is the only value not read directly
            // from the row.
            return prams;
        }

        /// <summary>
        /// 删除材料
        /// </summary>
        /// <param name="row"></param>
        public static SqlParameter[] get_DELETE_MATERIAL(object row)
        {
            // The argument must be a DataRow laid out by PrjMaterialCal.PrjMaterialDetailCols.
            DataRow sRow = (DataRow)row;

            // Only the material code is sent, so the delete is keyed on that code alone.
            SqlParameter[] prams =
				{
					new SqlParameter("@GljCode ", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjMaterialCal.PrjMaterialDetailCols.ColGLjCode]),
				};
            return prams;
        }

        /// <summary>
        ///插入材料
        /// </summary>
        /// <param name="row"></param>
        public static SqlParameter[] get_INSERT_MATERIAL(object row)
        {
            // The argument must be a DataRow laid out by PrjMaterialCal.PrjMaterialDetailCols.
            DataRow sRow = (DataRow)row;

            // Only the material code and its tree id are sent; the other fields are left to the
            // command.
            SqlParameter[] prams =
				{
					new SqlParameter("@GljCode ", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjMaterialCal.PrjMaterialDetailCols.ColGLjCode]),
					new SqlParameter("@TreeId", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjMaterialCal.PrjMaterialDetailCols.ColTreeId]),
				};

            return prams;
        }

        /// <summary>
        /// 提取材料驱动运费信息
        /// </summary>
        public static SqlParameter[] get_SELECT_MATERIALDRIVEFEE(object row)
        {
            // Returns null and never reads its argument, so a caller gets no parameter array from
            // this method.
            return null;
        }

        /// <summary>
        /// 插入材料驱动运费信息
        /// </summary>
        /// <param name="row"></param>
        public static SqlParameter[] get_INSERT_MATERIALDRIVEFEE(object row)
        {
            // The argument must be a DataRow laid out by PrjMaterialCal.PrjMaterialDriveFeeCols.
            DataRow sRow = (DataRow)row;

            // The transport row is sent as a sort id and name, a unit and price, four grade
            // strings, four quantities and two percentages. Every decimal uses precision 0 and
            // scale 4.
            SqlParameter[] prams =
				{
                    new SqlParameter("@driveSortName ", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjMaterialCal.PrjMaterialDriveFeeCols.ColdriveSortName]),
                    new SqlParameter("@driveunit ", SqlDbType.VarChar,20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjMaterialCal.PrjMaterialDriveFeeCols.Coldriveunit]),
					new SqlParameter("@driveSortID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed ,sRow[PrjMaterialCal.PrjMaterialDriveFeeCols.ColdriveSortID]),
					new SqlParameter("@Price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed ,sRow[PrjMaterialCal.PrjMaterialDriveFeeCols.ColPrice]),
                    new SqlParameter("@TranGoodGride", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjMaterialCal.PrjMaterialDriveFeeCols.ColTranGoodGride]),
                    new SqlParameter("@BoatGoodGrid", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed ,sRow[PrjMaterialCal.PrjMaterialDriveFeeCols.ColBoatGoodGrid]),
                    new SqlParameter("@CarGoodGrid", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjMaterialCal.PrjMaterialDriveFeeCols.ColCarGoodGrid]),
                    new SqlParameter("@OtherGoodGride", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed , sRow[PrjMaterialCal.PrjMaterialDriveFeeCols.ColOtherGoodGride]),
                    new SqlParameter("@TranGoodNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed ,sRow[PrjMaterialCal.PrjMaterialDriveFeeCols.ColTranGoodNum]),
                    new SqlParameter("@CarGoodNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed ,sRow[PrjMaterialCal.PrjMaterialDriveFeeCols.ColCarGoodNum]),
                    new SqlParameter("@BoatGoodNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed ,sRow[PrjMaterialCal.PrjMaterialDriveFeeCols.ColBoatGoodNum]),
                    new SqlParameter("@OtherGoodNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 4, "", DataRowVersion.Proposed ,sRow[PrjMaterialCal.PrjMaterialDriveFeeCols.ColOtherGoodNum]),
                    new SqlParameter("@TranAllPercent", SqlDbType.Decimal, 18,	ParameterDirection.Input, true, 0,4, "", DataRowVersion.Proposed ,sRow[PrjMaterialCal.PrjMaterialDriveFeeCols.ColTranAllPercent]),
                    new SqlParameter("@TranPartPercent", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0,4, "", DataRowVersion.Proposed ,sRow[PrjMaterialCal.PrjMaterialDriveFeeCols.ColTranPartPercent])
				};

            // Fourteen parameters are returned in the order declared above.
            return prams;
        }
    }//end class
}//end NameSpace
