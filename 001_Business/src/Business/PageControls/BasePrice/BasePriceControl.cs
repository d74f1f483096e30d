/*
 * Hosts nine price tabs in one tab control and, when loaded, fills each tab with its own page
 * control. Each child shares this control's ItemForm and gets its own CandoFlag. Switching tabs
 * re-runs the permission check of the page control in the newly selected tab, and
 * PurviewAuthentication on this control forwards only to that page. Calculating all walks the
 * selected index through every tab in order, so each selection change triggers that check in turn.
 * ItemForm must be set before LoadInitial runs, because every child copies it and the stone-step
 * page reads its project module directly.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using VbLibrary;

namespace Business.PageControls.BasePrice
{
	/// <summary>
	/// Container page that only delegates to the page control in the current tab; it holds no price
	/// data itself.
	/// </summary>
	public class BasePriceControl : WaterCost.Ixtator.PageControls.PageControlBase
    {
        public Crownwood.Magic.Controls.TabControl CrownBasePrice;
        private Crownwood.Magic.Controls.TabPage PrjManControl;
        private Crownwood.Magic.Controls.TabPage PrjMaterialDriveFee;
        private Crownwood.Magic.Controls.TabPage PrjMaterial;
        private Crownwood.Magic.Controls.TabPage PrjDfs;
        private Crownwood.Magic.Controls.TabPage PrjMachine;
        private Crownwood.Magic.Controls.TabPage PrjStoneStep;
        private Crownwood.Magic.Controls.TabPage PrjStone;
        private Crownwood.Magic.Controls.TabPage PrjAssort;
        private Crownwood.Magic.Controls.TabPage PrjSBDriveFee;
        private System.ComponentModel.Container components = null;
		/// <summary>
		/// References to the page controls created in LoadInitial; each stays null until then, so
		/// code that reads them before loading gets null.
		/// </summary>
		public WaterCost.Ixtator.PageControls.Manual.PManualCalCtrl PrjManCtl=null;
		public WaterCost.Ixtator.PageControls.Material.PMaterialCalControl PMaterialCalControl=null;
		public WaterCost.Ixtator.PageControls.PDFSCalCtrl.PDFSCalCtrl PDFSCalCtrl=null;
		public WaterCost.Ixtator.PageControls.Machine.PMachineControl PMachineControl=null;
		public WaterCost.Ixtator.PageControls.Assort.PAssortCtrl PAssortCtrl=null;
		public WaterCost.Ixtator.PageControls.StoneCtrl.StoneCalControl StoneCalControl=null;
		public WaterCost.Ixtator.PageControls.SBDriveFee.SBDriveFeeControl SBDriveFeeControl=null;
		public WaterCost.Ixtator.PageControls.MaterialDrive.PrjMaterialDrive PrjMaterialDrive=null;
		public WaterCost.Ixtator.PageControls.EngineePrice.PEngineCtrl PrjStoneStepCtrl=null;
        public BasePriceControl()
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
				if (components != null) 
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
            this.CrownBasePrice = new Crownwood.Magic.Controls.TabControl();
            this.PrjManControl = new Crownwood.Magic.Controls.TabPage();
            this.PrjMaterialDriveFee = new Crownwood.Magic.Controls.TabPage();
            this.PrjMaterial = new Crownwood.Magic.Controls.TabPage();
            this.PrjDfs = new Crownwood.Magic.Controls.TabPage();
            this.PrjMachine = new Crownwood.Magic.Controls.TabPage();
            this.PrjStoneStep = new Crownwood.Magic.Controls.TabPage();
            this.PrjStone = new Crownwood.Magic.Controls.TabPage();
            this.PrjAssort = new Crownwood.Magic.Controls.TabPage();
            this.PrjSBDriveFee = new Crownwood.Magic.Controls.TabPage();
            this.SuspendLayout();
            // 
            // CrownBasePrice
            // 
            this.CrownBasePrice.BoldSelectedPage = true;
            this.CrownBasePrice.Dock = System.Windows.Forms.DockStyle.Fill;
            this.CrownBasePrice.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
            this.CrownBasePrice.Location = new System.Drawing.Point(0, 0);
            this.CrownBasePrice.Name = "CrownBasePrice";
            this.CrownBasePrice.PositionTop = true;
            this.CrownBasePrice.SelectedIndex = 8;
            this.CrownBasePrice.SelectedTab = this.PrjSBDriveFee;
            this.CrownBasePrice.Size = new System.Drawing.Size(576, 456);
            this.CrownBasePrice.TabIndex = 0;
            this.CrownBasePrice.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
            this.PrjManControl,
            this.PrjMaterialDriveFee,
            this.PrjMaterial,
            this.PrjDfs,
            this.PrjMachine,
            this.PrjStoneStep,
            this.PrjStone,
            this.PrjAssort,
            this.PrjSBDriveFee});
            this.CrownBasePrice.SelectionChanged += new System.EventHandler(this.CrownBasePrice_SelectionChanged_1);
            // 
            // PrjManControl
            // 
            this.PrjManControl.Location = new System.Drawing.Point(0, 0);
            this.PrjManControl.Name = "PrjManControl";
            this.PrjManControl.Selected = false;
            this.PrjManControl.Size = new System.Drawing.Size(576, 431);
            this.PrjManControl.TabIndex = 0;
            this.PrjManControl.Title = "人工单价";
            // 
            // PrjMaterialDriveFee
            // 
            this.PrjMaterialDriveFee.Location = new System.Drawing.Point(0, 0);
            this.PrjMaterialDriveFee.Name = "PrjMaterialDriveFee";
            this.PrjMaterialDriveFee.Selected = false;
            this.PrjMaterialDriveFee.Size = new System.Drawing.Size(576, 431);
            this.PrjMaterialDriveFee.TabIndex = 1;
            this.PrjMaterialDriveFee.Title = "材料运杂费";
            // 
            // PrjMaterial
            // 
            this.PrjMaterial.Location = new System.Drawing.Point(0, 0);
            this.PrjMaterial.Name = "PrjMaterial";
            this.PrjMaterial.Selected = false;
            this.PrjMaterial.Size = new System.Drawing.Size(576, 431);
            this.PrjMaterial.TabIndex = 2;
            this.PrjMaterial.Title = "材料单价";
            // 
            // PrjDfs
            // 
            this.PrjDfs.Location = new System.Drawing.Point(0, 0);
            this.PrjDfs.Name = "PrjDfs";
            this.PrjDfs.Selected = false;
            this.PrjDfs.Size = new System.Drawing.Size(576, 431);
            this.PrjDfs.TabIndex = 3;
            this.PrjDfs.Title = "电水风单价";
            // 
            // PrjMachine
            // 
            this.PrjMachine.Location = new System.Drawing.Point(0, 0);
            this.PrjMachine.Name = "PrjMachine";
            this.PrjMachine.Selected = false;
            this.PrjMachine.Size = new System.Drawing.Size(576, 431);
            this.PrjMachine.TabIndex = 4;
            this.PrjMachine.Title = "机械单价";
            // 
            // PrjStoneStep
            // 
            this.PrjStoneStep.Location = new System.Drawing.Point(0, 0);
            this.PrjStoneStep.Name = "PrjStoneStep";
            this.PrjStoneStep.Selected = false;
            this.PrjStoneStep.Size = new System.Drawing.Size(576, 431);
            this.PrjStoneStep.TabIndex = 5;
            this.PrjStoneStep.Title = "砂石料工序单价";
            // 
            // PrjStone
            // 
            this.PrjStone.Location = new System.Drawing.Point(0, 0);
            this.PrjStone.Name = "PrjStone";
            this.PrjStone.Selected = false;
            this.PrjStone.Size = new System.Drawing.Size(576, 431);
            this.PrjStone.TabIndex = 6;
            this.PrjStone.Title = "砂石料单价";
            // 
            // PrjAssort
            // 
            this.PrjAssort.Location = new System.Drawing.Point(0, 0);
            this.PrjAssort.Name = "PrjAssort";
            this.PrjAssort.Selected = false;
            this.PrjAssort.Size = new System.Drawing.Size(576, 431);
            this.PrjAssort.TabIndex = 7;
            this.PrjAssort.Title = "配合比单价";
            // 
            // PrjSBDriveFee
            // 
            this.PrjSBDriveFee.Location = new System.Drawing.Point(0, 0);
            this.PrjSBDriveFee.Name = "PrjSBDriveFee";
            this.PrjSBDriveFee.Size = new System.Drawing.Size(576, 431);
            this.PrjSBDriveFee.TabIndex = 8;
            this.PrjSBDriveFee.Title = "设备运杂费率";
            // 
            // BasePriceControl
            // 
            this.Controls.Add(this.CrownBasePrice);
            this.Name = "BasePriceControl";
            this.Size = new System.Drawing.Size(576, 456);
            this.ResumeLayout(false);

		}
		#endregion
		/// <summary>
		/// Each block sets ItemForm and a CandoFlag, docks the child to fill its tab, and adds it
		/// to the matching tab page. A tab left without a child would make getCurPage return null
		/// for that tab.
		/// </summary>
		protected override void LoadInitial()
		{
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

			#region 人工单价
			this.PrjManCtl=new WaterCost.Ixtator.PageControls.Manual.PManualCalCtrl();
			PrjManCtl.ItemForm=this.ItemForm;
			// The labour page is given eCanRead, while the other pages get flags of their own,
			// such as eCanWrite for materials.
			PrjManCtl.CandoFlag=VbLibrary.CanDoEnum.eCanRead;
			PrjManCtl.Dock=System.Windows.Forms.DockStyle.Fill;
			this.PrjManControl.Controls.Add(this.PrjManCtl);
			#endregion
			#region 材料单价
			this.PMaterialCalControl=new WaterCost.Ixtator.PageControls.Material.PMaterialCalControl();
			this.PMaterialCalControl.ItemForm=this.ItemForm;
			this.PMaterialCalControl.CandoFlag=VbLibrary.CanDoEnum.eCanWrite;
			this.PMaterialCalControl.Dock=System.Windows.Forms.DockStyle.Fill;
			this.PrjMaterial.Controls.Add(this.PMaterialCalControl);

			#endregion
			#region 电水风单价
			this.PDFSCalCtrl=new WaterCost.Ixtator.PageControls.PDFSCalCtrl.PDFSCalCtrl();
			this.PDFSCalCtrl.ItemForm=this.ItemForm;
			this.PDFSCalCtrl.CandoFlag=VbLibrary.CanDoEnum.eCanDfs;
			this.PDFSCalCtrl.Dock=System.Windows.Forms.DockStyle.Fill;
			this.PrjDfs.Controls.Add(this.PDFSCalCtrl);
			#endregion
			#region 机械单价
			this.PMachineControl=new WaterCost.Ixtator.PageControls.Machine.PMachineControl();
			PMachineControl.ItemForm=ItemForm;
			this.PMachineControl.CandoFlag=VbLibrary.CanDoEnum.eCanBasePrice;
			this.PMachineControl.Dock=System.Windows.Forms.DockStyle.Fill;
			this.PrjMachine.Controls.Add(this.PMachineControl);
			#endregion
			#region 配合比单价
			PAssortCtrl=new WaterCost.Ixtator.PageControls.Assort.PAssortCtrl();
			PAssortCtrl.ItemForm=ItemForm;
			this.PAssortCtrl.CandoFlag=VbLibrary.CanDoEnum.eCanBasePrice ;
			this.PAssortCtrl.Dock=System.Windows.Forms.DockStyle.Fill;
			this.PrjAssort.Controls.Add(PAssortCtrl);
			#endregion
			#region 砂石料单价
			this.StoneCalControl=new WaterCost.Ixtator.PageControls.StoneCtrl.StoneCalControl();
			this.StoneCalControl.ItemForm=this.ItemForm;
			this.StoneCalControl.CandoFlag=VbLibrary.CanDoEnum.eCanCompute;
			this.StoneCalControl.Dock=System.Windows.Forms.DockStyle.Fill;
			this.PrjStone.Controls.Add(this.StoneCalControl);
			#endregion
			#region 设备运杂费
			this.SBDriveFeeControl=new WaterCost.Ixtator.PageControls.SBDriveFee.SBDriveFeeControl();
			this.SBDriveFeeControl.ItemForm=this.ItemForm;
			this.SBDriveFeeControl.CandoFlag=VbLibrary.CanDoEnum.eCanSBDriveFee;
			this.SBDriveFeeControl.Dock=System.Windows.Forms.DockStyle.Fill;
			this.PrjSBDriveFee.Controls.Add(this.SBDriveFeeControl);
			#endregion
			#region 材料运杂费单价
			this.PrjMaterialDrive=new WaterCost.Ixtator.PageControls.MaterialDrive.PrjMaterialDrive();
			this.PrjMaterialDrive.ItemForm=this.ItemForm;
			this.PrjMaterialDrive.CandoFlag=VbLibrary.CanDoEnum.eCanMaterialDrive;
			this.PrjMaterialDrive.Dock=System.Windows.Forms.DockStyle.Fill;
			this.PrjMaterialDriveFee.Controls.Add(this.PrjMaterialDrive);
			#endregion

			#region  工序单价
			
			// Unlike the other pages, this price control is given a price type and three data
			// sources taken from ItemForm.m_PrjModule, so a null ItemForm or project module throws
			// here.
			this.PrjStoneStepCtrl=new WaterCost.Ixtator.PageControls.EngineePrice.PEngineCtrl();
			this.PrjStoneStepCtrl.EngineeType		= Business.Static.PriceType.IntSsl;
			this.PrjStoneStepCtrl.Price				= ItemForm.m_PrjModule.m_prjPriceSsl;
			this.PrjStoneStepCtrl.Ration			= ItemForm.m_PrjModule.m_prjPriceRationSsl;
			this.PrjStoneStepCtrl.RationDetail      = ItemForm.m_PrjModule.m_prjRationDetailSsl;


			PrjStoneStepCtrl.ItemForm=this.ItemForm;
			this.PrjStoneStepCtrl.CandoFlag=VbLibrary.CanDoEnum.eCanStoneStep;
			PrjStoneStepCtrl.Dock=System.Windows.Forms.DockStyle.Fill;
			this.PrjStoneStep.Controls.Add(PrjStoneStepCtrl);
			#endregion

			// Subscribed here rather than in InitializeComponent, so tab changes trigger
			// permission checks only after the child pages exist.
			CrownBasePrice.SelectionChanged +=new EventHandler(CrownBasePrice_SelectionChanged);


            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}

		/// <summary>
		/// Returns the first PageControlBase child of the selected tab, or null when no tab is
		/// selected, the tab is empty, or none of its children is a page control.
		/// </summary>
		private WaterCost.Ixtator.PageControls.PageControlBase getCurPage()
		{
			Crownwood.Magic.Controls.TabPage page=this.CrownBasePrice.SelectedTab;
			if(page==null||page.Controls.Count==0)
				return null;
			WaterCost.Ixtator.PageControls.PageControlBase pagebase=null;
			foreach(Control control in page.Controls)
			{
				if(control is WaterCost.Ixtator.PageControls.PageControlBase)
				{
					pagebase=(WaterCost.Ixtator.PageControls.PageControlBase)control;
					break;
				}
			}
			return pagebase;
		}
		/// <summary>
		/// Forwards the permission check to the current tab's page only; pages in other tabs are
		/// checked when they become selected.
		/// </summary>
		public override void PurviewAuthentication()
		{
			ChangeCando();
		}
		private void ChangeCando()
		{
			WaterCost.Ixtator.PageControls.PageControlBase currentControlBase=getCurPage();
			if(currentControlBase==null)
				return;
			currentControlBase.PurviewAuthentication();
		}

		private void CrownBasePrice_SelectionChanged(object sender, System.EventArgs e)
		{
			ChangeCando();
		}

		/// <summary>
		/// Selecting each tab from index 0 to the last raises SelectionChanged on each change,
		/// which runs ChangeCando on every page in turn. The loop leaves the last tab selected,
		/// e.g. index 8 of nine tabs.
		/// </summary>
		protected override void FuncCalcluteAll()
		{
			for(int i=0;i<this.CrownBasePrice.TabPages.Count;i++)
				this.CrownBasePrice.SelectedIndex=i;
		}

		private void CrownBasePrice_SelectionChanged_1(object sender, System.EventArgs e)
		{
		
		}

}
}
