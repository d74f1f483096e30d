/*
 * Base user control for pages hosted in a FormItem's tab control. Assigning ItemForm wires the
 * tab-switch events and the Load handler and runs ConstructionInitial. On Load the page runs
 * LoadInitial, reads data, activates the selected tab's page and then reapplies saved panel
 * bounds. Dispose writes those bounds back through ConfigManager under m_PageName. Refresh paths
 * save each grid's cursor row before calling the virtual hooks and restore it afterwards.
 * PurviewAuthentication decides whether the page is editable.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using VbLibrary;
using UI.Setting;
using UI;
namespace WaterCost.Ixtator.PageControls
{
	public class PageControlBase : System.Windows.Forms.UserControl, IPageControl
	{
		protected FormItem m_ItemForm = null;
		public String m_PageName = "";

		private VbLibrary.CanDoEnum _CandoFlag = default(VbLibrary.CanDoEnum);
		public Object UserData = null;//各模块自定义的参数
		public bool MultiUser = false ;

		public UI.UIElement m_PrjUIElement=null ;


		/// <summary>
		/// Cursor rows saved by SaveGridInfo, kept parallel to the SortedBaseGrid array.
		/// </summary>
		int[] ArrRow;



		/// <summary>
		/// Write-only. It first toggles grids, trees and toolbars, then calls the matching subclass
		/// hook.
		/// </summary>
		public bool AllowEdit
		{
			set
			{
				enableAll(this,value);

				if(value)
					EnableAllowEdit();
				else
					DisableAllowEdit();
			}

		}
		/// <summary>
		/// Grids, trees and toolbars are switched as a whole and not descended into. Any other
		/// control is only searched for such children, so its own Enabled state is left alone.
		/// </summary>
		void enableAll(System.Windows.Forms.Control ctrl, bool enable)
		{
			foreach (System.Windows.Forms.Control subCtrl in ctrl.Controls)
			{
				if ((subCtrl is BaseGrid) || (subCtrl is BaseTree))
					((BaseGrid)subCtrl).Enabled = enable;
				else if (subCtrl is C1.Win.C1Command.C1ToolBar)
					subCtrl.Enabled = enable;
				else
					enableAll(subCtrl,enable);
			}

		}
		protected virtual void EnableAllowEdit()
		{


		}
		protected virtual void DisableAllowEdit()
		{


		}
		public virtual VbLibrary.CanDoEnum CandoFlag
		{
			set{ _CandoFlag=value;}
			get{return _CandoFlag;}
		}

		private void InitializeComponent()
		{
			// 
			// PageControlBase
			// 
			this.Name = "PageControlBase";
			this.Size = new System.Drawing.Size(368, 176);
		}
		public PageControlBase()
		{
		}

		private bool haveAdvised = false;

		/// <summary>
		/// The closing hook runs first, then the layout is saved. The layout is saved only when
		/// m_PageName is set, and whatever the value of disposing.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
            DoSomeWhenClosing();
			if( !"".Equals(m_PageName))
				VbLibrary.ConfigManager.Write(m_PageName+"_ControlInfo",getControlsInfo()) ;
			base.Dispose( disposing );
		}
        protected virtual void DoSomeWhenClosing()
        {

        }
		/// <summary>
		/// Only the first assignment subscribes to the tab events, hooks Load and calls
		/// ConstructionInitial. Later assignments only replace m_ItemForm. If the first assignment
		/// throws, haveAdvised stays false and the wiring is attempted again next time.
		/// </summary>
		public FormItem  ItemForm
		{
			set
			{
				try
				{
					m_ItemForm = value;
					if (!haveAdvised)
					{
						m_ItemForm.tabControl.SelectionChanging += new EventHandler(this.tabControl_SelectionChanging);
						m_ItemForm.tabControl.SelectionChanged += new EventHandler(this.tabControl_SelectionChanged);
						this.Load += new System.EventHandler(this.PageControlBase_Load);
						this.ConstructionInitial();
						haveAdvised = true;
					}

				}
				finally
				{

				}

			}
			get {return m_ItemForm;}
		}

		/// <summary>
		/// Returns the first PageControlBase directly on the selected tab page. It returns null
		/// when there is none or when any step throws, such as when no form or tab is set.
		/// </summary>
		PageControlBase getActiveControl()
		{
			try
			{
				Crownwood.Magic.Controls.TabPage tp = m_ItemForm.tabControl.SelectedTab;
				foreach (System.Windows.Forms.Control ctrl in tp.Controls)
				{
					if (ctrl is PageControlBase)
					{
						PageControlBase pageControl = (PageControlBase)ctrl;
						return pageControl;
					}
				}
				return null;
			}
			catch (Exception)
			{
				return null;
			}
			finally
			{

			}
		
		}

		/// <summary>
		/// Each handler acts on the selected page, not on this instance. Changing fires before the
		/// switch, so the page being left is deactivated; Changed then activates the newly selected
		/// page.
		/// </summary>
		private void tabControl_SelectionChanging(object sender, EventArgs e)
		{
			PageControlBase pageCtrl = getActiveControl();
			if (pageCtrl == null)
				return;
			pageCtrl.DeActiveUI();
		}

		private void tabControl_SelectionChanged(object sender, EventArgs e)
		{
			PageControlBase pageCtrl = getActiveControl();
			if (pageCtrl == null)
				return;
			pageCtrl.ActiveUI();
		}
		protected virtual bool ActiveUI()
		{
			return true;
		}
		protected virtual bool DeActiveUI()
		{
			return true;
		}


		protected virtual void ConstructionInitial()
		{
		}

		protected virtual void LoadInitial()
		{
		}

		public void UpdateData(Boolean read)
		{
			if (read)
			{
				SaveGridInfo();//在数据刷新之前，先保存一下，否则DataFromSource2UI会覆盖掉dataview
				DataFromSource2UI();		
				RestoreGridInfo();
			}
			else
				DataFromUI2Source();
		}
		
		protected virtual void DataFromSource2UI()
		{	
		}

		protected virtual void DataFromUI2Source()
		{
		}
		/// <summary>
		/// Records the edges of direct child Panels that have a name. Other controls are skipped,
		/// so the array may be empty.
		/// </summary>
		UI.Setting.ControlInfo[] getControlsInfo()
		{
			int count = Controls.Count;

			System.Collections.IList ctrlCollection = new System.Collections.ArrayList();
			foreach (System.Windows.Forms.Control ctrl in Controls)
			{
				if (ctrl.Name.Equals(""))
					continue;
				if (!(ctrl is System.Windows.Forms.Panel))
					continue ;
                UI.Setting.ControlInfo ctrlInfo = new UI.Setting.ControlInfo();
				ctrlInfo.ControlName = ctrl.Name;
				ctrlInfo.left=ctrl.Left;
				ctrlInfo.right=ctrl.Right ;
				ctrlInfo.top=ctrl.Top ;
				ctrlInfo.bottom=ctrl.Bottom ;

                ctrlCollection.Add(ctrlInfo);
			}
			UI.Setting.ControlInfo[] ctrlInfos = new UI.Setting.ControlInfo[ctrlCollection.Count];
			ctrlCollection.CopyTo(ctrlInfos, 0);
			return ctrlInfos;
		}

        /// <summary>
        /// Restores bounds by matching names. Left 10 and right 210 give a width of 200. Saved
        /// entries with no matching panel are ignored.
        /// </summary>
        void setControlsInfo( )
        {
            UI.Setting.ControlInfo[] ctrlInfos = (UI.Setting.ControlInfo[]) VbLibrary.ConfigManager.Read(m_PageName + "_ControlInfo");
			if( ctrlInfos==null )
				return ;
			int count = ctrlInfos.Length;
			foreach (System.Windows.Forms.Control ctrl in Controls)
			{
				if (ctrl.Name.Equals(""))
					continue;
				if (!(ctrl is System.Windows.Forms.Panel))
					continue ;
				for(int i=0;i<count;i++)
				{
                    UI.Setting.ControlInfo ctrlInfo = ctrlInfos[i];
					if( ctrl.Name.Equals(ctrlInfo.ControlName))
					{
						ctrl.Left=ctrlInfo.left;
						ctrl.Width = ctrlInfo.right-ctrlInfo.left;
						ctrl.Top=ctrlInfo.top;
						ctrl.Height = ctrlInfo.bottom-ctrlInfo.top;
					}
				}
			}
        }


        bool cando = false;
        public bool CanDo { get { return cando; } }
        /// <summary>
        /// Releases the rights held by the previously active page, refreshes data, then checks
        /// permission. The finally block always makes this page the ItemForm's ActivePage, even
        /// when a step throws.
        /// </summary>
        public virtual void PurviewAuthentication()
        {
            try
            {
                if (ItemForm.ActivePage != null && ItemForm.ActivePage.CanDo)
                    ItemForm.m_PrjModule.DisableCanDo(ItemForm.ActivePage.CandoFlag, ItemForm.ActivePage.MultiUser);
                FuncRefreshDataForSelected();
                // A bitwise test of the user's rights against this page's flag. For example,
                // UserCanDo 6 with flag 4 gives 4, so editing is allowed. Even then, EnableCando
                // can still refuse, and the page then shows READONLY_OTEROPEN.
                cando = (ItemForm.m_PrjModule.UserCanDo & (int)CandoFlag) == 0 ? false : true;
                if (cando)
                {
                    cando = ItemForm.m_PrjModule.EnableCando(CandoFlag, MultiUser);
                    if (!cando)
                        ItemForm.labelReadOnly.Text = VbLibrary.Resource.Items["READONLY_OTEROPEN"];
                }
                else
                    ItemForm.labelReadOnly.Text = VbLibrary.Resource.Items["READONLY_CANNTDO"];
                if (cando)
                    ItemForm.labelReadOnly.Visible = false;
                else
                {
                    ItemForm.labelReadOnly.Visible = true;
                    this.Controls.Add(ItemForm.labelReadOnly);//将这个Label加到当前页的上方，显示为“非己合同不可以编辑”
                }
                TheFirstLoad = false;
                this.AllowEdit = cando;
            }
            finally
            {

                ItemForm.ActivePage = this;//刷新ItemForm.ActivePage，供模块讲菜单加到当前激活页的菜单中
            }
        }
        public bool TheFirstLoad = true;
        /// <summary>
        /// The order is: load hook, data read, activation of the selected page, then saved panel
        /// bounds applied last. If no page is found on the selected tab, the steps after it do not
        /// run.
        /// </summary>
        private void PageControlBase_Load(object sender, System.EventArgs e)
        {
            this.Cursor = Cursors.WaitCursor;
            LoadInitial();
            UpdateData(true);
            PageControlBase pageCtrl = getActiveControl();
            if (pageCtrl == null)
                return;
            pageCtrl.ActiveUI();
            setControlsInfo();
            this.Cursor = Cursors.Default;

        }
        protected virtual void FuncRefreshDataForSelected()
        {

        }
        protected virtual void FuncCalcluteAll()
        {
        }

        #region IPageControl 成员
        /// <summary>
        /// Null turns off row save and restore. An override must return an array of the same length
        /// in SaveGridInfo and RestoreGridInfo, because ArrRow is indexed by it.
        /// </summary>
        public virtual BaseGrid[] SortedBaseGrid
        {
            get { return null; }
        }
        private void SaveGridInfo()
        {
            if (SortedBaseGrid == null)
                return;
            ArrRow = new int[SortedBaseGrid.Length];
            for (int i = 0; i < SortedBaseGrid.Length; i++)
            {
                if (SortedBaseGrid[i] != null)
                    ArrRow[i] = SortedBaseGrid[i].Row;
            }
        }
        private void RestoreGridInfo()
        {
            if (SortedBaseGrid == null)
                return;
            for (int i = 0; i < SortedBaseGrid.Length; i++)
            {
                // A row is reassigned only when it changed, so unchanged grids are not touched.
                if (SortedBaseGrid[i] != null && SortedBaseGrid[i].Row != ArrRow[i])
                    SortedBaseGrid[i].Row = ArrRow[i];
            }
        }
        /// <summary>
        /// Both public refresh entry points wrap their hook with a row save and restore, like
        /// UpdateData(true).
        /// </summary>
        public void RefreshDataForSelected()
        {
            SaveGridInfo();
            FuncRefreshDataForSelected();
            RestoreGridInfo();
        }

        public void CalcluteAll()
        {
            SaveGridInfo();
            FuncCalcluteAll();
            RestoreGridInfo();
        }

        #endregion
    }
}
