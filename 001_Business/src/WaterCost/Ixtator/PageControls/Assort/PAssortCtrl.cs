/*
 * Shows mix-proportion data as a master grid above a detail grid, separated by a splitter, with
 * both grids bound to tables of the host form's project module. Loading configures both grids and
 * their toolbars and wires toolbar commands to handlers on the module's main and detail tables.
 * Filling data refreshes the main grid, links the detail grid to it and moves to the first data
 * row. Recalculation runs a database command and then reloads the main grid.
 */
using System;
using System.Data;
using System.ComponentModel;
using System.Windows.Forms;
using VbLibrary;
using Business.Function;
using C1.Win.C1FlexGrid;
using C1.Win.C1Command;
using Business.Static;
using UI;

namespace WaterCost.Ixtator.PageControls.Assort
{
	/// <summary>
	/// 配合比的用户控件
	/// </summary>
	public class PAssortCtrl :PageControlBase 
	{
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Panel pnlAssortMain;
		private System.Windows.Forms.Panel pnlAssortDetail;
		public BaseGrid m_GridMain;
		public BaseGrid m_GridDetail;
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public PAssortCtrl()
		{
			// 该调用是 Windows.Forms 窗体设计器所必需的。
			InitializeComponent();
		}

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
            this.pnlAssortMain = new System.Windows.Forms.Panel();
            this.m_GridMain = new BaseGrid();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.pnlAssortDetail = new System.Windows.Forms.Panel();
            this.m_GridDetail = new BaseGrid();
            this.pnlAssortMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridMain)).BeginInit();
            this.pnlAssortDetail.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridDetail)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlAssortMain
            // 
            this.pnlAssortMain.Controls.Add(this.m_GridMain);
            this.pnlAssortMain.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlAssortMain.Location = new System.Drawing.Point(0, 0);
            this.pnlAssortMain.Name = "pnlAssortMain";
            this.pnlAssortMain.Size = new System.Drawing.Size(800, 200);
            this.pnlAssortMain.TabIndex = 0;
            // 
            // m_GridMain
            // 
            this.m_GridMain.AutoResize = false;
            this.m_GridMain.ColumnInfo = "10,1,0,0,0,75,Columns:0{TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBotto" +
                "m;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlign" +
                "Fixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBott" +
                "om;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlign" +
                "Fixed:CenterBottom;}\t";
            this.m_GridMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridMain.ExtendLastCol = true;
            this.m_GridMain.GridName = "";
            this.m_GridMain.Location = new System.Drawing.Point(0, 0);
            this.m_GridMain.Name = "m_GridMain";
            this.m_GridMain.ParentGrid = null;
            this.m_GridMain.PrimaryKeyName = "";
            this.m_GridMain.Rows.DefaultSize = 18;
            this.m_GridMain.ShowCursor = true;
            this.m_GridMain.Size = new System.Drawing.Size(800, 200);
            this.m_GridMain.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_GridMain.TabIndex = 5;
            this.m_GridMain.UIElement = null;
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter1.Location = new System.Drawing.Point(0, 200);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(800, 8);
            this.splitter1.TabIndex = 1;
            this.splitter1.TabStop = false;
            // 
            // pnlAssortDetail
            // 
            this.pnlAssortDetail.Controls.Add(this.m_GridDetail);
            this.pnlAssortDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlAssortDetail.Location = new System.Drawing.Point(0, 208);
            this.pnlAssortDetail.Name = "pnlAssortDetail";
            this.pnlAssortDetail.Size = new System.Drawing.Size(800, 272);
            this.pnlAssortDetail.TabIndex = 2;
            // 
            // m_GridDetail
            // 
            this.m_GridDetail.AutoResize = false;
            this.m_GridDetail.ColumnInfo = "10,1,0,0,0,75,Columns:0{TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBotto" +
                "m;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlign" +
                "Fixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBott" +
                "om;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlign" +
                "Fixed:CenterBottom;}\t";
            this.m_GridDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridDetail.ExtendLastCol = true;
            this.m_GridDetail.GridName = "";
            this.m_GridDetail.Location = new System.Drawing.Point(0, 0);
            this.m_GridDetail.Name = "m_GridDetail";
            this.m_GridDetail.ParentGrid = null;
            this.m_GridDetail.PrimaryKeyName = "";
            this.m_GridDetail.Rows.DefaultSize = 18;
            this.m_GridDetail.ShowCursor = true;
            this.m_GridDetail.Size = new System.Drawing.Size(800, 272);
            this.m_GridDetail.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_GridDetail.TabIndex = 6;
            this.m_GridDetail.UIElement = null;
            // 
            // PAssortCtrl
            // 
            this.Controls.Add(this.pnlAssortDetail);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.pnlAssortMain);
            this.Name = "PAssortCtrl";
            this.Size = new System.Drawing.Size(800, 480);
            this.pnlAssortMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridMain)).EndInit();
            this.pnlAssortDetail.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridDetail)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion
		/// <summary>
		/// The main grid's toolbar is built from a pipe-separated command list and then gets an
		/// extra adjustment command appended after a delimiter. The same toolbar also serves as the
		/// grid's context menu.
		/// </summary>
		protected override void LoadInitial()
		{
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
			base.LoadInitial();
			#region 配合比名称
			//配置表格
            this.m_GridMain.InitialBaseGrid(this.m_ItemForm.m_PrjGridSetting,this.m_ItemForm.m_PrjModule.m_PrjAssortMain);
            this.m_GridMain.GridName=this.m_PageName+"_Main";
            
			this.m_GridMain.UIElement=new UI.UIElement(this.ItemForm.c1CmdHolderItem);
			string commands="添加|删除|复制|粘贴|导入|导出|从定额导入";
			C1.Win.C1Command.C1ToolBar menu=this.m_GridMain.UIElement.CustmerToolBar(commands);
            C1.Win.C1Command.C1CommandLink link=new C1.Win.C1Command.C1CommandLink();
            C1.Win.C1Command.C1Command command=new C1.Win.C1Command.C1Command();
            command.Text="配合比调整";
            command.Name="配合比调整";            
            command.Image=UIResource.ImageList.Images[UIResourceIndex.Replace];
            link=new C1.Win.C1Command.C1CommandLink(command);
            link.ButtonLook=ButtonLookFlags.Text|ButtonLookFlags.Image;
            link.Delimiter=true;
            this.m_ItemForm.c1CmdHolderItem.Commands.Add(command);
            
            menu.CommandLinks.Add(link);
			this.pnlAssortMain.Controls.Add(menu);
            
			
			this.m_GridMain.GridContextMenu=menu;
            

			this.m_GridMain.TheClipFormatFormatEnum=ClipBoardFormatEnum.Assort;   
         
			//给命令按钮加方法
			//从定额导入
			this.m_GridMain.UIElement.COMM_IMPORT_FROMBASERATION.Click+=new ClickEventHandler(this.ItemForm.m_PrjModule.m_PrjAssortMain.COMM_IMPORT_FROMBASERATION_Click);
            // The adjustment command is handled by the detail table's handler, even though its
            // button sits on the main grid's toolbar.
            command.Click+=new ClickEventHandler(ItemForm.m_PrjModule.m_PrjAssortDetail.cmd_Click);
			#endregion
            
			#region 配合比用量
			this.m_GridDetail.InitialBaseGrid(this.m_ItemForm.m_PrjGridSetting,this.m_ItemForm.m_PrjModule.m_PrjAssortDetail);
            // Grid names combine the page name with a suffix; the detail name has no underscore,
            // unlike the main grid's.
            this.m_GridDetail.GridName=this.m_PageName+"Detail";
			this.m_GridDetail.UIElement=new UI.UIElement(this.ItemForm.c1CmdHolderItem);
			menu=this.m_GridDetail.UIElement.CustmerToolBar("添加|删除|替换");
			this.pnlAssortDetail.Controls.Add(menu);
			this.m_GridDetail.GridContextMenu=menu;
			this.m_GridDetail.UIElement.COMM_REPLACE.Click+=new ClickEventHandler(this.m_ItemForm.m_PrjModule.m_PrjAssortDetail.COMM_REPLACE_Click);
			#endregion

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}
         
		protected override void DataFromSource2UI()
		{		
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
			base.DataFromSource2UI();
			//更新数据
			this.m_GridMain.UpdateData(true,null,null);
			//将Main作为父节点
			this.m_GridDetail.ParentGrid=this.m_GridMain;
            // Rows.Fixed equals the count of header rows, so this selects the first data row, e.g.
            // row 1 with one header row. It runs after ParentGrid is set, so the detail grid is
            // already linked when the row changes.
            this.m_GridMain.Row = this.m_GridMain.Rows.Fixed;   
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}
        
		protected override void FuncCalcluteAll()
		{
			try
			{
				// Recomputes all mix prices on the database side. Any exception goes to the shared
				// handler along with this control, and the main grid is then not reloaded.
				this.ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text,"Gs_Assort_ComputeAllPrice");
				//更新数据
				this.m_GridMain.UpdateData (true, null, null);
			}
			catch(Exception excep)
			{
				ExceptionFinction.HandleOtherExption(excep,this);
			}

		}
		protected override void FuncRefreshDataForSelected()
		{
			base.FuncRefreshDataForSelected ();
			this.m_GridMain.UpdateData(true,null,null);
		}
            
		public override BaseGrid[] SortedBaseGrid
		{
			get
			{
				// Main grid first, then detail; a new array is built on each read.
				return new BaseGrid[]{this.m_GridMain,this.m_GridDetail};
			}
		}		
	}
}
