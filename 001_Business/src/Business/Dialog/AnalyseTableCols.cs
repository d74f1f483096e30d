/*
 * Holds the fixed column indexes, zero through eleven, of an analysis table grid as named static
 * fields, so callers address cells by name; renumbering one here moves the column every user of
 * that name reads.
 */
namespace Business.Dialog
{
    internal class AnalyseTableCols
    {
        public static readonly int ID = 0;
        public static readonly int TreeCode = 1;
        public static readonly int UserCode = 2;
        public static readonly int Name = 3;
        public static readonly int CalBase = 4;
        public static readonly int Unit = 5;
        public static readonly int Amount = 6;
        public static readonly int Price = 7;
        public static readonly int Total = 8;
        public static readonly int Custom = 9;
        public static readonly int GljSort = 10;
        public static readonly int IsShow = 11;
    }
}
