using System.Collections;
using C1.Win.C1FlexGrid;
using C1.Win.C1FlexGrid.Util;
using System.Windows.Forms;

namespace Business.Function
{
	/// <summary>
	/// AggreteFunction 的摘要说明。
	/// </summary>
	public  delegate  double	 AggreteFunction(ArrayList _rows,int col,int colPercent) ;
	/// <summary>
	/// Multi-column form of AggreteFunction: it returns one result per entry in cols, in the same
	/// order, computed over the given rows with colPercent as the percentage column.
	/// </summary>
	public  delegate  double[]	 AggreteMultiColsFunction(ArrayList _rows,int[] cols,int colPercent) ;
	/// <summary>
	/// 树型节点操作
	/// </summary>
	public enum EnumTreeOperate
	{
		/// <summary>
		/// 新建
		/// </summary>
		NewRow=1,
		/// <summary>
		/// 删除
		/// </summary>
		DeleteRow=2,
		/// <summary>
		/// 插入兄弟
		/// </summary>
		InsertBrother=3,
		/// <summary>
		/// 插入子女
		/// </summary>
		InsertChild=4,
		/// <summary>
		/// 上移
		/// </summary>
		MoveUp=5,
		/// <summary>
		/// 下移
		/// </summary>
		MoveDown=6,
		/// <summary>
		/// 升级
		/// </summary>
		Upgrade=7,
		/// <summary>
		/// 降级
		/// </summary>
		Degrade=8
	}
}
