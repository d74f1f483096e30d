/*
 * Fixed grid column indexes: ID, code, name and total money come first, then the 25 consecutive
 * columns colYP1 to colYP25, and the memo column last.
 */
namespace Business.PrjMoneyYyear
{
	/// <summary> 常量文件
	/// </summary>
	public class PrjMoneyFinalCol
	{
		#region 常量
		public static   int     colTreeID=0;
		public static   int     colcode=1;
		public static   int     colname=2;
		public static   int     coltotalMoney=3;


        /// <summary>
        /// colYPn sits at index n + 3, from 4 for colYP1 to 28 for colYP25, so colMemo follows at
        /// 29.
        /// </summary>
        public static int colYP1 = 4;   
        public static int colYP2 = 5;  
        public static int colYP3 = 6;   
        public static int colYP4 = 7;  
        public static int colYP5 = 8;   
        public static int colYP6 = 9;  
        public static int colYP7 = 10;   
        public static int colYP8 = 11;  
        public static int colYP9 = 12;   
        public static int colYP10 = 13;  
        public static int colYP11 = 14;   
        public static int colYP12 = 15;  
        public static int colYP13 = 16;   
        public static int colYP14 = 17;  
        public static int colYP15 = 18;  

        public static int colYP16 = 19;   
        public static int colYP17 = 20;  
        public static int colYP18 = 21;   
        public static int colYP19 = 22;  
        public static int colYP20 = 23;   
        public static int colYP21 = 24;  
        public static int colYP22 = 25;   
        public static int colYP23 = 26;  
        public static int colYP24 = 27;   
        public static int colYP25 = 28;  

		public static int colMemo=29;
		#endregion
	}
}
