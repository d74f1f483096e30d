/*
 * A page control with one full-size grid. InitializeComponent builds it under its own grid name at
 * 784x408.
 */
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;

namespace Business.Dialog.ManualConst
{
	public class ManualBase : WaterCost.Ixtator.PageControls.PageControlBase
	{
		public WaterCost.Ixtator.BaseGrid m_GridItems;

		private System.ComponentModel.IContainer components = null;

		public PrjModule TheModule = null;

		public ManualBase()
		{
			InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null) components.Dispose();
			base.Dispose(disposing);
		}
		/// <summary>
		/// SuspendLayout and BeginInit hold back layout and grid setup while the properties below
		/// are assigned, until EndInit and ResumeLayout.
		/// </summary>
		private void InitializeComponent()
		{
			this.m_GridItems = new WaterCost.Ixtator.BaseGrid();
			((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).BeginInit();
			this.SuspendLayout();
			// 
			// m_GridItems
			// 
			this.m_GridItems.AutoResize = false;
			this.m_GridItems.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
				"ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
				"}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
				"xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_GridItems.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_GridItems.ExtendLastCol = true;
			this.m_GridItems.GridCaption = "";
			this.m_GridItems.GridName = "GRIDSTATUS_人工系数_基础工资";
			this.m_GridItems.Location = new System.Drawing.Point(0, 0);
			this.m_GridItems.Name = "m_GridItems";
			this.m_GridItems.ParentGrid = null;
			this.m_GridItems.PrimaryKeyName = "";
			this.m_GridItems.Rows.DefaultSize = 18;
			this.m_GridItems.ShowCursor = true;
			this.m_GridItems.Size = new System.Drawing.Size(784, 408);
			this.m_GridItems.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
			this.m_GridItems.TabIndex = 5;
			this.m_GridItems.UIElement = null;
			this.m_GridItems.UserData = null;
			this.m_GridItems.UserData2 = null;
			this.m_GridItems.UserData3 = null;
			this.m_GridItems.UserData4 = null;
			this.Controls.Add(this.m_GridItems);
			this.Name = "ManualBase";
			this.Size = new System.Drawing.Size(784, 408);
			((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).EndInit();
			this.ResumeLayout(false);
		}
	}
}
