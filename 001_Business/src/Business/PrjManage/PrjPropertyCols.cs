/*
 * Fixed column positions, 0 to 23, into the project settings row. PrjProperty reads and writes
 * each of its properties by one of these indexes.
 */
namespace Business.PrjManage
{
	public class PrjPropertyCols
	{
		public static readonly int ColItemName=0;
		public static readonly int ColEditerName=1;
		public static readonly int ColCheckerName=2;
		public static readonly int ColEditerCode=3;
		public static readonly int ColCheckerCode=4;
		public static readonly int ColEditUnit=5;
		public static readonly int ColEditTime=6;
		public static readonly int ColBuildUnit=7;
		public static readonly int ColCheckUnit=8;
		public static readonly int ColConstructUnit=9;
		public static readonly int ColWatchUnit=10;
		public static readonly int ColItemPlace=11;
		public static readonly int ColTotalFee=12;
		public static readonly int ColRationSort=13;
		public static readonly int ColManualNUm=14;
		public static readonly int ColMaterialNum=15;
		public static readonly int ColMachineNum=16;
		public static readonly int ColLimitMaterialPrice=17;
		public static readonly int ColMaterialCalFormula=18;
		public static readonly int ColMemo=19;
		public static readonly int ColckbISGys=20;
		public static readonly int ColGysNum=21;
		/// <summary>
		/// Indexes must match the loaded row's column order, since values are read by position.
		/// RationSortID sits at 22, apart from RationSort at 13.
		/// </summary>
		public static readonly int ColRationSortID=22;
		public static readonly int ColCalcluteUnit=23;
		public PrjPropertyCols()
		{
		}
	}
}
