/*
 * Holds fixed column indexes, 0 through 19, for a grid whose rows carry code, name, unit, amount,
 * price and total fields.
 */
namespace Business.PrjStepGys
{
	/// <summary>
	/// PrjStepGysCols 定义数据列号的常量代表
	/// </summary>
	public class PrjStepGysCols
	{
		/// <summary>
		/// The fields are readonly, so the indexes cannot be reassigned at run time; changing the
		/// grid's column order means changing the values here.
		/// </summary>
		public readonly static int colSortID=0;
		public readonly static int colTreeID=1;
		public readonly static int colTreeCode=2;
		public readonly static int colCode=3;
		public readonly static int colName=4;
		public readonly static int colGGxh=5;
		public readonly static int colUnit=6;
		public readonly static int colAmount=7;
		public readonly static int colCalBase=8;
		public readonly static int colFixturePrice=9;
		public readonly static int colPriceID=10;
		public readonly static int colPrice=11;
		public readonly static int colFixtureTotal=12;
		public readonly static int colTotal=13;
		public readonly static int colTypeName=14;
		public readonly static int colMemo=15;
		public readonly static int colIsMainFixture=16;
		public readonly static int colPriceCode=17;
		public readonly static int colIsSum=18;
		public readonly static int colDriveFeeID=19;
	}
}
