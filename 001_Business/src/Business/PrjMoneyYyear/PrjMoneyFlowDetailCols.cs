/*
 * Column indexes of the money-flow detail grid, numbered 0 to 34 without gaps.
 */
namespace Business.PrjMoneyYyear
{
	/// <summary>
	/// Columns of the money-flow detail grid, in the order of its caption.
	/// </summary>
	public class PrjMoneyFlowDetailCols
	{
		public static int colSortID = 0;
		public static int colTreeID = 1;
		public static int colTreecode = 2;
		public static int colcode = 3;
		public static int colname = 4;
		public static int coltotalMoney = 5;
		public static int colSomeperccent = 6;
		public static int colfitureyear = 7;
		/// <summary>
		/// The year columns YP1 to YP25 sit at 8 to 32 in a row, so a loop from colYP1 to colYP25
		/// covers every year.
		/// </summary>
		public static int colYP1 = 8;
		public static int colYP2 = 9;
		public static int colYP3 = 10;
		public static int colYP4 = 11;
		public static int colYP5 = 12;
		public static int colYP6 = 13;
		public static int colYP7 = 14;
		public static int colYP8 = 15;
		public static int colYP9 = 16;
		public static int colYP10 = 17;
		public static int colYP11 = 18;
		public static int colYP12 = 19;
		public static int colYP13 = 20;
		public static int colYP14 = 21;
		public static int colYP15 = 22;
		public static int colYP16 = 23;
		public static int colYP17 = 24;
		public static int colYP18 = 25;
		public static int colYP19 = 26;
		public static int colYP20 = 27;
		public static int colYP21 = 28;
		public static int colYP22 = 29;
		public static int colYP23 = 30;
		public static int colYP24 = 31;
		public static int colYP25 = 32;
		/// <summary>
		/// colmoneysort and colMemo follow straight after the last year column.
		/// </summary>
		public static int colmoneysort = 33;
		public static int colMemo = 34;
	}
}
