using System.Data.SqlClient;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using C1.Win.C1FlexGrid.Util;
using VbLibrary;
using WaterCost.Ixtator.Dialog.DlgInsertDetail;

namespace WaterCost.Ixtator
{
	/// <summary>
	/// 表格类型
	/// </summary>
	public enum EnumGridType
	{
		/// <summary>
		/// Plain grid without hierarchy.
		/// </summary>
		GRID=0,
		/// <summary>
		/// Hierarchical grid whose rows form a tree.
		/// </summary>
		TREE=1,
		/// <summary>
		/// Another name of GRID.
		/// </summary>
		COMMON=GRID
	}
	/// <summary>
	/// 状态栏显示模式
	/// </summary>
	public enum EnumStatusMode
	{
		Normal=0,
		Warring=1
	}
	/// <summary>
	/// 定义回调函数
	/// </summary>
	public delegate void OnAfterDataBindFunc(BaseGrid grid);
}
