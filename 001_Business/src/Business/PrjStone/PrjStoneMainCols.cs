/*
 * Fixed zero-based column positions for the source-stone list grid, held as public static ints so
 * that grid code can index cells by name.
 */
namespace Business.PrjStone
{
    /// <summary>
    /// 源石方信息列表的column的序号定义
    /// </summary>
    public class PrjStoneMainCols
    {
        public static int ColGljCode = 0;
        public static int ColName = 1;
        public static int ColSpell = 2;
        public static int ColUnit = 3;
        public static int ColPrice = 4;
        public static int ColLimitPrice = 5;
        public static int ColMemo = 6;
        public static int ColAllowdelete = 7;
        //------------
        public static int colTreeid = 8;
    }
}
