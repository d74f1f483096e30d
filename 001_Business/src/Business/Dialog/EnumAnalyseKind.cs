using System.Data.SqlClient;

namespace Business.Dialog
{
	/// <summary>
	/// 工程分析后续工程价格参数
	/// </summary>
	public enum EnumAnalyseKind
	{
		/// <summary>
		/// 根据工程造价
		/// </summary>
		EngineePrice=1,
		/// <summary>
		/// 根据分部工程造价
		/// </summary>
		SubPrice=2
	}
}
