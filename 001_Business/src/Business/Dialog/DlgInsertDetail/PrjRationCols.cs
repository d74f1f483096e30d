/*
 * Gives each column of a ration row a fixed zero-based index, from TreeID at 0 to Number at 7, so
 * rows can be read by position.
 */
namespace Business.Dialog.DlgInsertDetail
{
	/// <summary>
	/// PrjRationCols 工程概算
	/// </summary>
	public class PrjRationCols
	{
		public	static readonly int		TreeID		= 0		;
		public	static readonly int		RationSort	= 1		;
		public	static readonly int		RationCode	= 2		;
		public	static readonly int		Name		= 3		;
		public	static readonly int		Spell		= 4		;
		public	static readonly int		Unit		= 5		;
		public	static readonly int		NumberSort	= 6		;
		public	static readonly int		Number		= 7		;
	}//class ending
}
