using System.Data.SqlClient;

namespace WaterCost.Ixtator.PageControls
{
	/// <summary>
	/// 页面基本程序模式
	/// </summary>
	public interface IPageControl
	{
		/// <summary>
		/// 更新数据
		/// </summary>
		/// <param name="read">是写入还是读出</param>
		void UpdateData(bool read);
	}
}
