using System.Windows.Forms;
using System.Data.SqlClient;
using CommonCSharp;
using C1.Win.C1FlexGrid;


namespace WaterCost.Ixtator.Dialog
{
    /// <summary>
    /// 定额变化明细表格列
    /// </summary>
    public class PrjRationChangedetailCol_admin
    {
        /// <summary>
        /// 行标志 
        /// </summary>
        public static readonly int colID = 0;
        /// <summary>
        /// 定额类型
        /// </summary>
        public static readonly int CalRationSort = 1;
        /// <summary>
        ///定额变化类别ID
        /// </summary>
        public static readonly int CalChangeWayID = 2;
        /// <summary>
        /// 定额变化运算ID，费用代码
        /// </summary>
        public static readonly int Calgljcode = 3;
        /// <summary>
        /// 定额变化运算代号
        /// </summary>
        public static readonly int calChangeCode = 4;
        /// <summary>
        /// 定额变化系数
        /// </summary>
        public static readonly int calnumber = 5;
    }
}
