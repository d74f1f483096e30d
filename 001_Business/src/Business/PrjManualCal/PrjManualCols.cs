/*
 * Column positions, 0 to 11, for manual calculation rows. They run from the AllowDelete flag
 * through GljCode, name, unit and price to Memo.
 */
namespace Business.PrjManualCal
{
	public class PrjManualCols
	{
		public static readonly int AllowDelete =0;
		public static readonly int GljCode	=1;
		public static readonly int Name		=2;
		public static readonly int Spell	=3;
		public static readonly int AreaKind	=4;
		public static readonly int EngineeType=5;
		public static readonly int Grade	=6;
		public static readonly int Unit	=7;
		public static readonly int Price	=8;
		/// <summary>
		/// Index 9 belongs to this table and is unrelated to ColLimitMaterialPrice, which is 17 in
		/// the project settings row.
		/// </summary>
		public static readonly int LimitPrice=9;
		public static readonly int isbyhand	=10;
		public static readonly int Memo		=11;
		
		public PrjManualCols()
		{
		}
	}
}
