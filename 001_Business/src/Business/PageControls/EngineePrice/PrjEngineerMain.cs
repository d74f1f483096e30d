/*
 * Hosts five tabs that are built empty by the designer code and filled in LoadInitial. Three of
 * them hold a price-editing control. Each of those is bound to its own price, ration and
 * ration-detail data from ItemForm's project module and has its own permission code. The other two
 * hold the fee-management and supplementary-ration controls. Switching tabs, or an outside call to
 * PurviewAuthentication, re-runs the permission check only on the control inside the visible tab.
 * FuncCalcluteAll recomputes prices from a stored-procedure result and then refreshes the page.
 */
using System;
using System.Data;
using System.Windows.Forms;

using VbLibrary;
namespace Business.PageControls.EngineePrice
{
	/// <summary>
	/// 描述：概预算主控件用页面
	/// </summary>
	public class PrjEngineerMain : WaterCost.Ixtator.PageControls.PageControlBase
	{
		#region 控件定义
		/// <summary>
		/// The tab control fills the whole page; its five pages carry no content until LoadInitial
		/// adds a docked child control to each.
		/// </summary>
		private Crownwood.Magic.Controls.TabControl CrownEngineerMain;
		private Crownwood.Magic.Controls.TabPage PrjFundation;
		private Crownwood.Magic.Controls.TabPage FixturePrice;
		private Crownwood.Magic.Controls.TabPage SemiPrice;
		private Crownwood.Magic.Controls.TabPage AppenRation;
		private Crownwood.Magic.Controls.TabPage FetchFee;
		private System.ComponentModel.Container components = null;
		#endregion

		/// <summary>
		/// 建筑工程单价控件
		/// </summary>
		private WaterCost.Ixtator.PageControls.EngineePrice.PEngineCtrl PEngineePrice=null;
		/// <summary>
		/// 安装工程单价控件
		/// </summary>
		private WaterCost.Ixtator.PageControls.EngineePrice.PEngineCtrl ctrlFixturePrice=null;
		/// <summary>
		/// 中间库单价控件
		/// </summary>
		private WaterCost.Ixtator.PageControls.EngineePrice.PEngineCtrl ctrlSemiPrice=null;
		/// <summary>
		/// 取费管理控件
		/// </summary>
		private WaterCost.Ixtator.PageControls.FetchFee.FetchFeeCtrl FetchFeeCtrl=null;

		/// <summary>
		/// 补充定额控件
		/// </summary>
		private WaterCost.Ixtator.PageControls.AppendRation.PappendRationCtrl PappendRationCtrl=null;

		/// <summary>
		/// Only the empty tabs exist after construction, so getCurPage returns null until
		/// LoadInitial has run.
		/// </summary>
		public PrjEngineerMain()
		{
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

		#region 控件初始化处理
		private void InitializeComponent()
		{
			this.CrownEngineerMain = new Crownwood.Magic.Controls.TabControl();
			this.PrjFundation = new Crownwood.Magic.Controls.TabPage();
			this.FixturePrice = new Crownwood.Magic.Controls.TabPage();
			this.SemiPrice = new Crownwood.Magic.Controls.TabPage();
			this.FetchFee = new Crownwood.Magic.Controls.TabPage();
			this.AppenRation = new Crownwood.Magic.Controls.TabPage();
			this.SuspendLayout();
			// 
			// CrownEngineerMain
			// 
			this.CrownEngineerMain.BoldSelectedPage = true;
			this.CrownEngineerMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.CrownEngineerMain.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
			this.CrownEngineerMain.Location = new System.Drawing.Point(0, 0);
			this.CrownEngineerMain.Name = "CrownEngineerMain";
			this.CrownEngineerMain.PositionTop = true;
			this.CrownEngineerMain.SelectedIndex = 0;
			this.CrownEngineerMain.SelectedTab = this.PrjFundation;
			this.CrownEngineerMain.Size = new System.Drawing.Size(464, 408);
			this.CrownEngineerMain.TabIndex = 0;
			this.CrownEngineerMain.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
																								PrjFundation,
																								FixturePrice,
																								SemiPrice,
																								this.FetchFee,
																								AppenRation});
			// 
			// PrjFundation
			// 
			this.PrjFundation.Location = new System.Drawing.Point(0, 0);
			this.PrjFundation.Name = "PrjFundation";
			this.PrjFundation.Size = new System.Drawing.Size(464, 383);
			this.PrjFundation.TabIndex = 0;
			this.PrjFundation.Title = "建筑工程单价";
			// 
			// FixturePrice
			// 
			this.FixturePrice.Location = new System.Drawing.Point(0, 0);
			this.FixturePrice.Name = "FixturePrice";
			this.FixturePrice.Selected = false;
			this.FixturePrice.Size = new System.Drawing.Size(464, 383);
			this.FixturePrice.TabIndex = 1;
			this.FixturePrice.Title = "安装工程单价";
			// 
			// SemiPrice
			// 
			this.SemiPrice.Location = new System.Drawing.Point(0, 0);
			this.SemiPrice.Name = "SemiPrice";
			this.SemiPrice.Selected = false;
			this.SemiPrice.Size = new System.Drawing.Size(464, 383);
			this.SemiPrice.TabIndex = 2;
			this.SemiPrice.Title = "中间单价";
			// 
			// FetchFee
			// 
			this.FetchFee.Location = new System.Drawing.Point(0, 0);
			this.FetchFee.Name = "FetchFee";
			this.FetchFee.Selected = false;
			this.FetchFee.Size = new System.Drawing.Size(464, 383);
			this.FetchFee.TabIndex = 4;
			this.FetchFee.Title = "取费管理";
			// 
			// AppenRation
			// 
			this.AppenRation.Location = new System.Drawing.Point(0, 0);
			this.AppenRation.Name = "AppenRation";
			this.AppenRation.Selected = false;
			this.AppenRation.Size = new System.Drawing.Size(464, 383);
			this.AppenRation.TabIndex = 3;
			this.AppenRation.Title = "补充定额";
			// 
			// PrjEngineerMain
			// 
			this.Controls.Add(this.CrownEngineerMain);
			this.Name = "PrjEngineerMain";
			this.Size = new System.Drawing.Size(464, 408);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// 初始化页面
		/// </summary>
		protected override void LoadInitial()
		{
			Cursor.Current = Cursors.WaitCursor;
			// The three price tabs share the PEngineCtrl type. They differ only in EngineeType,
			// the three data objects handed over from the project module, and the CandoFlag
			// permission code.
			PEngineePrice=new WaterCost.Ixtator.PageControls.EngineePrice.PEngineCtrl();
			PEngineePrice.EngineeType=Business.Static.PriceType.IntConstruct;
			PEngineePrice.Price=ItemForm.m_PrjModule.m_prjPriceFoundation;
			PEngineePrice.Ration=m_ItemForm.m_PrjModule.m_prjPriceRationFoundation;
			PEngineePrice.RationDetail=m_ItemForm.m_PrjModule.m_prjRationDetailFoundation;
			PEngineePrice.ItemForm=ItemForm;
			PEngineePrice.CandoFlag=CanDoEnum.JGYSDJ;
			PEngineePrice.Dock=DockStyle.Fill;
			PrjFundation.Controls.Add(PEngineePrice);

			ctrlFixturePrice = new WaterCost.Ixtator.PageControls.EngineePrice.PEngineCtrl();
			ctrlFixturePrice.EngineeType=Business.Static.PriceType.IntInsatll;
			ctrlFixturePrice.Price=ItemForm.m_PrjModule.m_prjPriceSetup;
			ctrlFixturePrice.Ration=ItemForm.m_PrjModule.m_prjPriceRationSetup;
			ctrlFixturePrice.RationDetail=m_ItemForm.m_PrjModule.m_prjRationDetailSetup;
			ctrlFixturePrice.ItemForm=ItemForm;
			ctrlFixturePrice.CandoFlag=CanDoEnum.AZGCDJ;
			ctrlFixturePrice.Dock=DockStyle.Fill;
			FixturePrice.Controls.Add(ctrlFixturePrice);

			ctrlSemiPrice = new WaterCost.Ixtator.PageControls.EngineePrice.PEngineCtrl();
			ctrlSemiPrice.EngineeType=Business.Static.PriceType.IntSemi;
			ctrlSemiPrice.Price=ItemForm.m_PrjModule.m_prjPriceSemi;
			ctrlSemiPrice.Ration=m_ItemForm.m_PrjModule.m_prjPriceRationSemi;
			ctrlSemiPrice.RationDetail=m_ItemForm.m_PrjModule.m_prjRationDetailSemi;
			ctrlSemiPrice.ItemForm=ItemForm;
			ctrlSemiPrice.CandoFlag=CanDoEnum.ZJKDJSZ;
			ctrlSemiPrice.Dock=DockStyle.Fill;
			SemiPrice.Controls.Add(ctrlSemiPrice);

			FetchFeeCtrl=new WaterCost.Ixtator.PageControls.FetchFee.FetchFeeCtrl();
			FetchFeeCtrl.ItemForm=ItemForm;
			FetchFeeCtrl.CandoFlag=CanDoEnum.QFGL;
			FetchFeeCtrl.Dock=DockStyle.Fill;
			this.FetchFee.Controls.Add(FetchFeeCtrl);
			PappendRationCtrl=new WaterCost.Ixtator.PageControls.AppendRation.PappendRationCtrl();
			PappendRationCtrl.ItemForm=ItemForm;
			PappendRationCtrl.CandoFlag=CanDoEnum.BCDE;
			PappendRationCtrl.Dock=DockStyle.Fill;
			AppenRation.Controls.Add(PappendRationCtrl);
			// The handler is attached only after every tab holds its control, so a tab switch
			// always finds a child to check.
			this.CrownEngineerMain.SelectionChanged+=new EventHandler(CrownEngineerMain_SelectionChanged);
			Cursor.Current=Cursors.Default;
		}
		/// <summary>
		/// 动态获取当前页面
		/// </summary>
		/// <returns></returns>
		private WaterCost.Ixtator.PageControls.PageControlBase getCurPage()
		{
			// Returns the first child deriving from PageControlBase in the selected tab; null when
			// no tab is selected, the tab is empty, or no child has that base type.
			Crownwood.Magic.Controls.TabPage curTabPage=this.CrownEngineerMain.SelectedTab;
			if(null==curTabPage || curTabPage.Controls.Count==0)
			{
				return null;
			}
			else
			{
				WaterCost.Ixtator.PageControls.PageControlBase curPageControlBase=null;
				foreach(System.Windows.Forms.Control curContrl in curTabPage.Controls)
				{
					if(curContrl is WaterCost.Ixtator.PageControls.PageControlBase)
					{
						curPageControlBase=curContrl as WaterCost.Ixtator.PageControls.PageControlBase;
						break;
					}
				}
				return curPageControlBase;
			}

		}
		/// <summary>
		/// Only the visible tab's control is re-checked here; the others are checked when the user
		/// switches to them.
		/// </summary>
		public override void PurviewAuthentication()
		{
			ChangeCando();
		}
		/// <summary>
		/// 改变权限【增删改】
		/// </summary>
		private void ChangeCando()
		{
			WaterCost.Ixtator.PageControls.PageControlBase curPageControlBase =getCurPage();
			if (null==curPageControlBase)
			{
				return;
			}
            curPageControlBase.PurviewAuthentication();
		}
		/// <summary>
		/// Re-applies add/delete/edit permissions to the control of the newly selected tab.
		/// </summary>
		private void CrownEngineerMain_SelectionChanged(object sender, EventArgs e)
		{
            ChangeCando();
		}

		protected override void FuncCalcluteAll()
		{
			// The text becomes "[DBO].[GS_ProjPrice_Select] 'admin',2147483647" and runs as plain
			// command text; only the first result table is used.
			string sql="[DBO].[GS_ProjPrice_Select] 'admin',{0}";
			sql=string.Format(sql,int.MaxValue);
			DataTable rdoCarry = ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text, sql).Tables[0];
			for (int i = 0; i < rdoCarry.Rows.Count; i++)
			{
				// Every row goes to the building-works ration-detail object, whichever tab is
				// selected.
				ItemForm.m_PrjModule.m_prjRationDetailFoundation.CalcluteEngineePrice(rdoCarry.Rows[i]);
			}
			// Refreshes the page once, after all rows have been recalculated.
			UpdateData(true);
		}
	}
}
