/*
 * Holds fourteen column indexes, 0 through 13, for the price-file grid as static read-only fields,
 * so callers refer to columns by name instead of by number.
 */
namespace Business.EngineePrice
{
    /// <summary>
    /// 造价文件列索引的静态类
    /// </summary>
    public class PrjPriceCols
    {
        /// <summary>
        /// The indexes run without gaps, so inserting a column means shifting every later index by
        /// one.
        /// </summary>
        public static readonly int allowEdit = 0;
        public static readonly int SmallOrder = 1;
        public static readonly int PriceID = 2;
        public static readonly int PriceCode = 3;
        public static readonly int Name = 4;
        public static readonly int Unit = 5;
        public static readonly int Price = 6;
        public static readonly int FeeSortID = 7;
        public static readonly int ConstructPlan = 8;
        public static readonly int ManualNum = 9;
        public static readonly int MaterialNum = 10;
        public static readonly int MachineNum = 11;
        public static readonly int PriceSort = 12;
        public static readonly int UserName = 13;
    }


}
