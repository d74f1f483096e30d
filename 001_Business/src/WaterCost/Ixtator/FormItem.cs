/*
 * A tabbed project window with six tabs: project properties, base prices, engineering unit prices,
 * step estimate, total estimate and report output. SpecialInitial creates one page control per tab
 * and gives each a back-reference to this form, a page name and a permission flag. The form's menu
 * runs a compute over the current page, a compute over the whole project, or a refresh. It also
 * keeps three matching buttons on the main form's toolbar while it is active. Compute-all runs a
 * fixed sequence of stored procedures and in-memory calculations against m_PrjModule, advancing a
 * progress dialog after each stage.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using C1.Win.C1Command;
using Crownwood.Magic.Controls;
using Business;
using WaterCost.Ixtator.PageControls;
using UI;
using Business.Dialog;
using System.Data;
using Business.PageControls.EngineePrice;
using WaterCost.Ixtator.PageControls.StepGYS;
using VbLibrary;
using Business.PageControls.BasePrice;
using Business.PageControls.FinalGYS;
using Business.Function;
using Business.PageControls.Report;

namespace WaterCost.Ixtator
{
	public class FormItem : BaseForm
	{
		public C1CommandHolder c1CmdHolderItem;
		private C1CommandLink c1CommandLink1;
		private C1CommandMenu ITEM_PRJ;
		private C1Command ITEM_PRJ_SaveAs;
		private C1CommandLink c1LinkPrjClose;
		private C1Command ITEM_PRJ_Close;
		private C1CommandLink c1LinkView;
		private C1CommandMenu ITEM_VIEW;
		private C1CommandLink c1LinkViewTittle;
		private C1Command ITEM_VIEW_Tittle;
		private System.ComponentModel.IContainer components;
		public Crownwood.Magic.Controls.TabControl tabControl;
		private Crownwood.Magic.Controls.TabPage PagePrjAttribute;
		private C1MainMenu c1MainMenuItem;
		private Crownwood.Magic.Controls.TabPage PageFbgs;
		private Crownwood.Magic.Controls.TabPage PageTotalGs;
		private C1CommandMenu ITEM_Func;
		private C1Command ITEM_Func_Current;
		private C1Command ITEM_Func_All;
		private C1CommandLink c1LinkFunc;
		private C1CommandLink c1LinkFuncComputeOne;
		private C1CommandLink c1LinkItemFuncComputeAll;
		public Label labelReadOnly;
        private Crownwood.Magic.Controls.TabPage PageBasePrice;
        private Crownwood.Magic.Controls.TabPage PageEngineerPrice;
        public PrjModule m_PrjModule;
		public UI.Setting.GridSetting m_PrjGridSetting=null;
		public UI.Setting.GridTreeSetting m_PrjTreeSetting=null;
		public string DbName="";
        private Crownwood.Magic.Controls.TabPage PageReport;
        C1CommandLink linkFuncComputeOne = null;
        C1CommandLink linkFuncComputeAll = null;
        C1CommandLink linkFuncRefresh = null;

		public PageControlBase ActivePage = null;

		public PPropertyCtrl ctrlProperty = null;
        public BasePriceControl ctrlBasePrice = null;
        public PrjEngineerMain ctrlPrjEngineerMain = null;
        public PrjFinalGYS ctrlPrjFinalGYS = null;
        public StepGYSControl ctrlStepGYS = null;
        public ReportControl ctrlReport = null;

        C1Command Item_Func_Refresh;
        C1CommandLink c1LinkRefresh;

		/// <summary>
		/// InitializeComponent must run before SpecialInitial, which reads the command and tab page
		/// fields it creates; m_PrjModule stays null here.
		/// </summary>
		public FormItem():base()
		{
			InitializeComponent();
            SpecialInitial();
		}
        /// <summary>
        /// m_PrjModule is assigned before SpecialInitial, so the page controls are built for a form
        /// whose project is already set.
        /// </summary>
        public FormItem(PrjModule prjModule)
            : base()
        {
            InitializeComponent();
            this.m_PrjModule = prjModule;
            SpecialInitial();
        }

		protected override void Dispose( bool disposing )
		{
			// Mono disposes a closed MDI child twice; the second call has nothing left to release.
			if (IsDisposed) return;
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
			// The project connection is closed after the base dispose, only on an explicit dispose
			// and only when m_PrjModule is set; the parameterless constructor leaves it null.
			if (disposing && this.m_PrjModule != null)
				this.m_PrjModule.Connection.Close();
		}

		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// The Project, View and Compute menus carry merge orders 1, 2 and 3, with MergeType
		/// MergeItems on the first two. The tabs are added in display order: property, base price,
		/// engineering price, step estimate, total estimate, report.
		/// </summary>
		private void InitializeComponent()
		{
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FormItem));
            this.c1MainMenuItem = new C1.Win.C1Command.C1MainMenu();
            this.c1CmdHolderItem = new C1.Win.C1Command.C1CommandHolder();
            this.ITEM_PRJ = new C1.Win.C1Command.C1CommandMenu();
            this.c1LinkPrjClose = new C1.Win.C1Command.C1CommandLink();
            this.ITEM_PRJ_Close = new C1.Win.C1Command.C1Command();
            this.ITEM_PRJ_SaveAs = new C1.Win.C1Command.C1Command();
            this.ITEM_VIEW = new C1.Win.C1Command.C1CommandMenu();
            this.c1LinkViewTittle = new C1.Win.C1Command.C1CommandLink();
            this.ITEM_VIEW_Tittle = new C1.Win.C1Command.C1Command();
            this.ITEM_Func = new C1.Win.C1Command.C1CommandMenu();
            this.c1LinkFuncComputeOne = new C1.Win.C1Command.C1CommandLink();
            this.ITEM_Func_Current = new C1.Win.C1Command.C1Command();
            this.c1LinkItemFuncComputeAll = new C1.Win.C1Command.C1CommandLink();
            this.ITEM_Func_All = new C1.Win.C1Command.C1Command();
            this.c1LinkRefresh = new C1.Win.C1Command.C1CommandLink();
            this.Item_Func_Refresh = new C1.Win.C1Command.C1Command();
            this.c1LinkView = new C1.Win.C1Command.C1CommandLink();
            this.c1CommandLink1 = new C1.Win.C1Command.C1CommandLink();
            this.c1LinkFunc = new C1.Win.C1Command.C1CommandLink();
            this.tabControl = new Crownwood.Magic.Controls.TabControl();
            this.PagePrjAttribute = new Crownwood.Magic.Controls.TabPage();
            this.PageBasePrice = new Crownwood.Magic.Controls.TabPage();
            this.PageEngineerPrice = new Crownwood.Magic.Controls.TabPage();
            this.PageFbgs = new Crownwood.Magic.Controls.TabPage();
            this.PageTotalGs = new Crownwood.Magic.Controls.TabPage();
            this.PageReport = new Crownwood.Magic.Controls.TabPage();
            this.labelReadOnly = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.c1CmdHolderItem)).BeginInit();
            this.SuspendLayout();
            // 
            // c1MainMenuItem
            // 
            this.c1MainMenuItem.CommandHolder = this.c1CmdHolderItem;
            this.c1MainMenuItem.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.c1CommandLink1,
            this.c1LinkView,
            this.c1LinkFunc});
            this.c1MainMenuItem.Dock = System.Windows.Forms.DockStyle.Top;
            this.c1MainMenuItem.Location = new System.Drawing.Point(0, 0);
            this.c1MainMenuItem.Name = "c1MainMenuItem";
            this.c1MainMenuItem.Size = new System.Drawing.Size(888, 19);
            this.c1MainMenuItem.Text = "c1MainMenu1";
            // 
            // c1CmdHolderItem
            // 
            this.c1CmdHolderItem.Commands.AddRange(new C1.Win.C1Command.C1Command[] {
            this.ITEM_PRJ,
            this.ITEM_PRJ_SaveAs,
            this.ITEM_PRJ_Close,
            this.ITEM_VIEW,
            this.ITEM_VIEW_Tittle,
            this.ITEM_Func,
            this.ITEM_Func_Current,
            this.ITEM_Func_All,
            this.Item_Func_Refresh});
            this.c1CmdHolderItem.Owner = this;
            // 
            // ITEM_PRJ
            // 
            this.ITEM_PRJ.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.c1LinkPrjClose});
            this.ITEM_PRJ.Name = "ITEM_PRJ";
            this.ITEM_PRJ.Text = "项目(&P)";
            // 
            // c1LinkPrjClose
            // 
            this.c1LinkPrjClose.Command = this.ITEM_PRJ_Close;
            this.c1LinkPrjClose.MergeOrder = 12;
            this.c1LinkPrjClose.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
            // 
            // ITEM_PRJ_Close
            // 
            this.ITEM_PRJ_Close.ImageIndex = 4;
            this.ITEM_PRJ_Close.Name = "ITEM_PRJ_Close";
            this.ITEM_PRJ_Close.Text = "关闭(&C)";
            this.ITEM_PRJ_Close.Click += new C1.Win.C1Command.ClickEventHandler(this.ITEM_PRJ_Close_Click);
            // 
            // ITEM_PRJ_SaveAs
            // 
            this.ITEM_PRJ_SaveAs.ImageIndex = 3;
            this.ITEM_PRJ_SaveAs.Name = "ITEM_PRJ_SaveAs";
            this.ITEM_PRJ_SaveAs.Text = "另存为(&S)";
            // 
            // ITEM_VIEW
            // 
            this.ITEM_VIEW.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.c1LinkViewTittle});
            this.ITEM_VIEW.Name = "ITEM_VIEW";
            this.ITEM_VIEW.Text = "视图(&V)";
            // 
            // c1LinkViewTittle
            // 
            this.c1LinkViewTittle.Command = this.ITEM_VIEW_Tittle;
            this.c1LinkViewTittle.MergeOrder = 3;
            this.c1LinkViewTittle.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
            // 
            // ITEM_VIEW_Tittle
            // 
            this.ITEM_VIEW_Tittle.Checked = true;
            this.ITEM_VIEW_Tittle.Name = "ITEM_VIEW_Tittle";
            this.ITEM_VIEW_Tittle.Text = "标题(&L)";
            // 
            // ITEM_Func
            // 
            this.ITEM_Func.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.c1LinkFuncComputeOne,
            this.c1LinkItemFuncComputeAll,
            this.c1LinkRefresh});
            this.ITEM_Func.Name = "ITEM_Func";
            this.ITEM_Func.Text = "计算(&F)";
            // 
            // c1LinkFuncComputeOne
            // 
            this.c1LinkFuncComputeOne.Command = this.ITEM_Func_Current;
            // 
            // ITEM_Func_Current
            // 
            this.ITEM_Func_Current.Image = ((System.Drawing.Image)(resources.GetObject("ITEM_Func_Current.Image")));
            this.ITEM_Func_Current.Name = "ITEM_Func_Current";
            this.ITEM_Func_Current.Text = "计算当前(&C)";
            // 
            // c1LinkItemFuncComputeAll
            // 
            this.c1LinkItemFuncComputeAll.Command = this.ITEM_Func_All;
            this.c1LinkItemFuncComputeAll.SortOrder = 1;
            // 
            // ITEM_Func_All
            // 
            this.ITEM_Func_All.Image = ((System.Drawing.Image)(resources.GetObject("ITEM_Func_All.Image")));
            this.ITEM_Func_All.Name = "ITEM_Func_All";
            this.ITEM_Func_All.Text = "计算全部(&A)";
            // 
            // c1LinkRefresh
            // 
            this.c1LinkRefresh.AlwaysRecent = true;
            this.c1LinkRefresh.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image;
            this.c1LinkRefresh.Command = this.Item_Func_Refresh;
            this.c1LinkRefresh.Delimiter = true;
            this.c1LinkRefresh.SortOrder = 2;
            // 
            // Item_Func_Refresh
            // 
            this.Item_Func_Refresh.Image = ((System.Drawing.Image)(resources.GetObject("Item_Func_Refresh.Image")));
            this.Item_Func_Refresh.Name = "Item_Func_Refresh";
            this.Item_Func_Refresh.Text = "刷新";
            // 
            // c1LinkView
            // 
            this.c1LinkView.Command = this.ITEM_VIEW;
            this.c1LinkView.MergeOrder = 2;
            this.c1LinkView.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
            // 
            // c1CommandLink1
            // 
            this.c1CommandLink1.Command = this.ITEM_PRJ;
            this.c1CommandLink1.MergeOrder = 1;
            this.c1CommandLink1.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
            // 
            // c1LinkFunc
            // 
            this.c1LinkFunc.Command = this.ITEM_Func;
            this.c1LinkFunc.MergeOrder = 3;
            this.c1LinkFunc.SortOrder = 2;
            // 
            // tabControl
            // 
            this.tabControl.BoldSelectedPage = true;
            this.tabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
            this.tabControl.Location = new System.Drawing.Point(0, 42);
            this.tabControl.Multiline = true;
            this.tabControl.Name = "tabControl";
            this.tabControl.PositionTop = true;
            this.tabControl.SelectedIndex = 0;
            this.tabControl.SelectedTab = this.PagePrjAttribute;
            this.tabControl.ShowArrows = true;
            this.tabControl.Size = new System.Drawing.Size(888, 420);
            this.tabControl.TabIndex = 3;
            this.tabControl.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
            this.PagePrjAttribute,
            this.PageBasePrice,
            this.PageEngineerPrice,
            this.PageFbgs,
            this.PageTotalGs,
            this.PageReport});
            this.tabControl.SelectionChanged += new System.EventHandler(this.tabControl_SelectionChanged);
            // 
            // PagePrjAttribute
            // 
            this.PagePrjAttribute.ImageIndex = 5;
            this.PagePrjAttribute.Location = new System.Drawing.Point(0, 0);
            this.PagePrjAttribute.Name = "PagePrjAttribute";
            this.PagePrjAttribute.Size = new System.Drawing.Size(888, 395);
            this.PagePrjAttribute.TabIndex = 0;
            this.PagePrjAttribute.Title = "项目属性";
            // 
            // PageBasePrice
            // 
            this.PageBasePrice.Location = new System.Drawing.Point(0, 0);
            this.PageBasePrice.Name = "PageBasePrice";
            this.PageBasePrice.Selected = false;
            this.PageBasePrice.Size = new System.Drawing.Size(888, 395);
            this.PageBasePrice.TabIndex = 12;
            this.PageBasePrice.Title = "基础价格";
            // 
            // PageEngineerPrice
            // 
            this.PageEngineerPrice.Location = new System.Drawing.Point(0, 0);
            this.PageEngineerPrice.Name = "PageEngineerPrice";
            this.PageEngineerPrice.Selected = false;
            this.PageEngineerPrice.Size = new System.Drawing.Size(888, 395);
            this.PageEngineerPrice.TabIndex = 13;
            this.PageEngineerPrice.Title = "工程单价";
            // 
            // PageFbgs
            // 
            this.PageFbgs.Location = new System.Drawing.Point(0, 0);
            this.PageFbgs.Name = "PageFbgs";
            this.PageFbgs.Selected = false;
            this.PageFbgs.Size = new System.Drawing.Size(888, 395);
            this.PageFbgs.TabIndex = 10;
            this.PageFbgs.Title = "分部概算";
            // 
            // PageTotalGs
            // 
            this.PageTotalGs.Location = new System.Drawing.Point(0, 0);
            this.PageTotalGs.Name = "PageTotalGs";
            this.PageTotalGs.Selected = false;
            this.PageTotalGs.Size = new System.Drawing.Size(888, 395);
            this.PageTotalGs.TabIndex = 11;
            this.PageTotalGs.Title = "概算汇总";
            // 
            // PageReport
            // 
            this.PageReport.Location = new System.Drawing.Point(0, 0);
            this.PageReport.Name = "PageReport";
            this.PageReport.Selected = false;
            this.PageReport.Size = new System.Drawing.Size(888, 395);
            this.PageReport.TabIndex = 14;
            this.PageReport.Title = "报表输出";
            // 
            // labelReadOnly
            // 
            this.labelReadOnly.BackColor = System.Drawing.Color.Yellow;
            this.labelReadOnly.Dock = System.Windows.Forms.DockStyle.Top;
            this.labelReadOnly.Font = new System.Drawing.Font("宋体", 14F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.labelReadOnly.ForeColor = System.Drawing.Color.Lime;
            this.labelReadOnly.Location = new System.Drawing.Point(0, 19);
            this.labelReadOnly.Name = "labelReadOnly";
            this.labelReadOnly.Size = new System.Drawing.Size(888, 23);
            this.labelReadOnly.TabIndex = 6;
            this.labelReadOnly.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.labelReadOnly.Visible = false;
            // 
            // FormItem
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(888, 462);
            this.Controls.Add(this.tabControl);
            this.Controls.Add(this.labelReadOnly);
            this.Controls.Add(this.c1MainMenuItem);
            this.Name = "FormItem";
            this.Text = "FormItem";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            ((System.ComponentModel.ISupportInitialize)(this.c1CmdHolderItem)).EndInit();
            this.ResumeLayout(false);

		}
        #endregion

        /// <summary>
        /// Wires the compute and refresh commands and the form lifecycle events, then fills each
        /// tab with its page control. Each page control gets Dock Fill, ItemForm set to this form,
        /// a page name and a CandoFlag. Only the property page also receives a UIElement built over
        /// this form's command holder.
        /// </summary>
        private void SpecialInitial()
        {
            Cursor.Current = Cursors.WaitCursor;
            // These images replace the ones loaded from resources in InitializeComponent.
            ITEM_Func_Current.Image = UIResource.ImageList.Images[UIResourceIndex.ComputeOne];

			ITEM_Func_All.Image = UIResource.ImageList.Images[UIResourceIndex.ComputeAll];
			ITEM_Func_All.Click+=new C1.Win.C1Command.ClickEventHandler(ITEM_Func_All_Click);
			ITEM_Func_Current.Click+=new C1.Win.C1Command.ClickEventHandler(ITEM_Func_Current_Click);
            Item_Func_Refresh.Click+=new C1.Win.C1Command.ClickEventHandler(Item_Func_Refresh_Click);

			this.Load+=new EventHandler(FormItem_Load);
			this.Activated+=new EventHandler(FormItem_Activated);
			this.Deactivate+=new EventHandler(FormItem_Deactivate);
			this.Closing+=new CancelEventHandler(FormItem_Closing);
			this.Closed+=new EventHandler(FormItem_Closed);
            // 项目属性
            ctrlProperty = new PPropertyCtrl();
			ctrlProperty.Dock=DockStyle.Fill;
			ctrlProperty.ItemForm=this;
            ctrlProperty.m_PageName = WaterCost.Enum.EnumPageName.Property;
			ctrlProperty.m_PrjUIElement= new UIElement(this.c1CmdHolderItem);
            ctrlProperty.CandoFlag = CanDoEnum.Property;
            this.PagePrjAttribute.Controls.Add(ctrlProperty);
			PagePrjAttribute.ImageList=UIResource.ImageList;
			PagePrjAttribute.ImageIndex=UIResourceIndex.ItemProperty;
            // 基础价
            ctrlBasePrice = new BasePriceControl();
            ctrlBasePrice.Dock = DockStyle.Fill;
            ctrlBasePrice.ItemForm = this;
            ctrlBasePrice.m_PageName = WaterCost.Enum.EnumPageName.BasePrice;
            ctrlBasePrice.CandoFlag = CanDoEnum.BasePrice;
            this.PageBasePrice.Controls.Add(ctrlBasePrice);
            // 工程造价
            ctrlPrjEngineerMain = new PrjEngineerMain();
            ctrlPrjEngineerMain.Dock = DockStyle.Fill;
            ctrlPrjEngineerMain.ItemForm = this;
            ctrlPrjEngineerMain.m_PageName = WaterCost.Enum.EnumPageName.AllEngineerPrice;
            ctrlPrjEngineerMain.CandoFlag = CanDoEnum.EngineeringCost;
            this.PageEngineerPrice.Controls.Add(ctrlPrjEngineerMain);
            // 工程概算
            ctrlPrjFinalGYS = new PrjFinalGYS();
            ctrlPrjFinalGYS.Dock = DockStyle.Fill;
            ctrlPrjFinalGYS.ItemForm = this;
            ctrlPrjFinalGYS.m_PageName = WaterCost.Enum.EnumPageName.FinalGYS;
            ctrlPrjFinalGYS.CandoFlag = CanDoEnum.FinalGYS;
            this.PageTotalGs.Controls.Add(ctrlPrjFinalGYS);

            // 分步概算;
            ctrlStepGYS = new WaterCost.Ixtator.PageControls.StepGYS.StepGYSControl();
            ctrlStepGYS.Dock=DockStyle.Fill;
            ctrlStepGYS.ItemForm=this;
            ctrlStepGYS.m_PageName= WaterCost.Enum.EnumPageName.StepGYS;
            ctrlStepGYS.CandoFlag = CanDoEnum.StepGYS;
            this.PageFbgs.Controls.Add(ctrlStepGYS);
            // 报表输出
            ctrlReport = new ReportControl();
            ctrlReport.Dock = DockStyle.Fill;
            ctrlReport.ItemForm = this;
            ctrlReport.m_PageName = WaterCost.Enum.EnumPageName.Report;
            ctrlReport.CandoFlag = CanDoEnum.Report;
            this.PageReport.Controls.Add(ctrlReport);


			// Ensures the property tab is the one shown first.
			tabControl.SelectedIndex=0;
			Cursor.Current=Cursors.Default;
		}

		private void FormItem_Load(object sender, EventArgs e)
		{
		}

        /// <summary>
        /// The three toolbar links are created once, on the first activation, and then reused. Each
        /// activation adds them to the main toolbar; Deactivate and Closing remove them, so only
        /// the active window's buttons are shown. Each link wraps one of this form's commands, so a
        /// toolbar click runs the same handler as the menu item.
        /// </summary>
        private void FormItem_Activated(object sender, EventArgs e)
        {
            if (linkFuncComputeOne == null) 
            {
                linkFuncComputeOne = new C1CommandLink(this.c1LinkFuncComputeOne.Command); 
                linkFuncComputeOne.ButtonLook = ButtonLookFlags.Image | ButtonLookFlags.Text;
            }
            if (linkFuncComputeAll == null) 
            { 
                linkFuncComputeAll = new C1CommandLink(this.c1LinkItemFuncComputeAll.Command);
                linkFuncComputeAll.ButtonLook = ButtonLookFlags.Image | ButtonLookFlags.Text;
            }
            if (linkFuncRefresh == null)
            {
                linkFuncRefresh = new C1CommandLink(c1LinkRefresh.Command);
                linkFuncRefresh.ButtonLook = ButtonLookFlags.Image | ButtonLookFlags.Text;
            }
            
            
            FormMain.theMainForm.c1CmdHolderMain.StateUpdateOnIdle = true;
            FormMain.theMainForm.c1ToolBar.CommandLinks.Add(this.linkFuncComputeOne);
            FormMain.theMainForm.c1ToolBar.CommandLinks.Add(this.linkFuncComputeAll);
            FormMain.theMainForm.c1ToolBar.CommandLinks.Add(this.linkFuncRefresh);

            // Points this static module reference at the project of whichever item window was
            // activated last.
            Business.PrjMaterialCal.PrjMaterialDetailCols.TheModule = m_PrjModule;
        }

		private void FormItem_Closing(object sender, CancelEventArgs e)
		{
            FormMain.theMainForm.c1ToolBar.CommandLinks.Remove(this.linkFuncComputeOne);
            FormMain.theMainForm.c1ToolBar.CommandLinks.Remove(this.linkFuncComputeAll);
            FormMain.theMainForm.c1ToolBar.CommandLinks.Remove(this.linkFuncRefresh);
		}

		/// <summary>
		/// Same removal as in Closing, so switching to another window takes this form's buttons off
		/// the shared toolbar.
		/// </summary>
		private void FormItem_Deactivate(object sender, EventArgs e)
		{
            FormMain.theMainForm.c1ToolBar.CommandLinks.Remove(this.linkFuncComputeOne);
            FormMain.theMainForm.c1ToolBar.CommandLinks.Remove(this.linkFuncComputeAll);
            FormMain.theMainForm.c1ToolBar.CommandLinks.Remove(this.linkFuncRefresh);
		}

        /// <summary>
        /// Releases the permission held by ActivePage, using its CandoFlag and MultiUser values;
        /// nothing happens when ActivePage is null.
        /// </summary>
        private void FormItem_Closed(object sender, EventArgs e)
        {
            // 清楚权限控制
            if (ActivePage != null) m_PrjModule.DisableCanDo(ActivePage.CandoFlag,ActivePage.MultiUser);
        }

        /// <summary>
        /// Takes the first PageControlBase found among the selected tab's controls and runs its
        /// permission check. A null tab, an empty tab, or a tab with no page control is ignored.
        /// </summary>
        private void tabControl_SelectionChanged(object sender, EventArgs e)
        {
            Crownwood.Magic.Controls.TabPage tp = tabControl.SelectedTab;
            if (tp == null || tp.Controls.Count == 0)
                return;
            PageControlBase pc = null;
            foreach (Control c in tp.Controls)
                if (c is PageControlBase)
                {
                    pc = (PageControlBase)c;
                    break;
                }
            if (pc == null)
                return;
            pc.PurviewAuthentication();
        }

		private void getUIElement()
		{
			UIElement ui=new UIElement(c1CmdHolderItem);
		}

        /// <summary>
        /// Shows a progress dialog whose main bar has 9 steps, matching the nine func() calls in
        /// FuncCalcluteAll. It closes the dialog and restores the cursor after the run.
        /// </summary>
        private void ITEM_Func_All_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
            this.Cursor = Cursors.WaitCursor;
            CalculateProcess m_dlg = new CalculateProcess();
            m_dlg.Show();
            m_dlg.MainBarMax = 9;
            StepFunc stepFunc = new Business.Dialog.StepFunc(m_dlg.MainBarStepGo);
			
            FuncCalcluteAll(stepFunc);

            m_dlg.Close();
            this.Cursor = Cursors.Default;
        }

        /// <summary>
        /// Runs every project calculation in order. The stages are material detail, machine codes,
        /// engineering unit prices, a further compute procedure, the indicator summary, the step
        /// estimate, a year-end table step, the four money-flow procedures, and the final money
        /// computation. After that, the active page reloads. func is called once after each stage
        /// to advance the caller's progress bar.
        /// </summary>
        public void FuncCalcluteAll(StepFunc func)
        {
            string strScriptLibrary = m_PrjModule.Connection.Database;
            int lr = ADLL.M(ref strScriptLibrary);
            // 计算材料详细
            try
            {
                // A failure here is passed to HandleOtherExption with this form and the run
                // continues with the next stage.
                m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_Material_Compute]");
            }
            catch (Exception ex) { ExceptionFinction.HandleOtherExption(ex, this); }
            func();

            // 计算消耗定额
            m_PrjModule.m_PrjMachineMain.GetMachineCode_DFSused();

            func();

            // 计算工程定额单价
            string sqlEnginee = "[DBO].[GS_ProjPrice_Select] 'admin',{0}";
            // Produces "[DBO].[GS_ProjPrice_Select] 'admin',2147483647"; the procedure's first
            // result table supplies the rows to price.
            sqlEnginee = string.Format(sqlEnginee, int.MaxValue);

            DataTable dt = m_PrjModule.ExecuteDataset(CommandType.Text, sqlEnginee).Tables[0];

            // Each returned row is priced in turn by the ration detail object; an empty table
            // skips this stage.
            for (int i = 0; i < dt.Rows.Count; i++)
                m_PrjModule.m_prjRationDetailFoundation.CalcluteEngineePrice(dt.Rows[i]);

            func();

            try
            {
                m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_SSL_Compute]");
            }
            catch (Exception ex) { ExceptionFinction.HandleOtherExption(ex, this); }

            func();

            // 全部计算--指标汇总
            try
            {
                m_PrjModule.ExecuteNonQuery(CommandType.Text, "Gs_Assort_ComputeAllPrice");
            }
            catch (Exception ex) { ExceptionFinction.HandleOtherExption(ex, this); }

            func();

            // 全部计算--分部概算
            ctrlStepGYS.CalcluteAll();

            func();
            // Any exception from this step is discarded without a message.
            try
            {
                m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[Gs_Compute_TableYear_End]");
            }
            catch (Exception) { }
            // 交易表--概算模块在 全概算 之后执行
            func();
            // These four money-flow procedures run in this order after the estimate stages and are
            // not wrapped in try/catch, so an exception from any of them leaves this method.
            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFlow_clearData]");
            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFLow_ComputeOneToFour]");
            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFLow_ComputeFiveToSix_Fixture]");
            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFLow_ComputeToTopEND]");

            // 个人经济指标计算
            func();
            try
            {
                // Exceptions from the final money computation are discarded, and the run still
                // goes on to refresh the page.
                m_PrjModule.m_prjMoneyFinal.ComputEnd(); 
            }
            catch (Exception) 
            {
            }
            // 计算完成之后更新刷新数据

            func();

            // The reload runs only when ActivePage is set.
            if(ActivePage != null)ActivePage.UpdateData(true);

        }

        /// <summary>
        /// Computes only the page in ActivePage, then reloads it with UpdateData(true). The order
        /// matters so the page shows the new results.
        /// </summary>
        private void ITEM_Func_Current_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
            this.Cursor = Cursors.WaitCursor;
            ActivePage.CalcluteAll();
            ActivePage.UpdateData(true);
            this.Cursor = Cursors.Default;
        }
        #region 刷新
        /// <summary>
        /// Refreshes the active page through its RefreshDataForSelected; with no active page the
        /// click does nothing.
        /// </summary>
        private void Item_Func_Refresh_Click(object sender,C1.Win.C1Command.ClickEventArgs e)
        {
            if (ActivePage != null) ActivePage.RefreshDataForSelected();
        }
        #endregion
        /// <summary>
        /// Closing the form raises Closing and then Closed, which remove the toolbar links and
        /// release the active page's permission.
        /// </summary>
        private void ITEM_PRJ_Close_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			Close();
		}

        
	}
}
