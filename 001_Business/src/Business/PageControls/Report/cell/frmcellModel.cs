/*
 * A maximized window for managing report templates. The left side shows the templates grouped by
 * category in a tree grid, with a memo box below it. The right side hosts a Cell spreadsheet
 * control with a toolbar above it. On load the form reads the report list for the assigned module
 * from the Reports folder under the startup path, builds the tree, and wires up grid selection and
 * the Cell control's popup-menu events. Selecting a report row stores that report in rp, opens its
 * template and shows a companion text file in the memo; the Save and Restore toolbar commands then
 * act on rp.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using Business.DataAccess.PrjReport.ReportClass;
using WaterCost.Ixtator;
using System.IO;

namespace Business.PageControls.Report.cell
{
	public class frmcellModel : BaseForm
	{
		/// <summary>
		/// Spreadsheet control that edits the selected template; its initial ActiveX state is
		/// restored from the form's resources in InitializeComponent.
		/// </summary>
		private AxCELL50Lib.AxCell m_Cell;
		private System.Windows.Forms.TextBox txt_Memo;
		/// <summary>
		/// Tree grid of report categories and reports; report rows carry their ReportBase in
		/// UserData, while category rows leave it null.
		/// </summary>
		public WaterCost.Ixtator.BaseGrid m_Flex1;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Splitter splitter2;
		private System.Windows.Forms.Panel pnlcell;
		private System.Windows.Forms.Splitter splitter3;
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

        private System.Windows.Forms.Splitter splitter1;
		/// <summary>
		/// Module passed to ReportUtility.GetReportList during Load, so it has to be assigned
		/// before the form is shown.
		/// </summary>
		public PrjModule _theModule;
		/// <summary>
		/// Command holder that toolbar() registers its five commands with; Load dereferences it, so
		/// the caller must assign it before the form loads.
		/// </summary>
		public C1.Win.C1Command.C1CommandHolder m_Holder;

		public frmcellModel()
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
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(frmcellModel));
            this.txt_Memo = new System.Windows.Forms.TextBox();
            this.m_Cell = new AxCELL50Lib.AxCell();
            this.m_Flex1 = new WaterCost.Ixtator.BaseGrid();
            this.panel1 = new System.Windows.Forms.Panel();
            this.splitter3 = new System.Windows.Forms.Splitter();
            this.splitter2 = new System.Windows.Forms.Splitter();
            this.pnlcell = new System.Windows.Forms.Panel();
            this.splitter1 = new System.Windows.Forms.Splitter();
            ((System.ComponentModel.ISupportInitialize)(this.m_Cell)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_Flex1)).BeginInit();
            this.panel1.SuspendLayout();
            this.pnlcell.SuspendLayout();
            this.SuspendLayout();
            // 
            // txt_Memo
            // 
            this.txt_Memo.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txt_Memo.Location = new System.Drawing.Point(0, 211);
            this.txt_Memo.Multiline = true;
            this.txt_Memo.Name = "txt_Memo";
            this.txt_Memo.Size = new System.Drawing.Size(272, 203);
            this.txt_Memo.TabIndex = 8;
            this.txt_Memo.Text = "";
            // 
            // m_Cell
            // 
            this.m_Cell.ContainingControl = this;
            this.m_Cell.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Cell.Enabled = true;
            this.m_Cell.Location = new System.Drawing.Point(0, 0);
            this.m_Cell.Name = "m_Cell";
            this.m_Cell.OcxState = ((System.Windows.Forms.AxHost.State)(resources.GetObject("m_Cell.OcxState")));
            this.m_Cell.Size = new System.Drawing.Size(285, 414);
            this.m_Cell.TabIndex = 2;
            // 
            // m_Flex1
            // 
            this.m_Flex1.AutoResize = false;
            this.m_Flex1.ColumnInfo = "10,1,0,0,0,0,Columns:0{Width:16;AllowResizing:False;}\t";
            this.m_Flex1.Dock = System.Windows.Forms.DockStyle.Top;
            this.m_Flex1.ExtendLastCol = true;
            this.m_Flex1.GridCaption = "";
            this.m_Flex1.GridName = "";
            this.m_Flex1.Location = new System.Drawing.Point(0, 0);
            this.m_Flex1.Name = "m_Flex1";
            this.m_Flex1.ParentGrid = null;
            this.m_Flex1.PrimaryKeyName = "";
            this.m_Flex1.Rows.DefaultSize = 18;
            this.m_Flex1.Size = new System.Drawing.Size(272, 208);
            this.m_Flex1.TabIndex = 0;
            this.m_Flex1.UIElement = null;
            this.m_Flex1.UserData = null;
            this.m_Flex1.UserData2 = null;
            this.m_Flex1.UserData3 = null;
            this.m_Flex1.UserData4 = null;
            // 
            // panel1
            // 
            this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                 this.txt_Memo,
                                                                                 this.splitter3,
                                                                                 this.m_Flex1});
            this.panel1.Dock = System.Windows.Forms.DockStyle.Left;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(272, 414);
            this.panel1.TabIndex = 9;
            // 
            // splitter3
            // 
            this.splitter3.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter3.Location = new System.Drawing.Point(0, 208);
            this.splitter3.Name = "splitter3";
            this.splitter3.Size = new System.Drawing.Size(272, 3);
            this.splitter3.TabIndex = 9;
            this.splitter3.TabStop = false;
            // 
            // splitter2
            // 
            this.splitter2.Location = new System.Drawing.Point(0, 0);
            this.splitter2.Name = "splitter2";
            this.splitter2.TabIndex = 0;
            this.splitter2.TabStop = false;
            // 
            // pnlcell
            // 
            this.pnlcell.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                  this.m_Cell});
            this.pnlcell.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlcell.Location = new System.Drawing.Point(275, 0);
            this.pnlcell.Name = "pnlcell";
            this.pnlcell.Size = new System.Drawing.Size(285, 414);
            this.pnlcell.TabIndex = 11;
            // 
            // splitter1
            // 
            this.splitter1.Location = new System.Drawing.Point(272, 0);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(3, 414);
            this.splitter1.TabIndex = 12;
            this.splitter1.TabStop = false;
            // 
            // frmcellModel
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(560, 414);
            this.Controls.Add(this.pnlcell);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.panel1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmcellModel";
            this.Text = "模板管理";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.Load += new System.EventHandler(this.frmcellModel_Load);
            ((System.ComponentModel.ISupportInitialize)(this.m_Cell)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_Flex1)).EndInit();
            this.panel1.ResumeLayout(false);
            this.pnlcell.ResumeLayout(false);
            this.ResumeLayout(false);

        }
		#endregion

		private int GetSortIndex(string sort)
		{
			int index = 0;
			while(index>0 && this.m_Flex1.Rows[index].UserData == null)
			{
				index = this.m_Flex1.FindRow(sort,index,1,true,true,false);
			}

			return index;

		}
		/// <summary>
		/// Builds the category tree, attaches the toolbar and registers event handlers; the wait
		/// cursor covers the file scan and tree construction.
		/// </summary>
		private void frmcellModel_Load(object sender, System.EventArgs e)
		{
			Cursor.Current = Cursors.WaitCursor;
			C1.Win.C1Command.C1ToolBar toolbar1 = toolbar();
			// The toolbar is added to the same panel as the Cell control, docked to its top edge.
			this.pnlcell.Controls.Add(toolbar1);

			// Logs the Cell control in before any template is opened or saved through it.
			m_Cell.Login("CELL_LICENSE_USER", "CELL_LICENSE_SERIAL", "CELL_LICENSE_KEY");

			// Publishes this grid as the shared active grid on BaseGrid; column 0 is the narrow
			// fixed column and column 1 holds the tree text under the caption header.
			BaseGrid.ActiveGrid = this.m_Flex1;
			this.m_Flex1.Cols.Count =2;
			this.m_Flex1.Rows.Count = 1;
			this.m_Flex1.Rows[0].IsNode = true;
			this.m_Flex1.ShowCursor = false;
			this.m_Flex1.AllowSorting=C1.Win.C1FlexGrid.AllowSortingEnum.None;
			this.m_Flex1[0,1] = "报表类型";
			this.m_Flex1.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
			this.m_Flex1.AllowEditing = false;
			this.m_Flex1.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None;
			this.m_Flex1.Cols[0].Width = 20;

			ReportCollection reportList = ReportUtility.GetReportList(Application.StartupPath+"\\Reports",this._theModule);
			

			System.Collections.Specialized.StringCollection sortcoll = new System.Collections.Specialized.StringCollection();
			Hashtable rootlist = new Hashtable();
			
			// Row 0 stays as the only fixed header row, and the tree outline is drawn in column 1,
			// the first non-fixed column.
			this.m_Flex1.Rows.Fixed = 1;
			this.m_Flex1.Tree.Column = 1;
			
			// First pass: adds one level-0 node per distinct ReportSortName, in order of first
			// appearance, and records that row in rootlist keyed by the name. For reports A(sort
			// X), B(sort Y), C(sort X), it creates rows X and Y only.
			for(int i=0;i<reportList.Count;i++)
			{
				if(!sortcoll.Contains(reportList[i].ReportSortName))
				{
					sortcoll.Add(reportList[i].ReportSortName);

					C1.Win.C1FlexGrid.Row row = this.m_Flex1.Rows.Add();
					row[this.m_Flex1.Cols.Fixed] = reportList[i].ReportSortName;
					row.IsNode = true;
					row.Node.Level = 0;
					rootlist[reportList[i].ReportSortName]=row;
				}
			}
	
			// Second pass: appends each report as the last child of its category's node, so the
			// example above ends up as X, A, C, Y, B. Storing the ReportBase in UserData is what
			// lets the selection handler tell report rows from category rows.
			for(int i=0;i<reportList.Count;i++)
			{

				int nextrow = GetSortIndex(reportList[i].ReportSortName);

				C1.Win.C1FlexGrid.Row row = ((C1.Win.C1FlexGrid.Row)rootlist[reportList[i].ReportSortName]).Node.AddNode(C1.Win.C1FlexGrid.NodeTypeEnum.LastChild,null).Row;
				row.UserData = reportList[i];
				row[this.m_Flex1.Cols.Fixed] = reportList[i].ToString();
			}
			// Handlers are attached only after the tree is built, so filling the grid never opens
			// a template.
			this.m_Flex1.AfterRowColChange+=new C1.Win.C1FlexGrid.RangeEventHandler(m_Flex1_AfterRowColChange);

			m_Cell.MenuStart+=new AxCELL50Lib._DCell2000Events_MenuStartEventHandler(m_Cell_MenuStart);
			this.m_Cell.MenuCommand+=new AxCELL50Lib._DCell2000Events_MenuCommandEventHandler(m_Cell_MenuCommand);
			Cursor.Current = Cursors.Default;

		}
		/// <summary>
		/// Creates five commands (save, preview, page setup, restore all, exit), registers them in
		/// m_Holder and links them to a new toolbar in the order save, page setup, preview,
		/// restore, exit. A delimiter is placed on the page-setup link.
		/// </summary>
		private C1.Win.C1Command.C1ToolBar toolbar()
		{
			C1.Win.C1Command.C1Command c1Command1 = new C1.Win.C1Command.C1Command();
			C1.Win.C1Command.C1Command c1Command2 = new C1.Win.C1Command.C1Command();
			C1.Win.C1Command.C1Command c1Command3 = new C1.Win.C1Command.C1Command();
			C1.Win.C1Command.C1Command c1Command4 = new C1.Win.C1Command.C1Command();
			C1.Win.C1Command.C1Command c1Command5 = new C1.Win.C1Command.C1Command();

			this.m_Holder.Commands.Add(c1Command1);
			this.m_Holder.Commands.Add(c1Command2);
			this.m_Holder.Commands.Add(c1Command3);
			this.m_Holder.Commands.Add(c1Command4);
			this.m_Holder.Commands.Add(c1Command5);

			c1Command1.Text = "保存";
			c1Command1.Image = UI.UIResource.ImageList.Images[UI.UIResourceIndex.Save];
			c1Command1.ToolTipText = "保存报表";
			c1Command3.Text = "页面设置";
			c1Command3.Image = UI.UIResource.ImageList.Images[UI.UIResourceIndex.PageSetup];
			c1Command3.ToolTipText = "设置打印页面";
			c1Command2.Text = "预览";
			c1Command2.Image = UI.UIResource.ImageList.Images[UI.UIResourceIndex.Preview];
			c1Command2.ToolTipText = "打印及打印预览";
			c1Command4.Text = "全部恢复";
			c1Command4.Image = UI.UIResource.ImageList.Images[UI.UIResourceIndex.Assort];
			c1Command5.Text = "退出";
			c1Command5.Image = UI.UIResource.ImageList.Images[UI.UIResourceIndex.Exit];

			C1.Win.C1Command.C1ToolBar c1ToolBar1 = new C1.Win.C1Command.C1ToolBar();
			c1ToolBar1.Dock = System.Windows.Forms.DockStyle.Top;
			c1ToolBar1.Movable = false;
			c1ToolBar1.Size = new System.Drawing.Size(174, 24);
			C1.Win.C1Command.C1CommandLink c1CommandLink1 = new C1.Win.C1Command.C1CommandLink();
			c1CommandLink1 = new C1.Win.C1Command.C1CommandLink(c1Command1);
			c1CommandLink1.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image|C1.Win.C1Command.ButtonLookFlags.Text;
			c1ToolBar1.CommandLinks.Add(c1CommandLink1);
			c1CommandLink1 = new C1.Win.C1Command.C1CommandLink(c1Command3);
			c1CommandLink1.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image|C1.Win.C1Command.ButtonLookFlags.Text;
			c1CommandLink1.Delimiter = true;
			c1ToolBar1.CommandLinks.Add(c1CommandLink1);
			c1CommandLink1 = new C1.Win.C1Command.C1CommandLink(c1Command2);
			c1CommandLink1.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image|C1.Win.C1Command.ButtonLookFlags.Text;
			c1ToolBar1.CommandLinks.Add(c1CommandLink1);
			c1CommandLink1 = new C1.Win.C1Command.C1CommandLink(c1Command4);
			c1CommandLink1.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image|C1.Win.C1Command.ButtonLookFlags.Text;
			c1ToolBar1.CommandLinks.Add(c1CommandLink1);
			c1CommandLink1 = new C1.Win.C1Command.C1CommandLink(c1Command5);
			c1CommandLink1.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image|C1.Win.C1Command.ButtonLookFlags.Text;
			c1ToolBar1.CommandLinks.Add(c1CommandLink1);

			// Click handlers are bound per command object, so the order of links on the toolbar
			// does not affect which handler runs.
			c1Command1.Click += new C1.Win.C1Command.ClickEventHandler(COMM_SAVE_Click);
			c1Command5.Click += new C1.Win.C1Command.ClickEventHandler(COMM_EXIT_Click);
			c1Command2.Click += new C1.Win.C1Command.ClickEventHandler(COMM_PRINTPVIEW_Click);
			c1Command3.Click += new C1.Win.C1Command.ClickEventHandler(COMM_PAGESETUP_Click);
			c1Command4.Click += new C1.Win.C1Command.ClickEventHandler(COMM_RESTOREFILE_Click);

			return c1ToolBar1;

		}
		/// <summary>
		/// Report currently selected in the grid; it stays null until a report row is chosen, and
		/// Save and Restore do nothing while it is null.
		/// </summary>
		private ReportBase rp=null;
		private void COMM_SAVE_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			if(rp == null) return;
			// Writes the Cell contents back over the selected report's template file.
			m_Cell.SaveFile(rp.TempletFileFullName,0);
			m_Cell.closefile();
		}
		private void COMM_EXIT_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			this.Close();
		}
		private void COMM_PRINTPVIEW_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			// The form is disabled while PrintPreview runs, so it cannot be used until the preview
			// call returns, and is then re-enabled.
			this.Enabled = false;
			m_Cell.PrintPreview(1,m_Cell.GetCurSheet());
			this.Enabled = true;
		}
		private void COMM_PAGESETUP_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			m_Cell.PrintPageSetup();
		}
		/// <summary>
		/// After OK confirmation, opens the copy stored next to the template under the same path
		/// plus "b" and saves it over the template path. For a template at t.abc, that means
		/// reading t.abcb and writing t.abc.
		/// </summary>
		private void COMM_RESTOREFILE_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			if(rp == null) return;

			if(DialogResult.OK == System.Windows.Forms.MessageBox.Show("是否恢复原始报表模板？","提示",
				MessageBoxButtons.OKCancel,MessageBoxIcon.Information))
			{
				m_Cell.OpenFile(rp.TempletFileFullName + "b","");
				m_Cell.SaveFile(rp.TempletFileFullName,0);
			}
		}
		/// <summary>
		/// Runs on every row or column change; it returns early for header rows and category rows,
		/// and otherwise opens the selected report's template and loads its memo.
		/// </summary>
		private void m_Flex1_AfterRowColChange(object sender, C1.Win.C1FlexGrid.RangeEventArgs e)
		{
			int irow = m_Flex1.Row;
			int icol = m_Flex1.Col;

			if(irow<m_Flex1.Rows.Fixed || irow>m_Flex1.Rows.Count)return;
			if(m_Flex1.Rows[irow].UserData == null)return;
	
			ReportBase rp = (ReportBase)m_Flex1.Rows[irow].UserData;
			this.rp = rp;
			m_Cell.OpenFile(rp.TempletFileFullName,"");
			m_Cell.closefile();

			this.txt_Memo.Text = "";

			// The memo file name replaces the last three characters of the template path with
			// "txt", so t.abc becomes t.txt. If that file does not exist, the memo stays empty.
			string txtfile = rp.TempletFileFullName.Substring(0,rp.TempletFileFullName.Length-3) + "txt";
			if(File.Exists(txtfile))
			{
				StreamReader sr = File.OpenText(txtfile);
				// Reads the file line by line and appends each line followed by
				// Environment.NewLine, so the memo always ends with a line break.
				while(sr.Peek()>=0)
				{
					this.txt_Memo.Text += sr.ReadLine() + Environment.NewLine;
				}
				sr.Close();
			}
			
		}

		/// <summary>
		/// Set when the sheet-list menu is built, to 1049 plus the loop's final i, which is one
		/// more than the last sheet item id; with 3 sheets that is 1053.
		/// </summary>
		public int TotalMenu=0;
		/// <summary>
		/// Builds the popup menu for the area reported in e.section: 1 for cells, 2 for rows, 3 for
		/// columns, 5 for sheet commands, 6 for the sheet list. Each section uses its own id range,
		/// and MenuCommand dispatches on those ids.
		/// </summary>
		private void m_Cell_MenuStart(object sender, AxCELL50Lib._DCell2000Events_MenuStartEvent e)
		{
			int i;
			if(e.section == 1)
			{
				m_Cell.AddPopMenu(1000,"剪切(&T)", 0);
				m_Cell.AddPopMenu(1001,"复制(&C)", 0);
				m_Cell.AddPopMenu(1002,"粘贴(&P)", 0);
				m_Cell.AddPopMenu(10031,"", 0);
				m_Cell.AddPopMenu(10032,"撤消", 0);
				m_Cell.AddPopMenu(10033,"恢复", 0);
				m_Cell.AddPopMenu(1004,"", 0);
				m_Cell.AddPopMenu(5001,"合并", 0);
				m_Cell.AddPopMenu(5002,"撤销合并", 0);
				m_Cell.AddPopMenu(1004,"", 0);

				m_Cell.AddPopMenu(1005,"输入公式(&I)", 0);
				m_Cell.AddPopMenu(1006,"格式刷(&M)", 0);
				m_Cell.AddPopMenu(1007,"", 0);
				m_Cell.AddPopMenu(1008,"清除内容(&C) ", 0);
				m_Cell.AddPopMenu(1009,"清除公式(&L)", 0);
				m_Cell.AddPopMenu(1010,"清除全部(&A)", 0);
				m_Cell.AddPopMenu(1011,"", 0);
				m_Cell.AddPopMenu(1012,"单元格格式(&C)...", 0);
			}
			else if(e.section == 2)
			{
				m_Cell.AddPopMenu(1014,"剪切(&T)",0);
				m_Cell.AddPopMenu(1015,"复制(&C)", 0);
				m_Cell.AddPopMenu(1016,"粘贴(&P)", 0);
				m_Cell.AddPopMenu(10161,"", 0);
				m_Cell.AddPopMenu(10162,"撤消", 0);
				m_Cell.AddPopMenu(10163,"恢复", 0);
				m_Cell.AddPopMenu(1018,"", 1);
				m_Cell.AddPopMenu(1019,"插入表行(&I)", 0);
				m_Cell.AddPopMenu(1020,"删除表行(&D)",0);
				m_Cell.AddPopMenu(1021,"追加表行(&A)",0);
				m_Cell.AddPopMenu(1022,"",0);
				m_Cell.AddPopMenu(1023,"行高(&H)...", 0);
			}
			else if(e.section == 3)
			{
				m_Cell.AddPopMenu(1027,"剪切(&T)", 0);
				m_Cell.AddPopMenu(1028,"复制(&C)", 0);
				m_Cell.AddPopMenu(1029,"粘贴(&P)", 0);
				m_Cell.AddPopMenu(10291,"",0);
				m_Cell.AddPopMenu(10292,"撤消", 0);
				m_Cell.AddPopMenu(10293,"恢复", 0);
				m_Cell.AddPopMenu(1031,"", 1);
				m_Cell.AddPopMenu(1032,"插入表列(&I)", 0);
				m_Cell.AddPopMenu(1033,"删除表列(&D)",0);
				m_Cell.AddPopMenu(1034,"追加表列(&A)",0);
				m_Cell.AddPopMenu(1035,"", 0);
				m_Cell.AddPopMenu(1036,"列宽(&W)", 0);
			}
			else if(e.section == 5)
			{
				m_Cell.AddPopMenu(1040,"插入表页(&I)...", 0);
				m_Cell.AddPopMenu(1041,"删除表页(&D)...", 0);
				m_Cell.AddPopMenu(1042,"追加表页(&A)...",0);
				m_Cell.AddPopMenu(1043,"", 0);
				m_Cell.AddPopMenu(1045,"表页排序(&S)...", 0);
			}
			else if(e.section == 6)
			{
				int total = m_Cell.GetTotalSheets();

				// Sheet indexes are zero-based while item ids start at 1050, so sheet n gets id
				// 1050+n; the current sheet's entry gets the check-mark flag.
				for(i=1; i<total+1;i++)
				{
					if(i-1 == m_Cell.GetCurSheet())
						m_Cell.AddPopMenu(1049+i, m_Cell.GetSheetLabel(i-1), 8);//对勾标记
					else
						m_Cell.AddPopMenu(1049+i, m_Cell.GetSheetLabel(i-1), 0);
				}

				TotalMenu	= i+1049;
			}
		}
		/// <summary>
		/// Maps a clicked popup item id to its action. Cut, copy, paste, undo and redo appear in
		/// several sections under different ids, and the case labels group those ids onto the same
		/// action.
		/// </summary>
		private void m_Cell_MenuCommand(object sender, AxCELL50Lib._DCell2000Events_MenuCommandEvent e)
		{
			int i;
			i = e.itemid;
			switch (i)
			{
				case 1000://剪切
					mnuEditCut_Click();
					break;
				case 1001://复制
					mnuEditCopy_Click();
					break;
				case 1002://粘贴
					mnuEditPaste_Click();
					break;
				case 10032://撤消
				case 10162:
				case 10292:
					m_Cell.Undo();
					break;
				case 10033://重做
				case 10163:
				case 10293:
					m_Cell.Redo();
					break;
				case 1005://公式向导
					mnuFormulaInput_Click();
					break;
				case 1006://格式刷
					m_Cell.FormatPainter();
					break;
				case 1008: //清除表格中的数据
					mnuEditClearContent_Click();
					break;
				case 1009: //清除公式
					mnuEditClearFormula_Click();
					break;
				case 1010: //清除数据、公式、格式的所有信息，
					mnuEditClearAll_Click();
					break;
				case 1012: //格式化单元格
					mnuFormatCell_Click();
					break;
				case 1013: //超链接
					mnuEditHyperlink_Click();
					break;

				case 5001: 
					MergeCells();
					break;
				case 5002:
					unMergeCells();
					break;
				case 1014://剪切
					mnuEditCut_Click();
					break;
				case 1015://复制
					mnuEditCopy_Click();
					break;
				case 1016://粘贴
					mnuEditPaste_Click();
					break;
				case 1019://插入行
					int headrow=0, headcol=0, endrow=0, endcol=0;
					m_Cell.GetSelectRange(ref headrow, ref headcol, ref endrow, ref endcol);
					m_Cell.InsertRow(headcol, endcol - headcol + 1, m_Cell.GetCurSheet());
					break;
				case 1020://行删除
					headrow=0; headcol=0; endrow=0; endcol=0;
					m_Cell.GetSelectRange(ref headrow, ref headcol, ref endrow, ref endcol);
					m_Cell.DeleteRow(headcol, endcol - headcol + 1, m_Cell.GetCurSheet());
					break;
				case 1021://追加行
					headrow=0; headcol=0; endrow=0; endcol=0;
					m_Cell.GetSelectRange(ref headrow, ref headcol, ref endrow, ref endcol);
					m_Cell.InsertRow(m_Cell.GetRows(m_Cell.GetCurSheet()), endcol - headcol + 1, m_Cell.GetCurSheet());
					break;
				case 1023://设置行高
					mnuFormatRowHeight_Click();
					break;
				case 1024://行高自动匹配
					mnuFormatRowBestHeight_Click();
					break;
				case 1025://隐藏行
					mnuFormatRowHidden_Click();
					break;
				case 1026://显示行
					mnuFormatRowUnhidden_Click();
					break;

				case 1027://剪切
					mnuEditCut_Click();
					break;
				case 1028://复制
					mnuEditCopy_Click();
					break;
				case 1029://粘贴
					mnuEditPaste_Click();
					break;
				case 1032://列插入
					headrow=0; headcol=0; endrow=0; endcol=0;
					m_Cell.GetSelectRange(ref headrow, ref headcol, ref endrow, ref endcol);
					m_Cell.InsertCol(headrow, endrow - headrow + 1, m_Cell.GetCurSheet());
					break;
				case 1033://列删除
					headrow=0; headcol=0; endrow=0; endcol=0;
					m_Cell.GetSelectRange(ref headrow, ref headcol, ref endrow, ref endcol);
					m_Cell.DeleteCol(headrow, endrow - headrow + 1, m_Cell.GetCurSheet());
					break;
				case 1034://列追加
					headrow=0; headcol=0; endrow=0; endcol=0;
					m_Cell.GetSelectRange(ref headrow, ref headcol, ref endrow, ref endcol);
					m_Cell.InsertCol(m_Cell.GetCols(m_Cell.GetCurSheet()), endrow - headrow + 1, m_Cell.GetCurSheet());
					break;
				case 1036://列宽
					mnuFormatColWidth_Click();
					break;
				case 1037://隐藏列
					mnuFormatColHidden_Click();
					break;
				case 1038://显示列
					mnuFormatColUnhidden_Click();
					break;

				case 1040://表页插入
					// Insert adds one sheet at the current sheet index; append passes
					// GetTotalSheets() as the index, so with sheets 0 to 2 the new sheet goes in
					// at 3.
					m_Cell.InsertSheet(m_Cell.GetCurSheet(), 1);
					break;
				case 1041://表页删除
					m_Cell.DeleteSheet(m_Cell.GetCurSheet(), 1);
					break;
				case 1042://表页追加
					m_Cell.InsertSheet(m_Cell.GetTotalSheets(), 1);
					break;
				case 1044://重命名
					mnuSheetRename_Click();
					break;
				case 1045://表页排序
					mnuSheetStyleSheetSort_Click();
					break;
				case 1047://表页属性
					mnuFormatSheetSize_Click();
					break;
				case 1048://保存表页
					mnuFileSaveSheet_Click();
					break;
			}
		}

		/// <summary>
		/// Cut and copy read the current selection rectangle from the control and pass its four
		/// corners straight to the range call.
		/// </summary>
		private void mnuEditCut_Click()
		{
			int headrow=0, headcol=0, endrow=0, endcol=0;
			m_Cell.GetSelectRange(ref headrow, ref headcol, ref endrow, ref endcol);
			m_Cell.CutRange(headrow, headcol, endrow, endcol);
		}
		private void mnuEditCopy_Click()
		{
			int headrow=0, headcol=0, endrow=0, endcol=0;
			m_Cell.GetSelectRange(ref headrow, ref headcol, ref endrow, ref endcol);
			m_Cell.CopyRange(headrow, headcol, endrow, endcol);
		}
		private void mnuEditPaste_Click()
		{
			int currow = m_Cell.GetCurrentCol();
			int curcol = m_Cell.GetCurrentRow();
			m_Cell.Paste(currow, curcol, 0, 0, 0);
		}

		private void mnuFormulaInput_Click()
		{
			int curcol = m_Cell.GetCurrentCol();
			int currow = m_Cell.GetCurrentRow();
			m_Cell.FormulaWizard(curcol, currow);
		}
		private void mnuEditClearContent_Click()
		{
			m_Cell.Clear(1);
		}
		private void mnuEditClearFormula_Click()
		{
			m_Cell.Clear(2);
		}

		private void mnuEditClearAll_Click()
		{
			m_Cell.Clear(32);
		}
		private void mnuFormatCell_Click()
		{
			m_Cell.CellPropertyDlg();
		}

		private void mnuEditHyperlink_Click()
		{
			m_Cell.HyperlinkDlg();
		}

		/// <summary>
		/// Merging and unmerging act on the whole selected rectangle as returned by GetSelectRange.
		/// </summary>
		private void MergeCells()
		{
			int headrow=0, headcol=0, endrow=0, endcol=0;
			m_Cell.GetSelectRange(ref headrow, ref headcol, ref endrow, ref endcol);
			m_Cell.MergeCells(headrow, headcol, endrow, endcol);
		}
		private void unMergeCells()
		{
			int headrow=0, headcol=0, endrow=0, endcol=0;
			m_Cell.GetSelectRange(ref headrow, ref headcol, ref endrow, ref endcol);
			m_Cell.UnmergeCells(headrow, headcol, endrow, endcol);
		}

		private void mnuFormatRowUnhidden_Click()
		{
			int headrow=0, headcol=0, endrow=0, endcol=0;
			m_Cell.GetSelectRange(ref headrow, ref headcol, ref endrow, ref endcol);
			m_Cell.SetRowUnhidden(headcol, endcol);
		}

		private void mnuFormatRowHidden_Click()
		{
			int headrow=0, headcol=0, endrow=0, endcol=0;
			m_Cell.GetSelectRange(ref headrow, ref headcol, ref endrow, ref endcol);
			m_Cell.SetRowHidden(headcol, endcol);
		}

        private void mnuFormatRowBestHeight_Click()
        {
		

                int headrow=0, headcol=0, endrow=0, endcol=0;
                int i, k;
                k = m_Cell.GetCurSheet();
                m_Cell.GetSelectRange(ref headrow, ref headcol, ref endrow, ref endcol);			
                for (i=headcol; i<=endcol; i++)
                {
				  k = m_Cell.GetRowBestHeight(i);
				  if(k!=0) m_Cell.SetRowHeight(1, k, i, m_Cell.GetCurSheet());
                }
                m_Cell.Invalidate();
      
        }
        /// <summary>
        /// Pre-fills the dialog's h with the current row's height and sets flag to "rowheight" so
        /// the dialog edits a row height. After the dialog closes, whatever value h holds is
        /// applied across the selection on the current sheet.
        /// </summary>
        private void mnuFormatRowHeight_Click()
        {
			VbLibrary.cell.frmCellHeightWidth frm = new VbLibrary.cell.frmCellHeightWidth();
            int headrow=0, headcol=0, endrow=0, endcol=0;
            int i, temp;
            temp = m_Cell.GetRowHeight(0, m_Cell.GetCurrentRow(), m_Cell.GetCurSheet());//获取当前位置的行高
            frm.h = temp;
            frm.flag = "rowheight";//标志行
            frm.ShowDialog();
            temp = frm.h;
            m_Cell.GetSelectRange(ref headrow, ref headcol, ref endrow, ref endcol);
            for (i=headcol; i<=endcol; i++)
            {
                m_Cell.SetRowHeight(0, temp, i, m_Cell.GetCurSheet());
            }
        }

        private void mnuFormatColWidth_Click()
        {
        }
	

		private void mnuFormatColUnhidden_Click()
		{
			int headrow=0, headcol=0, endrow=0, endcol=0;
			m_Cell.GetSelectRange(ref headrow, ref headcol, ref endrow, ref endcol);
			m_Cell.SetColUnhidden(headrow, endrow);
		}

		/// <summary>
		/// Pre-fills the dialog with the current sheet's label, then writes back whatever str holds
		/// after the dialog closes.
		/// </summary>
		private void mnuSheetRename_Click()
		{
			VbLibrary.cell.frmSetSheetLabel sl = new VbLibrary.cell.frmSetSheetLabel();
			sl.str = m_Cell.GetSheetLabel(m_Cell.GetCurSheet());
			sl.ShowDialog();
			m_Cell.SetSheetLabel(m_Cell.GetCurSheet(), sl.str);

		}

        private void mnuSheetStyleSheetSort_Click()
        {
			
 
                  m_Cell.SortStyleSheetDlg();

        }

		private void mnuFormatSheetSize_Click()
		{
			VbLibrary.cell.frmSetSize ss = new VbLibrary.cell.frmSetSize();
			ss.ShowDialog();

		}
		private void mnuFormatColHidden_Click()
		{
			int headrow=0, headcol=0, endrow=0, endcol=0;
			m_Cell.GetSelectRange(ref headrow, ref headcol, ref endrow, ref endcol);
			m_Cell.SetColHidden(headrow, endrow);
		}
		/// <summary>
		/// Saves only the current sheet through the control, passing an empty string as the second
		/// argument.
		/// </summary>
		private void mnuFileSaveSheet_Click()
		{
			m_Cell.SaveSheet(m_Cell.GetCurSheet(), "");
		}
	}
}
