/*
 * A page that shows a labor unit price list in an upper grid and that list's details in a tree
 * below it, both bound to the project's manual data. LoadInitial binds both grids to their
 * settings and data, names them, gives them context menus and clipboard formats, and adds two
 * commands to the toolbar. DataFromSource2UI then fills the upper grid and makes it the tree's
 * ParentGrid. Both the coefficient dialog and the calculate-all action recompute prices through
 * m_PrjManual.CalaclateAllPrice.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using VersionControl;
using C1.Win.C1FlexGrid;
using C1.Win.C1Command;
using Business;

using WaterCost.Ixtator.PageControls;
using WaterCost.Enum;


namespace WaterCost.Ixtator.PageControls.Manual
{
	public class PManualCalCtrl : PageControlBase
	{
		public BaseTree m_Tree;
		private BaseGrid m_GridManual;
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Label lblmanPrice;
		private System.Windows.Forms.Panel pnlmanprice;
		private System.Windows.Forms.Panel pnlmandetail;
		private System.Windows.Forms.Label label1;

		/// <summary> 
		/// 必须的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public PManualCalCtrl()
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
				if( components != null )
					components.Dispose();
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
			this.m_Tree = new WaterCost.Ixtator.BaseTree();
			this.m_GridManual = new WaterCost.Ixtator.BaseGrid();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.lblmanPrice = new System.Windows.Forms.Label();
			this.pnlmanprice = new System.Windows.Forms.Panel();
			this.pnlmandetail = new System.Windows.Forms.Panel();
			this.label1 = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.m_Tree)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.m_GridManual)).BeginInit();
			this.pnlmanprice.SuspendLayout();
			this.pnlmandetail.SuspendLayout();
			this.SuspendLayout();
			// 
			// m_Tree
			// 
			this.m_Tree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
			this.m_Tree.AutoResize = false;
			this.m_Tree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
				"}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFi" +
				"xed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
				"m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlign" +
				"Fixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_Tree.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_Tree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
			this.m_Tree.ExtendLastCol = true;
			this.m_Tree.GridCaption = "";
			this.m_Tree.GridName = "";
			this.m_Tree.Location = new System.Drawing.Point(0, 23);
			this.m_Tree.Name = "m_Tree";
			this.m_Tree.ParentGrid = null;
			this.m_Tree.PrimaryKeyName = "ID";
			this.m_Tree.Rows.DefaultSize = 18;
			this.m_Tree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
			this.m_Tree.ShowCursor = true;
			this.m_Tree.Size = new System.Drawing.Size(848, 254);
			this.m_Tree.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
			this.m_Tree.TabIndex = 0;
			this.m_Tree.Tree.Column = 1;
			this.m_Tree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
			this.m_Tree.UIElement = null;
			this.m_Tree.UserData = null;
			this.m_Tree.UserData2 = null;
			this.m_Tree.UserData3 = null;
			this.m_Tree.UserData4 = null;
			// 
			// m_GridManual
			// 
			this.m_GridManual.AutoResize = false;
			this.m_GridManual.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
				"}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFi" +
				"xed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
				"m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlign" +
				"Fixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_GridManual.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_GridManual.ExtendLastCol = true;
			this.m_GridManual.GridCaption = "";
			this.m_GridManual.GridName = "";
			this.m_GridManual.Location = new System.Drawing.Point(0, 23);
			this.m_GridManual.Name = "m_GridManual";
			this.m_GridManual.ParentGrid = null;
			this.m_GridManual.PrimaryKeyName = "";
			this.m_GridManual.Rows.DefaultSize = 18;
			this.m_GridManual.ShowCursor = true;
			this.m_GridManual.Size = new System.Drawing.Size(848, 201);
			this.m_GridManual.TabIndex = 1;
			this.m_GridManual.UIElement = null;
			this.m_GridManual.UserData = null;
			this.m_GridManual.UserData2 = null;
			this.m_GridManual.UserData3 = null;
			this.m_GridManual.UserData4 = null;
			// 
			// splitter1
			// 
			this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
			this.splitter1.Location = new System.Drawing.Point(0, 224);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(848, 3);
			this.splitter1.TabIndex = 2;
			this.splitter1.TabStop = false;
			// 
			// lblmanPrice
			// 
			this.lblmanPrice.Dock = System.Windows.Forms.DockStyle.Top;
			this.lblmanPrice.Location = new System.Drawing.Point(0, 0);
			this.lblmanPrice.Name = "lblmanPrice";
			this.lblmanPrice.Size = new System.Drawing.Size(848, 23);
			this.lblmanPrice.TabIndex = 3;
			this.lblmanPrice.Text = "人工单价列表";
			this.lblmanPrice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// pnlmanprice
			// 
			this.pnlmanprice.Controls.Add(this.m_GridManual);
			this.pnlmanprice.Controls.Add(this.lblmanPrice);
			this.pnlmanprice.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlmanprice.Location = new System.Drawing.Point(0, 0);
			this.pnlmanprice.Name = "pnlmanprice";
			this.pnlmanprice.Size = new System.Drawing.Size(848, 224);
			this.pnlmanprice.TabIndex = 4;
			// 
			// pnlmandetail
			// 
			this.pnlmandetail.Controls.Add(this.m_Tree);
			this.pnlmandetail.Controls.Add(this.label1);
			this.pnlmandetail.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlmandetail.Location = new System.Drawing.Point(0, 227);
			this.pnlmandetail.Name = "pnlmandetail";
			this.pnlmandetail.Size = new System.Drawing.Size(848, 277);
			this.pnlmandetail.TabIndex = 5;
			// 
			// label1
			// 
			this.label1.Dock = System.Windows.Forms.DockStyle.Top;
			this.label1.Location = new System.Drawing.Point(0, 0);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(848, 23);
			this.label1.TabIndex = 4;
			this.label1.Text = "人工单价明细";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// PManualCalCtrl
			// 
			this.Controls.Add(this.pnlmandetail);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.pnlmanprice);
			this.Name = "PManualCalCtrl";
			this.Size = new System.Drawing.Size(848, 504);
			((System.ComponentModel.ISupportInitialize)(this.m_Tree)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.m_GridManual)).EndInit();
			this.pnlmanprice.ResumeLayout(false);
			this.pnlmandetail.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		protected override void LoadInitial()
		{
			Cursor.Current = Cursors.WaitCursor;
			base.LoadInitial ();
			// Both grids are bound here, before GridName, UIElement or menus are set on them
			// further down.
			this.m_GridManual.InitialBaseGrid(ItemForm.m_PrjGridSetting, ItemForm.m_PrjModule.m_PrjManual);
			this.m_Tree.InitialBaseTree(ItemForm.m_PrjTreeSetting, ItemForm.m_PrjModule.m_PrjManualCal);

			
			#region 显示人工明细
			m_PageName=EnumPageName.ManualCal;
			m_Tree.GridName = m_PageName;
			// The tree's GridName is assigned twice. This second value, with the "_Detail" suffix,
			// is the one that stays.
			m_Tree.GridName= EnumPageName.ManualCal+"_Detail";
			m_Tree.UIElement=new UI.UIElement(ItemForm.c1CmdHolderItem);
			// The pipe-separated string lists the tree's context commands: add, delete, insert at
			// the same level, insert a child, move up, move down, promote and demote.
			m_Tree.GridContextMenu = m_Tree.UIElement.CustmerToolBar("添加|删除|同级插入|下级插入|上移|下移|升级|降级");
			m_Tree.TheClipFormatFormatEnum = Business.Static.ClipBoardFormatEnum.ManualDetail;

			#endregion
			#region 显示人工单价
			m_GridManual.GridName = EnumPageName.ManualCal+"_Main";
			m_GridManual.UIElement=new UI.UIElement(ItemForm.c1CmdHolderItem);
			// The page's toolbar element is the main grid's. Toolbar commands therefore go through
			// the upper grid, not the tree.
			this.m_PrjUIElement = this.m_GridManual.UIElement;
			m_GridManual.TheClipFormatFormatEnum = Business.Static.ClipBoardFormatEnum.ManualMain;

			#endregion

			if (m_PrjUIElement!=null)
				this.Controls.Add(m_PrjUIElement.COMM_GRIDTOOLBAR);
			
				m_PrjUIElement.COMM_COPY.Visible=false;
				m_PrjUIElement.COMM_PASTE.Visible=false;
	
				C1.Win.C1Command.C1Command setup=new C1.Win.C1Command.C1Command();
				setup.Text ="设置人工系数";
				setup.Image=UI.UIResource.ImageList.Images[UI.UIResourceIndex.Option] as System.Drawing.Image;
				C1.Win.C1Command.C1CommandLink setLink=new C1.Win.C1Command.C1CommandLink(setup);
				setLink.ButtonLook =C1.Win.C1Command.ButtonLookFlags.Image|C1.Win.C1Command.ButtonLookFlags.Text;
				m_PrjUIElement.COMM_GRIDTOOLBAR.CommandLinks.Add(setLink);
				// Opens the coefficient dialog. Prices are recomputed once it closes.
				setup.Click +=new C1.Win.C1Command.ClickEventHandler(setup_Click);
				setLink.Delimiter =true;

				C1.Win.C1Command.C1Command calculate=new C1.Win.C1Command.C1Command();
				calculate.Text ="统一选择系数";
				calculate.Image=UI.UIResource.ImageList.Images[UI.UIResourceIndex.EditCell] as System.Drawing.Image;
				C1.Win.C1Command.C1CommandLink calLink=new C1.Win.C1Command.C1CommandLink(calculate);
				calLink.ButtonLook =C1.Win.C1Command.ButtonLookFlags.Image|C1.Win.C1Command.ButtonLookFlags.Text;
				m_PrjUIElement.COMM_GRIDTOOLBAR.CommandLinks.Add(calLink);
				// The module's own handler takes this click, so the page holds no logic for it.
				calculate.Click +=new C1.Win.C1Command.ClickEventHandler(ItemForm.m_PrjModule.m_PrjManual.setTypArea_Click);

            Cursor.Current = Cursors.Default;
		}

		protected override void DataFromSource2UI()
		{
			Cursor.Current = Cursors.WaitCursor;
			base.DataFromSource2UI();
			// The upper grid is filled first. The tree only gets its parent afterwards, so it
			// follows rows that already exist.
			m_GridManual.UpdateData(true,null,null);
			m_Tree.ParentGrid = m_GridManual;
			// Rows.Fixed counts the header rows, so it is also the index of the first data row.
			// Setting Row to it selects that row, e.g. 1 with one header row.
			m_GridManual.Row = m_GridManual.Rows.Fixed;
			Cursor.Current = Cursors.Default;
		}

		protected override void DoSomeWhenClosing()
		{
		}

		protected override void FuncRefreshDataForSelected()
		{
			base.FuncRefreshDataForSelected();
			this.m_GridManual.UpdateData(true,null,null);
		}

		protected override void FuncCalcluteAll()
		{
			ItemForm.m_PrjModule.m_PrjManual.CalaclateAllPrice();
		}

		private void setup_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			Business.Dialog.ManualConst.ManualConst frm=new Business.Dialog.ManualConst.ManualConst();
			frm.TheModule=ItemForm.m_PrjModule;
			frm.ShowDialog();
			// The recompute runs after ShowDialog returns, whatever the dialog's result.
			ItemForm.m_PrjModule.m_PrjManual.CalaclateAllPrice();
		}

		public override BaseGrid[] SortedBaseGrid
		{
			get
			{
				// The main grid comes first and its detail tree second.
				return new BaseGrid[]{m_GridManual,m_Tree};
			}
		}
	}
}
