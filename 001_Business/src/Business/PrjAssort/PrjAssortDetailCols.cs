/*
 * Holds fixed zero-based column positions, 0 through 8, for a detail grid; the last three hold the
 * original consumption, the adjustment coefficient and the adjusted consumption.
 */
using System.Data.SqlClient;
using C1.Win.C1FlexGrid ;
using System.Windows.Forms;


using Business.Static;
using Business.Function;
using WaterCost.Ixtator;
namespace Business.PrjAssort
{
    /// <summary>
    /// 换算定额的明细的列
    /// </summary>
    public class PrjAssortDetailCols
    {
        public static readonly int GljCode=0; 
        public static readonly int DetailCode = 1;
        public static readonly int Name = 2;
        public static readonly int Unit = 3;
        public static readonly int Price = 4;
        public static readonly int LimitPrice = 5;
        public static readonly int OldAmount = 6;//原消耗量
        public static readonly int ChangeFormula = 7; //调整系数
        public static readonly int NewAmount = 8;//调整后消耗量



    }

}
