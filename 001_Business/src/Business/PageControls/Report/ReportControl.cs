/*
 * Shows a report page: a tree of reports on the left and a cell-sheet control on the right, where
 * the chosen report is built, edited, saved, previewed and exported. LoadInitial fills the tree
 * from the current module's report list and wires the toolbar commands and the cell control's
 * popup-menu events. Selecting a report row calls LoadReport, which tries the report's saved
 * buffer first and otherwise rebuilds it from its template file. The report last passed to
 * LoadReport is kept in m_NowReport for the save, rebuild and selection commands. MenuStart builds
 * popup items per section, and MenuCommand dispatches on their item ids.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

using AxCELL50Lib;
using C1.Win.C1Command;
using C1.Win.C1FlexGrid;
using VbLibrary;
using Business.DataAccess;
using Business.DataAccess.PrjReport.ReportClass;
using WaterCost.Enum;
using WaterCost.Ixtator;
using DataRow=C1.Win.C1FlexGrid.Row;


namespace Business.PageControls.Report
{
	/// <summary>
	/// 报表页面
	/// </summary>
	public class ReportControl : WaterCost.Ixtator.PageControls.PageControlBase
	{
		private Panel		pnlReportSort;
		private Panel		pnlReportdetail;
		private Splitter	splitter1;
		private WaterCost.Ixtator.BaseTree		m_ReportSort;
		private AxCell		cell_Report;
		/// <summary>
		/// Report currently shown in cell_Report. LoadReport sets it even when loading fails, and
		/// the save, rebuild and selection commands act on it; it stays null until a report row is
		/// first chosen.
		/// </summary>
		private ReportBase	m_NowReport = null;
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// After a sheet-list popup (section 6) this holds one past the last sheet item id; with 3
		/// sheets the items are 1050 to 1052 and this becomes 1053.
		/// </summary>
		public int TotalMenu = 0;
		public ReportControl()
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

		#region 组件设计器生成的代码

		/// <summary>
		/// Controls are added detail panel, splitter, sort panel; WinForms docks in reverse order
		/// of adding, so the sort panel takes the left edge first, the splitter (left-docked by
		/// default) sits beside it, and the detail panel fills the remainder.
		/// </summary>
		private void InitializeComponent() 
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ReportControl));
			this.pnlReportSort = new System.Windows.Forms.Panel();
			this.m_ReportSort = new WaterCost.Ixtator.BaseTree();
			this.pnlReportdetail = new System.Windows.Forms.Panel();
			this.cell_Report = new AxCELL50Lib.AxCell();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.pnlReportSort.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_ReportSort)).BeginInit();
			this.pnlReportdetail.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.cell_Report)).BeginInit();
			this.SuspendLayout();
			// 
			// pnlReportSort
			// 
			this.pnlReportSort.Controls.Add(this.m_ReportSort);
			this.pnlReportSort.Dock = System.Windows.Forms.DockStyle.Left;
			this.pnlReportSort.Location = new System.Drawing.Point(0, 0);
			this.pnlReportSort.Name = "pnlReportSort";
			this.pnlReportSort.Size = new System.Drawing.Size(232, 536);
			this.pnlReportSort.TabIndex = 0;
			// 
			// m_ReportSort
			// 
			this.m_ReportSort.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
			this.m_ReportSort.AutoResize = false;
			this.m_ReportSort.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
				"}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF" +
				"ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBott" +
				"om;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
				"nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_ReportSort.DefaultRowHeight = 12;
			this.m_ReportSort.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_ReportSort.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
			this.m_ReportSort.ExtendLastCol = true;
			this.m_ReportSort.GridCaption = "";
			this.m_ReportSort.GridName = "";
			this.m_ReportSort.Location = new System.Drawing.Point(0, 0);
			this.m_ReportSort.Name = "m_ReportSort";
			this.m_ReportSort.ParentGrid = null;
			this.m_ReportSort.PrimaryKeyName = "";
			this.m_ReportSort.Rows.DefaultSize = 18;
			this.m_ReportSort.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
			this.m_ReportSort.ShowCursor = true;
			this.m_ReportSort.Size = new System.Drawing.Size(232, 536);
			this.m_ReportSort.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
			this.m_ReportSort.TabIndex = 5;
			this.m_ReportSort.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
			this.m_ReportSort.UIElement = null;
			this.m_ReportSort.UserData = null;
			this.m_ReportSort.UserData2 = null;
			this.m_ReportSort.UserData3 = null;
			this.m_ReportSort.UserData4 = null;
			// 
			// pnlReportdetail
			// 
			this.pnlReportdetail.Controls.Add(this.cell_Report);
			this.pnlReportdetail.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlReportdetail.Location = new System.Drawing.Point(235, 0);
			this.pnlReportdetail.Name = "pnlReportdetail";
			this.pnlReportdetail.Size = new System.Drawing.Size(373, 536);
			this.pnlReportdetail.TabIndex = 1;
			// 
			// cell_Report
			// 
			this.cell_Report.ContainingControl = this;
			this.cell_Report.Dock = System.Windows.Forms.DockStyle.Fill;
			this.cell_Report.Enabled = true;
			this.cell_Report.Location = new System.Drawing.Point(0, 0);
			this.cell_Report.Name = "cell_Report";
			this.cell_Report.OcxState = ((System.Windows.Forms.AxHost.State)(resources.GetObject("cell_Report.OcxState")));
			this.cell_Report.Size = new System.Drawing.Size(373, 536);
			this.cell_Report.TabIndex = 0;
			// 
			// splitter1
			// 
			this.splitter1.Location = new System.Drawing.Point(232, 0);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(3, 536);
			this.splitter1.TabIndex = 2;
			this.splitter1.TabStop = false;
			// 
			// ReportControl
			// 
			this.Controls.Add(this.pnlReportdetail);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.pnlReportSort);
			this.Name = "ReportControl";
			this.Size = new System.Drawing.Size(608, 536);
			this.pnlReportSort.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_ReportSort)).EndInit();
			this.pnlReportdetail.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.cell_Report)).EndInit();
			this.ResumeLayout(false);

		}

		#endregion

		/// <summary>
		/// 加载页面初始化 
		/// </summary>
		protected override void LoadInitial()
		{
			Cursor.Current = Cursors.WaitCursor;
			base.LoadInitial();
			// The cell control is logged in before the toolbar, events and tree are set up, so it
			// is ready before any report can be opened.
			cell_Report.Login(@"CELL_LICENSE_USER",@"CELL_LICENSE_SERIAL",@"CELL_LICENSE_KEY");

			// The report toolbar and its commands come from the item form's command holder; the
			// toolbar is placed in the detail panel above the cell control, and its command clicks
			// are wired below.
			UI.UIElement uiElement = new UI.UIElement(ItemForm.c1CmdHolderItem);
			C1.Win.C1Command.C1ToolBar toolBarCellReport = new C1.Win.C1Command.C1ToolBar();
			toolBarCellReport = uiElement.COMM_REPORTTOOLBAR;
			this.pnlReportdetail.Controls.Add(toolBarCellReport);

			m_PageName = WaterCost.Enum.EnumPageName.Report;
			this.m_ReportSort.GridName = m_PageName+"Sort";

			#region UI控件和CMD事件绑定 in PageControl
			uiElement.COMM_REPORTMODULE.Click += new C1.Win.C1Command.ClickEventHandler(this.COMM_REPORTMODULE_Click);
			uiElement.COMM_REPORTPREVIEW.Click += new C1.Win.C1Command.ClickEventHandler(this.COMM_REPORTPREVIEW_Click);
			uiElement.COMM_REPORTREBUILD.Click += new C1.Win.C1Command.ClickEventHandler(this.COMM_REPORTREBUILD_Click);
			uiElement.COMM_REPORTSAVE.Click += new C1.Win.C1Command.ClickEventHandler(this.COMM_REPORTSAVE_Click);
			uiElement.COMM_REPORTSELECTION.Click += new C1.Win.C1Command.ClickEventHandler(this.COMM_REPORTSELECTION_Click);
			uiElement.COMM_REPORTSETPAGE.Click += new C1.Win.C1Command.ClickEventHandler(this.COMM_REPORTSETPAGE_Click);
			uiElement.COMM_RPORTOUTPUT.Click += new C1.Win.C1Command.ClickEventHandler(this.COMM_RPORTOUTPUT_Click);

			#endregion

			//初始化表格
			m_ReportSort.SetGridFace(ItemForm.m_PrjGridSetting);
			m_ReportSort.RowColChange +=new EventHandler(m_ReportSort_RowColChange);
			m_ReportSort.DoubleClick +=new EventHandler(m_ReportSort_DoubleClick);

			// Makes the report tree the active grid, then routes its selection changes to the
			// grid's own handler.
			BaseGrid.ActiveGrid = this.m_ReportSort;
			m_ReportSort.SelChange +=new EventHandler(m_ReportSort.BaseGrid_SelChange);

			// The popup menu is not fixed: MenuStart fills it each time from the clicked section,
			// and MenuCommand maps the chosen item id back to an action.
			this.cell_Report.MenuStart +=new _DCell2000Events_MenuStartEventHandler(this.cell_Report_MenuStart);
			this.cell_Report.MenuCommand +=new _DCell2000Events_MenuCommandEventHandler(this.cell_Report_MenuCommand);

			// Two columns with one fixed header row; column 1 holds the tree and the heading text,
			// and the tree is read-only with whole-row selection and no sorting.
			this.m_ReportSort.Cols.Count=2;
			m_ReportSort.Rows.Count=1;
			m_ReportSort.Rows[0].IsNode=true;
			m_ReportSort.ShowCursor=false;
			this.m_ReportSort.AllowSorting=AllowSortingEnum.None;
			m_ReportSort[0,1]=@"报表类型";
			m_ReportSort.SelectionMode=SelectionModeEnum.Row;
			this.m_ReportSort.AllowEditing=false;
			m_ReportSort.FocusRect=FocusRectEnum.None;

			this.m_ReportSort.Cols[0].Width=20;
			
			// Reports are listed from the Reports folder under the application's startup path,
			// filtered by the current module.
			ReportCollection list=ReportUtility.GetReportList(Application.StartupPath+@"\Reports",ItemForm.m_PrjModule);
			StringCollection sortlist = new StringCollection();
			Hashtable sorttable = new Hashtable();
			m_ReportSort.Rows.Fixed=1;
			m_ReportSort.Tree.Column=1;
			// First pass: one level-0 category row for each distinct ReportSortName, in order of
			// first appearance, with each row kept in sorttable by name. Reports A (X), B (Y), C
			// (X) give category rows X then Y.
			for(int i=0; i<list.Count; i++)
			{
				if(!sortlist.Contains(list[i].ReportSortName))
				{
					sortlist.Add(list[i].ReportSortName);
					// Text goes into column Cols.Fixed, the first non-fixed column. Category rows
					// keep a null UserData, which lets the tree handlers tell them apart from
					// report rows.
					DataRow r = m_ReportSort.Rows.Add();
					r[m_ReportSort.Cols.Fixed]=list[i].ReportSortName;
					r.IsNode=true;
					r.Node.Level=0;
					sorttable[list[i].ReportSortName]=r;
				}
			}

			// Second pass: each report is appended as the last child of its category row, so the
			// example above ends as X{A, C} and Y{B}. The ReportBase object is stored in UserData,
			// and its ToString is the shown text.
			for(int i=0; i<list.Count; i++)
			{
				int index = GetSortIndex(list[i].ReportSortName);
				DataRow r = ((DataRow)sorttable[list[i].ReportSortName]).Node.AddNode(NodeTypeEnum.LastChild,null).Row;

				r.UserData=list[i];
				r[m_ReportSort.Cols.Fixed]=list[i].ToString();
			}

			Cursor.Current = Cursors.Default;
		}

		private int GetSortIndex(string sort)
		{
			int index=0;
			while(index>0&&m_ReportSort.Rows[index].UserData==null)
			{
				index=m_ReportSort.FindRow(sort,index,1,true,true,false);
				index++;
			}
			return index;
		}

		protected override void DataFromSource2UI()
		{
			// Wait cursor around the reload, restored to default afterwards.
			Cursor.Current=Cursors.WaitCursor;

			// The report tree is filled in LoadInitial and has no data access to reload from.
			if (m_ReportSort.PrjDataAccess != null)
				m_ReportSort.UpdateData(true,null,null);

			Cursor.Current=Cursors.Default;
		}

		#region 事件 in ReportControl
		/// <summary>
		/// 报表模块菜单按键
		/// </summary>
		private void cell_Report_MenuStart(object sender, AxCELL50Lib._DCell2000Events_MenuStartEvent e)
		{
			// Starts at 1 because sheet items in section 6 use ids from 1050 upward (1049 plus the
			// one-based sheet number).
			int menuitem2=1;
			// Each section adds its own item ids. MenuCommand must use the same ids, so a new item
			// needs a matching case there; items with empty text act as separators and have no
			// handler.
			if(e.section==1)
			{		///选中单元格
				this.cell_Report.AddPopMenu((1000),"剪切(&T)",0);
				this.cell_Report.AddPopMenu((1001),"复制(&C)", 0);
				this.cell_Report.AddPopMenu((1002),"粘贴(&P)", 0);
				this.cell_Report.AddPopMenu((10031),"",0);
				this.cell_Report.AddPopMenu((10032),"撤消",0);
				this.cell_Report.AddPopMenu((10033),"恢复",0);
				this.cell_Report.AddPopMenu((1004),"",0);
				this.cell_Report.AddPopMenu((5001),"合并",0);
				this.cell_Report.AddPopMenu((5002),"撤销合并",0);
				this.cell_Report.AddPopMenu((1004),"",0);
				this.cell_Report.AddPopMenu((1005),"输入公式(&I)",0);
				this.cell_Report.AddPopMenu((1006),"格式刷(&M)",0);
				this.cell_Report.AddPopMenu((1007),"",0);
				this.cell_Report.AddPopMenu((1008),"清除内容(&C) ",0);
				this.cell_Report.AddPopMenu((1009),"清除公式(&L)",0);
				this.cell_Report.AddPopMenu((1010),"清除全部(&A)",0);
				this.cell_Report.AddPopMenu((1011),"",0);
				this.cell_Report.AddPopMenu((1012),"单元格格式(&C)...",0);
			}
			else if(e.section==2)
			{					///行操作
				this.cell_Report.AddPopMenu((1014),"剪切(&T)",0);
				this.cell_Report.AddPopMenu((1015),"复制(&C)",0);
				this.cell_Report.AddPopMenu((1016),"粘贴(&P)",0);
				this.cell_Report.AddPopMenu((10161),"",0);
				this.cell_Report.AddPopMenu((10162),"撤消",0);
				this.cell_Report.AddPopMenu((10163),"恢复",0);
				this.cell_Report.AddPopMenu((1018),"",1);
				this.cell_Report.AddPopMenu((1019),"插入表行(&I)",0);
				this.cell_Report.AddPopMenu((1020),"删除表行(&D)",0);
				this.cell_Report.AddPopMenu((1021),"追加表行(&A)",0);
				this.cell_Report.AddPopMenu((1022),"",0);
				this.cell_Report.AddPopMenu((1023),"行高(&H)...",0);
			}
			else if(e.section==3)
			{					///列操作
				this.cell_Report.AddPopMenu((1027),"剪切(&T)",0);
				this.cell_Report.AddPopMenu((1028),"复制(&C)",0);
				this.cell_Report.AddPopMenu((1029),"粘贴(&P)",0);
				this.cell_Report.AddPopMenu((10291),"",0);
				this.cell_Report.AddPopMenu((10292),"撤消",0);
				this.cell_Report.AddPopMenu((10293),"恢复",0);
				this.cell_Report.AddPopMenu((1031),"",1);
				this.cell_Report.AddPopMenu((1032),"插入表列(&I)",0);
				this.cell_Report.AddPopMenu((1033),"删除表列(&D)",0);
				this.cell_Report.AddPopMenu((1034),"追加表列(&A)",0);
				this.cell_Report.AddPopMenu((1035),"",0);
				this.cell_Report.AddPopMenu((1036),"列宽(&W)",0);
			}
			else if(e.section==5)
			{					///表页操作
				this.cell_Report.AddPopMenu((1040),"插入表页(&I)...",0);
				this.cell_Report.AddPopMenu((1041),"删除表页(&D)...",0);
				this.cell_Report.AddPopMenu((1042),"追加表页(&A)...",0);
				this.cell_Report.AddPopMenu((1043),"",0);
				this.cell_Report.AddPopMenu((1045),"表页排序(&S)...",0);
			}
			else if(e.section==6)
			{							///命令按纽
				// Adds one item per sheet, labelled with its sheet label; the current sheet's item
				// gets a different flag value than the others.
				int nSheets=cell_Report.GetTotalSheets();
				for(menuitem2=1;menuitem2<=nSheets;menuitem2++)
				{
					if((menuitem2-1)==cell_Report.GetCurSheet())
						this.cell_Report.AddPopMenu(1049+menuitem2,cell_Report.GetSheetLabel(menuitem2-1),8);
					else
						this.cell_Report.AddPopMenu(1049+menuitem2,cell_Report.GetSheetLabel(menuitem2-1),0);
				}
				this.TotalMenu=1049+menuitem2;
			}
		}
		/// <summary>
		/// 报表模块菜单单击事件
		/// </summary>
		private void cell_Report_MenuCommand(object sender, AxCELL50Lib._DCell2000Events_MenuCommandEvent e)
		{
			// Filled by GetSelectRange in the cases below. Each case reads its range from these
			// locals in its own order.
			int r1=0,c1=0,r2=0,c2=0;

			switch (e.itemid)
			{				///菜单都是动态的，所以要用switch来判断是哪个选项被点击
				case 1000:
					mnuEditCut_Click();
					break;
				case 1001:
					mnuEditCopy_Click();
					break;
				case 1002:
					mnuEditPaste_Click();
					break;

				// The undo items of the cell, row and column menus all share one handler.
				case 10032:		//编辑/撤消
				case 10162:		
				case 10292:	
					cell_Report.Undo();
					break;

				case 10033:		//编辑/恢复
				case 10163:
					cell_Report.Redo();
					break;

				case 1004:		break;

				case 1005:		//输入公式
					mnuFormulaInput_Click();
					break;
				case 1006:		//格式刷
					this.cell_Report.FormatPainter();
					break;
				case 1008:			//清除内容
					mnuEditClearContent_Click();
					break;
				case 1009:			//清除公式
					mnuEditClearFormula_Click();
					break;
				case 1010:		//清除全部
					mnuEditClearAll_Click();
					break;
				case 1012:		//编辑/单元格
					mnuFormatCell_Click();
					break;
				case 1013:		//编辑/超链接
					mnuEditHyperlink_Click();
					break;
				case 5001:		//合并单元格
					MergeCells();
					break;
				case 5002:		//撤销合并
					unMergeCells();
					break;
				case 1014:		//行操作
					mnuEditCut_Click();
					break;
				case 1015:		//行操作
					mnuEditCopy_Click();
					break;
				case 1016:		//行操作
					mnuEditPaste_Click();
					break;

					//插入删除行
				case 1019:		
					// Row handlers use r2 and c2 as the first and last row: with r2=3 and c2=5,
					// three rows are inserted at row 3 of the current sheet.
					cell_Report.GetSelectRange(ref r1,ref r2,ref c1,ref c2);
					cell_Report.InsertRow(r2,c2-r2+1,cell_Report.GetCurSheet());
					break;
				case 1020:
					cell_Report.GetSelectRange(ref r1,ref r2,ref c1,ref c2);
					cell_Report.DeleteRow(r2,c2-r2+1,cell_Report.GetCurSheet());
					break;
				case 1021:
					cell_Report.GetSelectRange(ref r1,ref r2,ref c1,ref c2);
					// Appending inserts the same number of rows at the index equal to the current
					// sheet's row count, which is past the last row.
					cell_Report.InsertRow(cell_Report.GetRows(cell_Report.GetCurSheet()),c2-r2+1,cell_Report.GetCurSheet());
					break;
				case 1023:		//调整行高
					mnuFormatRowHeight_Click();
					break;
				case 1024:		//行高度自动调整
					mnuFormatRowBestHeight_Click();
					break;
				case 1025:		//隐藏行
					mnuFormatRowHidden_Click();
					break;
				case 1026:		//显示行
					mnuFormatRowUnhidden_Click();
					break;

					//列操作
				case 1027:		//// 剪切
					mnuEditCut_Click();
					break;
				case 1028:		//列操作
					mnuEditCopy_Click();
					break;
				case 1029:		//列操作
					mnuEditPaste_Click();
					break;
					//插入删除列
				case 1032:		
					// Column handlers use r1 and c1 as the first and last column: with r1=2 and
					// c1=4, three columns are inserted at column 2.
					cell_Report.GetSelectRange(ref r1,ref r2,ref c1,ref c2);	
					cell_Report.InsertCol(r1,c1-r1+1,cell_Report.GetCurSheet());						
					break;
				case 1033:		
					cell_Report.GetSelectRange(ref r1,ref r2,ref c1,ref c2);
					cell_Report.DeleteCol(r1,c1-r1+1,cell_Report.GetCurSheet());							
					break;
				case 1034:	
					cell_Report.GetSelectRange(ref r1,ref r2,ref c1,ref c2);
					cell_Report.InsertCol(cell_Report.GetCols(cell_Report.GetCurSheet()),c1-r1+1,cell_Report.GetCurSheet());						
					break;
				case 1036:		//调整列宽
					mnuFormatColWidth_Click();				
					break;
				case 1037:		//隐藏列
					mnuFormatColHidden_Click();						
					break;
				case 1038:		//显示列
					mnuFormatColUnhidden_Click();						
					break;

					//表页操作
				case 1040:		//插入表页
					// Insert and delete act on one sheet at the current sheet index; append
					// inserts one at the index equal to the total sheet count.
					cell_Report.InsertSheet(cell_Report.GetCurSheet(),1);						
					break;
				case 1041:		//删除表页
					cell_Report.DeleteSheet(cell_Report.GetCurSheet(),1);		
					break;
				case 1042:		//追加表页
					cell_Report.InsertSheet(cell_Report.GetTotalSheets(),1);						
					break;
				case 1044:		//表页改名
					mnuSheetRename_Click();						
					break;
				case 1045:		//表页设置排序
					mnuSheetStyleSheetSort_Click();	
					break;
				case 1047:		//表页页面设置	
					mnuFormatSheetSize_Click();						
					break;
				case 1048:		//保存当前表页
					mnuFileSaveSheet_Click();						
					break;
				// The column menu's redo item is handled here, apart from the other redo ids.
				case 10293:					
					cell_Report.Redo();
					break;
			}
		}
		/// <summary>
		/// 剪切
		/// </summary>
		private void mnuEditCut_Click()
		{						///将单元格数据剪切到粘贴板上
			int r1=0,r2=0,c1=0,c2=0;
								///获得所选单元格区域
			cell_Report.GetSelectRange(ref r1,ref r2,ref c1,ref c2);
								///剪切
			cell_Report.CutRange(r1,r2,c1,c2);
		}
		/// <summary>
		/// 复制
		/// </summary>
		private void mnuEditCopy_Click()
		{			
			int r1=0,r2=0,c1=0,c2=0;
			cell_Report.GetSelectRange(ref r1,ref r2,ref c1,ref c2);
			cell_Report.CopyRange(r1,r2,c1,c2);
		}
		/// <summary>
		/// 粘贴
		/// </summary>
		private void mnuEditPaste_Click()
		{					///粘贴
			// Pastes at the current cell, passing column before row.
			cell_Report.Paste(cell_Report.GetCurrentCol(),cell_Report.GetCurrentRow(),0,0,0);
		}
		/// <summary>
		/// 输入公式
		/// </summary>
		private void mnuFormulaInput_Click()
		{
			cell_Report.FormulaWizard(cell_Report.GetCurrentCol(),cell_Report.GetCurrentRow());
		}
		/// <summary>
		/// 清除内容
		/// </summary>
		private void mnuEditClearContent_Click()
		{
			// Each clear handler passes the cell control a different mode value; the summaries
			// name which of content, formula or all it clears.
			cell_Report.Clear(1);
		}
		/// <summary>
		/// 清除公式
		/// </summary>
		private void mnuEditClearFormula_Click()
		{
			cell_Report.Clear(2);
		}
		/// <summary>
		/// 清除全部
		/// </summary>
		private void mnuEditClearAll_Click()
		{
			cell_Report.Clear(32);
		}
		/// <summary>
		/// 单元格格式
		/// </summary>
		private void mnuFormatCell_Click()
		{
			cell_Report.CellPropertyDlg();
		}
		/// <summary>
		/// 超链接
		/// </summary>
		private void mnuEditHyperlink_Click()
		{
			cell_Report.HyperlinkDlg();
		}
		/// <summary>
		/// 合并单元格
		/// </summary>
		private void MergeCells()
		{
			int r1=0,r2=0,c1=0,c2=0;
			cell_Report.GetSelectRange(ref r1,ref r2,ref c1,ref c2);
			cell_Report.MergeCells(r1,r2,c1,c2);
		}
		/// <summary>
		/// 撤销合并
		/// </summary>
		private void unMergeCells()
		{
			int r1=0,r2=0,c1=0,c2=0;
			cell_Report.GetSelectRange(ref r1,ref r2,ref c1,ref c2);
			// Unmerges the selected range, using the same argument order as MergeCells.
			cell_Report.UnmergeCells(r1,r2,c1,c2);
		}
		/// <summary>
		/// 显示行
		/// </summary>
		private void mnuFormatRowUnhidden_Click()
		{
			int r1=0,r2=0,c1=0,c2=0;
			cell_Report.GetSelectRange(ref r1,ref r2,ref c1,ref c2);
			// Like the other row handlers, r2 and c2 are passed as the row span.
			cell_Report.SetRowUnhidden(r2,c2);
		}
		/// <summary>
		/// 隐藏行
		/// </summary>
		private void mnuFormatRowHidden_Click()
		{
			int r1=0,r2=0,c1=0,c2=0;
			cell_Report.GetSelectRange(ref r1,ref r2,ref c1,ref c2);
			cell_Report.SetRowHidden(r2,c2);
		}
		/// <summary>
		/// 最合适的行高
		/// </summary>
		private void mnuFormatRowBestHeight_Click()
		{
			int r1=0,r2=0,c1=0,c2=0;
			int iRowBestHeight=0;
			int curSheet=0;
			curSheet=cell_Report.GetCurSheet();
			cell_Report.GetSelectRange(ref r1,ref r2,ref c1,ref c2);

			// Walks every row in the selected span and applies each nonzero best height;
			// Invalidate then redraws the control so the new heights show.
			for(int row=r2;row<=c2;row++)
			{
				iRowBestHeight=cell_Report.GetRowBestHeight(row);
				if(iRowBestHeight!=0)
					cell_Report.SetRowHeight(1,iRowBestHeight,row,curSheet);
			}
			cell_Report.Invalidate();
		}
		/// <summary>
		/// 调整行高
		/// </summary>
		private void mnuFormatRowHeight_Click()
		{
			return;
		}
		/// <summary>
		/// 调整列宽
		/// </summary>
		private void mnuFormatColWidth_Click()
		{
			return;
		}
		/// <summary>
		/// 显示列
		/// </summary>
		private void mnuFormatColUnhidden_Click()
		{
			int r1=0,r2=0,c1=0,c2=0;
			cell_Report.GetSelectRange(ref r1,ref r2,ref c1,ref c2);
			// Like the other column handlers, r1 and c1 are passed as the column span.
			cell_Report.SetColUnhidden(r1,c1);

		}
		/// <summary>
		/// 表页改名
		/// </summary>
		private void mnuSheetRename_Click()
		{
			return;
		}
		/// <summary>
		/// 表页设置排序
		/// </summary>
		private void mnuSheetStyleSheetSort_Click()
		{
			cell_Report.SortStyleSheetDlg();
		}
		/// <summary>
		/// 表页页面设置
		/// </summary>
		private void mnuFormatSheetSize_Click()
		{
			return;
		}
		/// <summary>
		/// 隐藏列
		/// </summary>
		private void mnuFormatColHidden_Click()
		{
			int r1=0,r2=0,c1=0,c2=0;
			cell_Report.GetSelectRange(ref r1,ref r2,ref c1,ref c2);
			cell_Report.SetColHidden(r1,c1);
			return;
		}
		/// <summary>
		/// 保存当前表页
		/// </summary>
		private void mnuFileSaveSheet_Click()
		{
			cell_Report.SaveSheet(cell_Report.GetCurSheet(),"");
		}
		/// <summary>
		/// 模板点击
		/// </summary>
		private void COMM_REPORTMODULE_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			// Opens the template dialog modally for the current module, giving it the command
			// holder.
			Business.PageControls.Report.cell.frmcellModel cellModel=new Business.PageControls.Report.cell.frmcellModel();
			cellModel._theModule = ItemForm.m_PrjModule;
			cellModel.m_Holder=this.m_ItemForm.c1CmdHolderItem;
			cellModel.ShowDialog();
		}
		/// <summary>
		/// 打印预览
		/// </summary>
		private void COMM_REPORTPREVIEW_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			// The page is disabled while the preview of the current sheet runs, so tree clicks
			// cannot load another report during it.
			this.Enabled=false;
			this.cell_Report.PrintPreview(1,cell_Report.GetCurSheet());
			this.Enabled=true;
		}
		/// <summary>
		/// 重载报表
		/// </summary>
		private void COMM_REPORTREBUILD_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			// Forces a rebuild of m_NowReport from its template. If no report has been chosen yet,
			// the null access happens inside LoadReport's try block, so it returns false and the
			// failure message is shown.
			if(!LoadReport(m_NowReport,true))
				Resource.ShowMessage("REPORT_FAILED");
		}
		/// <summary>
		/// 保存报表
		/// </summary>
		private void COMM_REPORTSAVE_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			object rptObj=null;
			if (m_NowReport == null)
				return;
			// Writes the sheet into a buffer and passes it to the report as a byte array;
			// LoadReport reads this saved buffer back when it is not forced to rebuild.
			int iret=cell_Report.SaveToBuffer(ref rptObj);
			if (iret <= 0)
			{
				System.Windows.Forms.MessageBox.Show("保存报表失败！","警告！");
				return;
			}
			m_NowReport.SaveReport((byte[])rptObj);
		}
		private void COMM_REPORTSELECTION_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			try
			{
				// The prompt appears only when the report needs and accepts a format setting; OK
				// then rebuilds the report so the new options apply.
				if(m_NowReport != null && m_NowReport.NeedSetFormat && m_NowReport.SetReportFormat())
				{
					DialogResult result = MessageBox.Show("是否重新设置报表选项？","提示！",MessageBoxButtons.OKCancel);
					if(result == DialogResult.OK)
						LoadReport(m_NowReport, true);
				}
			}
				//强制重新加载报表；
			catch(Exception)
			{
				// Any exception from setting the format or reloading ends in one forced rebuild of
				// the same report.
				this.LoadReport(m_NowReport, true);
			}
		}
		private void COMM_REPORTSETPAGE_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			cell_Report.PrintPageSetup();
			return;
		}
		private void COMM_RPORTOUTPUT_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			SaveFileDialog m_objFileDlg=new SaveFileDialog();
			m_objFileDlg.DefaultExt="cll";
			m_objFileDlg.Filter="Excel文件|*.xls";

			// Nothing is written if the dialog is cancelled; otherwise the sheet is exported as an
			// Excel file to the chosen path and closefile is called on the control.
			if(m_objFileDlg.ShowDialog()==DialogResult.OK)
			{   
				cell_Report.ExportExcelFile(m_objFileDlg.FileName);
				cell_Report.closefile();
			}
		}
		#endregion

		///	r:			报表文件的内部数据结构(Report.Report)
		/// mustRecreate:	是否强制读取模板文件并重建报表
		///返回值：
		///			=true	成功
		///			=false	失败
		private bool LoadReport(ReportBase r, bool mustRecreate)
		{
			#region 先按文件中的描述读取报表
			// Without a forced rebuild, the report's saved buffer is tried first. A missing buffer
			// or a ReadFromBuffer result of zero or less switches to rebuilding.
			if (!mustRecreate)
			{
				byte[] rptObj = r.OpenReport();
				if (rptObj != null)
					mustRecreate = (cell_Report.ReadFromBuffer(rptObj) <= 0);
				else
					mustRecreate = true;
			}
			#endregion
			//恢复成功，返回
			if (!mustRecreate)
			{
				// A successful read from the buffer skips the template entirely.
				m_NowReport = r;
				return true;
			}

			#region 如果文件中的描述不能读取
			// funcresult starts true. If OpenFile or a later step throws, it is set to false and
			// the method returns false.
			bool funcresult = true;
			int startSheetNo = 0;
			int endSheetNo = -1;
			try
			{
				this.Enabled=false;
				Cursor.Current = Cursors.WaitCursor;
				// A negative OpenFile result means failure. Otherwise every sheet of the template,
				// 0 to GetTotalSheets()-1, is handed to the report to write its data, and that
				// result becomes the return value.
				funcresult = (cell_Report.OpenFile(r.TempletFileFullName, "") >= 0);
				if (funcresult)
				{
					endSheetNo = cell_Report.GetTotalSheets() - 1;
					funcresult = r.WriteWorkSheet(cell_Report, startSheetNo, endSheetNo);
				}

				// 关闭文件
                cell_Report.closefile();
				// After closing, the view is reset to the first sheet and its top row, whatever
				// the template left selected.
				cell_Report.SetCurSheet(0);
				cell_Report.SetTopRow(0);
			}
			catch
			{
				funcresult = false;
			}
			finally
			{
				// This runs in finally so the control is enabled again and the cursor restored,
				// even after an exception caught above.
				this.Enabled=true;
				Cursor.Current = Cursors.Default;
			}

			// Set whether or not the rebuild worked, so the rebuild and save commands act on this
			// report next.
			m_NowReport = r;
			return funcresult;
			#endregion
		}

		/// <summary>
		/// Moving onto a report row loads it, using the saved buffer when possible. Header rows and
		/// category rows (null UserData) are ignored.
		/// </summary>
		private void m_ReportSort_RowColChange(object sender, EventArgs e)
		{
			int nRow = m_ReportSort.Row;
			int nCol = m_ReportSort.Col;
			// error if it's not grid row
			if (nRow < m_ReportSort.Rows.Fixed ||
				nRow > m_ReportSort.Rows.Count) return;

			if(m_ReportSort.Rows[nRow].UserData==null)
				return;

			ReportBase r = (ReportBase)m_ReportSort.Rows[nRow].UserData;
			if(!LoadReport(r,false))
				Resource.ShowMessage("REPORT_FAILED");
		}

		/// <summary>
		/// Double-clicking a report row always rebuilds it from its template, dropping any saved
		/// buffer; a failure shows the same message as a plain selection.
		/// </summary>
		private void m_ReportSort_DoubleClick(object sender, EventArgs e)
		{
			int nRow = m_ReportSort.Row;
			int nCol = m_ReportSort.Col;
			// error if it's not grid row
			if (nRow < m_ReportSort.Rows.Fixed ||
				nRow > m_ReportSort.Rows.Count) return;

			if(m_ReportSort.Rows[nRow].UserData==null)
				return;

			ReportBase r = (ReportBase)m_ReportSort.Rows[nRow].UserData;
			if(!LoadReport(r,true))
				Resource.ShowMessage("REPORT_FAILED");
		}
	}
}
