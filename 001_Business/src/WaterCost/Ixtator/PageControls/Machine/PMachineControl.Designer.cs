using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using Business;
using UI;

namespace WaterCost.Ixtator.PageControls.Machine
{
	/// <summary>
	/// Summary description for PMachineControl.
	/// </summary>
	public class PMachineControl:PageControlBase
	{		
		private System.Windows.Forms.Panel PnlMachineTree;
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Panel PnlMachineMain;
		private System.Windows.Forms.Splitter splitter2;
		public WaterCost.Ixtator.BaseTree m_Machine_Tree;
		public WaterCost.Ixtator.BaseGrid m_Machine_Main;
		public BaseGrid m_machine_Detail;
		private Panel pnlmachineDetail;
		private Panel pnlFind;
		private GroupBox groupBox1;
		internal System.Windows.Forms.CheckBox CheckBoxOnlyUsed;
		internal System.Windows.Forms.CheckBox CheckBoxSoSo;
		internal System.Windows.Forms.ComboBox ComboBoxType;
		internal System.Windows.Forms.Label LabelFilterType;
		private TextBox txtResult;
		private Label lblfind;
		private Label lblmaterialprice;
		private Label label1;
		private Container components;
		
		public PMachineControl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}
		
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		
		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			this.PnlMachineTree = new System.Windows.Forms.Panel();
			this.m_Machine_Tree = new WaterCost.Ixtator.BaseTree();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.PnlMachineMain = new System.Windows.Forms.Panel();
			this.m_Machine_Main = new WaterCost.Ixtator.BaseGrid();
			this.pnlFind = new System.Windows.Forms.Panel();
			this.lblmaterialprice = new System.Windows.Forms.Label();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.CheckBoxOnlyUsed = new System.Windows.Forms.CheckBox();
			this.CheckBoxSoSo = new System.Windows.Forms.CheckBox();
			this.ComboBoxType = new System.Windows.Forms.ComboBox();
			this.LabelFilterType = new System.Windows.Forms.Label();
			this.txtResult = new System.Windows.Forms.TextBox();
			this.lblfind = new System.Windows.Forms.Label();
			this.splitter2 = new System.Windows.Forms.Splitter();
			this.m_machine_Detail = new WaterCost.Ixtator.BaseGrid();
			this.pnlmachineDetail = new System.Windows.Forms.Panel();
			this.label1 = new System.Windows.Forms.Label();
			this.PnlMachineTree.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_Machine_Tree)).BeginInit();
			this.PnlMachineMain.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_Machine_Main)).BeginInit();
			this.pnlFind.SuspendLayout();
			this.groupBox1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_machine_Detail)).BeginInit();
			this.pnlmachineDetail.SuspendLayout();
			this.SuspendLayout();
			// 
			// PnlMachineTree
			// 
			this.PnlMachineTree.Controls.Add(this.m_Machine_Tree);
			this.PnlMachineTree.Dock = System.Windows.Forms.DockStyle.Left;
			this.PnlMachineTree.Location = new System.Drawing.Point(0, 0);
			this.PnlMachineTree.Name = "PnlMachineTree";
			this.PnlMachineTree.Size = new System.Drawing.Size(200, 480);
			this.PnlMachineTree.TabIndex = 0;
			// 
			// m_Machine_Tree
			// 
			this.m_Machine_Tree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
			this.m_Machine_Tree.AutoResize = false;
			this.m_Machine_Tree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t" +
				"1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
				":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
				"\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
				"xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_Machine_Tree.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_Machine_Tree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
			this.m_Machine_Tree.ExtendLastCol = true;
			this.m_Machine_Tree.GridCaption = "";
			this.m_Machine_Tree.GridName = "";
			this.m_Machine_Tree.Location = new System.Drawing.Point(0, 0);
			this.m_Machine_Tree.Name = "m_Machine_Tree";
			this.m_Machine_Tree.ParentGrid = null;
			this.m_Machine_Tree.PrimaryKeyName = "";
			this.m_Machine_Tree.Rows.DefaultSize = 18;
			this.m_Machine_Tree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
			this.m_Machine_Tree.ShowCursor = true;
			this.m_Machine_Tree.Size = new System.Drawing.Size(200, 480);
			this.m_Machine_Tree.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\t" +
				"Highlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\t" +
				"EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\t" +
				"Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\t" +
				"Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_Machine_Tree.TabIndex = 3;
			this.m_Machine_Tree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
			this.m_Machine_Tree.UIElement = null;
			this.m_Machine_Tree.UserData = null;
			this.m_Machine_Tree.UserData2 = null;
			this.m_Machine_Tree.UserData3 = null;
			this.m_Machine_Tree.UserData4 = null;
			// 
			// splitter1
			// 
			this.splitter1.Location = new System.Drawing.Point(200, 0);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(3, 480);
			this.splitter1.TabIndex = 1;
			this.splitter1.TabStop = false;
			// 
			// PnlMachineMain
			// 
			this.PnlMachineMain.Controls.Add(this.m_Machine_Main);
			this.PnlMachineMain.Controls.Add(this.pnlFind);
			this.PnlMachineMain.Dock = System.Windows.Forms.DockStyle.Top;
			this.PnlMachineMain.Location = new System.Drawing.Point(203, 0);
			this.PnlMachineMain.Name = "PnlMachineMain";
			this.PnlMachineMain.Size = new System.Drawing.Size(557, 200);
			this.PnlMachineMain.TabIndex = 2;
			// 
			// m_Machine_Main
			// 
			this.m_Machine_Main.AutoResize = false;
			this.m_Machine_Main.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t" +
				"1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
				":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
				"\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
				"xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_Machine_Main.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_Machine_Main.ExtendLastCol = true;
			this.m_Machine_Main.GridCaption = "";
			this.m_Machine_Main.GridName = "";
			this.m_Machine_Main.Location = new System.Drawing.Point(0, 64);
			this.m_Machine_Main.Name = "m_Machine_Main";
			this.m_Machine_Main.ParentGrid = null;
			this.m_Machine_Main.PrimaryKeyName = "";
			this.m_Machine_Main.Rows.DefaultSize = 18;
			this.m_Machine_Main.ShowCursor = true;
			this.m_Machine_Main.Size = new System.Drawing.Size(557, 136);
			this.m_Machine_Main.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\t" +
				"Highlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\t" +
				"EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\t" +
				"Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\t" +
				"Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_Machine_Main.TabIndex = 4;
			this.m_Machine_Main.UIElement = null;
			this.m_Machine_Main.UserData = null;
			this.m_Machine_Main.UserData2 = null;
			this.m_Machine_Main.UserData3 = null;
			this.m_Machine_Main.UserData4 = null;
			// 
			// pnlFind
			// 
			this.pnlFind.Controls.Add(this.lblmaterialprice);
			this.pnlFind.Controls.Add(this.groupBox1);
			this.pnlFind.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlFind.Location = new System.Drawing.Point(0, 0);
			this.pnlFind.Name = "pnlFind";
			this.pnlFind.Size = new System.Drawing.Size(557, 64);
			this.pnlFind.TabIndex = 5;
			// 
			// lblmaterialprice
			// 
			this.lblmaterialprice.Location = new System.Drawing.Point(16, 23);
			this.lblmaterialprice.Name = "lblmaterialprice";
			this.lblmaterialprice.Size = new System.Drawing.Size(56, 24);
			this.lblmaterialprice.TabIndex = 5;
			this.lblmaterialprice.Text = "机械单价";
			this.lblmaterialprice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// groupBox1
			// 
			this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
																			| System.Windows.Forms.AnchorStyles.Left)
																			| System.Windows.Forms.AnchorStyles.Right)));
			this.groupBox1.Controls.Add(this.CheckBoxOnlyUsed);
			this.groupBox1.Controls.Add(this.CheckBoxSoSo);
			this.groupBox1.Controls.Add(this.ComboBoxType);
			this.groupBox1.Controls.Add(this.LabelFilterType);
			this.groupBox1.Controls.Add(this.txtResult);
			this.groupBox1.Controls.Add(this.lblfind);
			this.groupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox1.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.groupBox1.Location = new System.Drawing.Point(80, 8);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(472, 48);
			this.groupBox1.TabIndex = 6;
			this.groupBox1.TabStop = false;
			// 
			// CheckBoxOnlyUsed
			// 
			this.CheckBoxOnlyUsed.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.CheckBoxOnlyUsed.Location = new System.Drawing.Point(152, 16);
			this.CheckBoxOnlyUsed.Name = "CheckBoxOnlyUsed";
			this.CheckBoxOnlyUsed.Size = new System.Drawing.Size(92, 16);
			this.CheckBoxOnlyUsed.TabIndex = 15;
			this.CheckBoxOnlyUsed.Text = "仅显示已使用";
			// 
			// CheckBoxSoSo
			// 
			this.CheckBoxSoSo.Checked = true;
			this.CheckBoxSoSo.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CheckBoxSoSo.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.CheckBoxSoSo.Location = new System.Drawing.Point(264, 16);
			this.CheckBoxSoSo.Name = "CheckBoxSoSo";
			this.CheckBoxSoSo.Size = new System.Drawing.Size(72, 16);
			this.CheckBoxSoSo.TabIndex = 12;
			this.CheckBoxSoSo.Text = "模糊查询";
			// 
			// ComboBoxType
			// 
			this.ComboBoxType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ComboBoxType.Items.AddRange(new object[] {
															  "名称首字母",
															  "名称",
															  "代号"});
			this.ComboBoxType.Location = new System.Drawing.Point(408, 24);
			this.ComboBoxType.Name = "ComboBoxType";
			this.ComboBoxType.Size = new System.Drawing.Size(99, 20);
			this.ComboBoxType.TabIndex = 11;
			this.ComboBoxType.Visible = false;
			// 
			// LabelFilterType
			// 
			this.LabelFilterType.AutoSize = true;
			this.LabelFilterType.Location = new System.Drawing.Point(368, 24);
			this.LabelFilterType.Name = "LabelFilterType";
			this.LabelFilterType.Size = new System.Drawing.Size(35, 17);
			this.LabelFilterType.TabIndex = 10;
			this.LabelFilterType.Text = "方式:";
			this.LabelFilterType.Visible = false;
			// 
			// txtResult
			// 
			this.txtResult.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtResult.Location = new System.Drawing.Point(40, 14);
			this.txtResult.Name = "txtResult";
			this.txtResult.Size = new System.Drawing.Size(88, 21);
			this.txtResult.TabIndex = 5;
			this.txtResult.Text = "";
			// 
			// lblfind
			// 
			this.lblfind.Location = new System.Drawing.Point(8, 14);
			this.lblfind.Name = "lblfind";
			this.lblfind.Size = new System.Drawing.Size(40, 24);
			this.lblfind.TabIndex = 4;
			this.lblfind.Text = "查询";
			this.lblfind.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// splitter2
			// 
			this.splitter2.Dock = System.Windows.Forms.DockStyle.Top;
			this.splitter2.Location = new System.Drawing.Point(203, 200);
			this.splitter2.Name = "splitter2";
			this.splitter2.Size = new System.Drawing.Size(557, 3);
			this.splitter2.TabIndex = 3;
			this.splitter2.TabStop = false;
			// 
			// m_machine_Detail
			// 
			this.m_machine_Detail.AutoResize = false;
			this.m_machine_Detail.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t" +
				"1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
				":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
				"\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
				"xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_machine_Detail.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_machine_Detail.ExtendLastCol = true;
			this.m_machine_Detail.GridCaption = "";
			this.m_machine_Detail.GridName = "";
			this.m_machine_Detail.Location = new System.Drawing.Point(0, 24);
			this.m_machine_Detail.Name = "m_machine_Detail";
			this.m_machine_Detail.ParentGrid = null;
			this.m_machine_Detail.PrimaryKeyName = "";
			this.m_machine_Detail.Rows.DefaultSize = 18;
			this.m_machine_Detail.ShowCursor = true;
			this.m_machine_Detail.Size = new System.Drawing.Size(557, 253);
			this.m_machine_Detail.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\t" +
				"Highlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\t" +
				"EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\t" +
				"Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\t" +
				"Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_machine_Detail.TabIndex = 5;
			this.m_machine_Detail.UIElement = null;
			this.m_machine_Detail.UserData = null;
			this.m_machine_Detail.UserData2 = null;
			this.m_machine_Detail.UserData3 = null;
			this.m_machine_Detail.UserData4 = null;
			// 
			// pnlmachineDetail
			// 
			this.pnlmachineDetail.Controls.Add(this.m_machine_Detail);
			this.pnlmachineDetail.Controls.Add(this.label1);
			this.pnlmachineDetail.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlmachineDetail.Location = new System.Drawing.Point(203, 203);
			this.pnlmachineDetail.Name = "pnlmachineDetail";
			this.pnlmachineDetail.Size = new System.Drawing.Size(557, 277);
			this.pnlmachineDetail.TabIndex = 6;
			// 
			// label1
			// 
			this.label1.Dock = System.Windows.Forms.DockStyle.Top;
			this.label1.Location = new System.Drawing.Point(0, 0);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(557, 24);
			this.label1.TabIndex = 6;
			this.label1.Text = "机械组成:";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// PMachineControl
			// 
			this.Controls.Add(this.pnlmachineDetail);
			this.Controls.Add(this.splitter2);
			this.Controls.Add(this.PnlMachineMain);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.PnlMachineTree);
			this.Name = "PMachineControl";
			this.Size = new System.Drawing.Size(760, 480);
			this.PnlMachineTree.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_Machine_Tree)).EndInit();
			this.PnlMachineMain.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_Machine_Main)).EndInit();
			this.pnlFind.ResumeLayout(false);
			this.groupBox1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_machine_Detail)).EndInit();
			this.pnlmachineDetail.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		protected override void LoadInitial()
		{
			Cursor.Current= Cursors.WaitCursor;
			base.LoadInitial();
			
			m_Machine_Tree.InitialBaseTree(m_ItemForm.m_PrjTreeSetting,m_ItemForm.m_PrjModule.m_PrjMachineSort);
			
			m_PageName=WaterCost.Enum.EnumPageName.MachineCal;
			m_Machine_Tree.GridName=m_PageName+"_Sort";
			
			m_Machine_Main.InitialBaseGrid(m_ItemForm.m_PrjGridSetting,m_ItemForm.m_PrjModule.m_PrjMachineMain);
			m_Machine_Main.GridName =m_PageName+"_Main";
			
			m_Machine_Main.UIElement=new UI.UIElement(ItemForm.c1CmdHolderItem);
			string strCustmButtom ="添加|删除|复制|粘贴|导入|导出|导入机械系数";
			C1.Win.C1Command.C1ToolBar C1ToolBar =m_Machine_Main.UIElement.CustmerToolBar(strCustmButtom);
		
			
			C1.Win.C1Command.C1CommandLink C1CommandLink =new C1.Win.C1Command.C1CommandLink();
			C1.Win.C1Command.C1Command C1Button =new C1.Win.C1Command.C1Command();
			C1Button.Text ="补充机械台时费";
			C1Button.Name="补充机械台时费";
			C1Button.Image =UI.UIResource.ImageList.Images[UI.UIResourceIndex.Insert];
			C1CommandLink=new C1.Win.C1Command.C1CommandLink(C1Button);
			C1CommandLink.ButtonLook=C1.Win.C1Command.ButtonLookFlags.TextAndImage;
			C1CommandLink.Delimiter=true;
			m_ItemForm.c1CmdHolderItem.Commands.Add(C1Button);
			C1ToolBar.CommandLinks.Add(C1CommandLink);
			m_Machine_Main.UserData2=C1Button;
			C1Button.Click +=new C1.Win.C1Command.ClickEventHandler(m_ItemForm.m_PrjModule.m_PrjMachineMain.AddMachineInterup);
			
			PnlMachineMain.Controls.Add(C1ToolBar);
			m_Machine_Main.GridContextMenu=C1ToolBar;
			m_Machine_Main.TheClipFormatFormatEnum=Business.Static.ClipBoardFormatEnum.MachineMain;
			m_Machine_Main.UIElement.COMM_IMPORT_MACHINE_NUM.Click +=new C1.Win.C1Command.ClickEventHandler(m_ItemForm.m_PrjModule.m_PrjMachineMain.COMM_IMPORT_MACHINE_NUM_Click);
		
			m_machine_Detail.InitialBaseGrid(m_ItemForm.m_PrjGridSetting,m_ItemForm.m_PrjModule.m_PrjMachineDetail);
			m_machine_Detail.GridName =m_PageName+"_Detail";

			m_machine_Detail.UIElement=new UI.UIElement(m_ItemForm.c1CmdHolderItem);
			strCustmButtom ="添加|删除";
			C1ToolBar =m_machine_Detail.UIElement.CustmerToolBar(strCustmButtom);
		
			object[ ] ao = new object[4];
            
			C1CommandLink =new C1.Win.C1Command.C1CommandLink();
			C1Button =new C1.Win.C1Command.C1Command();
			C1Button.Text = "替换机械明细";
			C1Button.Name = "替换机械明细";
			C1Button.Image =UI.UIResource.ImageList.Images[UI.UIResourceIndex.Replace];
			C1CommandLink =new C1.Win.C1Command.C1CommandLink(C1Button);
			C1CommandLink.ButtonLook=C1.Win.C1Command.ButtonLookFlags.TextAndImage;
			C1CommandLink.Delimiter =true;
			m_ItemForm.c1CmdHolderItem.Commands.Add(C1Button);
			C1ToolBar.CommandLinks.Add(C1CommandLink);
			ao[0] = C1Button;
			C1Button.Click +=new C1.Win.C1Command.ClickEventHandler(m_machine_Detail.PrjDataAccess.TheModule.m_PrjMachineDetail.M2Detail_Click);

			C1CommandLink =new C1.Win.C1Command.C1CommandLink();
			C1Button =new C1.Win.C1Command.C1Command();
			C1Button.Text="替换";
			C1Button.Name="替换";
			C1Button.Image =UI.UIResource.ImageList.Images[UI.UIResourceIndex.Replace];
			C1CommandLink=new C1.Win.C1Command.C1CommandLink(C1Button);
			C1CommandLink.ButtonLook=C1.Win.C1Command.ButtonLookFlags.TextAndImage;
			C1CommandLink.Delimiter =true;
			m_ItemForm.c1CmdHolderItem.Commands.Add(C1Button);
			C1ToolBar.CommandLinks.Add(C1CommandLink);
			ao[1] = C1Button;
			C1Button.Click +=new C1.Win.C1Command.ClickEventHandler(m_machine_Detail.PrjDataAccess.TheModule.m_PrjMachineDetail.Replace_Click);
			m_machine_Detail.UserData = ao;
			
			pnlmachineDetail.Controls.Add(C1ToolBar);
			m_machine_Detail.GridContextMenu=C1ToolBar;
			
			Cursor.Current= Cursors.Default;
			
			Control[ ] ControlsForMachine={ComboBoxType,CheckBoxOnlyUsed,txtResult,CheckBoxSoSo};
			m_Machine_Main.UserData =ControlsForMachine ;
			
			ComboBoxType.SelectedIndexChanged +=new EventHandler(m_Machine_Main.PrjDataAccess.TheModule.m_PrjMachineMain.ComboBoxType_SelectedIndexChanged);
			CheckBoxSoSo.CheckedChanged +=new EventHandler(m_Machine_Main.PrjDataAccess.TheModule.m_PrjMachineMain.CheckBoxSoSo_CheckedChanged);
			txtResult.TextChanged +=new EventHandler(m_Machine_Main.PrjDataAccess.TheModule.m_PrjMachineMain.txtResult_TextChanged);
			CheckBoxOnlyUsed.CheckedChanged +=new EventHandler(m_Machine_Main.PrjDataAccess.TheModule.m_PrjMachineMain.CheckBoxOnlyUsed_CheckedChanged);
		}

		protected override void DataFromSource2UI()
		{
			Cursor.Current= Cursors.WaitCursor;	
			base.DataFromSource2UI();

			m_Machine_Tree.UpdateData();
			
			m_Machine_Main.ParentGrid=m_Machine_Tree;
			m_Machine_Tree.Row=m_Machine_Tree.Rows.Fixed;
			
			m_machine_Detail.ParentGrid=m_Machine_Main;
			m_Machine_Main.Row=m_Machine_Main.Rows.Fixed ;
	
			Cursor.Current= Cursors.Default;
		}
		
		public override void PurviewAuthentication()
		{
			base.PurviewAuthentication ();
			ItemForm.ActivePage=this;
		}

		protected override void FuncRefreshDataForSelected()
		{
			base.FuncRefreshDataForSelected();
			if (this.TheFirstLoad) {return;}
			string s=this.m_Machine_Main.PrjDataAccess.TheDataTable.DefaultView.RowFilter;
			m_Machine_Main.UpdateData();
			this.m_Machine_Main.PrjDataAccess.TheDataTable.DefaultView.RowFilter=s;
		}
		
		protected override void FuncCalcluteAll()
		{
			m_ItemForm.m_PrjModule.m_PrjMachineMain.GetMachineCode_DFSused();
		}

		public override BaseGrid[ ] SortedBaseGrid
		{
			get
			{
				BaseGrid[ ] Grids={m_Machine_Tree,m_Machine_Main,m_machine_Detail};
				return(Grids);
			}
		}
	}
}
