/*
 * Column indices for the parent assortment grid, counted from its first non-fixed column.
 * PrjAssortDetail reads GljCode at ColFixed plus this index to choose the code for its detail
 * rows.
 */
using System.Data.SqlClient;

using WaterCost.Ixtator;
using Business.Function;

namespace Business.Dialog.Assort
{
	public class PrjPrjAssortMainCols
	{
		public static readonly int IsImport = 0;
		public static readonly int GljCode = 1;
		public static readonly int TreeID = 2;
		public static readonly int Name = 3;
		public static readonly int Spell = 4;
		public static readonly int Unit = 5;
		public static readonly int QiangDuDengJi = 6;
		public static readonly int ShuiNiQiangDu = 7;
		public static readonly int ShuiHueiBi = 8;
		public static readonly int JiPei = 9;
		public static readonly int MaxLiJing = 10;
		public static readonly int PeiHeBi = 11;
		public static readonly int ChiQi = 12;
		public static readonly int ShuiJiaoBi = 13;
		public static readonly int ShaLv = 14;
		public static readonly int Capability = 15;
	}
}
