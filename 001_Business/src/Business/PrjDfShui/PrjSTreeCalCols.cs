/*
 * Holds the column indexes of the parent price grid, numbered 0 through 12 in declaration order.
 */
namespace Business.PrjDfShui
{
	/// <summary>
	///表格总数据集的列定义
	/// </summary>
	public class PrjSTreeCalCols
	{
		public static int ColTreeId=0;
        /// <summary>
        /// Each index is the previous one plus one, so inserting a column shifts every later index;
        /// the fields are not readonly and can be reassigned at run time.
        /// </summary>
        public static int ColTreeCode = ColTreeId + 1;
        public static int ColMaterialCode = ColTreeCode + 1;
        public static int ColName = ColMaterialCode + 1;
        public static int ColSpell = ColName + 1;
        public static int ColUnit = ColSpell + 1;
        public static int ColBasePriceNumber = ColUnit +1;
        public static int ColBaseprice = ColBasePriceNumber + 1;
        public static int Colprice = ColBaseprice +1;
        public static int ColSJPercent = Colprice +1;
        public static int ColbaseAndPrice = ColSJPercent + 1;
        public static int ColIsByHand = ColbaseAndPrice + 1;
        public static int ColSort = ColIsByHand + 1;
    }
}
