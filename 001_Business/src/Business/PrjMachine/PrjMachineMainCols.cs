namespace Business.PrjMachine
{
    /// <summary>
    /// Column indexes for the equipment grid, numbered 0 to 21 with no gaps, so each value must
    /// stay unique and match the grid's column order. The fields are static but not readonly, so
    /// any assignment changes the index for every screen.
    /// </summary>
    public class PrjMachineMainCols
    {
      
        /// <summary>
        /// 树ID
        /// </summary>
        public static int ColTreeID = 0;

        /// <summary>
        /// 允许删除
        /// </summary>
        public static int ColAllowDelete = 1;

        /// <summary>
        /// 编码
        /// </summary>
        public static int ColGLjCode = 2;

        /// <summary>
        /// 名称
        /// </summary>
        public static int ColName = 3;

        /// <summary>
        /// 助记符
        /// </summary>
        public static int ColSpell = 4;

        /// <summary>
        /// 计量单位
        /// </summary>
        public static int ColUnit = 5;

        /// <summary>
        /// 规格名称
        /// </summary>
        public static int ColGGName = 6;

        /// <summary>
        /// 规格数值
        /// </summary>
        public static int ColGGNumeric = 7;

        /// <summary>
        /// Three parallel quantity groups follow, each laid out as total, number, total limit;
        /// group N starts at 8 + 3 × (N − 1), giving 8, 11 and 14.
        /// </summary>
        public static int ColOneTotol = 8;

        public static int ColOneNum = 9;

        public static int ColOneTotolLimit = 10;

        public static int ColTwoTotol = 11;

        public static int ColTwoNum = 12;

        public static int ColTwoTotolLimit = 13;

        public static int ColThreeTotol = 14;

        public static int ColThreeNum = 15;

        public static int ColThreeTotolLimit = 16;

        /// <summary>
        /// 单价
        /// </summary>
        public static int ColPrice = 17;

        /// <summary>
        /// 单价上限
        /// </summary>
        public static int ColPriceLimit = 18;

        /// <summary>
        /// 备注
        /// </summary>
        public static int ColMemo = 19;

        /// <summary>
        /// Print flag column.
        /// </summary>
        public static int ColToPrinter = 20;

        /// <summary>
        /// 使用状态
        /// </summary>
        public static int ColUsed = 21;

    }
}
