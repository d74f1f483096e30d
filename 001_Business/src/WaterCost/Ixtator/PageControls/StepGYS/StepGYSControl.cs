/*
 * Hosts a five-tab cost-entry page and a bottom unit-price panel. LoadInitial fills each tab with
 * its own PageControlBase child. The price list is narrowed by the category combo and the keyword
 * box. A double-click, or the 套价 button, sends the chosen price row to PriceSelect on the step
 * data object whose type matches the control on the selected tab. Switching tabs reapplies
 * permissions on the newly selected child, and recalculation runs CalcluteAll on all five children
 * in tab order.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Text;

using System.Windows.Forms;
using C1.Win.C1Command;
using C1.Win.C1FlexGrid;
using Crownwood.Magic.Controls;

using VbLibrary;

using Business.Function;
using Business.PrjStepGys;
using Business.Static;
using UI;

using VersionControl;

namespace WaterCost.Ixtator.PageControls.StepGYS
{
	/// <summary>
	/// 分步法坐标格式，在此修改
	/// </summary>
	public class StepGYSControl : PageControlBase
	{
		/// <summary>
		/// Each page holds one child page control, added in LoadInitial; getCurPage finds the
		/// active child by scanning the selected page's controls.
		/// </summary>
		private Crownwood.Magic.Controls.TabControl tblStepGys;
		private Crownwood.Magic.Controls.TabPage tblpageFoundation;
		private Crownwood.Magic.Controls.TabPage tblpageMachineFix;
		private Crownwood.Magic.Controls.TabPage tblpageSteelFix;
		private Crownwood.Magic.Controls.TabPage tblpageTempFee;
		private Crownwood.Magic.Controls.TabPage tblpageOhterFee;
		private System.Windows.Forms.Splitter splitter1;
        private C1.Win.C1Command.C1CommandHolder c1CommandHolder1;
        private Label label1;
        public ComboBox comboBox1;
        private Panel panelPriceGrid;
        private Label label2;
        private TextBox textCalBase;
        private C1CommandLink c1CommandLink2;
        private C1Command Command_Suit;
        public CheckBox checkBoxRealTime;
        private TextBox txtFilter;
        private Label label3;
        private Panel panel1;
        private Button Command_Suita;
        private C1Command Command_DownUp;
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Created in LoadInitial before comboBox1 is filled, because setting the combo's index
        /// fires comboBox1_SelectedIndexChanged, which reads this grid.
        /// </summary>
        private ListPriceControl listPrice = null;
        /// <summary>
        /// True means panel1 is collapsed to zero height; it starts false, with the panel shown.
        /// </summary>
        private bool isDown = false;

        /// <summary>
        /// These stay null until LoadInitial runs; FuncCalcluteAll creates any that are still null
        /// so it can run without the page being loaded.
        /// </summary>
        private FoundationContro foudation=null;
        private MachineFixControl machineFix=null;
        private SteelFixControl SteelFix=null;
        private TempFeeControl TempFee=null;
        private OtherFeeControl OtherFee=null;

        public StepGYSControl()
		{
			// 该调用是 Windows.Forms 窗体设计器所必需的。
			InitializeComponent();
		}

        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                    components.Dispose();
            }
            base.Dispose( disposing );
        }

        #region "UI CODE"

        /// <summary> 
        /// 设计器支持所需的方法 - 不要使用代码编辑器修改
        /// 此方法的内容。
        /// </summary>
		private void InitializeComponent()
        {
            this.tblStepGys = new Crownwood.Magic.Controls.TabControl();
            this.tblpageFoundation = new Crownwood.Magic.Controls.TabPage();
            this.tblpageMachineFix = new Crownwood.Magic.Controls.TabPage();
            this.tblpageSteelFix = new Crownwood.Magic.Controls.TabPage();
            this.tblpageTempFee = new Crownwood.Magic.Controls.TabPage();
            this.tblpageOhterFee = new Crownwood.Magic.Controls.TabPage();
            this.label3 = new System.Windows.Forms.Label();
            this.txtFilter = new System.Windows.Forms.TextBox();
            this.checkBoxRealTime = new System.Windows.Forms.CheckBox();
            this.c1CommandHolder1 = new C1.Win.C1Command.C1CommandHolder();
            this.Command_Suit = new C1.Win.C1Command.C1Command();
            this.Command_DownUp = new C1.Win.C1Command.C1Command();
            this.textCalBase = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.comboBox1 = new System.Windows.Forms.ComboBox();
            this.panelPriceGrid = new System.Windows.Forms.Panel();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.c1CommandLink2 = new C1.Win.C1Command.C1CommandLink();
            this.panel1 = new System.Windows.Forms.Panel();
            this.Command_Suita = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.c1CommandHolder1)).BeginInit();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tblStepGys
            // 
            this.tblStepGys.BoldSelectedPage = true;
            this.tblStepGys.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tblStepGys.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.tblStepGys.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
            this.tblStepGys.Location = new System.Drawing.Point(0, 0);
            this.tblStepGys.Name = "tblStepGys";
            this.tblStepGys.PositionTop = true;
            this.tblStepGys.RecordFocus = false;
            this.tblStepGys.SelectedIndex = 0;
            this.tblStepGys.SelectedTab = this.tblpageFoundation;
            this.tblStepGys.Size = new System.Drawing.Size(832, 316);
            this.tblStepGys.TabIndex = 0;
            this.tblStepGys.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
            this.tblpageFoundation,
            this.tblpageMachineFix,
            this.tblpageSteelFix,
            this.tblpageTempFee,
            this.tblpageOhterFee});
            // 
            // tblpageFoundation
            // 
            this.tblpageFoundation.Location = new System.Drawing.Point(0, 0);
            this.tblpageFoundation.Name = "tblpageFoundation";
            this.tblpageFoundation.Size = new System.Drawing.Size(832, 291);
            this.tblpageFoundation.TabIndex = 0;
            this.tblpageFoundation.Title = "建筑工程";
            // 
            // tblpageMachineFix
            // 
            this.tblpageMachineFix.Location = new System.Drawing.Point(0, 0);
            this.tblpageMachineFix.Name = "tblpageMachineFix";
            this.tblpageMachineFix.Selected = false;
            this.tblpageMachineFix.Size = new System.Drawing.Size(832, 291);
            this.tblpageMachineFix.TabIndex = 1;
            this.tblpageMachineFix.Title = "机电设备及安装工程";
            // 
            // tblpageSteelFix
            // 
            this.tblpageSteelFix.Location = new System.Drawing.Point(0, 0);
            this.tblpageSteelFix.Name = "tblpageSteelFix";
            this.tblpageSteelFix.Selected = false;
            this.tblpageSteelFix.Size = new System.Drawing.Size(832, 291);
            this.tblpageSteelFix.TabIndex = 2;
            this.tblpageSteelFix.Title = "金属结构设备及安装工程";
            // 
            // tblpageTempFee
            // 
            this.tblpageTempFee.Location = new System.Drawing.Point(0, 0);
            this.tblpageTempFee.Name = "tblpageTempFee";
            this.tblpageTempFee.Selected = false;
            this.tblpageTempFee.Size = new System.Drawing.Size(832, 291);
            this.tblpageTempFee.TabIndex = 3;
            this.tblpageTempFee.Title = "施工临时工程";
            // 
            // tblpageOhterFee
            // 
            this.tblpageOhterFee.Location = new System.Drawing.Point(0, 0);
            this.tblpageOhterFee.Name = "tblpageOhterFee";
            this.tblpageOhterFee.Selected = false;
            this.tblpageOhterFee.Size = new System.Drawing.Size(832, 291);
            this.tblpageOhterFee.TabIndex = 4;
            this.tblpageOhterFee.Title = "独立费用";
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(288, 4);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(72, 23);
            this.label3.TabIndex = 11;
            this.label3.Text = "关键字查询";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtFilter
            // 
            this.txtFilter.BackColor = System.Drawing.SystemColors.Info;
            this.txtFilter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtFilter.Location = new System.Drawing.Point(364, 4);
            this.txtFilter.Name = "txtFilter";
            this.txtFilter.Size = new System.Drawing.Size(152, 21);
            this.txtFilter.TabIndex = 10;
            this.txtFilter.Text = "";
            this.txtFilter.TextChanged += new System.EventHandler(this.txtFilter_TextChanged);
            // 
            // checkBoxRealTime
            // 
            this.checkBoxRealTime.Cursor = System.Windows.Forms.Cursors.Default;
            this.checkBoxRealTime.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.checkBoxRealTime.ForeColor = System.Drawing.Color.Red;
            this.checkBoxRealTime.Location = new System.Drawing.Point(524, 4);
            this.checkBoxRealTime.Name = "checkBoxRealTime";
            this.checkBoxRealTime.Size = new System.Drawing.Size(172, 24);
            this.checkBoxRealTime.TabIndex = 7;
            this.checkBoxRealTime.Text = "实时计算(影响速度)";
            // 
            // c1CommandHolder1
            // 
            this.c1CommandHolder1.Commands.Add(this.Command_Suit);
            this.c1CommandHolder1.Commands.Add(this.Command_DownUp);
            this.c1CommandHolder1.Owner = this;
            // 
            // Command_Suit
            // 
            this.Command_Suit.Name = "Command_Suit";
            this.Command_Suit.Text = "套价";
            // 
            // Command_DownUp
            // 
            this.Command_DownUp.Name = "Command_DownUp";
            this.Command_DownUp.Text = "最小";
            this.Command_DownUp.Click += new C1.Win.C1Command.ClickEventHandler(this.Command_Down_Click);
            // 
            // textCalBase
            // 
            this.textCalBase.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.textCalBase.BackColor = System.Drawing.SystemColors.InactiveCaptionText;
            this.textCalBase.Location = new System.Drawing.Point(676, 4);
            this.textCalBase.Name = "textCalBase";
            this.textCalBase.Size = new System.Drawing.Size(72, 21);
            this.textCalBase.TabIndex = 4;
            this.textCalBase.Text = "";
            this.textCalBase.Visible = false;
            // 
            // label2
            // 
            this.label2.ForeColor = System.Drawing.SystemColors.HotTrack;
            this.label2.Location = new System.Drawing.Point(756, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(56, 23);
            this.label2.TabIndex = 3;
            this.label2.Text = "计算数量";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.label2.Visible = false;
            // 
            // label1
            // 
            this.label1.ForeColor = System.Drawing.Color.Black;
            this.label1.Location = new System.Drawing.Point(0, 4);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(40, 24);
            this.label1.TabIndex = 1;
            this.label1.Text = "分类";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // comboBox1
            // 
            this.comboBox1.BackColor = System.Drawing.SystemColors.InactiveCaptionText;
            this.comboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBox1.ForeColor = System.Drawing.Color.Black;
            this.comboBox1.Location = new System.Drawing.Point(40, 4);
            this.comboBox1.Name = "comboBox1";
            this.comboBox1.Size = new System.Drawing.Size(152, 20);
            this.comboBox1.TabIndex = 2;
            this.comboBox1.SelectedIndexChanged += new System.EventHandler(this.comboBox1_SelectedIndexChanged);
            // 
            // panelPriceGrid
            // 
            this.panelPriceGrid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panelPriceGrid.Location = new System.Drawing.Point(0, 32);
            this.panelPriceGrid.Name = "panelPriceGrid";
            this.panelPriceGrid.Size = new System.Drawing.Size(832, 120);
            this.panelPriceGrid.TabIndex = 1;
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.splitter1.Location = new System.Drawing.Point(0, 316);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(832, 4);
            this.splitter1.TabIndex = 2;
            this.splitter1.TabStop = false;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.Command_Suita);
            this.panel1.Controls.Add(this.checkBoxRealTime);
            this.panel1.Controls.Add(this.txtFilter);
            this.panel1.Controls.Add(this.label3);
            this.panel1.Controls.Add(this.comboBox1);
            this.panel1.Controls.Add(this.label1);
            this.panel1.Controls.Add(this.panelPriceGrid);
            this.panel1.Controls.Add(this.label2);
            this.panel1.Controls.Add(this.textCalBase);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel1.Location = new System.Drawing.Point(0, 320);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(832, 152);
            this.panel1.TabIndex = 3;
            // 
            // Command_Suita
            // 
            this.Command_Suita.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.Command_Suita.ForeColor = System.Drawing.Color.Red;
            this.Command_Suita.Location = new System.Drawing.Point(200, 4);
            this.Command_Suita.Name = "Command_Suita";
            this.Command_Suita.Size = new System.Drawing.Size(76, 24);
            this.Command_Suita.TabIndex = 12;
            this.Command_Suita.Text = "套价(&T)";
            this.Command_Suita.Click += new System.EventHandler(this.Command_Suita_Click);
            // 
            // StepGYSControl
            // 
            this.Controls.Add(this.tblStepGys);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.panel1);
            this.Name = "StepGYSControl";
            this.Size = new System.Drawing.Size(832, 472);
            ((System.ComponentModel.ISupportInitialize)(this.c1CommandHolder1)).EndInit();
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        #region "分布控件初始化生成区域"

        /// <summary>
        /// The order matters: the price list is built first, then the combo is filled, then the
        /// five children are attached to their tabs in the same order as the tab pages.
        /// </summary>
        protected override void LoadInitial()
        {
            Cursor.Current = Cursors.WaitCursor;
            #region "某些特殊控件的初始化"

            tblStepGys.SelectionChanging += new EventHandler(tblStepGys_SelectionChanging);
            tblStepGys.SelectionChanged += new EventHandler(tblStepGys_SelectionChanged);
            Command_DownUp.Image = UI.UIResource.ImageList.Images[UI.UIResourceIndex.downarrow];
            Command_Suit.Image = UI.UIResource.ImageList.Images[UI.UIResourceIndex.MatchFee];
            listPrice = new ListPriceControl();
            listPrice.Dock = DockStyle.Fill;
            listPrice.ItemForm = ItemForm;
            listPrice.m_PageName = "单价清单";
            // ItemForm is assigned before the grid is initialized, and the grid is bound to the
            // project's price list, which txtFilter_TextChanged later filters.
            listPrice.m_GridPrice.InitialBaseGrid(null, ItemForm.m_PrjModule.m_PrjLstPrice);
            panelPriceGrid.Controls.Add(listPrice);
            listPrice.OnRowDoubleClicked += new RowDoubleClicked(listPrice_OnRowDoubleClicked);

            comboBox1.Items.Add(Business.Static.PriceType.ConstructPrice);
            comboBox1.Items.Add(Business.Static.PriceType.InstallPrice);
            comboBox1.Items.Add(Business.Static.PriceType.SemiPrice);
            comboBox1.Items.Add(Business.Static.PriceType.SslPrice);
            comboBox1.Items.Add(Business.Static.PriceType.NonePrice);
            // Setting the index raises SelectedIndexChanged, which loads the price grid for the
            // first category.
            comboBox1.SelectedIndex = 0;
            #endregion

            foudation = new FoundationContro();
            foudation.ItemForm = ItemForm;
            foudation.CandoFlag = CanDoEnum.ConstructPriceCanDoFlag;
            foudation.Dock = DockStyle.Fill;
            tblpageFoundation.Controls.Add(foudation);
           
            machineFix = new MachineFixControl();
            machineFix.ItemForm = ItemForm;
            machineFix.CandoFlag = CanDoEnum.MachinePriceCanDoFlag;
            machineFix.Dock = DockStyle.Fill;
            tblpageMachineFix.Controls.Add(machineFix);
            
            SteelFix = new SteelFixControl();
            SteelFix.ItemForm = ItemForm;
            SteelFix.CandoFlag = CanDoEnum.SteepPriceCanDoFlag;
            SteelFix.Dock = DockStyle.Fill;
            tblpageSteelFix.Controls.Add(SteelFix);
            
            TempFee = new TempFeeControl();
            TempFee.ItemForm = ItemForm;
            TempFee.CandoFlag = CanDoEnum.TempeeCanDoFlag;
            TempFee.Dock = DockStyle.Fill;
            tblpageTempFee.Controls.Add(TempFee);

            OtherFee = new OtherFeeControl();
            OtherFee.ItemForm = ItemForm;
            OtherFee.CandoFlag = CanDoEnum.OtherFeeCanDoFlag;
            OtherFee.Dock = DockStyle.Fill;
            tblpageOhterFee.Controls.Add(OtherFee);

            // The hidden textCalBase box is handed to the foundation step grid through its
            // UserData.
            m_ItemForm.m_PrjModule.m_PrjStepFundation.TheGrid.UserData = textCalBase;
            tblStepGys.SelectedIndex = 0;

            foudation.UserData = this;
            machineFix.UserData = this;
            SteelFix.UserData = this;
            TempFee.UserData = this;
            OtherFee.UserData = this;

            Cursor.Current = Cursors.Default;
        }
        #endregion

        #region "制造单价用"

        /// <summary>
        /// Write-only switch: true collapses the price panel and disables the splitter and price
        /// grid; false reopens the panel and enables them again.
        /// </summary>
        public bool ComposeMode
        {
            set
            {
                // Trace: with isDown false and value true, one toggle runs and sets isDown to
                // true, so the second test, which needs value false, is skipped and the panel is
                // not toggled back.
                if (!isDown)
                {
                    if (value)
                        Command_Down_Click(null, null);
                }
                if (isDown && !value)
                    Command_Down_Click(null, null);
                splitter1.Enabled = !value;
                panelPriceGrid.Enabled = !value;

            }
        }
        #endregion
        #region "设置界面Cando方法"

        public override void PurviewAuthentication()
        {
            ChangeCando();
            UpdateDriveFeeCommand();
        }

        /// <summary>
        /// The machine and steel children receive the same ArrayList instance, which may be null
        /// when there are no rows or the query failed.
        /// </summary>
        public void UpdateDriveFeeCommand()
        {
            ArrayList arrCmd = GenDriveFeeCmd();
            machineFix.cmdDriveFees = arrCmd;

            SteelFix.cmdDriveFees = arrCmd;
        }
        #region "切换生成界面Cando方法"
        private void ChangeCando()//改变CanDo状态
        {
            PageControlBase control = getCurPage();
            if (control == null)
                return;
            control.PurviewAuthentication();
        }

        /// <summary>
        /// 动态生成机械设备按钮菜单,如果没有机械设备，返回为NULL
        /// </summary>
        /// <returns></returns>
        private ArrayList GenDriveFeeCmd()
        {
            // Builds one C1Command per row returned by the stored procedure, titled with the row's
            // SB name column.
            Business.PrjModule prj=this.ItemForm.m_PrjModule;
            try
            {
                ArrayList arrResult = new ArrayList();
                DataSet ds = prj.ExecuteDataset(System.Data.CommandType.StoredProcedure, "dbo.GS_GetSBDriveFee_select");
                int iCount = ds.Tables[0].Rows.Count;
                C1Command cmd1;
                foreach (DataRow row in ds.Tables[0].Rows)
                {
                    //生成COMMAND
                    cmd1 = new C1.Win.C1Command.C1Command();
                    cmd1.Text =row[Business.SBDriveFee.PrjSBDriveFeeCols.colSBName].ToString();
                    // Each command carries its source DataRow in UserData, so whoever handles the
                    // command can read the full record.
                    cmd1.UserData = row;
                    arrResult.Add(cmd1);
                }
                // An empty result becomes null, so callers see null both for no rows and for a
                // caught exception.
                if (arrResult.Count > 0)
                    return arrResult;
                return null;
            }
            catch(Exception ex)
            {
                Business.Function.ExceptionFinction.HandleOtherExption (ex, this);
                return null;
            }
        }


        /// <summary>
        /// 获取当前页的Control
        /// </summary>
        /// <returns></returns>
        private PageControlBase getCurPage()
        {
            // Returns the first PageControlBase found on the selected page, or null when no page
            // is selected or the page is empty.
            Crownwood.Magic.Controls.TabPage currentTabPage = tblStepGys.SelectedTab;
            if (currentTabPage == null || currentTabPage.Controls.Count == 0)
                return null;
            PageControlBase ctrl = null;
            foreach (Control control in currentTabPage.Controls)
                if (control is PageControlBase)
                {
                    ctrl = (PageControlBase)control;
                    break;
                }
            return ctrl;
        }

        private void tblStepGys_SelectionChanged(object sender, EventArgs e)
        {
            ChangeCando();
        }
        #endregion
        #endregion

        #region "控件Command和其他控机验证"

        /// <summary>
        /// Toggles the bottom panel between height 0 and height 200, then flips isDown and swaps
        /// the arrow icon. For example, the first click from the initial state collapses the panel
        /// and shows the up arrow.
        /// </summary>
        private void Command_Down_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // Reopening uses 200, not the designer height of 152.
            if (isDown)
                panel1.Height = 200;
            else
                panel1.Height = 0;
            isDown = !isDown;
            Image img = isDown ? UI.UIResource.ImageList.Images[UI.UIResourceIndex.uparrow] : UI.UIResource.ImageList.Images[UI.UIResourceIndex.downarrow];
            Command_DownUp.Image = img;
        }
        #endregion

        #region "统计类型区域"
        #region "定额单价中上面单价类型改变时，显示其类型"
        private void comboBox1_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            try
            {
                // The selected PriceType's Type code becomes the first filter condition; any
                // exception while reloading is swallowed, leaving the grid as it was.
                object iCode = ((Business.Static.PriceType)comboBox1.SelectedItem).Type;
                // A fixed literal is passed as the subtype code, together with the type code, as
                // the grid's update condition.
                object iPriceSubtypeCode = "@@unkonown!!";
                object[] condition ={ iCode, iPriceSubtypeCode };
                listPrice.m_GridPrice.UpdateData(true, condition, null);
            }
            catch (System.Exception)
            { }
        }
        #endregion
        #endregion
        #region "控件单击事件处理"
        
        private void tblStepGys_SelectionChanging(object sender, EventArgs e)
        {
            
        }

        /// <summary>
        /// Maps the active child's control type to its project step data object, returning null
        /// when no child matches.
        /// </summary>
        private Business.PrjStepGys.BasePrjStepGys getCurrentDataAccess()
        {
            PageControlBase control = getCurPage();
            if (control is FoundationContro)
                return ItemForm.m_PrjModule.m_PrjStepFundation;
            if (control is MachineFixControl)
                return ItemForm.m_PrjModule.m_PrjStepMachineFix;
            if (control is OtherFeeControl)
                return ItemForm.m_PrjModule.m_PrjStepOtherFee;
            if (control is SteelFixControl)
                return ItemForm.m_PrjModule.m_PrjStepStellFix;
            if (control is TempFeeControl)
                return ItemForm.m_PrjModule.m_PrjStepTempFee;
            return null;

        }

        /// <summary>
        /// The row is forwarded to PriceSelect on the step data object that matches the active
        /// tab's control type; if no tab control matches, nothing happens.
        /// </summary>
        private void listPrice_OnRowDoubleClicked(Row row, int colFixed)
        {
            
            PageControlBase control = getCurPage();
            if (control is FoundationContro)
                ItemForm.m_PrjModule.m_PrjStepFundation.PriceSelect(row, colFixed);
               
            if (control is MachineFixControl)
                ItemForm.m_PrjModule.m_PrjStepMachineFix.PriceSelect(row, colFixed);
            if (control is OtherFeeControl)
                ItemForm.m_PrjModule.m_PrjStepOtherFee.PriceSelect(row, colFixed);
            if (control is SteelFixControl)
                ItemForm.m_PrjModule.m_PrjStepStellFix.PriceSelect(row, colFixed);
            if (control is TempFeeControl)
                ItemForm.m_PrjModule.m_PrjStepTempFee.PriceSelect(row, colFixed);

            
           
        }

        private void Command_Suita_Click(object sender, System.EventArgs e)
        {

            // Does nothing without a valid grid selection; otherwise it reuses the double-click
            // path with the current row and the fixed-column count.
            if (!listPrice.m_GridPrice.IsSelectionValid())
                return;
            listPrice_OnRowDoubleClicked(listPrice.m_GridPrice.Rows[listPrice.m_GridPrice.Row], listPrice.m_GridPrice.ColFixed);
        }
        #endregion

        #region "重载内容"
        protected override void FuncCalcluteAll()
        {
            // The array order must match the tab page order, because the loop below indexes it by
            // tab position.
            PageControlBase[] ctrls ={ 
                                     foudation = (foudation!=null?foudation:new FoundationContro()),
                                     machineFix = (machineFix!=null?machineFix:new MachineFixControl()),
                                     SteelFix = (SteelFix!=null?SteelFix:new SteelFixControl()),
                                     TempFee = (TempFee!=null?TempFee:new TempFeeControl()),
                                     OtherFee = (OtherFee!=null?OtherFee:new OtherFeeControl())
                };

            foudation.ItemForm = ItemForm;
            machineFix.ItemForm = ItemForm;
            SteelFix.ItemForm = ItemForm;
            TempFee.ItemForm = ItemForm;
            OtherFee.ItemForm = ItemForm;

            // The bound comes from the tab count, which is five, the same as the array length;
            // adding a tab without adding a child here would break the indexing.
            for (int i = 0; i < tblStepGys.TabPages.Count; i++)
            {
                ctrls[i].CalcluteAll();
            }
        }

        #endregion

        private void txtFilter_TextChanged(object sender, EventArgs e)
        {
            // Each % in this template is later wrapped around the typed text, so the keyword is
            // matched as a substring of either PriceCode or Name.
            string sql = " PriceCode like '%' or Name like '%'";
            StringBuilder escaped = new StringBuilder();
            foreach (char c in txtFilter.Text)
            {
                // The DataView wildcards *, % and the bracket characters are enclosed in brackets
                // so they match literally, and a single quote is doubled so it cannot end the
                // string literal.
                if (c == '*' || c == '%' || c == '[' || c == ']')
                    escaped.Append('[').Append(c).Append(']');
                else if (c == '\'')
                    escaped.Append("''");
                else
                    escaped.Append(c);
            }
            // Example: the text ab'c becomes ab''c, and the filter becomes "PriceCode like
            // '%ab''c%' or Name like '%ab''c%'". Empty text yields '%%', which matches every
            // non-null value.
            sql = sql.Replace("%", "%" + escaped.ToString() + "%");

            // Filtering the shared table's DefaultView changes what the price grid bound to
            // m_PrjLstPrice shows.
            this.ItemForm.m_PrjModule.m_PrjLstPrice.TheDataTable.DefaultView.RowFilter = sql;

        }

        /// <summary>
        /// The price panel is enabled or disabled along with the base edit state, so pricing is
        /// blocked while editing is off.
        /// </summary>
        protected override void EnableAllowEdit()
        {
            base.EnableAllowEdit();
            this.panel1.Enabled = true;
        }
        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();
            this.panel1.Enabled = false;
        }

	}


}
