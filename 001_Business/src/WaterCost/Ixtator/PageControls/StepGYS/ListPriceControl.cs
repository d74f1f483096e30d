/*
 * Shows a price list in a grid and reports double-clicks to subscribers through
 * OnRowDoubleClicked. A double-click is passed on only when both the current cell and the cell
 * under the mouse lie in the data area. Refreshing reloads the grid, and the page has no extra
 * setup of its own.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace WaterCost.Ixtator.PageControls.StepGYS
{
    public class ListPriceControl : PageControlBase
    {

        #region 组件设计器生成的代码
        /// <summary>
        /// 设计器支持所需的方法 - 不要使用代码编辑器修改
        /// 此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.m_GridPrice = new BaseGrid();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridPrice)).BeginInit();
            this.SuspendLayout();
            // 
            // m_GridPrice
            // 
            this.m_GridPrice.AutoResize = false;
            this.m_GridPrice.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom" +
                ";}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
                "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
                "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
                "xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridPrice.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridPrice.ExtendLastCol = true;
            this.m_GridPrice.GridName = "";
            this.m_GridPrice.Location = new System.Drawing.Point(0, 0);
            this.m_GridPrice.Name = "m_GridPrice";
            this.m_GridPrice.ParentGrid = null;
            this.m_GridPrice.PrimaryKeyName = "";
            this.m_GridPrice.Rows.DefaultSize = 18;
            this.m_GridPrice.ShowCursor = true;
            this.m_GridPrice.Size = new System.Drawing.Size(720, 424);
            this.m_GridPrice.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{" +
                "BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Co" +
                "ntrolDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{" +
                "}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor" +
                ":Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark" +
                ",Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:Contro" +
                "lDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;" +
                "}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:Cont" +
                "rolDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:Whit" +
                "e;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_GridPrice.TabIndex = 12;
            this.m_GridPrice.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_GridPrice.UIElement = null;
            this.m_GridPrice.UserData = null;
            this.m_GridPrice.UserData2 = null;
            this.m_GridPrice.UserData3 = null;
            this.m_GridPrice.UserData4 = null;
            // 
            // ListPriceControl
            // 
            this.Controls.Add(this.m_GridPrice);
            this.Name = "ListPriceControl";
            this.Size = new System.Drawing.Size(720, 424);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridPrice)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion 

        //定义DataGrid对象
        public BaseGrid m_GridPrice ;

        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.Container components = null;

        public ListPriceControl()
        {
            InitializeComponent();
            // Subscribed after InitializeComponent because m_GridPrice is created there.
            this.m_GridPrice.DoubleClick += new EventHandler( m_GridPrice_DoubleClick );
        }

        public event RowDoubleClicked OnRowDoubleClicked;

        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        //对数据显示进行初始化的工作
        protected override void LoadInitial()
        {
            
        }

        void m_GridPrice_DoubleClick( object sender, System.EventArgs e )
        {
            // The double-click is ignored when the current cell is on a fixed header row or
            // column, or outside the grid. With one fixed row, Row 0 is rejected.
            if( m_GridPrice.Row < m_GridPrice.Rows.Fixed || m_GridPrice.Row >= m_GridPrice.Rows.Count 
                || m_GridPrice.Col < m_GridPrice.Cols.Fixed || m_GridPrice.Col >= m_GridPrice.Cols.Count )
                return;
            // The mouse position is checked too, so double-clicking a header while a data row is
            // current raises nothing.
            if( m_GridPrice.MouseRow < m_GridPrice.Rows.Fixed || m_GridPrice.MouseRow >= m_GridPrice.Rows.Count
                || m_GridPrice.MouseCol < m_GridPrice.Cols.Fixed || m_GridPrice.MouseCol >= m_GridPrice.Cols.Count )
                return;

            // With no subscribers the event is null and the click does nothing.
            if( this.OnRowDoubleClicked != null )
            {
                // Passes the current row, not the row under the mouse, together with the grid's
                // ColFixed value.
                this.OnRowDoubleClicked( m_GridPrice.Rows[ m_GridPrice.Row ] , this.m_GridPrice.ColFixed );
            }
        }

        protected override void FuncRefreshDataForSelected()
        {
            base.FuncRefreshDataForSelected();
            // Reloads the price grid without a list type after the base refresh.
            this.m_GridPrice.UpdateData(true, null , null );
        }

        public override BaseGrid[] SortedBaseGrid
        {
            get
            {
                BaseGrid[] ret = new BaseGrid[1];
                ret[ 0 ] = m_GridPrice;
                return ret;
            }
        }
    }
}
