/*
 * Names the fixed column indexes, zero through seven, of a fee grid, so callers refer to cells by
 * name rather than number.
 */
namespace Business.Dialog
{
    internal class FetchFeeCols
    {
        public static readonly int Name = 0;
        public static readonly int Unit = 1;
        public static readonly int CalBase = 2;
        public static readonly int Fee = 3;
        public static readonly int TreeID = 4;
        public static readonly int TreeCode = 5;
        public static readonly int UserCode = 6;
        public static readonly int IsShow = 7;
    }
}
