/*
 * Enumerations that tag clipboard contents: which grid's data is held, and that the stored object
 * is a DataSet.
 */
using System.Data;
using System.Windows.Forms;
using Business.Function;

namespace Business.Static
{
	/// <summary>
	/// Clipboard数据格式
	/// </summary>
	public enum ClipBoardFormatEnum
	{
		None,
		ManualMain,
		ManualDetail,
		MaterialDetail,
		MachineMain,
		EngineePrice,
		EngineeRation,
		Stone,
		Assort,
		FetchFee,
		AppentRation,
		SBDriveFee,
		MaterialDriveFee
	}
	/// <summary>
	/// 剪贴板保存的对象数据类型
	/// </summary>
	public enum ClipBoardObjectTypeEnum
	{
		DataSet=1
	}
}
