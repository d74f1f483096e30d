/*
 * A page built on PageBaseWithFilter for choosing a sub-price: a grid fills the area and a
 * checkbox is docked at the bottom. The checkbox caption says the sub-price is applied as a link,
 * so editing it affects every project price that uses it. The heights add up: the 415-pixel grid
 * plus the 17-pixel checkbox make the 432-pixel page.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data.SqlClient;
using Business.Dialog.DlgInsertDetail;

namespace WaterCost.Ixtator.Dialog.DlgInsertDetail
{
	/// <summary>
	/// SubpriceSelect 子单价选择
	/// </summary>
	public class SubpriceSelect : PageBaseWithFilter
    {
        /// <summary>
        /// Both public controls stay null until the constructor runs InitializeComponent.
        /// </summary>
        public BaseGrid m_GridSubprice;
        public System.Windows.Forms.CheckBox CheckBoxLink;

        /// <summary>
        ///  Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        public SubpriceSelect()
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
            this.m_GridSubprice = new WaterCost.Ixtator.BaseGrid();
            this.CheckBoxLink = new System.Windows.Forms.CheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridSubprice)).BeginInit();
            this.SuspendLayout();
            // 
            // m_GridSubprice
            // 
            this.m_GridSubprice.AutoResize = false;
            this.m_GridSubprice.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
                "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF" +
                "ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBot" +
                "tom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAl" +
                "ignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridSubprice.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridSubprice.ExtendLastCol = true;
            this.m_GridSubprice.GridCaption = "";
            this.m_GridSubprice.GridName = "GRIDSTATUS_插入定额_子单价";
            this.m_GridSubprice.Location = new System.Drawing.Point(0, 0);
            this.m_GridSubprice.Name = "m_GridSubprice";
            this.m_GridSubprice.ParentGrid = null;
            this.m_GridSubprice.PrimaryKeyName = "";
            this.m_GridSubprice.Rows.DefaultSize = 18;
            this.m_GridSubprice.ShowCursor = true;
            this.m_GridSubprice.Size = new System.Drawing.Size(696, 415);
            this.m_GridSubprice.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_GridSubprice.TabIndex = 1;
            this.m_GridSubprice.UIElement = null;
            this.m_GridSubprice.UserData = null;
            this.m_GridSubprice.UserData2 = null;
            this.m_GridSubprice.UserData3 = null;
            this.m_GridSubprice.UserData4 = null;
            // 
            // CheckBoxLink
            // 
            this.CheckBoxLink.BackColor = System.Drawing.Color.WhiteSmoke;
            this.CheckBoxLink.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.CheckBoxLink.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.CheckBoxLink.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.CheckBoxLink.Location = new System.Drawing.Point(0, 415);
            this.CheckBoxLink.Name = "CheckBoxLink";
            this.CheckBoxLink.Size = new System.Drawing.Size(696, 17);
            this.CheckBoxLink.TabIndex = 5;
            this.CheckBoxLink.Text = "以链接的方式套用子单价(修改该子单价将影响所有套用该子单价的工程单价)";
            // 
            // SubpriceSelect
            // 
            this.Controls.Add(this.m_GridSubprice);
            this.Controls.Add(this.CheckBoxLink);
            this.Name = "SubpriceSelect";
            this.Size = new System.Drawing.Size(696, 432);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridSubprice)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
	}
}
