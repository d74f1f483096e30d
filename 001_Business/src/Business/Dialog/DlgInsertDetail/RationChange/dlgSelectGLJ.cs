/*
 * Implements a pick dialog with four tabbed grids (labour, materials, machines, machine groups) in
 * which double-clicking a row writes that row's value into txtOut, and OK copies the trimmed
 * txtOut into the public _str field. The TheModule setter must run before the dialog is used,
 * because it binds each grid to its data accessor, loads the data and attaches the double-click
 * and filter handlers. Typing in txtFilter narrows the rows of the material or machine grid
 * through a DataView RowFilter. The # button marks txtOut so that a following machine double-click
 * appends to it instead of replacing it.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Text;
using Crownwood.Magic.Common;

namespace Business.Dialog.DlgInsertDetail.RationChange
{
	/// <summary>
	/// dlgSelectGLJ 的摘要说明。
	/// </summary>
	public class dlgSelectGLJ : WaterCost.Ixtator.BaseForm
	{
		/// <summary>
		/// Its SelectedIndex decides which grid txtFilter_TextChanged filters: 1 is the material
		/// tab and 2 is the machine tab.
		/// </summary>
		private Crownwood.Magic.Controls.TabControl tblC;
		public WaterCost.Ixtator.BaseGrid m_Grid_ChangeManual;
		private Crownwood.Magic.Controls.TabPage tabPage1;
		private Crownwood.Magic.Controls.TabPage tabPage2;
		private Crownwood.Magic.Controls.TabPage tabPage3;
		public WaterCost.Ixtator.BaseGrid m_Grid_ChangeMaterial;
		public WaterCost.Ixtator.BaseGrid m_Grid_ChangeMachine;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.TextBox txtFilter;
		private System.Windows.Forms.TextBox txtOut;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Button btnChange;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private Crownwood.Magic.Controls.TabPage tabPage4;
		/// <summary>
		/// Each accessor feeds one grid; FilterRows reaches the loaded DataSet through the grid's
		/// PrjDataAccess.
		/// </summary>
		private WaterCost.Ixtator.Dialog.PrjRationChangeAddManual accManual=new WaterCost.Ixtator.Dialog.PrjRationChangeAddManual();
		private WaterCost.Ixtator.Dialog.PrjRationChangeAddMachine accMachine=new WaterCost.Ixtator.Dialog.PrjRationChangeAddMachine();
		private WaterCost.Ixtator.Dialog.PrjRationChangeAddmaterial accMaterial=new WaterCost.Ixtator.Dialog.PrjRationChangeAddmaterial();
		private WaterCost.Ixtator.Dialog.PrjRationChangeAddMachineSort accMachineSort=new WaterCost.Ixtator.Dialog.PrjRationChangeAddMachineSort();
		public WaterCost.Ixtator.BaseGrid m_Grid_ChangeMachineSort;
		/// <summary>
		/// Holds the dialog's result after it closes: the trimmed text of txtOut after OK, or an
		/// empty string after Cancel.
		/// </summary>
		public string _str="";

		public C1.Win.C1Command.C1CommandHolder c1CmdHolderItem = new C1.Win.C1Command.C1CommandHolder();

		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public dlgSelectGLJ()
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
			this.tblC = new Crownwood.Magic.Controls.TabControl();
			this.tabPage1 = new Crownwood.Magic.Controls.TabPage();
			this.m_Grid_ChangeManual = new WaterCost.Ixtator.BaseGrid();
			this.tabPage2 = new Crownwood.Magic.Controls.TabPage();
			this.m_Grid_ChangeMaterial = new WaterCost.Ixtator.BaseGrid();
			this.tabPage3 = new Crownwood.Magic.Controls.TabPage();
			this.m_Grid_ChangeMachine = new WaterCost.Ixtator.BaseGrid();
			this.label1 = new System.Windows.Forms.Label();
			this.txtFilter = new System.Windows.Forms.TextBox();
			this.txtOut = new System.Windows.Forms.TextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.btnChange = new System.Windows.Forms.Button();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.tabPage4 = new Crownwood.Magic.Controls.TabPage();
			this.m_Grid_ChangeMachineSort = new WaterCost.Ixtator.BaseGrid();
			this.tabPage1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeManual)).BeginInit();
			this.tabPage2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMaterial)).BeginInit();
			this.tabPage3.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMachine)).BeginInit();
			this.tabPage4.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMachineSort)).BeginInit();

			this.SuspendLayout();
			// 
			// tblC
			// 
			this.tblC.Dock = System.Windows.Forms.DockStyle.Left;
			this.tblC.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
			this.tblC.Location = new System.Drawing.Point(0, 0);
			this.tblC.Name = "tblC";
			this.tblC.PositionTop = true;
			this.tblC.SelectedIndex = 3;
			this.tblC.SelectedTab = this.tabPage4;
			this.tblC.Size = new System.Drawing.Size(368, 534);
			this.tblC.TabIndex = 0;
			this.tblC.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
																				   this.tabPage1,
																				   this.tabPage2,
																				   this.tabPage3,
																				   this.tabPage4});
			this.tblC.SelectionChanged += new System.EventHandler(this.tabControl1_SelectionChanged);
			// 
			// tabPage1
			// 
			this.tabPage1.Controls.Add(this.m_Grid_ChangeManual);
			this.tabPage1.Location = new System.Drawing.Point(0, 0);
			this.tabPage1.Name = "tabPage1";
			this.tabPage1.Selected = false;
			this.tabPage1.Size = new System.Drawing.Size(368, 509);
			this.tabPage1.TabIndex = 0;
			this.tabPage1.Title = "人工";
			// 
			// m_Grid_ChangeManual
			// 
			this.m_Grid_ChangeManual.AutoResize = false;
			this.m_Grid_ChangeManual.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
				"}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF" +
				"ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBot" +
				"tom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAl" +
				"ignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_Grid_ChangeManual.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_Grid_ChangeManual.ExtendLastCol = true;
			this.m_Grid_ChangeManual.GridCaption = "";
			this.m_Grid_ChangeManual.GridName = "";
			this.m_Grid_ChangeManual.Location = new System.Drawing.Point(0, 0);
			this.m_Grid_ChangeManual.Name = "m_Grid_ChangeManual";
			this.m_Grid_ChangeManual.ParentGrid = null;
			this.m_Grid_ChangeManual.PrimaryKeyName = "";
			this.m_Grid_ChangeManual.Rows.DefaultSize = 18;
			this.m_Grid_ChangeManual.ShowCursor = true;
			this.m_Grid_ChangeManual.Size = new System.Drawing.Size(368, 509);
			this.m_Grid_ChangeManual.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{Back" +
				"Color:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Contro" +
				"lDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEd" +
				"itor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Be" +
				"ige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,B" +
				"oth;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlD" +
				"arkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}" +
				"\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:Contr" +
				"olDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:Whit" +
				"e;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_Grid_ChangeManual.TabIndex = 10;
			this.m_Grid_ChangeManual.UIElement = null;
			this.m_Grid_ChangeManual.UserData = null;
			this.m_Grid_ChangeManual.UserData2 = null;
			this.m_Grid_ChangeManual.UserData3 = null;
			this.m_Grid_ChangeManual.UserData4 = null;
			// 
			// tabPage2
			// 
			this.tabPage2.Controls.Add(this.m_Grid_ChangeMaterial);
			this.tabPage2.Location = new System.Drawing.Point(0, 0);
			this.tabPage2.Name = "tabPage2";
			this.tabPage2.Selected = false;
			this.tabPage2.Size = new System.Drawing.Size(368, 509);
			this.tabPage2.TabIndex = 1;
			this.tabPage2.Title = "材料";
			// 
			// m_Grid_ChangeMaterial
			// 
			this.m_Grid_ChangeMaterial.AutoResize = false;
			this.m_Grid_ChangeMaterial.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
				"}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF" +
				"ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBot" +
				"tom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAl" +
				"ignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_Grid_ChangeMaterial.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_Grid_ChangeMaterial.ExtendLastCol = true;
			this.m_Grid_ChangeMaterial.GridCaption = "";
			this.m_Grid_ChangeMaterial.GridName = "";
			this.m_Grid_ChangeMaterial.Location = new System.Drawing.Point(0, 0);
			this.m_Grid_ChangeMaterial.Name = "m_Grid_ChangeMaterial";
			this.m_Grid_ChangeMaterial.ParentGrid = null;
			this.m_Grid_ChangeMaterial.PrimaryKeyName = "";
			this.m_Grid_ChangeMaterial.Rows.DefaultSize = 18;
			this.m_Grid_ChangeMaterial.ShowCursor = true;
			this.m_Grid_ChangeMaterial.Size = new System.Drawing.Size(368, 509);
			this.m_Grid_ChangeMaterial.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{Back" +
				"Color:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Contro" +
				"lDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEd" +
				"itor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Be" +
				"ige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,B" +
				"oth;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlD" +
				"arkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}" +
				"\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:Contr" +
				"olDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:Whit" +
				"e;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_Grid_ChangeMaterial.TabIndex = 10;
			this.m_Grid_ChangeMaterial.UIElement = null;
			this.m_Grid_ChangeMaterial.UserData = null;
			this.m_Grid_ChangeMaterial.UserData2 = null;
			this.m_Grid_ChangeMaterial.UserData3 = null;
			this.m_Grid_ChangeMaterial.UserData4 = null;
			// 
			// tabPage3
			// 
			this.tabPage3.Controls.Add(this.m_Grid_ChangeMachine);
			this.tabPage3.Location = new System.Drawing.Point(0, 0);
			this.tabPage3.Name = "tabPage3";
			this.tabPage3.Selected = false;
			this.tabPage3.Size = new System.Drawing.Size(368, 509);
			this.tabPage3.TabIndex = 2;
			this.tabPage3.Title = "机械";
			// 
			// m_Grid_ChangeMachine
			// 
			this.m_Grid_ChangeMachine.AutoResize = false;
			this.m_Grid_ChangeMachine.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
				"}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF" +
				"ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBot" +
				"tom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAl" +
				"ignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_Grid_ChangeMachine.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_Grid_ChangeMachine.ExtendLastCol = true;
			this.m_Grid_ChangeMachine.GridCaption = "";
			this.m_Grid_ChangeMachine.GridName = "";
			this.m_Grid_ChangeMachine.Location = new System.Drawing.Point(0, 0);
			this.m_Grid_ChangeMachine.Name = "m_Grid_ChangeMachine";
			this.m_Grid_ChangeMachine.ParentGrid = null;
			this.m_Grid_ChangeMachine.PrimaryKeyName = "";
			this.m_Grid_ChangeMachine.Rows.DefaultSize = 18;
			this.m_Grid_ChangeMachine.ShowCursor = true;
			this.m_Grid_ChangeMachine.Size = new System.Drawing.Size(368, 509);
			this.m_Grid_ChangeMachine.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{Back" +
				"Color:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Contro" +
				"lDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEd" +
				"itor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Be" +
				"ige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,B" +
				"oth;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlD" +
				"arkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}" +
				"\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:Contr" +
				"olDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:Whit" +
				"e;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_Grid_ChangeMachine.TabIndex = 10;
			this.m_Grid_ChangeMachine.UIElement = null;
			this.m_Grid_ChangeMachine.UserData = null;
			this.m_Grid_ChangeMachine.UserData2 = null;
			this.m_Grid_ChangeMachine.UserData3 = null;
			this.m_Grid_ChangeMachine.UserData4 = null;
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(376, 96);
			this.label1.Name = "label1";
			this.label1.TabIndex = 1;
			this.label1.Text = "查询";
			// 
			// txtFilter
			// 
			this.txtFilter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtFilter.Location = new System.Drawing.Point(376, 120);
			this.txtFilter.Name = "txtFilter";
			this.txtFilter.Size = new System.Drawing.Size(304, 21);
			this.txtFilter.TabIndex = 2;
			this.txtFilter.Text = "";
			// 
			// txtOut
			// 
			this.txtOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtOut.Location = new System.Drawing.Point(376, 304);
			this.txtOut.Name = "txtOut";
			this.txtOut.Size = new System.Drawing.Size(296, 21);
			this.txtOut.TabIndex = 4;
			this.txtOut.Text = "";
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(376, 280);
			this.label2.Name = "label2";
			this.label2.TabIndex = 3;
			this.label2.Text = "输出";
			// 
			// btnChange
			// 
			this.btnChange.Location = new System.Drawing.Point(376, 240);
			this.btnChange.Name = "btnChange";
			this.btnChange.Size = new System.Drawing.Size(24, 23);
			this.btnChange.TabIndex = 6;
			this.btnChange.Text = "#";
			this.btnChange.Click += new System.EventHandler(this.btnChange_Click);
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(416, 400);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(72, 23);
			this.btnOK.TabIndex = 7;
			this.btnOK.Text = "确定";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Location = new System.Drawing.Point(496, 400);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(64, 23);
			this.btnCancel.TabIndex = 8;
			this.btnCancel.Text = "取消";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// tabPage4
			// 
			this.tabPage4.Controls.Add(this.m_Grid_ChangeMachineSort);
			this.tabPage4.Location = new System.Drawing.Point(0, 0);
			this.tabPage4.Name = "tabPage4";
			this.tabPage4.Size = new System.Drawing.Size(368, 509);
			this.tabPage4.TabIndex = 3;
			this.tabPage4.Title = "机械分组";
			// 
			// m_Grid_ChangeMachineSort
			// 
			this.m_Grid_ChangeMachineSort.AutoResize = false;
			this.m_Grid_ChangeMachineSort.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
				"}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF" +
				"ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBot" +
				"tom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAl" +
				"ignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_Grid_ChangeMachineSort.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_Grid_ChangeMachineSort.ExtendLastCol = true;
			this.m_Grid_ChangeMachineSort.GridCaption = "";
			this.m_Grid_ChangeMachineSort.GridName = "";
			this.m_Grid_ChangeMachineSort.Location = new System.Drawing.Point(0, 0);
			this.m_Grid_ChangeMachineSort.Name = "m_Grid_ChangeMachineSort";
			this.m_Grid_ChangeMachineSort.ParentGrid = null;
			this.m_Grid_ChangeMachineSort.PrimaryKeyName = "";
			this.m_Grid_ChangeMachineSort.Rows.DefaultSize = 18;
			this.m_Grid_ChangeMachineSort.ShowCursor = true;
			this.m_Grid_ChangeMachineSort.Size = new System.Drawing.Size(368, 509);
			this.m_Grid_ChangeMachineSort.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{Back" +
				"Color:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Contro" +
				"lDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEd" +
				"itor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Be" +
				"ige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,B" +
				"oth;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlD" +
				"arkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}" +
				"\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:Contr" +
				"olDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:Whit" +
				"e;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_Grid_ChangeMachineSort.TabIndex = 11;
			this.m_Grid_ChangeMachineSort.UIElement = null;
			this.m_Grid_ChangeMachineSort.UserData = null;
			this.m_Grid_ChangeMachineSort.UserData2 = null;
			this.m_Grid_ChangeMachineSort.UserData3 = null;
			this.m_Grid_ChangeMachineSort.UserData4 = null;
			// 
			// dlgSelectGLJ
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(712, 534);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.btnCancel,
																		  this.btnOK,
																		  this.btnChange,
																		  this.txtOut,
																		  this.label2,
																		  this.txtFilter,
																		  this.label1,
																		  this.tblC});
			this.Name = "dlgSelectGLJ";
			this.Text = "选择工料机";
			this.tabPage1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeManual)).EndInit();
			this.tabPage2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMaterial)).EndInit();
			this.tabPage3.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMachine)).EndInit();
			this.tabPage4.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMachineSort)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Each grid is initialised with its accessor, given a GridName, and only then given the
		/// module before UpdateData loads it.
		/// </summary>
		public PrjModule TheModule
		{
			set
			{
				this.m_Grid_ChangeManual.InitialBaseGrid(null,accManual);
				this.m_Grid_ChangeManual.GridName="dlg_ChangeManualAdd";
				accManual.TheModule=value;
				m_Grid_ChangeManual.UpdateData(true,null,null);

				this.m_Grid_ChangeMaterial.InitialBaseGrid(null,accMaterial);
				this.m_Grid_ChangeMaterial.GridName="dlg_m_Grid_ChangeMaterial";
				accMaterial.TheModule=value;
				m_Grid_ChangeMaterial.UpdateData(true,null,null);
				m_Grid_ChangeMaterial.UserData=this.txtFilter;

				this.m_Grid_ChangeMachine.InitialBaseGrid(null,accMachine);
				this.m_Grid_ChangeMachine.GridName="dlg_m_Grid_ChangeMachine";
				accMachine.TheModule=value;
				m_Grid_ChangeMachine.UpdateData(true,null,null);
				m_Grid_ChangeMachine.UserData=this.txtFilter;

				this.m_Grid_ChangeMachineSort.InitialBaseGrid(null,accMachineSort);
				this.m_Grid_ChangeMachineSort.GridName="dlg_m_Grid_ChangeMachineSort";
				accMachineSort.TheModule=value;
				m_Grid_ChangeMachineSort.UpdateData(true,null,null);

				// Handlers are attached here rather than in InitializeComponent, so double-clicks
				// and filtering do nothing until TheModule has been set.
				m_Grid_ChangeMachineSort.DoubleClick+=new EventHandler(m_Grid_ChangeMachineSort_DoubleClick);
				m_Grid_ChangeMachine.DoubleClick+=new EventHandler(m_Grid_ChangeMachine_DoubleClick);
				m_Grid_ChangeManual.DoubleClick+=new EventHandler(m_Grid_ChangeManual_DoubleClick);
				m_Grid_ChangeMaterial.DoubleClick+=new EventHandler(m_Grid_ChangeMaterial_DoubleClick);
				this.txtFilter.TextChanged+=new EventHandler(txtFilter_TextChanged);
			}
		}

		private void tabControl1_SelectionChanged(object sender, System.EventArgs e)
		{
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			_str=txtOut.Text.Trim()+"";
			this.Close();
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			_str= "";
			this.Close();
		}

		/// <summary>
		/// Appends a single # to a non-empty txtOut, so "ABC" becomes "ABC#", while "", "ABC#" and
		/// "A#B" stay unchanged.
		/// </summary>
		private void btnChange_Click(object sender, System.EventArgs e)
		{
			if (txtOut.Text.Trim().EndsWith("#")) return;
			if (txtOut.Text.Trim().Equals("")) return;
			if (txtOut.Text.Trim().IndexOf("#")>0) return;
			txtOut.Text=txtOut.Text+"#";
		}

		/// <summary>
		/// The machine-group code gets a "D" prefix and replaces txtOut, so code 12 gives "D12".
		/// </summary>
		private void m_Grid_ChangeMachineSort_DoubleClick(object sender, EventArgs e)
		{
			if (m_Grid_ChangeMachineSort==null) return;
			// Rows below Rows.Fixed are header rows, and a Row at or past Rows.Count has no data,
			// so both cases are ignored.
			if (m_Grid_ChangeMachineSort.Row< m_Grid_ChangeMachineSort.Rows.Fixed || m_Grid_ChangeMachineSort.Row>=m_Grid_ChangeMachineSort.Rows.Count) return;
			this.txtOut.Text="D"+m_Grid_ChangeMachineSort[m_Grid_ChangeMachineSort.Row,m_Grid_ChangeMachineSort.ColFixed].ToString().Trim();
		}

		private void m_Grid_ChangeMachine_DoubleClick(object sender, EventArgs e)
		{
			if (m_Grid_ChangeMachine==null) return;
			if (m_Grid_ChangeMachine.Row< m_Grid_ChangeMachine.Rows.Fixed || m_Grid_ChangeMachine.Row>=m_Grid_ChangeMachine.Rows.Count) return;
			// After the # button, txtOut "ABC#" plus machine code J01 becomes "ABC#J01"; without a
			// trailing # the code replaces the text.
			if (txtOut.Text.Trim().EndsWith("#"))
				txtOut.Text=txtOut.Text+m_Grid_ChangeMachine[m_Grid_ChangeMachine.Row,m_Grid_ChangeMachine.ColFixed].ToString().Trim();
			else
				txtOut.Text=m_Grid_ChangeMachine[m_Grid_ChangeMachine.Row,m_Grid_ChangeMachine.ColFixed].ToString().Trim();
		}

		private void m_Grid_ChangeManual_DoubleClick(object sender, EventArgs e)
		{
			if (m_Grid_ChangeManual==null) return;
			if (m_Grid_ChangeManual.Row< m_Grid_ChangeManual.Rows.Fixed || m_Grid_ChangeManual.Row>=m_Grid_ChangeManual.Rows.Count) return;
			this.txtOut.Text=m_Grid_ChangeManual[m_Grid_ChangeManual.Row,m_Grid_ChangeManual.ColFixed].ToString().Trim();
		}

		private void m_Grid_ChangeMaterial_DoubleClick(object sender, EventArgs e)
		{
			if (m_Grid_ChangeMaterial==null) return;
			if (m_Grid_ChangeMaterial.Row< m_Grid_ChangeMaterial.Rows.Fixed || m_Grid_ChangeMaterial.Row>=m_Grid_ChangeMaterial.Rows.Count) return;
			this.txtOut.Text=m_Grid_ChangeMaterial[m_Grid_ChangeMaterial.Row,m_Grid_ChangeMaterial.ColFixed].ToString().Trim();
		}

		//查询
		private StringBuilder m_Filter = new StringBuilder();

		/// <summary>
		/// Filtering applies only to the material and machine tabs; the labour and machine-group
		/// tabs ignore txtFilter.
		/// </summary>
		private void txtFilter_TextChanged(object sender, EventArgs e)
		{
			if (tblC.SelectedIndex==1)
				FilterRows(this.m_Grid_ChangeMaterial);
			else if (tblC.SelectedIndex==2)
				FilterRows(this.m_Grid_ChangeMachine);
		}

		/// <summary>
		/// Builds a LIKE filter over the Spell, GljCode and Name columns and applies it to the
		/// default view of the grid's first table.
		/// </summary>
		private void FilterRows(WaterCost.Ixtator.BaseGrid grid)
		{
			// Clearing the builder makes empty filter text produce an empty RowFilter, which shows
			// every row again.
			this.m_Filter.Length = 0;

			if (this.txtFilter.Text.Trim().Length > 0)
			{
				string key=this.txtFilter.Text.Trim();
				// Removing % and ' keeps the user's text from adding wildcards or closing the
				// quoted literal.
				key = key.Replace ("%","").Replace ("'","");
				// Bracketing *, [ and ] makes them literal characters in the LIKE pattern, so
				// "a*b" becomes "a[*]b" and then "%a[*]b%".
				key = System.Text.RegularExpressions.Regex.Replace(key, @"[\*\[\]]", "[$0]");
				key = "%" + key + "%";
				m_Filter.Append(" Spell LIKE '" + key + "' OR GljCode LIKE '" + key + "' OR Name LIKE '" + key + "'");
			}

			grid.PrjDataAccess.m_DataSet.Tables[0].DefaultView.RowFilter = m_Filter.ToString();
		}
	}
}
