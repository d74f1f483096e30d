/*
 * A four-pane dialog for editing ration adjustments. The pane on the left holds the adjustment
 * schemes with their code ranges below them; on the right are the adjustment methods above their
 * details. Setting TheModule binds each grid to its own data-access object and gives it a toolbar
 * that also serves as its context menu. It then chains the grids: range and method rows follow the
 * selected scheme, and details follow the selected method. An extra toolbar command on the detail
 * grid opens a picker and writes the chosen code into the current detail row.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using WaterCost.Ixtator.Dialog;
using WaterCost.Ixtator;

namespace Business.Dialog.DlgInsertDetail
{
	/// <summary>
	/// Nothing is loaded by the constructor; the grids stay empty until TheModule is set.
	/// </summary>
	public class DlgRationChange : BaseForm
	{
   	    private System.Windows.Forms.Panel pnlMainall;
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Panel pnlRange;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Splitter splitter3;
        private System.Windows.Forms.Panel pnlway;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Panel pnldetail;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Splitter splitter2;
        public BaseGrid m_Grid_ChangeMain;
        public BaseGrid m_Grid_ChangeRange;
        public BaseGrid m_Grid_ChangeWay;
        public BaseGrid m_Grid_RationDetail;
        /// <summary>
        /// Kept by the TheModule setter so cmd_Click can hand the same module to the picker dialog.
        /// </summary>
        private PrjModule _themodule;

		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Each of these four objects is bound to exactly one grid through InitialBaseGrid and
		/// receives the module before that grid's UpdateData call.
		/// </summary>
		private PrjRationChangeMain_admin accMain = new PrjRationChangeMain_admin();
        private PrjRationChangerange_admin accrange = new PrjRationChangerange_admin();
        private PrjRationChangeWay_admin accWay = new PrjRationChangeWay_admin();
        private PrjRationChangedetail_admin accdetail = new PrjRationChangedetail_admin();

        /// <summary>
        /// One command holder is shared by all four grids' UIElements, and the picker command is
        /// registered in it as well.
        /// </summary>
        public C1.Win.C1Command.C1CommandHolder c1CmdHolderItem = new C1.Win.C1Command.C1CommandHolder();

        public DlgRationChange()
		{
			//
			// Windows 窗体设计器支持所必需的
			//
			InitializeComponent();
			
		}
	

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

		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
            this.pnlMainall = new System.Windows.Forms.Panel();
            this.pnlRange = new System.Windows.Forms.Panel();
            this.m_Grid_ChangeRange = new WaterCost.Ixtator.BaseGrid();
            this.label4 = new System.Windows.Forms.Label();
            this.splitter3 = new System.Windows.Forms.Splitter();
            this.m_Grid_ChangeMain = new WaterCost.Ixtator.BaseGrid();
            this.label1 = new System.Windows.Forms.Label();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.pnlway = new System.Windows.Forms.Panel();
            this.m_Grid_ChangeWay = new WaterCost.Ixtator.BaseGrid();
            this.label2 = new System.Windows.Forms.Label();
            this.pnldetail = new System.Windows.Forms.Panel();
            this.m_Grid_RationDetail = new WaterCost.Ixtator.BaseGrid();
            this.label3 = new System.Windows.Forms.Label();
            this.splitter2 = new System.Windows.Forms.Splitter();
            this.pnlMainall.SuspendLayout();
            this.pnlRange.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeRange)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMain)).BeginInit();
            this.pnlway.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeWay)).BeginInit();
            this.pnldetail.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_RationDetail)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlMainall
            // 
            this.pnlMainall.Controls.Add(this.pnlRange);
            this.pnlMainall.Controls.Add(this.splitter3);
            this.pnlMainall.Controls.Add(this.m_Grid_ChangeMain);
            this.pnlMainall.Controls.Add(this.label1);
            this.pnlMainall.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlMainall.Location = new System.Drawing.Point(0, 0);
            this.pnlMainall.Name = "pnlMainall";
            this.pnlMainall.Size = new System.Drawing.Size(456, 518);
            this.pnlMainall.TabIndex = 0;
            // 
            // pnlRange
            // 
            this.pnlRange.Controls.Add(this.m_Grid_ChangeRange);
            this.pnlRange.Controls.Add(this.label4);
            this.pnlRange.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlRange.Location = new System.Drawing.Point(0, 363);
            this.pnlRange.Name = "pnlRange";
            this.pnlRange.Size = new System.Drawing.Size(456, 155);
            this.pnlRange.TabIndex = 7;
            // 
            // m_Grid_ChangeRange
            // 
            this.m_Grid_ChangeRange.AutoResize = false;
            this.m_Grid_ChangeRange.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
                "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
                "\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFix" +
                "ed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_ChangeRange.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Grid_ChangeRange.ExtendLastCol = true;
            this.m_Grid_ChangeRange.GridCaption = "";
            this.m_Grid_ChangeRange.GridName = "";
            this.m_Grid_ChangeRange.Location = new System.Drawing.Point(0, 23);
            this.m_Grid_ChangeRange.Name = "m_Grid_ChangeRange";
            this.m_Grid_ChangeRange.ParentGrid = null;
            this.m_Grid_ChangeRange.PrimaryKeyName = "";
            this.m_Grid_ChangeRange.Rows.DefaultSize = 18;
            this.m_Grid_ChangeRange.ShowCursor = true;
            this.m_Grid_ChangeRange.Size = new System.Drawing.Size(456, 132);
            this.m_Grid_ChangeRange.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_ChangeRange.TabIndex = 5;
            this.m_Grid_ChangeRange.UIElement = null;
            this.m_Grid_ChangeRange.UserData = null;
            this.m_Grid_ChangeRange.UserData2 = null;
            this.m_Grid_ChangeRange.UserData3 = null;
            this.m_Grid_ChangeRange.UserData4 = null;
            // 
            // label4
            // 
            this.label4.Dock = System.Windows.Forms.DockStyle.Top;
            this.label4.Location = new System.Drawing.Point(0, 0);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(456, 23);
            this.label4.TabIndex = 6;
            this.label4.Text = "编号范围";
            this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitter3
            // 
            this.splitter3.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter3.Location = new System.Drawing.Point(0, 360);
            this.splitter3.Name = "splitter3";
            this.splitter3.Size = new System.Drawing.Size(456, 3);
            this.splitter3.TabIndex = 8;
            this.splitter3.TabStop = false;
            // 
            // m_Grid_ChangeMain
            // 
            this.m_Grid_ChangeMain.AutoResize = false;
            this.m_Grid_ChangeMain.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
                "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
                "\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFix" +
                "ed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_ChangeMain.Dock = System.Windows.Forms.DockStyle.Top;
            this.m_Grid_ChangeMain.ExtendLastCol = true;
            this.m_Grid_ChangeMain.GridCaption = "";
            this.m_Grid_ChangeMain.GridName = "";
            this.m_Grid_ChangeMain.Location = new System.Drawing.Point(0, 23);
            this.m_Grid_ChangeMain.Name = "m_Grid_ChangeMain";
            this.m_Grid_ChangeMain.ParentGrid = null;
            this.m_Grid_ChangeMain.PrimaryKeyName = "";
            this.m_Grid_ChangeMain.Rows.DefaultSize = 18;
            this.m_Grid_ChangeMain.ShowCursor = true;
            this.m_Grid_ChangeMain.Size = new System.Drawing.Size(456, 337);
            this.m_Grid_ChangeMain.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_ChangeMain.TabIndex = 9;
            this.m_Grid_ChangeMain.UIElement = null;
            this.m_Grid_ChangeMain.UserData = null;
            this.m_Grid_ChangeMain.UserData2 = null;
            this.m_Grid_ChangeMain.UserData3 = null;
            this.m_Grid_ChangeMain.UserData4 = null;
            // 
            // label1
            // 
            this.label1.Dock = System.Windows.Forms.DockStyle.Top;
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(456, 23);
            this.label1.TabIndex = 0;
            this.label1.Text = " 定额调整方案";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitter1
            // 
            this.splitter1.Location = new System.Drawing.Point(456, 0);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(3, 518);
            this.splitter1.TabIndex = 2;
            this.splitter1.TabStop = false;
            // 
            // pnlway
            // 
            this.pnlway.Controls.Add(this.m_Grid_ChangeWay);
            this.pnlway.Controls.Add(this.label2);
            this.pnlway.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlway.Location = new System.Drawing.Point(459, 0);
            this.pnlway.Name = "pnlway";
            this.pnlway.Size = new System.Drawing.Size(469, 216);
            this.pnlway.TabIndex = 3;
            // 
            // m_Grid_ChangeWay
            // 
            this.m_Grid_ChangeWay.AutoResize = false;
            this.m_Grid_ChangeWay.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
                "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
                "\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFix" +
                "ed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_ChangeWay.Dock = System.Windows.Forms.DockStyle.Top;
            this.m_Grid_ChangeWay.ExtendLastCol = true;
            this.m_Grid_ChangeWay.GridCaption = "";
            this.m_Grid_ChangeWay.GridName = "";
            this.m_Grid_ChangeWay.Location = new System.Drawing.Point(0, 23);
            this.m_Grid_ChangeWay.Name = "m_Grid_ChangeWay";
            this.m_Grid_ChangeWay.ParentGrid = null;
            this.m_Grid_ChangeWay.PrimaryKeyName = "";
            this.m_Grid_ChangeWay.Rows.DefaultSize = 18;
            this.m_Grid_ChangeWay.ShowCursor = true;
            this.m_Grid_ChangeWay.Size = new System.Drawing.Size(469, 337);
            this.m_Grid_ChangeWay.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_ChangeWay.TabIndex = 10;
            this.m_Grid_ChangeWay.UIElement = null;
            this.m_Grid_ChangeWay.UserData = null;
            this.m_Grid_ChangeWay.UserData2 = null;
            this.m_Grid_ChangeWay.UserData3 = null;
            this.m_Grid_ChangeWay.UserData4 = null;
            // 
            // label2
            // 
            this.label2.Dock = System.Windows.Forms.DockStyle.Top;
            this.label2.Location = new System.Drawing.Point(0, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(469, 23);
            this.label2.TabIndex = 1;
            this.label2.Text = " 定额调整方法";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnldetail
            // 
            this.pnldetail.Controls.Add(this.m_Grid_RationDetail);
            this.pnldetail.Controls.Add(this.label3);
            this.pnldetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnldetail.Location = new System.Drawing.Point(459, 216);
            this.pnldetail.Name = "pnldetail";
            this.pnldetail.Size = new System.Drawing.Size(469, 302);
            this.pnldetail.TabIndex = 4;
            // 
            // m_Grid_RationDetail
            // 
            this.m_Grid_RationDetail.AutoResize = false;
            this.m_Grid_RationDetail.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
                "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
                "\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFix" +
                "ed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_RationDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Grid_RationDetail.ExtendLastCol = true;
            this.m_Grid_RationDetail.GridCaption = "";
            this.m_Grid_RationDetail.GridName = "";
            this.m_Grid_RationDetail.Location = new System.Drawing.Point(0, 23);
            this.m_Grid_RationDetail.Name = "m_Grid_RationDetail";
            this.m_Grid_RationDetail.ParentGrid = null;
            this.m_Grid_RationDetail.PrimaryKeyName = "";
            this.m_Grid_RationDetail.Rows.DefaultSize = 18;
            this.m_Grid_RationDetail.ShowCursor = true;
            this.m_Grid_RationDetail.Size = new System.Drawing.Size(469, 279);
            this.m_Grid_RationDetail.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_RationDetail.TabIndex = 10;
            this.m_Grid_RationDetail.UIElement = null;
            this.m_Grid_RationDetail.UserData = null;
            this.m_Grid_RationDetail.UserData2 = null;
            this.m_Grid_RationDetail.UserData3 = null;
            this.m_Grid_RationDetail.UserData4 = null;
            // 
            // label3
            // 
            this.label3.Dock = System.Windows.Forms.DockStyle.Top;
            this.label3.Location = new System.Drawing.Point(0, 0);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(469, 23);
            this.label3.TabIndex = 1;
            this.label3.Text = " 定额调整详细";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitter2
            // 
            this.splitter2.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter2.Location = new System.Drawing.Point(459, 216);
            this.splitter2.Name = "splitter2";
            this.splitter2.Size = new System.Drawing.Size(469, 3);
            this.splitter2.TabIndex = 9;
            this.splitter2.TabStop = false;
            // 
            // DlgRationChange
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(928, 518);
            this.Controls.Add(this.splitter2);
            this.Controls.Add(this.pnldetail);
            this.Controls.Add(this.pnlway);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.pnlMainall);
            this.Name = "DlgRationChange";
            this.Text = "定额调整";
            this.pnlMainall.ResumeLayout(false);
            this.pnlRange.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeRange)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMain)).EndInit();
            this.pnlway.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeWay)).EndInit();
            this.pnldetail.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_RationDetail)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion

        private void pnlRight_Paint(object sender, PaintEventArgs e)
        {  
        }

        /// <summary>
        /// The setter builds the grids in order: scheme, range, method, then detail. Each grid gets
        /// its data object, name and toolbar before its ParentGrid is linked and UpdateData loads
        /// it, so a parent grid is always set up before any child refers to it.
        /// </summary>
        public PrjModule TheModule
        {
            set
            {
                
                //修改定额主子表
                #region 修改定额主子表
                //定额调整方案
                this.m_Grid_ChangeMain.InitialBaseGrid(null, accMain);
                accMain.TheModule = value;            
                m_Grid_ChangeMain.GridName = "dlg_ChangeMain_admin";
                m_Grid_ChangeMain.UIElement = new UI.UIElement(c1CmdHolderItem);
                String SSS1 = "添加|删除";
                // The same toolbar is docked in the grid's panel and also assigned as the grid's
                // context menu.
                C1.Win.C1Command.C1ToolBar S1 = m_Grid_ChangeMain.UIElement.CustmerToolBar(SSS1);                
                pnlMainall.Controls.Add(S1);               
                this.m_Grid_ChangeMain.GridContextMenu = S1;
                this.m_Grid_ChangeMain.UpdateData(true, null, null);
                m_Grid_ChangeMain.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;

                //定额范围
                this.m_Grid_ChangeRange.InitialBaseGrid(null, accrange);
                m_Grid_ChangeRange.GridName = "dlg_Changerange_admin";
                m_Grid_ChangeRange.UIElement = new UI.UIElement(c1CmdHolderItem);
                String SSS2 = "添加|删除";
                C1.Win.C1Command.C1ToolBar S2 = m_Grid_ChangeRange.UIElement.CustmerToolBar(SSS2);               
                pnlRange.Controls.Add(S2);               
                this.m_Grid_ChangeRange.GridContextMenu = S2;
                accrange.TheModule = value;
                // The range grid hangs off the scheme grid, so its rows depend on the selected
                // scheme.
                this.m_Grid_ChangeRange.ParentGrid = m_Grid_ChangeMain;
                this.m_Grid_ChangeRange.UpdateData(true, null, null);
                m_Grid_ChangeRange.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
                #endregion

                //修改定额方式
                #region 修改定额方式
                // 
                // m_Grid_ChangeWay
                // 
                this.m_Grid_ChangeWay.InitialBaseGrid(null, accWay);
                m_Grid_ChangeWay.GridName = "dlg_Changeway_admin";
                m_Grid_ChangeWay.UIElement = new UI.UIElement(c1CmdHolderItem);

                String SSS = "添加|删除";
                C1.Win.C1Command.C1ToolBar S = m_Grid_ChangeWay.UIElement.CustmerToolBar(SSS);
                
                pnlway.Controls.Add(S);

                this.m_Grid_ChangeWay.GridContextMenu = S;
                accWay.TheModule = value;
                // The method grid is a second child of the scheme grid, a sibling of the range
                // grid.
                this.m_Grid_ChangeWay.ParentGrid = m_Grid_ChangeMain;
                this.m_Grid_ChangeWay.UpdateData(true, null, null);
                m_Grid_ChangeWay.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
                #endregion

                //修改定额明细
                #region 修改明细
                this.m_Grid_RationDetail.InitialBaseGrid(null, accdetail);
                m_Grid_RationDetail.GridName = "dlg_Changedetail_admin";
                m_Grid_RationDetail.UIElement = new UI.UIElement(c1CmdHolderItem);

                String detailtoolbar = "添加|删除";
                C1.Win.C1Command.C1ToolBar detail = m_Grid_RationDetail.UIElement.CustmerToolBar(detailtoolbar);
                #region 添加"选择工料机按钮"
                C1.Win.C1Command.C1CommandLink cmdComLink_SelectGLJ = new C1.Win.C1Command.C1CommandLink();
                C1.Win.C1Command.C1Command cmd_SelectGLJ = new C1.Win.C1Command.C1Command();
                cmd_SelectGLJ.Text = "选择工料机";
                cmd_SelectGLJ.Name = "选择工料机";
                cmd_SelectGLJ.Image = UI.UIResource.ImageList.Images[UI.UIResourceIndex.Option];
                cmdComLink_SelectGLJ = new C1.Win.C1Command.C1CommandLink(cmd_SelectGLJ);
                cmdComLink_SelectGLJ.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image | C1.Win.C1Command.ButtonLookFlags.Text;
                cmdComLink_SelectGLJ.Delimiter = true;
                // Clicking this command runs cmd_Click, which fills code cells in the current
                // detail row.
                cmd_SelectGLJ.Click += new C1.Win.C1Command.ClickEventHandler(cmd_Click);

                // The command is registered in the shared holder and linked into the detail
                // toolbar before that toolbar is added to its panel.
                this.c1CmdHolderItem.Commands.Add(cmd_SelectGLJ);
                detail.CommandLinks.Add(cmdComLink_SelectGLJ);
                #endregion
                pnldetail.Controls.Add(detail);

                this.m_Grid_RationDetail.GridContextMenu = detail;
                accdetail.TheModule = value;
                // The detail grid is a child of the method grid rather than the scheme grid, which
                // gives a three-level chain: scheme, then method, then detail.
                this.m_Grid_RationDetail.ParentGrid = m_Grid_ChangeWay;
                this.m_Grid_RationDetail.UpdateData(true, null, null);
                m_Grid_RationDetail.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
                #endregion
                // The module is stored last, after every grid has been loaded with it.
                this._themodule = value;   
            }
        
        }

        /// <summary>
        /// Shows the picker modally and copies its result string into the detail grid's current
        /// row. Cell columns are addressed as ColFixed plus a column constant, so the fixed header
        /// columns are skipped.
        /// </summary>
        private void cmd_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            RationChange.dlgSelectGLJ dlg = new RationChange.dlgSelectGLJ();
            dlg.TheModule = this._themodule;
            dlg.ShowDialog();
            // An empty result means nothing was chosen, and the row is left untouched.
            if (dlg._str.Equals("")) return;
            // Only a '#' after the first character counts. For example, "A#1" gives 1 > 0, so the
            // marker is written, while "#A" gives 0 and no marker is set.
            if (dlg._str.IndexOf("#") > 0)
                this.m_Grid_RationDetail[m_Grid_RationDetail.Row, m_Grid_RationDetail.ColFixed + PrjRationChangedetailCol_admin.calChangeCode, true] = "#";
            // The whole picked string is written into the code column whether or not the marker
            // was set.
            this.m_Grid_RationDetail[m_Grid_RationDetail.Row, m_Grid_RationDetail.ColFixed + PrjRationChangedetailCol_admin.Calgljcode, true] = dlg._str;
        }

	}
}
