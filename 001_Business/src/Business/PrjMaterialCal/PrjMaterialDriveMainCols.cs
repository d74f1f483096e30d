/*
 * Holds the column indices of the main freight-condition grid, which the detail and fee classes
 * use to read keys and write totals.
 */
using System.Data.SqlClient ;
using VbLibrary;
using WaterCost.Ixtator;
using Business.Function;
using Business.Static;

using CustomFormula;
using C1.Win.C1FlexGrid;
namespace Business.PrjMaterialCal
{
    #region Cols
    /// <summary>
    /// PrjMaterialDriveMain的栏位
    /// </summary>
    public class PrjMaterialDriveMainCols
    {
        //driveSortID|ConditionID|ConditionCode|Condition|行驶面状况|占用运程百分比|运杂费数量

        public static int ColdriveSortID=0;
        public static int ColConditionID=1;
        public static int ColConditionCode=2;
        public static int ColCondition=3;
        public static int ColConditionAdress=4;
        public static int ColConditionPercent=5;
        /// <summary>
        /// Receives the detail total from ComputeSumToMain.
        /// </summary>
        public static int ColConditionNum=6;
    }

    #endregion

}
