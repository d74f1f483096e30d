/*
 * Column indexes of the detail table, matching the column order that ExportFile selects.
 */
namespace Business.AppendRation
{	
	public class PrjAppendrationDetailCols
	{
		public static int ColGljId = 0;
		public static int ColAppendRationCode = 1;
		public static int ColDetailCode = 2;
		public static int ColName = 3;
		public static int ColUnit =4;
		public static int ColAmount = 5;
		public static int ColGljType = 6;
	}
}
