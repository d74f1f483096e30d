/*
 * Builds the SqlParameter arrays that the stored procedures for price rations, ration detail
 * lines, the material formula summary and a few lookup queries expect. Each static method takes
 * one untyped row argument and returns a new array. The argument is usually a DataRow read through
 * the PrjPriceRationCols, PrjRationFetailCols or PrjMaterialFormulaCols column constants, but it
 * can also be a scalar, an object[] or a dialog selection struct. Insert builders mark the row's
 * key as Output so the caller can read it back after execution, while update and delete builders
 * pass the key as Input. Nothing is cached between calls; the only outside value read is
 * FoundationConnstr.UserName.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using WaterCost.Ixtator; 
using Business.EngineePrice;
using Business.MaterialFormal;
using WaterCost.Ixtator.Dialog;
using Business.Function;
using VbLibrary.DataLayer;

namespace Business.Static
{
    /// <summary>
    /// 变为存储过程的参数定义
    /// </summary>
    public partial class ParameterDefine
    {
        #region  工程估价-->造价表-->定额库
        /// <summary>
        /// 工程估价-->造价表-->定额库--》插入记录
        /// </summary>
        public static SqlParameter[] get_INSERT_PriceRation(object row)
        {
            // The cast throws InvalidCastException if the caller passes anything other than a
            // DataRow, so every insert call must hand over a row from the ration table.
            DataRow dataRow = (DataRow)row;

            // Defaults to true, so if the AllowEdit value cannot be read the row is still sent
            // with the current user name rather than an empty one.
            bool permiseTransfer = true;
            try
            {
                // The unboxing cast fails on DBNull or on a non-bool column value. Control then
                // goes to the catch block and the default of true stands.
                permiseTransfer = (bool)dataRow[PrjPriceRationCols.AllowEdit];                    
            }
            catch (Exception excep)
            {
                // The failure is passed to the shared handler with no extra context and is not
                // rethrown, so parameter building carries on after a bad AllowEdit value.
                ExceptionFinction.HandleOtherExption(excep, null);
            }
            // Example: AllowEdit true with a user name of " li " sends "li", while AllowEdit false
            // sends "". The stored procedure therefore receives an empty @UserName for rows that
            // are not editable.
            string username = permiseTransfer ? FoundationConnstr.UserName.Trim() : "";
            

            // Every parameter uses string.Empty as source column and DataRowVersion.Proposed. The
            // values come straight from the row's current indexer, not from adapter column
            // mapping. Decimal parameters have precision and scale 0 here, unlike the detail
            // builders, which use scale 4.
            SqlParameter[] Pars =
            {
                new SqlParameter(
                    "@PriceID", SqlDbType.Int, 9, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.PriceID]),

                new SqlParameter(
                    "@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, username),

                new SqlParameter(
                    "@ChangeFormula", SqlDbType.VarChar, 100, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.ChangeFormula]),

                new SqlParameter(
                    "@Amount", SqlDbType.Decimal, 18, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.Amount]),

                new SqlParameter(
                    "@RationCode", SqlDbType.VarChar, 50, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.RationCode]),

                new SqlParameter(
                    "@Name", SqlDbType.VarChar, 200, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.Name]),

                new SqlParameter(
                    "@Unit", SqlDbType.VarChar, 50, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.Unit]),
                
                new SqlParameter(
                    "@ManualNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.ManualNum]),

                new SqlParameter(
                    "@MaterialNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.MaterialNum]),

                new SqlParameter(
                    "@MachineNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.MachineNum]),
                    
                new SqlParameter(
                    "@Memo", SqlDbType.VarChar, 100, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.Memo]),

                new SqlParameter(
                    "@SubPrice", SqlDbType.Bit, 1, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.SubPrice]),
                
                new SqlParameter(
                    "@RationID", SqlDbType.Int, 9, ParameterDirection.Output, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.RationID]),
            };
            // The last element, @RationID, is Output. After the command runs, the caller reads
            // Pars[12].Value, or finds it by name, to get the key the procedure produced. The
            // row's existing RationID is only its starting value.
            return Pars;
        }

        /// <summary>
        /// 工程估价-->造价表-->定额库--》更新记录
        /// </summary>
        public static SqlParameter[] get_UPDATE_PriceRation(object row)
        {
            // Builds the same thirteen parameters, in the same order, as the insert builder. The
            // one difference is that @RationID is Input, so the stored procedure can locate the
            // existing ration by it.
            DataRow dataRow = (DataRow)row;
            bool permiseTransfer = true;
            try
            {
                permiseTransfer = (bool)dataRow[PrjPriceRationCols.AllowEdit];
            }
            catch (Exception excep)
            {
                ExceptionFinction.HandleOtherExption(excep, null);
            }
            // Uses the same rule as the insert path: an editable row sends the trimmed current
            // user name, and a non-editable row sends "". If AllowEdit could not be read, the row
            // is treated as editable.
            string username = permiseTransfer ? FoundationConnstr.UserName.Trim() : "";
            // The order and sizes match get_INSERT_PriceRation. A change to one list of columns
            // normally has to be made in the other as well, or the two procedures will receive
            // different shapes.
            SqlParameter[] Pars =
            {
                new SqlParameter(
                    "@PriceID", SqlDbType.Int, 9, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.PriceID]),

                new SqlParameter(
                    "@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, username),

                new SqlParameter(
                    "@ChangeFormula", SqlDbType.VarChar, 100, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.ChangeFormula]),

                new SqlParameter(
                    "@Amount", SqlDbType.Decimal, 18, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.Amount]),

                new SqlParameter(
                    "@RationCode", SqlDbType.VarChar, 50, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.RationCode]),

                new SqlParameter(
                    "@Name", SqlDbType.VarChar, 200, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.Name]),

                new SqlParameter(
                    "@Unit", SqlDbType.VarChar, 50, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.Unit]),
                
                new SqlParameter(
                    "@ManualNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.ManualNum]),

                new SqlParameter(
                    "@MaterialNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.MaterialNum]),

                new SqlParameter(
                    "@MachineNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.MachineNum]),
                    
                new SqlParameter(
                    "@Memo", SqlDbType.VarChar, 100, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.Memo]),

                new SqlParameter(
                    "@SubPrice", SqlDbType.Bit, 1, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.SubPrice]),
                
                new SqlParameter(
                    "@RationID", SqlDbType.Int, 9, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjPriceRationCols.RationID]),
            };
            return Pars;
        }

        /// <summary>
        /// 工程估价-->造价表-->定额库--》删除记录
        /// </summary>
        public static SqlParameter[] get_DELETE_PriceRation(object row)
        {
            // The delete needs only the two keys, so no AllowEdit or user name handling is done
            // here.
            DataRow dataRow = (DataRow)row;
            // Both keys are read from the row's current values before the array is built. A DBNull
            // in either column is passed through as DBNull.
            object PriceID = dataRow[PrjPriceRationCols.PriceID];
            object RationID = dataRow[PrjPriceRationCols.RationID];

            SqlParameter[] Pars =
            {
                new SqlParameter(
                    "@PriceID", SqlDbType.Int, 9, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, PriceID),
                
                new SqlParameter(
                    "@RationID", SqlDbType.Int, 9, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, RationID),
            };
            return Pars;
        }
        #endregion

        #region 工程估价-->造价表-->分部分项工程明细表(详细定额 编辑db)
        /// <summary>
        /// 工程估价-->造价表-->分部分项工程明细表(详细定额 编辑db)-->查询
        /// </summary>
        public static SqlParameter[] get_SELECT_PriceRationDetail(object row)
        {
            // A null argument becomes int.MinValue, a key that a real ration id would not use, so
            // the query returns no detail lines. Any other value, for example a boxed 42, is
            // passed unchanged as @RationID.
            object rationID = row ?? int.MinValue;

            // Only one parameter is sent. The argument here is the ration id itself, not a
            // DataRow.
            SqlParameter[] Pars =
            {
                new SqlParameter(
                    "@RationID", SqlDbType.Int, 9, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, rationID),
            };
            return Pars;
        }

        /// <summary>
        /// 工程估价-->造价表-->分部分项工程明细表(详细定额 编辑db)-->更新    
        /// 料具机械 编辑db-->更新  
        /// </summary>
        public static SqlParameter[] get_UPDATE_PriceRationDetail(object row)
        {
            // Shared by the ration detail grid and the material and machinery editor. Both must
            // pass a row that has the PrjRationFetailCols columns.
            DataRow dataRow = (DataRow)row;

            // The detail line is identified by @GljID, which is passed as Input. Unlike the insert
            // builder, this list has no @RationID, @Team or @CalState, so those values are not
            // changed by an update. Decimal parameters use scale 4, for example 12.34567 is sent
            // with four decimal places.
            SqlParameter[] Pars =
            {
                new SqlParameter(
                    "@SmallOrder", SqlDbType.Int, 9, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.SmallOrder]),

                new SqlParameter(
                    "@GljID", SqlDbType.Int, 9, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.GljId]),

                new SqlParameter(
                    "@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.GljCode]),

                new SqlParameter(
                    "@unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.Unit]),

                new SqlParameter(
                    "@Price", SqlDbType.Decimal, 18, ParameterDirection.Input, true,
                    0, 4, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.Price]),

                new SqlParameter(
                    "@LimitPrice", SqlDbType.Decimal, 18, ParameterDirection.Input, true,
                    0, 4, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.LimitPrice]),

                new SqlParameter(
                    "@OldAmount", SqlDbType.Decimal, 18, ParameterDirection.Input, true,
                    0, 4, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.OldAmount]),
                    
                new SqlParameter(
                    "@ChangeFormula", SqlDbType.VarChar, 100, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.ChangeFormula]),

                new SqlParameter(
                    "@NewAmount", SqlDbType.Decimal, 18, ParameterDirection.Input, true,
                    0, 4, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.NewAmount]),

                new SqlParameter(
                    "@FeeRate", SqlDbType.Decimal, 18, ParameterDirection.Input, true,
                    0, 4, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.FeeRate]),

                new SqlParameter(
                    "@Memo", SqlDbType.VarChar, 100, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.Memo]),

                new SqlParameter(
                    "@GljSort", SqlDbType.Int, 9, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.GljSort]),
            };
            return Pars;
        }

        /// <summary>
        /// 工程估价-->造价表-->分部分项工程明细表(详细定额 编辑db)-->插入记录
        /// 料具机械 编辑db-->插入记录
        /// </summary>
        public static SqlParameter[] get_INSERT_PriceRationDetail(object row)
        {
            // Expects a DataRow with the PrjRationFetailCols columns. The row must already hold
            // the parent ration's id in RationID so the new line can be attached to it.
            DataRow dataRow = (DataRow)row;

            // @GljID comes first, is Output and starts as null. The caller reads the new line's id
            // from Pars[0].Value after execution and can write it back into the row. The other
            // fourteen parameters are inputs taken from the row.
            SqlParameter[] Pars =
            {
                new SqlParameter(
                    "@GljID", SqlDbType.Int, 9, ParameterDirection.Output, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, null),

                new SqlParameter(
                    "@RationID", SqlDbType.Int, 9, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.RationID]),
                
                new SqlParameter(
                    "@SmallOrder", SqlDbType.Int, 9, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.SmallOrder]),

                new SqlParameter(
                    "@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.GljCode]),

                new SqlParameter(
                    "@unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.Unit]),

                new SqlParameter(
                    "@Price", SqlDbType.Decimal, 18, ParameterDirection.Input, true,
                    0, 4, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.Price]),

                new SqlParameter(
                    "@LimitPrice", SqlDbType.Decimal, 18, ParameterDirection.Input, true,
                    0, 4, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.LimitPrice]),

                new SqlParameter(
                    "@OldAmount", SqlDbType.Decimal, 18, ParameterDirection.Input, true,
                    0, 4, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.OldAmount]),
                    
                new SqlParameter(
                    "@ChangeFormula", SqlDbType.VarChar, 100, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.ChangeFormula]),

                new SqlParameter(
                    "@NewAmount", SqlDbType.Decimal, 18, ParameterDirection.Input, true,
                    0, 4, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.NewAmount]),

                new SqlParameter(
                    "@FeeRate", SqlDbType.Decimal, 18, ParameterDirection.Input, true,
                    0, 4, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.FeeRate]),

                new SqlParameter(
                    "@Memo", SqlDbType.VarChar, 100, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.Memo]),

                new SqlParameter(
                    "@GljSort", SqlDbType.Int, 9, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.GljSort]),
                    
                new SqlParameter(
                    "@Team", SqlDbType.VarChar, 20, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.Team]),

                new SqlParameter(
                    "@CalState", SqlDbType.Bit, 1, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.CalState]),
            };
            return Pars;
        }

        /// <summary>
        /// 工程估价-->造价表-->分部分项工程明细表(详细定额 编辑db)-->删除记录
        /// </summary>
        public static SqlParameter[] get_DELETE_PriceRationDetail(object row)
        {
            // Only the line's GljID is read from the row. The rest of the row's columns are
            // ignored.
            DataRow dataRow = (DataRow)row;
            // @Remove is always sent as the constant 1, whatever the row contains.
            SqlParameter[] Pars =
            {
                new SqlParameter(
                    "@GljID", SqlDbType.Int, 9, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjRationFetailCols.GljId]),

                new SqlParameter(
                    "@Remove", SqlDbType.Int, 9, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, 1),
            };
            return Pars;
        }
        #endregion

        #region 添加 编辑定额 时,需要用到

        /// <summary>
        /// 下一章编号
        /// </summary>
        public static SqlParameter[] get_SELECT_RationReplace(object row)
        {
            // The argument is passed as the parameter value as it is, with no cast or null
            // handling. The caller must therefore supply a value that SQL Server can convert to
            // int, such as a boxed int chapter number.
            SqlParameter[] Parms =
            {
                new SqlParameter(
                    "@RationSortNew", SqlDbType.Int, 9, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, row),
            };
            return Parms;
        }
        #endregion

        #region 工程估价-->造价表-->人材机汇总表(Prj_MaterialFormula db)
        /// <summary>
        /// 人材机汇总表(Prj_MaterialFormula db)-->更新    
        /// </summary>
        public static SqlParameter[] get_UPDATE_PriceMaterialFormula(object row)
        {
            // Expects a DataRow with the PrjMaterialFormulaCols columns. ItemID must hold the key
            // of an existing summary item.
            DataRow dataRow = (DataRow)row;

            // Four inputs are sent: the key @ItemID plus the name, unit and @SmallOrder values
            // taken from the row.
            SqlParameter[] Pars =
            {
                new SqlParameter(
                    "@ItemID", SqlDbType.Int, 9, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjMaterialFormulaCols.ItemID]),

                new SqlParameter(
                    "@ItemName", SqlDbType.VarChar, 50, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjMaterialFormulaCols.ItemName]),

                new SqlParameter(
                    "@Unit", SqlDbType.VarChar, 50, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjMaterialFormulaCols.Unit]),

                new SqlParameter(
                    "@SmallOrder", SqlDbType.Int, 50, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjMaterialFormulaCols.SmallOrder]),
            };
            return Pars;
        }

        /// <summary>
        /// 人材机汇总表(Prj_MaterialFormula db)-->插入记录
        /// </summary>
        public static SqlParameter[] get_INSERT_PriceMaterialFormula(object row)
        {
            // Only ItemName and Unit are read from the row. The key is produced by the stored
            // procedure.
            DataRow dataRow = (DataRow)row;

            // @ItemID is Output with a null starting value. After execution the caller finds the
            // new item's id in Pars[0].Value.
            SqlParameter[] Pars =
            {
                new SqlParameter(
                    "@ItemID", SqlDbType.Int, 9, ParameterDirection.Output, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, null),

                new SqlParameter(
                    "@ItemName", SqlDbType.VarChar, 50, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjMaterialFormulaCols.ItemName]),

                new SqlParameter(
                    "@Unit", SqlDbType.VarChar, 50, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjMaterialFormulaCols.Unit]),
            };
            return Pars;
        }

        /// <summary>
        /// 人材机汇总表(Prj_MaterialFormula db)-->删除记录
        /// </summary>
        public static SqlParameter[] get_DELETE_PriceMaterialFormula(object row)
        {
            // The delete needs only the item's key, taken from the row's current ItemID value.
            DataRow dataRow = (DataRow)row;

            SqlParameter[] Pars =
            {
                new SqlParameter(
                    "@ItemID", SqlDbType.Int, 9, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, dataRow[PrjMaterialFormulaCols.ItemID]),
            };
            return Pars;
        }
        #endregion

        #region  工程结构层_配置材料供应商系数_弹出插入层\添加层 tbData_Glj 选择框
        /// <summary>
        /// 工程结构层_配置材料供应商系数_弹出插入层\添加层 tbData_Glj 系数库--》查询
        /// </summary>
        public static SqlParameter[] get_SelectPar_For_InsertDialog_Par(object row)
        {
            // The argument must be a DlgInsertDetail.StructForSelect built by the insert or add
            // dialog. Any other type throws InvalidCastException before any parameter is made.
            WaterCost.Ixtator.Dialog.DlgInsertDetail.StructForSelect select = (WaterCost.Ixtator.Dialog.DlgInsertDetail.StructForSelect)row;

            // The eight fields of the selection are copied one to one into eight parameters, in
            // the same order. Both @gljCode and @selfTableGljCode are limited to 20 characters,
            // while @TableName and @SelWhere allow 100.
            SqlParameter[] param =
            {
                new SqlParameter(
                    "@gljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, select.gljCode),

                new SqlParameter(
                    "@selfTableGljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, select.selfTableGlJcode),

                new SqlParameter(
                    "@ISZero", SqlDbType.Bit, 1, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, select.ISZero),

                new SqlParameter(
                    "@ISLike", SqlDbType.Bit, 1, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, select.ISLike),

                new SqlParameter(
                    "@TableName", SqlDbType.VarChar, 100, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, select.TableName),

                new SqlParameter(
                    "@SelectType", SqlDbType.Int, 4, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, select.SelectType),

                new SqlParameter(
                    "@TableColGlj", SqlDbType.VarChar, 20, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, select.TableColGlj),

                new SqlParameter(
                    "@SelWhere", SqlDbType.VarChar, 100, ParameterDirection.Input, true,
                    0, 0, string.Empty,
                    DataRowVersion.Proposed, select.SelWhere),
            };
            return param;
        }
        #endregion

        #region 查询_暂时没有用到
        /// <summary>
        /// 查询Treecode编号为RationSort的记录
        /// </summary>
        public static SqlParameter[] get_SELECT_RationSort_Chapter(object row)
        {
            // Builds the single @RationSort parameter. A null row (the empty first load of 选择组成)
            // sends int.MinValue, so no chapter is read; otherwise row must be a boxed int.
            SqlParameter[] param = new SqlParameter[] { 
                new SqlParameter("@RationSort", SqlDbType.Int, 10, ParameterDirection.Input, true, 0, 0, string.Empty, DataRowVersion.Proposed, row == null ? int.MinValue : (int)row)
                                                };
            return param;
        }

        /// <summary>
        /// 查询RationCode和TreeCode同时满足条件的记录
        /// </summary>
        public static SqlParameter[] get_SELECT_RationSort_Ration(object row)
        {
            // A null argument casts to a null array and takes the default branch below. A
            // non-array argument throws InvalidCastException.
            object[] ob = (object[])row;
            // These defaults are sent when no pair is given: int.MinValue as the code and
            // "Unknown" as the tree code.
            int RationCode = int.MinValue;
            string TreeCode = "Unknown";
            // When an array is given it must have at least two elements. Index 0 is the ration
            // code and index 1 is the tree code.
            if (ob != null)
            {
                // The first element is turned into text and then parsed. For example, a boxed 105
                // or the string "105" both give 105. Text such as "A5" throws FormatException, and
                // it is not caught here.
                RationCode = int.Parse(ob[0].ToString());
                TreeCode = ob[1].ToString();
            }
            SqlParameter[] param = new SqlParameter[] { 
                    new SqlParameter("@RationCode",SqlDbType.Int,10,ParameterDirection.Input,true,0,0,string.Empty,DataRowVersion.Proposed, RationCode),
                    new SqlParameter("@TreeCode",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,string.Empty,DataRowVersion.Proposed, TreeCode)
                                             };
            return param;
        }
        #endregion

        #region 供应商数据处理:配置供应商修正系数_boolSort
        /// <summary>
        /// 供应商数据处理:配置供应商修正系数_boolSort-->查询
        /// </summary>
        public static SqlParameter[] get_SELECT_SetpGys(object row)
        {
            // -1 is the value sent whenever the argument cannot be turned into an int.
            int SortID = -1;
            try
            {
                // The argument goes through ToString and int.Parse. A null argument throws
                // NullReferenceException, and non-numeric text throws FormatException. Both are
                // caught below.
                SortID = int.Parse(row.ToString());
            }
            catch (Exception)
            {
                // Every failure falls back to -1. For example, "12" gives 12, while null, "" and
                // "abc" all give -1, so the caller sees no exception from this builder.
                SortID = -1;
            }
            SqlParameter[] param = new SqlParameter[] { 
                new SqlParameter("@SortID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,string.Empty,DataRowVersion.Proposed, SortID)
                                                 };
            return param;
        }
        #endregion
    }
}
