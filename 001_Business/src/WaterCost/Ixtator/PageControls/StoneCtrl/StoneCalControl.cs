/*
 * Sets up a page with a price list grid docked on top and a detail tree filling the rest, with a
 * splitter between them. LoadInitial binds both grids to the project's grid settings and modules,
 * names them after the page and adds their toolbars. DataFromSource2UI then fills the main grid,
 * ties the tree to it and selects the first data row. FuncCalcluteAll runs a database calculation
 * and reloads the main grid.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

using C1.Win.C1FlexGrid;
using C1.Win.C1Command;

using Business.Function;
using Business.Static;

namespace WaterCost.Ixtator.PageControls.StoneCtrl
{
	/// <summary>
	/// StoneCalControl 的摘要说明。
	/// </summary>
	public class StoneCalControl : PageControlBase
	{
		#region 界面
		private System.Windows.Forms.Panel pnlMain;
		private System.Windows.Forms.Label lblSSLSort;
		
		public BaseGrid m_Stone_maingrid;

		private System.Windows.Forms.Panel pnlStoneTree;
		private System.Windows.Forms.Label lblStoneDetail;

        public BaseTree m_Stone_tree;

        private System.Windows.Forms.Splitter splitter1;
		private System.ComponentModel.Container components = null;
		
		public StoneCalControl()
		{
			// 该调用是 Windows.Forms 窗体设计器所必需的。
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

		#region 组件设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
            this.pnlMain = new System.Windows.Forms.Panel();
            this.m_Stone_maingrid = new BaseGrid();
            this.lblSSLSort = new System.Windows.Forms.Label();
            this.pnlStoneTree = new System.Windows.Forms.Panel();
            this.m_Stone_tree = new BaseTree();
            this.lblStoneDetail = new System.Windows.Forms.Label();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Stone_maingrid)).BeginInit();
            this.pnlStoneTree.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Stone_tree)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.m_Stone_maingrid);
            this.pnlMain.Controls.Add(this.lblSSLSort);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(512, 216);
            this.pnlMain.TabIndex = 0;
            // 
            // m_Stone_maingrid
            // 
            this.m_Stone_maingrid.AutoResize = false;
            this.m_Stone_maingrid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom" +
                ";}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF"+
                "ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBott" +
                "om;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
                "nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Stone_maingrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Stone_maingrid.ExtendLastCol = true;
            this.m_Stone_maingrid.GridCaption = "";
            this.m_Stone_maingrid.GridName = "";
            this.m_Stone_maingrid.Location = new System.Drawing.Point(0, 23);
            this.m_Stone_maingrid.Name = "m_Stone_maingrid";
            this.m_Stone_maingrid.ParentGrid = null;
            this.m_Stone_maingrid.PrimaryKeyName = "";
            this.m_Stone_maingrid.Rows.DefaultSize = 18;
            this.m_Stone_maingrid.ShowCursor = true;
            this.m_Stone_maingrid.Size = new System.Drawing.Size(512, 193);
            this.m_Stone_maingrid.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Stone_maingrid.TabIndex = 1;
            this.m_Stone_maingrid.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_Stone_maingrid.UIElement = null;
            this.m_Stone_maingrid.UserData = null;
            this.m_Stone_maingrid.UserData2 = null;
            this.m_Stone_maingrid.UserData3 = null;
            this.m_Stone_maingrid.UserData4 = null;
            // 
            // lblSSLSort
            // 
            this.lblSSLSort.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblSSLSort.Location = new System.Drawing.Point(0, 0);
            this.lblSSLSort.Name = "lblSSLSort";
            this.lblSSLSort.Size = new System.Drawing.Size(512, 23);
            this.lblSSLSort.TabIndex = 0;
            this.lblSSLSort.Text = "砂石料单价列表";
            this.lblSSLSort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnlStoneTree
            // 
            this.pnlStoneTree.Controls.Add(this.m_Stone_tree);
            this.pnlStoneTree.Controls.Add(this.lblStoneDetail);
            this.pnlStoneTree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlStoneTree.Location = new System.Drawing.Point(0, 216);
            this.pnlStoneTree.Name = "pnlStoneTree";
            this.pnlStoneTree.Size = new System.Drawing.Size(512, 224);
            this.pnlStoneTree.TabIndex = 2;
            // 
            // m_Stone_tree
            // 
            this.m_Stone_tree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_Stone_tree.AutoResize = false;
            this.m_Stone_tree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom" +
                ";}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF"+
                "ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBott" +
                "om;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
                "nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Stone_tree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Stone_tree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_Stone_tree.ExtendLastCol = true;
            this.m_Stone_tree.GridCaption = "";
            this.m_Stone_tree.GridName = "";
            this.m_Stone_tree.Location = new System.Drawing.Point(0, 23);
            this.m_Stone_tree.Name = "m_Stone_tree";
            this.m_Stone_tree.ParentGrid = null;
            this.m_Stone_tree.PrimaryKeyName = "";
            this.m_Stone_tree.Rows.DefaultSize = 18;
            this.m_Stone_tree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell;
            this.m_Stone_tree.ShowCursor = true;
            this.m_Stone_tree.Size = new System.Drawing.Size(512, 201);
            this.m_Stone_tree.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Stone_tree.TabIndex = 2;
            this.m_Stone_tree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_Stone_tree.UIElement = null;
            this.m_Stone_tree.UserData = null;
            this.m_Stone_tree.UserData2 = null;
            this.m_Stone_tree.UserData3 = null;
            this.m_Stone_tree.UserData4 = null;
            // 
            // lblStoneDetail
            // 
            this.lblStoneDetail.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblStoneDetail.Location = new System.Drawing.Point(0, 0);
            this.lblStoneDetail.Name = "lblStoneDetail";
            this.lblStoneDetail.Size = new System.Drawing.Size(512, 23);
            this.lblStoneDetail.TabIndex = 1;
            this.lblStoneDetail.Text = "砂石料单价明细";
            this.lblStoneDetail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter1.Location = new System.Drawing.Point(0, 216);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(512, 3);
            this.splitter1.TabIndex = 3;
            this.splitter1.TabStop = false;
            // 
            // StoneCalControl
            // 
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.pnlStoneTree);
            this.Controls.Add(this.pnlMain);
            this.Name = "StoneCalControl";
            this.Size = new System.Drawing.Size(512, 440);
            this.pnlMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Stone_maingrid)).EndInit();
            this.pnlStoneTree.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Stone_tree)).EndInit();
            this.ResumeLayout(false);

        }
		#endregion
		#endregion // 界面

		#region 操作
		
		protected override void LoadInitial()
		{
			#region 初始化 Toolbar Grid

			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

			//1.	初始化 m_Stone_maingrid	
            this.m_Stone_maingrid.InitialBaseGrid(base.ItemForm.m_PrjGridSetting, base.ItemForm.m_PrjModule.m_PrjStoneMain);
            // The page name is set here because the grid names built next from it depend on it:
            // "main" for the list and "_detail" for the tree.
            base.m_PageName = WaterCost.Enum.EnumPageName.SSL;
            this.m_Stone_maingrid.GridName = base.m_PageName + "main";
            this.m_Stone_maingrid.UIElement = new UI.UIElement(base.ItemForm.c1CmdHolderItem);
            pnlMain.Controls.Add(this.m_Stone_maingrid.UIElement.COMM_GRIDTOOLBAR);
            this.m_Stone_maingrid.TheClipFormatFormatEnum = ClipBoardFormatEnum.Stone;

            //2.	初始化 m_Stone_tree
            this.m_Stone_tree.InitialBaseTree(base.m_ItemForm.m_PrjTreeSetting, base.m_ItemForm.m_PrjModule.m_PrjStoneTree);
            this.m_Stone_tree.GridName = base.m_PageName + "_detail";
            this.m_Stone_tree.UIElement = new UI.UIElement(base.ItemForm.c1CmdHolderItem);
            // Builds the toolbar from a pipe-separated list of command captions. The same toolbar
            // is also used as the tree's context menu.
            C1.Win.C1Command.C1ToolBar tool_tree1 = this.m_Stone_tree.UIElement.CustmerToolBar("添加|删除|同级插入|下级插入|上移|下移");
            this.pnlStoneTree.Controls.Add(tool_tree1);
            this.m_Stone_tree.GridContextMenu = tool_tree1;
			#endregion //初始化 Toolbar Grid

			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}
				
		protected override void DataFromSource2UI()
		{
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

            this.m_Stone_maingrid.UpdateData(true, null, null);
            // The tree is linked to the main grid only after the main grid has been filled.
            this.m_Stone_tree.ParentGrid = this.m_Stone_maingrid ;
            
            // Rows.Fixed is the number of header rows, so using it as a row index selects the
            // first data row.
            this.m_Stone_maingrid.Row = this.m_Stone_maingrid.Rows.Fixed ;

			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
		}

		protected override void FuncRefreshDataForSelected()
		{
			base.FuncRefreshDataForSelected ();
            this.m_Stone_maingrid.UpdateData(true, null, null);
		}

		protected override void FuncCalcluteAll()
		{
			#region
			try
			{
				// Passes the procedure name as plain command text.
				base.ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_SSL_Compute]");
			}
			catch(Exception ex)
			{				
				ExceptionFinction.HandleOtherExption(ex,this);
			}

			// The refresh runs even when the calculation throws, once the exception has been
			// handled.
			FuncRefreshDataForSelected();

			#endregion
		}
		#endregion // 操作

        #region 属性
		public override BaseGrid[] SortedBaseGrid
		{
			get
			{
				// The main grid comes first at index 0 and the detail tree second at index 1.
				BaseGrid [] theGrids = new BaseGrid[2] ;
				theGrids[0] = this.m_Stone_maingrid;
				theGrids[1] = this.m_Stone_tree ;
				
				return theGrids;
			}
		}
		
		#endregion // 属性
	}
}
