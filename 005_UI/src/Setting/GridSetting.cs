/*
 * Plain data classes holding default values for C1FlexGrid appearance and behavior, saved grid
 * state, one control's edge positions and grid colour choices. They carry no logic, so each value
 * matters only where other code reads it. The tree variants inherit every base default, and
 * GridTreeStatus adds nothing.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using C1.Win.C1FlexGrid;

namespace UI.Setting
{
	public class GridSetting
	{
		public Color	NormalBackColor		= SystemColors.Window;
		public Color	AlternateBackColor	= Color.Azure;
		public Color	FixedBackColor		= SystemColors.Control;
		public Color	GridLineBorderColor	= SystemColors.Control;
		public TextAlignEnum FixedTextAlign	= TextAlignEnum.CenterBottom;
		
		public AllowDraggingEnum AllowDragging = AllowDraggingEnum.None;
		public bool	ShowCursor = true;
		public bool ExtendLastCol = true;
		public SelectionModeEnum SelectionMode = SelectionModeEnum.RowRange;
		public bool AutoResize = false;
	}


	/// <summary>
	/// Adds a line dash style and a sort flag on top of every GridSetting default.
	/// </summary>
	public class GridTreeSetting : GridSetting
	{
		public DashStyle    LineStyle	= DashStyle.Solid;
		public bool				 ShowSort	= false;
	}

	public class GridStatus
	{
		/// <summary>
		/// Starts null and no length is fixed here, so a reader must check it before indexing.
		/// </summary>
		public int[]	colWidths;
		public Color	FixedColor	= Color.Azure;
	}

	public class GridTreeStatus : GridStatus
	{}

	/// <summary>
	/// 单个控件的位置和大小状态，记住这些就可以对窗体上的控件采取紧急保护和恢复措施了。
	/// </summary>
	public class ControlInfo
	{
		//保存控件的名字
		public string ControlName  = "";
		//左侧距离窗体左侧的距离
		public int left   = -1;
		/// <summary>
		/// Like left, each edge starts at -1 instead of 0.
		/// </summary>
		public int top    = -1;
		public int right  = -1;
		public int bottom = -1;
	}

	/// <summary>
	/// 工程概算表格颜色设置控件
	/// </summary>
	public class GridColors
	{
		public Color CellBackNormal       = Color.White;
		public Color CellForeNormal       = Color.Black;
		public Color CellBackFormulaError = Color.Bisque;
		public Color CellForeNormulaError = Color.Red;

		public Color RowReadOblyBack      = Color.WhiteSmoke;
		public Color RowNormalBack        = Color.White;
		public Color SpecialRow           = Color.Green;
		public Color SpecialCell          = Color.WhiteSmoke;
	}
}
