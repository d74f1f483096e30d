/*
 * Shows three linked grids: prices for one engineering type, the rations of the selected price,
 * and the detail rows of the selected ration, plus a text box that edits the construction-method
 * column of the selected price row. LoadInitial binds each grid to its data object and builds its
 * toolbar, context menu and event handlers. DataFromSource2UI then loads the price grid and chains
 * the grids through ParentGrid. Selecting a price row copies its construction plan into the text
 * box and sets the box's read-only state from the row's allowEdit column; typing in the box writes
 * the text back to the row.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using C1.Win.C1Command;

using Business.EngineePrice;
using UI;
using VersionControl;

namespace WaterCost.Ixtator.PageControls.EngineePrice
{
	#region 页面类
	/// <summary>
	/// PEngineCtrl 的摘要说明。
	/// </summary>
	public class PEngineCtrl : PageControlBase
	{
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Splitter splitter2;
        private BaseGrid m_GridPrice ;
        private BaseGrid m_GridPriceRation ;
		private System.Windows.Forms.TextBox TextSghf;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Panel pnlEngineePrice;
		private System.Windows.Forms.Panel pnlRation;
		private BaseGrid  m_GridRationDetail;
		private System.Windows.Forms.Panel pnlRationDetail;
		private VbLibrary.VEditBox vEditBoxPriceCode;
		private System.Windows.Forms.Label labelMessage;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.Splitter splitter3;
		private Business.PageControls.EngineePrice.PAddRationCtrl addRation = new Business.PageControls.EngineePrice.PAddRationCtrl();
		private System.Windows.Forms.Panel pnlAddRation;
		private System.Windows.Forms.Panel pnlPutmenu;
		private System.Windows.Forms.CheckBox ckbShowUsed;
		private System.Windows.Forms.Panel pnlMenu;
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Engineering type this page filters on; it is part of every grid name, the price query
		/// parameters and the recalculation query, so the caller must set it before loading.
		/// </summary>
		public int EngineeType = -1 ;
		/// <summary>
		/// Price, Ration and RationDetail must be assigned before LoadInitial, because their
		/// methods are subscribed to commands there and a null object would throw.
		/// </summary>
		public PrjPrice Price = null ; 
		public PrjPriceRation Ration = null;
        public PrjRationDetail RationDetail = null ;

		public PEngineCtrl()
		{
			// 该调用是 Windows.Forms 窗体设计器所必需的。
			InitializeComponent();
            vEditBoxPriceCode = new VbLibrary.VEditBox();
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
			this.panel1 = new System.Windows.Forms.Panel();
			this.splitter3 = new System.Windows.Forms.Splitter();
			this.pnlEngineePrice = new System.Windows.Forms.Panel();
			this.m_GridPrice = new WaterCost.Ixtator.BaseGrid();
			this.label2 = new System.Windows.Forms.Label();
			this.pnlPutmenu = new System.Windows.Forms.Panel();
			this.ckbShowUsed = new System.Windows.Forms.CheckBox();
			this.pnlMenu = new System.Windows.Forms.Panel();
			this.labelMessage = new System.Windows.Forms.Label();
			this.pnlAddRation = new System.Windows.Forms.Panel();
			this.TextSghf = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.pnlRation = new System.Windows.Forms.Panel();
			this.m_GridPriceRation = new WaterCost.Ixtator.BaseGrid();
			this.label3 = new System.Windows.Forms.Label();
			this.splitter2 = new System.Windows.Forms.Splitter();
			this.pnlRationDetail = new System.Windows.Forms.Panel();
			this.m_GridRationDetail = new WaterCost.Ixtator.BaseGrid();
			this.label4 = new System.Windows.Forms.Label();
			this.panel2 = new System.Windows.Forms.Panel();
			this.panel1.SuspendLayout();
			this.pnlEngineePrice.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_GridPrice)).BeginInit();
			this.pnlPutmenu.SuspendLayout();
			this.pnlRation.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_GridPriceRation)).BeginInit();
			this.pnlRationDetail.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_GridRationDetail)).BeginInit();
			this.panel2.SuspendLayout();
			this.SuspendLayout();
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.splitter3);
			this.panel1.Controls.Add(this.pnlEngineePrice);
			this.panel1.Controls.Add(this.pnlAddRation);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Left;
			this.panel1.Location = new System.Drawing.Point(0, 0);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(408, 592);
			this.panel1.TabIndex = 0;
			// 
			// splitter3
			// 
			this.splitter3.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.splitter3.Location = new System.Drawing.Point(0, 285);
			this.splitter3.Name = "splitter3";
			this.splitter3.Size = new System.Drawing.Size(408, 3);
			this.splitter3.TabIndex = 5;
			this.splitter3.TabStop = false;
			// 
			// pnlEngineePrice
			// 
			this.pnlEngineePrice.Controls.Add(this.m_GridPrice);
			this.pnlEngineePrice.Controls.Add(this.label2);
			this.pnlEngineePrice.Controls.Add(this.pnlPutmenu);
			this.pnlEngineePrice.Controls.Add(this.labelMessage);
			this.pnlEngineePrice.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlEngineePrice.Location = new System.Drawing.Point(0, 0);
			this.pnlEngineePrice.Name = "pnlEngineePrice";
			this.pnlEngineePrice.Size = new System.Drawing.Size(408, 288);
			this.pnlEngineePrice.TabIndex = 0;
			// 
			// m_GridPrice
			// 
			this.m_GridPrice.AutoResize = false;
			this.m_GridPrice.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
				"ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
				"m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
				"nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_GridPrice.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_GridPrice.ExtendLastCol = true;
			this.m_GridPrice.GridCaption = "";
			this.m_GridPrice.GridName = "";
			this.m_GridPrice.Location = new System.Drawing.Point(0, 40);
			this.m_GridPrice.Name = "m_GridPrice";
			this.m_GridPrice.ParentGrid = null;
			this.m_GridPrice.PrimaryKeyName = "";
			this.m_GridPrice.Rows.DefaultSize = 18;
			this.m_GridPrice.ShowCursor = true;
			this.m_GridPrice.Size = new System.Drawing.Size(408, 240);
			this.m_GridPrice.TabIndex = 2;
			this.m_GridPrice.UIElement = null;
			this.m_GridPrice.UserData = null;
			this.m_GridPrice.UserData2 = null;
			this.m_GridPrice.UserData3 = null;
			this.m_GridPrice.UserData4 = null;
			// 
			// label2
			// 
			this.label2.Dock = System.Windows.Forms.DockStyle.Top;
			this.label2.Location = new System.Drawing.Point(0, 24);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(408, 16);
			this.label2.TabIndex = 5;
			this.label2.Text = "单价列表";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// pnlPutmenu
			// 
			this.pnlPutmenu.Controls.Add(this.ckbShowUsed);
			this.pnlPutmenu.Controls.Add(this.pnlMenu);
			this.pnlPutmenu.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlPutmenu.Location = new System.Drawing.Point(0, 0);
			this.pnlPutmenu.Name = "pnlPutmenu";
			this.pnlPutmenu.Size = new System.Drawing.Size(408, 24);
			this.pnlPutmenu.TabIndex = 7;
			// 
			// ckbShowUsed
			// 
			this.ckbShowUsed.Dock = System.Windows.Forms.DockStyle.Left;
			this.ckbShowUsed.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ckbShowUsed.Location = new System.Drawing.Point(272, 0);
			this.ckbShowUsed.Name = "ckbShowUsed";
			this.ckbShowUsed.TabIndex = 0;
			this.ckbShowUsed.Text = "仅显示已使用";
			// 
			// pnlMenu
			// 
			this.pnlMenu.Dock = System.Windows.Forms.DockStyle.Left;
			this.pnlMenu.Location = new System.Drawing.Point(0, 0);
			this.pnlMenu.Name = "pnlMenu";
			this.pnlMenu.Size = new System.Drawing.Size(272, 24);
			this.pnlMenu.TabIndex = 1;
			// 
			// labelMessage
			// 
			this.labelMessage.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.labelMessage.Location = new System.Drawing.Point(0, 280);
			this.labelMessage.Name = "labelMessage";
			this.labelMessage.Size = new System.Drawing.Size(408, 8);
			this.labelMessage.TabIndex = 4;
			this.labelMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// pnlAddRation
			// 
			this.pnlAddRation.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.pnlAddRation.Location = new System.Drawing.Point(0, 288);
			this.pnlAddRation.Name = "pnlAddRation";
			this.pnlAddRation.Size = new System.Drawing.Size(408, 304);
			this.pnlAddRation.TabIndex = 4;
			// 
			// TextSghf
			// 
			this.TextSghf.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.TextSghf.Location = new System.Drawing.Point(0, 348);
			this.TextSghf.Multiline = true;
			this.TextSghf.Name = "TextSghf";
			this.TextSghf.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.TextSghf.Size = new System.Drawing.Size(500, 56);
			this.TextSghf.TabIndex = 0;
			this.TextSghf.Text = "";
			// 
			// label1
			// 
			this.label1.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.label1.Location = new System.Drawing.Point(0, 332);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(500, 16);
			this.label1.TabIndex = 1;
			this.label1.Text = "施工方法";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// splitter1
			// 
			this.splitter1.Location = new System.Drawing.Point(408, 0);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(4, 592);
			this.splitter1.TabIndex = 1;
			this.splitter1.TabStop = false;
			// 
			// pnlRation
			// 
			this.pnlRation.Controls.Add(this.m_GridPriceRation);
			this.pnlRation.Controls.Add(this.label3);
			this.pnlRation.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlRation.Location = new System.Drawing.Point(0, 0);
			this.pnlRation.Name = "pnlRation";
			this.pnlRation.Size = new System.Drawing.Size(500, 184);
			this.pnlRation.TabIndex = 2;
			// 
			// m_GridPriceRation
			// 
			this.m_GridPriceRation.AutoResize = false;
			this.m_GridPriceRation.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
				"ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
				"m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
				"nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_GridPriceRation.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_GridPriceRation.ExtendLastCol = true;
			this.m_GridPriceRation.GridCaption = "";
			this.m_GridPriceRation.GridName = "";
			this.m_GridPriceRation.Location = new System.Drawing.Point(0, 16);
			this.m_GridPriceRation.Name = "m_GridPriceRation";
			this.m_GridPriceRation.ParentGrid = null;
			this.m_GridPriceRation.PrimaryKeyName = "";
			this.m_GridPriceRation.Rows.DefaultSize = 18;
			this.m_GridPriceRation.ShowCursor = true;
			this.m_GridPriceRation.Size = new System.Drawing.Size(500, 168);
			this.m_GridPriceRation.TabIndex = 2;
			this.m_GridPriceRation.UIElement = null;
			this.m_GridPriceRation.UserData = null;
			this.m_GridPriceRation.UserData2 = null;
			this.m_GridPriceRation.UserData3 = null;
			this.m_GridPriceRation.UserData4 = null;
			// 
			// label3
			// 
			this.label3.Dock = System.Windows.Forms.DockStyle.Top;
			this.label3.Location = new System.Drawing.Point(0, 0);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(500, 16);
			this.label3.TabIndex = 0;
			this.label3.Text = "单价定额列表：";
			this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// splitter2
			// 
			this.splitter2.Dock = System.Windows.Forms.DockStyle.Top;
			this.splitter2.Location = new System.Drawing.Point(412, 184);
			this.splitter2.Name = "splitter2";
			this.splitter2.Size = new System.Drawing.Size(500, 4);
			this.splitter2.TabIndex = 3;
			this.splitter2.TabStop = false;
			// 
			// pnlRationDetail
			// 
			this.pnlRationDetail.Controls.Add(this.m_GridRationDetail);
			this.pnlRationDetail.Controls.Add(this.label4);
			this.pnlRationDetail.Controls.Add(this.label1);
			this.pnlRationDetail.Controls.Add(this.TextSghf);
			this.pnlRationDetail.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlRationDetail.Location = new System.Drawing.Point(412, 188);
			this.pnlRationDetail.Name = "pnlRationDetail";
			this.pnlRationDetail.Size = new System.Drawing.Size(500, 404);
			this.pnlRationDetail.TabIndex = 4;
			// 
			// m_GridRationDetail
			// 
			this.m_GridRationDetail.AutoResize = false;
			this.m_GridRationDetail.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
				"ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
				"m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
				"nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_GridRationDetail.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_GridRationDetail.ExtendLastCol = true;
			this.m_GridRationDetail.GridCaption = "";
			this.m_GridRationDetail.GridName = "";
			this.m_GridRationDetail.Location = new System.Drawing.Point(0, 16);
			this.m_GridRationDetail.Name = "m_GridRationDetail";
			this.m_GridRationDetail.ParentGrid = null;
			this.m_GridRationDetail.PrimaryKeyName = "";
			this.m_GridRationDetail.Rows.DefaultSize = 18;
			this.m_GridRationDetail.ShowCursor = true;
			this.m_GridRationDetail.Size = new System.Drawing.Size(500, 316);
			this.m_GridRationDetail.TabIndex = 2;
			this.m_GridRationDetail.UIElement = null;
			this.m_GridRationDetail.UserData = null;
			this.m_GridRationDetail.UserData2 = null;
			this.m_GridRationDetail.UserData3 = null;
			this.m_GridRationDetail.UserData4 = null;
			// 
			// label4
			// 
			this.label4.Dock = System.Windows.Forms.DockStyle.Top;
			this.label4.Location = new System.Drawing.Point(0, 0);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(500, 16);
			this.label4.TabIndex = 0;
			this.label4.Text = "定额人材机列表：";
			this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// panel2
			// 
			this.panel2.Controls.Add(this.pnlRation);
			this.panel2.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel2.Location = new System.Drawing.Point(412, 0);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(500, 184);
			this.panel2.TabIndex = 5;
			// 
			// PEngineCtrl
			// 
			this.Controls.Add(this.pnlRationDetail);
			this.Controls.Add(this.splitter2);
			this.Controls.Add(this.panel2);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.panel1);
			this.Name = "PEngineCtrl";
			this.Size = new System.Drawing.Size(912, 592);
			this.panel1.ResumeLayout(false);
			this.pnlEngineePrice.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_GridPrice)).EndInit();
			this.pnlPutmenu.ResumeLayout(false);
			this.pnlRation.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_GridPriceRation)).EndInit();
			this.pnlRationDetail.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_GridRationDetail)).EndInit();
			this.panel2.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
        /// <summary>
		/// 装载初始化
		/// </summary>
		protected override void LoadInitial()
		{
			base.LoadInitial();			

			//开启等待鼠标形状
			Cursor.Current = Cursors.WaitCursor;

			//隐藏
			this.pnlAddRation.Visible = false;
			this.splitter3.Visible = false;
			//工程网格对象
			m_GridPrice.InitialBaseGrid(this.m_ItemForm.m_PrjGridSetting,this.Price);
			m_PageName = WaterCost.Enum.EnumPageName.EngineePrice ;
			// Appending the engineering type gives each type its own grid name, e.g. type 2 gives
			// the page name followed by "_EngineePrice2".
			m_GridPrice.GridName = m_PageName +"_EngineePrice" + this.EngineeType.ToString();
			
			m_GridPrice.UIElement = new UIElement(this.m_ItemForm.c1CmdHolderItem); //重设工具栏对象
			m_GridPrice.UserData = this.EngineeType;
			Business.EngineePrice.Message msg = new Business.EngineePrice.Message(labelMessage);
			// The message object wraps labelMessage and is passed to the price grid through
			// UserData2.
			m_GridPrice.UserData2 = msg; 
			string szItems = "添加|删除|单价分析" ; 
			// The pipe-separated string names the commands that CustmerToolBar builds into the
			// toolbar.
			C1.Win.C1Command.C1ToolBar toolBar = m_GridPrice.UIElement.CustmerToolBar(szItems);
			//更改按钮的文字
			m_GridPrice.UIElement.COMM_ADD.Text = "新建单价";
			m_GridPrice.UIElement.COMM_ADD.ToolTipText = "新建单价";
			this.pnlMenu.Controls.Add(toolBar);
			m_GridPrice.UserData4 = ckbShowUsed;
			//添加到右键菜单
			C1.Win.C1Command.C1ToolBar cmenu = m_GridPrice.UIElement.CustmerToolBar("添加|删除|复制|粘贴|单价分析");
			// The context menu is a second toolbar with copy and paste added to the visible
			// buttons.
			m_GridPrice.GridContextMenu = cmenu;

			// The command is looked up by its name, so the key must match the "单价分析" entry in the
			// item strings above.
			C1.Win.C1Command.C1Command c1cmdAna = (C1.Win.C1Command.C1Command)m_GridPrice.UIElement.CommandsTable["单价分析"];
			c1cmdAna.Click += new C1.Win.C1Command.ClickEventHandler(this.Price.AnalyseCommand_Click) ; 
			
			//仅显示已使用
			this.ckbShowUsed.CheckedChanged +=new EventHandler(this.Price.ckbShowUsed_CheckedChanged);
			//工程网格的施工方法改动
			this.TextSghf.TextChanged +=new EventHandler(this.TextSghf_TextChanged);
			this.m_GridPrice.SelChange +=new EventHandler(this.m_GridPrice_SelChange);
			this.m_GridPrice.AfterEdit +=new RowColEventHandler(this.m_GridPrice_AfterEdit);

			//单价定额网格对象
			m_GridPriceRation.InitialBaseGrid(this.m_ItemForm.m_PrjGridSetting,this.Ration);
			m_GridPriceRation.GridName = m_PageName +"_Rarion" + this.EngineeType.ToString();
			m_GridPriceRation.UIElement = new UIElement(this.m_ItemForm.c1CmdHolderItem); //重设工具栏对象
			C1.Win.C1Command.C1ToolBar cmdPriceRation = m_GridPriceRation.UIElement.CustmerToolBar("添加|删除");
			//更改按钮的文字
			m_GridPriceRation.UIElement.COMM_ADD.Text = "选择定额";
			m_GridPriceRation.UIElement.COMM_ADD.ToolTipText = "选择定额";
			// The ration grid gets the construction-method text box through UserData4.
			m_GridPriceRation.UserData4 = TextSghf;
			this.pnlRation.Controls.Add(cmdPriceRation);
			m_GridPriceRation.GridContextMenu = cmdPriceRation;
			this.m_GridPriceRation.AfterEdit +=new RowColEventHandler(this.m_GridPriceRation_AfterEdit);

			//定额人材机网格对象
			m_GridRationDetail.InitialBaseGrid(this.m_ItemForm.m_PrjGridSetting,this.RationDetail);
			m_GridRationDetail.GridName = m_PageName +"RationDetail" + this.EngineeType.ToString();
			m_GridRationDetail.UIElement = new UIElement(this.m_ItemForm.c1CmdHolderItem); //重设工具栏对象
			// The variable is reused here for the detail grid's own toolbar, which also serves as
			// that grid's context menu.
			cmdPriceRation = m_GridRationDetail.UIElement.CustmerToolBar("添加|删除|替换");
			//更改按钮的文字
			m_GridRationDetail.UIElement.COMM_ADD.Text = "添加人材机";
			m_GridRationDetail.UIElement.COMM_ADD.ToolTipText = "添加人材机";
			this.pnlRationDetail.Controls.Add(cmdPriceRation);
			//系数的菜单CommandLink
			C1.Win.C1Command.C1Command cm = new  C1.Win.C1Command.C1Command();
			cm.Text = "系数";
			C1.Win.C1Command.C1CommandLink cl = new C1.Win.C1Command.C1CommandLink(cm);
			cl.ButtonLook =(C1.Win.C1Command.ButtonLookFlags.Image |C1.Win.C1Command.ButtonLookFlags.Text) ;
			cm.Image = UI.UIResource.ImageList.Images[UI.UIResourceIndex.Option];
			cm.Click +=new C1.Win.C1Command.ClickEventHandler(this.RationDetail.xs_Click);
			cl.Delimiter = true;//添加前面的分割符
			cmdPriceRation.CommandLinks.Add(cl);

			m_GridRationDetail.GridContextMenu = cmdPriceRation;
            // The replace command is handled by the detail object reached through the price grid's
            // data access, not by the RationDetail field.
            PrjPrice priceTable = (PrjPrice)m_GridPrice.PrjDataAccess;
			//替换按钮点击处理函数
			this.m_GridRationDetail.UIElement.COMM_REPLACE.Click+=
				new ClickEventHandler(priceTable.TheDetail.COMM_REPLACE_Click) ; 

			// Only the price and ration grids get a clipboard format here.
			this.m_GridPrice.TheClipFormatFormatEnum = Business.Static.ClipBoardFormatEnum.EngineePrice;
			this.m_GridPriceRation.TheClipFormatFormatEnum = Business.Static.ClipBoardFormatEnum.EngineeRation;

			//恢复鼠标形状
			Cursor.Current = Cursors.Default;
		}

		/// <summary>
		///数据源填充到界面
		/// </summary>
		protected override void DataFromSource2UI()
		{
			//开启等待鼠标形状
			Cursor.Current = Cursors.WaitCursor;
			
			try
			{
				// Selected rows are saved first so they can be restored after the reload.
				int intCurrentRow = m_GridPrice.Row ; 
				int intCurrentRowPriceRation = this.m_GridPriceRation.Row ;
				int intCurrentRowRationDetail = this.m_GridRationDetail.Row ; 
				
				// The price data is queried with the engineering type and the current user name.
				m_GridPrice.UpdateData(true,new object[] {this.EngineeType,this.m_GridPrice.PrjDataAccess.UserName},null);
				m_GridPriceRation.ParentGrid = m_GridPrice ;
				// Each parent grid is moved to its first data row right after the child is linked,
				// and the saved rows are restored afterwards.
				m_GridPrice.Row = m_GridPrice.Rows.Fixed ; 
				m_GridRationDetail.ParentGrid = m_GridPriceRation ;
				m_GridPriceRation.Row = m_GridPriceRation.Rows.Fixed ; 

				this.m_GridPrice.Row  = intCurrentRow ; 
				this.m_GridPriceRation.Row  = intCurrentRowPriceRation ; 
				this.m_GridRationDetail.Row  = intCurrentRowRationDetail ; 
			}
			catch(Exception exc)
			{
                // The error is reported without an owner form, and the cursor reset below still
                // runs after the catch.
                Business.Function.ExceptionFinction.HandleOtherExption(exc,null);
			}		
			//恢复鼠标形状
			Cursor.Current = Cursors.Default;
		}
		/// <summary>
		/// 更新选中当前行的数据
		/// </summary>
		protected override void FuncRefreshDataForSelected()
		{
			// Only the price grid is reloaded here, with no parameters, followed by the add-ration
			// panel once it has been loaded (its grids get their data access in its Load).
			Price.TheGrid.UpdateData(true,null,null) ; 
            // The add-ration control is refreshed only once its handle has been created.
            if (addRation.Created)
                addRation.RefreshDataForSelected();
		}
		//施工方法改变时,编辑工程预算表格
		private void TextSghf_TextChanged(object sender, System.EventArgs e)
		{
			//开启等待鼠标形状
			Cursor.Current = Cursors.WaitCursor;
			int intCurrentRow = m_GridPrice.Row ; 
			if(intCurrentRow < m_GridPrice.Rows.Fixed || intCurrentRow > m_GridPrice.Rows.Count)
				return ;
			// The column index is the construction-plan data index plus the fixed columns; e.g.
			// data index 3 with one fixed column writes column 4.
			m_GridPrice[intCurrentRow,Business.EngineePrice.PrjPriceCols.ConstructPlan + m_GridPrice.ColFixed,true] = this.TextSghf.Text ; 
			//恢复鼠标形状
			Cursor.Current = Cursors.Default;
		}
		//工程列表网格,选择改变时,按行数据表显示
		private void m_GridPrice_SelChange(object sender, System.EventArgs e)
		{
			try
			{
				try
				{
					//开启等待鼠标形状
					Cursor.Current = Cursors.WaitCursor;
					int intCurrentRow = m_GridPrice.Row ; 
					if(intCurrentRow < m_GridPrice.Rows.Fixed || intCurrentRow > m_GridPrice.Rows.Count)
						return ;
					// Casting to the base grid type uses its plain indexer to read the cell value.
					object objValue = ((C1FlexGridBase)m_GridPrice)[intCurrentRow,Business.EngineePrice.PrjPriceCols.ConstructPlan + m_GridPrice.ColFixed] ; 
					// An empty cell shows as an empty string.
					this.TextSghf.Text = objValue == null ? "" : objValue.ToString() ; 
					//恢复鼠标形状
					Cursor.Current = Cursors.Default;
					// The allowEdit cell is cast to bool, so a non-bool value throws and is
					// reported below with this control as owner.
					objValue = ((C1FlexGridBase)m_GridPrice)[intCurrentRow,Business.EngineePrice.PrjPriceCols.allowEdit + m_GridPrice.ColFixed] ; 
					this.TextSghf.ReadOnly = !(bool)objValue ;
				}
				catch(Exception exc)
				{
					Business.Function.ExceptionFinction.HandleOtherExption(exc,this);
				}
			}
			finally
			{
				//恢复鼠标形状
				Cursor.Current = Cursors.Default;
			}
		}
		//
		protected override void FuncCalcluteAll()
		{
			//取得工程预算表所有记录
			string  szSql = "[DBO].[GS_ProjPrice_Select] 'admin',{0}" ; 
			// The engineering type is formatted into the stored-procedure call, and the user name
			// is passed as the fixed string 'admin'.
			szSql = string.Format(szSql,this.EngineeType);
			// Only the first result table is used, and each of its rows is recalculated in turn.
			DataTable dt = this.ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text,szSql).Tables[0] ; 
			//循环重算
			for(int i = 0 ; i < dt.Rows.Count ; i++)
				this.ItemForm.m_PrjModule.m_prjRationDetailFoundation.CalcluteEngineePrice(dt.Rows[i]) ; 
		}
		// 
		private void m_GridPrice_AfterEdit(object sender, RowColEventArgs e)
		{
			int intCurrentRowIn = m_GridPrice.Row ; 
			if(intCurrentRowIn < m_GridPrice.Rows.Fixed || intCurrentRowIn > m_GridPrice.Rows.Count)
				return ;
			// Re-reads allowEdit after an edit, so the text box's read-only state follows a change
			// to that column.
			object objValue = ((C1FlexGridBase)m_GridPrice)[intCurrentRowIn,Business.EngineePrice.PrjPriceCols.allowEdit + m_GridPrice.ColFixed] ; 
			this.TextSghf.ReadOnly = !(bool)objValue ;
		}
		///
		private void m_GridPriceRation_AfterEdit(object sender, RowColEventArgs e)
		{
			// Converts the grid column to a data column index; e.g. with one fixed column, e.Col 5
			// becomes 4 before the comparison with SubPrice.
			int intCurrentCol = e.Col - m_GridPriceRation.Cols.Fixed ; 
			if(intCurrentCol == Business.EngineePrice.PrjPriceRationCols.SubPrice)
				addRation.RefreshSubprice();
		}
		//排序范围
		public override BaseGrid[] SortedBaseGrid
		{
			get
			{
				// Grids are listed in parent-to-child order: price, ration, detail.
				return new BaseGrid[]{m_GridPrice,m_GridPriceRation,m_GridRationDetail} ; 
			}
		}
		//可编辑状态
		protected override void EnableAllowEdit()
		{
			base.EnableAllowEdit();
			// The text box's enabled state follows the page's edit mode; DisableAllowEdit turns it
			// off again.
			this.TextSghf.Enabled = true ; 
		}
		//不可编辑
		protected override void DisableAllowEdit()
		{
			base.DisableAllowEdit ();
			this.TextSghf.Enabled = false ; 
	
		}

	}
	#endregion
}
