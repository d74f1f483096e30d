/*
 * Column indexes of the main table, in the same order as GridCaption.
 */
namespace Business.AppendRation
{	
	public class PrjAppendrationCols
	{
		public static readonly int ColAppendRationCode = 0;
		public static readonly int ColName = 1;
		public static readonly int ColSpell = 2;
		public static readonly int ColUnit = 3;
	}
}
