/*
 * Hosts four child page views, one in each tab of a tab control, and passes permission checks and
 * whole-page calculation down to them. LoadInitial builds the views, gives each the shared
 * ItemForm and its own permission flag, and docks each to fill its tab. Permission checks go only
 * to the view in the selected tab, both when the base class asks and whenever the user changes
 * tabs. Calculate-all walks the tabs in order and calculates each view in turn.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Data.SqlClient;

using WaterCost.Ixtator;
using WaterCost.Ixtator.PageControls;
using WaterCost.Enum;
using WaterCost.Ixtator.PageControls;
using VbLibrary;


using  Crownwood.Magic.Controls;
namespace Business.PageControls.FinalGYS
{
	public class PrjFinalGYS : WaterCost.Ixtator.PageControls.PageControlBase
	{
		private Crownwood.Magic.Controls.TabControl FinalGYSMain;
		private Crownwood.Magic.Controls.TabPage PageYear;
		private Crownwood.Magic.Controls.TabPage PageMoneyFlow;
		private Crownwood.Magic.Controls.TabPage PageMovePepole;
		private Crownwood.Magic.Controls.TabPage PageAllGYS;
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// These four views stay null until LoadInitial runs, so FuncCalcluteAll must not be called
		/// before then.
		/// </summary>
		private PrjMoneyYear PrjMoneyYear=null;
		private PrjMoneyMove PrjMoneyMove=null;
		private PrjpeopleMove PrjpeopleMove=null;
		private PrjAllGYS PrjAllGYS=null;
		public PrjFinalGYS()
		{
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
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
            this.FinalGYSMain = new Crownwood.Magic.Controls.TabControl();
            this.PageYear = new Crownwood.Magic.Controls.TabPage();
            this.PageMoneyFlow = new Crownwood.Magic.Controls.TabPage();
            this.PageMovePepole = new Crownwood.Magic.Controls.TabPage();
            this.PageAllGYS = new Crownwood.Magic.Controls.TabPage();
            this.SuspendLayout();
            // 
            // FinalGYSMain
            // 
            this.FinalGYSMain.BoldSelectedPage = true;
            this.FinalGYSMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.FinalGYSMain.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
            this.FinalGYSMain.Location = new System.Drawing.Point(0, 0);
            this.FinalGYSMain.Name = "FinalGYSMain";
            this.FinalGYSMain.PositionTop = true;
            this.FinalGYSMain.SelectedIndex = 0;
            this.FinalGYSMain.SelectedTab = this.PageYear;
            this.FinalGYSMain.Size = new System.Drawing.Size(600, 480);
            this.FinalGYSMain.TabIndex = 0;
            this.FinalGYSMain.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
            this.PageYear,
            this.PageMoneyFlow,
            this.PageMovePepole,
            this.PageAllGYS});
            // 
            // PageYear
            // 
            this.PageYear.Location = new System.Drawing.Point(0, 0);
            this.PageYear.Name = "PageYear";
            this.PageYear.Size = new System.Drawing.Size(600, 455);
            this.PageYear.TabIndex = 0;
            this.PageYear.Title = "分年度投资";
            // 
            // PageMoneyFlow
            // 
            this.PageMoneyFlow.Location = new System.Drawing.Point(0, 0);
            this.PageMoneyFlow.Name = "PageMoneyFlow";
            this.PageMoneyFlow.Selected = false;
            this.PageMoneyFlow.Size = new System.Drawing.Size(600, 455);
            this.PageMoneyFlow.TabIndex = 1;
            this.PageMoneyFlow.Title = "资金流量";
            // 
            // PageMovePepole
            // 
            this.PageMovePepole.Location = new System.Drawing.Point(0, 0);
            this.PageMovePepole.Name = "PageMovePepole";
            this.PageMovePepole.Selected = false;
            this.PageMovePepole.Size = new System.Drawing.Size(600, 455);
            this.PageMovePepole.TabIndex = 2;
            this.PageMovePepole.Title = "移民环境投资";
            // 
            // PageAllGYS
            // 
            this.PageAllGYS.Location = new System.Drawing.Point(0, 0);
            this.PageAllGYS.Name = "PageAllGYS";
            this.PageAllGYS.Selected = false;
            this.PageAllGYS.Size = new System.Drawing.Size(600, 455);
            this.PageAllGYS.TabIndex = 3;
            this.PageAllGYS.Title = "工程总概算";
            // 
            // PrjFinalGYS
            // 
            this.Controls.Add(this.FinalGYSMain);
            this.Name = "PrjFinalGYS";
            this.Size = new System.Drawing.Size(600, 480);
            this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Each view gets ItemForm before it is added to its tab, and a distinct CandoFlag that
		/// selects its own permission set. The SelectionChanged handler is attached only after all
		/// four tabs hold their views.
		/// </summary>
		protected override void LoadInitial()
		{
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

			this.PrjMoneyYear=new PrjMoneyYear();
			this.PrjMoneyYear.ItemForm=this.ItemForm;
            this.PrjMoneyYear.CandoFlag = VbLibrary.CanDoEnum.ccDoPrjMoneyYear;
            this.PrjMoneyYear.Dock=DockStyle.Fill;
            this.PageYear.Controls.Add(PrjMoneyYear);


			this.PrjMoneyMove=new PrjMoneyMove();
			this.PrjMoneyMove.ItemForm=this.ItemForm;
            this.PrjMoneyMove.CandoFlag = VbLibrary.CanDoEnum.ccDoPrjMoneyMove;
            this.PrjMoneyMove.Dock=DockStyle.Fill;
            this.PageMoneyFlow.Controls.Add(PrjMoneyMove);

			
			this.PrjpeopleMove=new PrjpeopleMove();
			this.PrjpeopleMove.ItemForm=this.ItemForm;
            this.PrjpeopleMove.CandoFlag = VbLibrary.CanDoEnum.ccDoPrjpeopleMove;
            this.PrjpeopleMove.Dock=DockStyle.Fill;
            this.PageMovePepole.Controls.Add(PrjpeopleMove);

			
			this.PrjAllGYS=new PrjAllGYS();
			this.PrjAllGYS.ItemForm=this.ItemForm;
            this.PrjAllGYS.CandoFlag = VbLibrary.CanDoEnum.ccDoPrjAllGYS;
            this.PrjAllGYS.Dock=DockStyle.Fill;
            this.PageAllGYS.Controls.Add(PrjAllGYS);

            FinalGYSMain.SelectionChanged += new EventHandler(FinalGYSMain_SelectionChanged);
            Cursor.Current = System.Windows.Forms.Cursors.Default;

		}
        /// <summary>
        /// Returns the first PageControlBase directly inside the selected tab. It returns null when
        /// no tab is selected, when the tab is empty, or when none of its controls is a
        /// PageControlBase.
        /// </summary>
        private PageControlBase getCurPage()
        {
            Crownwood.Magic.Controls.TabPage tp = FinalGYSMain.SelectedTab;
            if (tp == null || tp.Controls.Count == 0) return null;
            PageControlBase p=null;
            foreach (Control c in tp.Controls)
            {
                if (c is PageControlBase)
                {
                    p=(PageControlBase)c;
                    break;
                }
            }
            return p;
        }
        /// <summary>
        /// Does not call the base check; only the view in the current tab is checked now, and the
        /// other views are checked when their tab is selected.
        /// </summary>
        public override void PurviewAuthentication()
        {
            ChangeCando();
        }
        /// <summary>
        /// Does nothing before LoadInitial has filled the tabs, because getCurPage then returns
        /// null.
        /// </summary>
        private void ChangeCando()
        {
            PageControlBase p = getCurPage();
            if (p == null) return;
            p.PurviewAuthentication();
        }

        private void FinalGYSMain_SelectionChanged(object sender, EventArgs e)
        {
            ChangeCando();
        }
        protected override void FuncCalcluteAll()
        {
            // Entry i is the view in tab i, so the array must match the tab order and the tab
            // count.
            PageControlBase[] als = new PageControlBase[4] { PrjMoneyYear, PrjMoneyMove, PrjpeopleMove, PrjAllGYS };
            // Selects every tab in turn, which loads its view and runs its permission check, then
            // calculates that view; the array holds the views in tab order.
            for (int i = 0; i < this.FinalGYSMain.TabPages.Count; i++)
            {
                // When the loop ends, the last tab stays selected.
                this.FinalGYSMain.SelectedIndex = i;
                als[i].CalcluteAll();
            }
        }
	}
}
