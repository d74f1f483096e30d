/*
 * A page built on PageBaseWithFilter that holds one grid for choosing a semi-price.
 * InitializeComponent creates the grid, docks it to fill the 696 by 432 page and gives it the grid
 * name GRIDSTATUS_插入定额_中间单价.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data.SqlClient;
using Business.Dialog.DlgInsertDetail;
using WaterCost.Ixtator;

namespace WaterCost.Ixtator.Dialog.DlgInsertDetail
{
	/// <summary>
	/// SemiPriceSelect 中间单价选择
	/// </summary>
	public class SemiPriceSelect : PageBaseWithFilter
    {
        /// <summary>
        /// Public, and null until the constructor has run InitializeComponent.
        /// </summary>
        public BaseGrid m_GridSemiPrice;

	    /// <summary>
        ///  Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        public SemiPriceSelect()
        {
            InitializeComponent();
        }

        /// <summary>
        ///  Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer container when one exists, then lets the base class release
            // the rest.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary>
        ///  Required method for Designer support - do not modify
        ///  the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.m_GridSemiPrice = new WaterCost.Ixtator.BaseGrid();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridSemiPrice)).BeginInit();
            this.SuspendLayout();
            // 
            // m_GridSemiPrice
            // 
            this.m_GridSemiPrice.AutoResize = false;
            this.m_GridSemiPrice.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
                "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF" +
                "ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBot" +
                "tom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAl" +
                "ignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridSemiPrice.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridSemiPrice.ExtendLastCol = true;
            this.m_GridSemiPrice.GridCaption = "";
            this.m_GridSemiPrice.GridName = "GRIDSTATUS_插入定额_中间单价";
            this.m_GridSemiPrice.Location = new System.Drawing.Point(0, 0);
            this.m_GridSemiPrice.Name = "m_GridSemiPrice";
            this.m_GridSemiPrice.ParentGrid = null;
            this.m_GridSemiPrice.PrimaryKeyName = "";
            this.m_GridSemiPrice.Rows.DefaultSize = 18;
            this.m_GridSemiPrice.ShowCursor = true;
            this.m_GridSemiPrice.Size = new System.Drawing.Size(696, 432);
            this.m_GridSemiPrice.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_GridSemiPrice.TabIndex = 1;
            this.m_GridSemiPrice.UIElement = null;
            this.m_GridSemiPrice.UserData = null;
            this.m_GridSemiPrice.UserData2 = null;
            this.m_GridSemiPrice.UserData3 = null;
            this.m_GridSemiPrice.UserData4 = null;
            // 
            // SemiPriceSelect
            // 
            this.Controls.Add(this.m_GridSemiPrice);
            this.Name = "SemiPriceSelect";
            this.Size = new System.Drawing.Size(696, 432);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridSemiPrice)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
	}
}
