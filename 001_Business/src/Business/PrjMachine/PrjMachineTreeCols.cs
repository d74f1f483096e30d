/*
 * Holds the machine tree grid's column positions, zero through three, as static fields.
 */
namespace Business.PrjMachine
{
	public class PrjMachineTreeCols
	{
		public static int ColTreeID=0;
		public static int ColTreeCode=1;
		public static int ColName=2;
		public static int ColItemPriceNum=3;


		public PrjMachineTreeCols()
		{
		}
	}
}
