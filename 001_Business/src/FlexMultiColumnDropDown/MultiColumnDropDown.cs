using System.Data;
using System.Windows.Forms;

namespace FlexMultiColumnDropDown
{
	/// <summary>
	/// Borderless pop-up that lists dt below or above a grid cell. It closes on click, Tab, Enter,
	/// Left, Right, Escape or loss of focus, and calls TheWhenClosed only when a row is selected.
	/// </summary>
	public class MultiColumnDropDown : System.Windows.Forms.Form
	{
        private int _row;					//Current row
		private int _col;					//Current column
        private int _colID;					//Column no. for ID column
        private int _LoacationCol;					//Column no. for display column
        private WaterCost.Ixtator.BaseGrid _ctl;
		private WaterCost.Ixtator.BaseGrid _flex;
		private C1.Win.C1FlexGrid.Row _grid;		//Selected row

        /// <summary>
        /// 当本窗体被关闭后
        /// </summary>
        public WhenClosed TheWhenClosed;
        public object ReservePar = null;

		/// <summary>
		/// row and LoacationCol place the pop-up. The display text at (row, col) picks the starting
		/// row by matching list column colID. maxRows caps the visible rows.
		/// </summary>
		internal MultiColumnDropDown(WaterCost.Ixtator.BaseGrid grid, DataTable dt, int row, int LoacationCol, int col, int colID, int maxRows)
		{
			_ctl = grid;
            _row = row;
			_col = col;
            _colID = colID;
            _LoacationCol = LoacationCol;

            //Make DropDown
			_flex = new WaterCost.Ixtator.BaseGrid();
			((System.ComponentModel.ISupportInitialize)(_flex)).BeginInit();
			_flex.Dock = System.Windows.Forms.DockStyle.Fill;				//Fill
            _flex.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;	//Single border
			_flex.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;		//Select row.
            _flex.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None;		//No focus lect
			_flex.AllowEditing = false;							//Readonly
			_flex.AutoSearch = C1.Win.C1FlexGrid.AutoSearchEnum.FromCursor;				//Search
			_flex.Rows.Count = dt.Rows.Count;						//Reset
            _flex.Cols.Fixed = 0;
            _flex.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown;		//Action key
			_flex.TabIndex = 0;
            _flex.Font = grid.Font;			//sama font
            _flex.Styles = grid.Styles;		//Styles
			((System.ComponentModel.ISupportInitialize)(_flex)).EndInit();
			Controls.Add(_flex);

			this.FormBorderStyle = FormBorderStyle.None;		//Delete caption
			this.StartPosition = FormStartPosition.Manual;		//User setting position

			//Set position
			System.Drawing.Rectangle r = grid.GetCellRect(_row, _LoacationCol, true);
			// Converted to screen coordinates because Location is set in screen terms.
			r = grid.RectangleToScreen(r);

			//Bind data setup because it hides by setting size all rows.
            _flex.DataSource = dt;
            // Sizing has to follow the DataSource binding. Widths are measured before column 0 is
            // hidden.
            _flex.AutoSizeCols(4);
            int idWidth = _flex.Cols[0].Width;
            //Minimum no. of rows
			int nRows = System.Math.Min(maxRows, _flex.Rows.Count);
			int nCols = _flex.Cols.Count;
			// Example: last column Right 300 and id width 40 give 262, because column 0 is set to
			// zero width below.
			int wid = _flex.Cols[nCols - 1].Right + 2 - idWidth;	//Add size of grid line
			// Example: 10 rows at 18 px give 182.
			int hgt = nRows * _flex.Rows.DefaultSize + 2;
			_flex.Cols[0].Width = 0;		//Hide id column
			int rowsHgt = nRows * _flex.Rows[0].HeightDisplay;
			//If the form exceed display area, it goes above the cell.
            if (r.Bottom + rowsHgt < System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height)
                this.Location = new System.Drawing.Point(r.Left, r.Bottom);
            else
                this.Location = new System.Drawing.Point(r.Left, r.Top - rowsHgt - 2);
            //If all the rows aren't displayed, it needs scroll bar
			if (nRows < _flex.Rows.Count)
				wid += System.Windows.Forms.SystemInformation.VerticalScrollBarWidth;
			this.ClientSize = new System.Drawing.Size(wid, hgt);

			//Set current row
            _flex.Row = -1;
			string xeedVal = _ctl.GetDataDisplay(_row, _col);
			// The search starts at 1, so row 0 is never preselected. It stops at the first match.
			int i=1;
            for (; i < _flex.Rows.Count && _flex.Row < 0; i++)
				if (_flex.GetDataDisplay(i, _colID) == xeedVal)			//Search the selected row
					_flex.Row = i;

            //Event Handler
			this.Deactivate += new System.EventHandler(_flex_Click);
			_flex.Click += new System.EventHandler(_flex_Click);
			_flex.KeyDown += new System.Windows.Forms.KeyEventHandler(_flex_KeyDown);
		}

		private void _flex_Click(object sender, System.EventArgs e)
		{
			Accept();
		}

		private void _flex_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			switch(e.KeyCode)
			{
			//Move
			case System.Windows.Forms.Keys.Down:
                // Down with no selection jumps to row 0.
                if (_flex.Row < 0 && _flex.Rows.Count > 1)		//If it isn't decided, it moves first line
                    _flex.Row = 0;
				break;

			//Accept
			case System.Windows.Forms.Keys.Tab:
			case System.Windows.Forms.Keys.Enter:
			case System.Windows.Forms.Keys.Left:
			case System.Windows.Forms.Keys.Right:
				e.Handled = true;
				Accept();
				break;

			//Cancel
			case System.Windows.Forms.Keys.Escape:
				e.Handled = true;
                // Cleared first so that a Deactivate raised during Close runs Accept without a
                // selected row.
                _flex.Row = -1;
				this.Close();
				break;
			}
		}

        /// <summary>
        /// 让窗体关闭
        /// </summary>
		private void Accept()
		{
            if (_flex.Row > -1)
			{
                // Set before TheWhenClosed runs, so the callback can already read it through the
                // grid property.
                _grid = _flex.Rows[_flex.RowSel];

                if (null != this.TheWhenClosed)
                    this.TheWhenClosed(ReservePar,this );
			}
			// Closes whether or not a row was chosen.
			this.Deactivate -= new System.EventHandler(_flex_Click);
			this.Close();
		}

		//フォーム デザイナで生成されたコード
		private void InitializeComponent()
		{
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(350, 286);
			this.Name = "MultiColumnDropDown";
			this.ShowInTaskbar = false;
            this.Load += new System.EventHandler(this.MultiColumnDropDown_Load);

		}

        /// <summary>
        /// 得到选择中的行
        /// </summary>
		public C1.Win.C1FlexGrid.Row grid
		{
			// Null until a row is accepted.
			get{return _grid;}
		}

        private void MultiColumnDropDown_Load(object sender, System.EventArgs e)
        {

        }
	}
}
