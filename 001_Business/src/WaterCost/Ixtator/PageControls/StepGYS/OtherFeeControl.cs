/*
 * Shows a project's other-fee rows in one tree grid and sends its commands to the module's shared
 * PrjStepOtherFee object. LoadInitial binds the grid and builds a toolbar with an import command,
 * and DataFromSource2UI loads and binds the rows. PurviewAuthentication switches the parent
 * StepGYSControl into compose mode, and ConstructPrice becomes the only price type.
 * FuncCalcluteAll rewrites prices in SQL, then reloads and totals either the visible grid or an
 * off-screen one built when the page has no grid.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;
using C1.Win.C1FlexGrid;
using WaterCost.Ixtator;

namespace WaterCost.Ixtator.PageControls.StepGYS
{
	/// <summary>
	/// OtherFeeControl 的摘要说明。
	/// </summary>
	public class OtherFeeControl : WaterCost.Ixtator.PageControls.PageControlBase
	{        
        #region 控件  

        private System.Windows.Forms.Panel panelMain;
        /// <summary>
        /// The only grid this page has, and the single entry returned by SortedBaseGrid.
        /// </summary>
        public WaterCost.Ixtator.BaseTree m_StepGYSOtherFee;
        #endregion

        private System.ComponentModel.Container components = null;

        public OtherFeeControl()
		{			
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
            base.Dispose(disposing);
		}

		#region Component Designer generated code
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
            this.panelMain = new System.Windows.Forms.Panel();
            this.m_StepGYSOtherFee = new WaterCost.Ixtator.BaseTree();
            this.panelMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_StepGYSOtherFee)).BeginInit();
            this.SuspendLayout();
            // 
            // panelMain
            // 
            this.panelMain.Controls.Add(this.m_StepGYSOtherFee);
            this.panelMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelMain.Location = new System.Drawing.Point(0, 0);
            this.panelMain.Name = "panelMain";
            this.panelMain.Size = new System.Drawing.Size(776, 472);
            this.panelMain.TabIndex = 0;
            // 
            // m_StepGYSOtherFee
            // 
            this.m_StepGYSOtherFee.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_StepGYSOtherFee.AutoResize = false;
            this.m_StepGYSOtherFee.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
                ":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
                "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
                "xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_StepGYSOtherFee.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_StepGYSOtherFee.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_StepGYSOtherFee.ExtendLastCol = true;
            this.m_StepGYSOtherFee.GridName = "";
            this.m_StepGYSOtherFee.Location = new System.Drawing.Point(0, 0);
            this.m_StepGYSOtherFee.Name = "m_StepGYSOtherFee";
            this.m_StepGYSOtherFee.ParentGrid = null;
            this.m_StepGYSOtherFee.PrimaryKeyName = "";
            this.m_StepGYSOtherFee.Rows.DefaultSize = 18;
            this.m_StepGYSOtherFee.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
            this.m_StepGYSOtherFee.ShowCursor = true;
            this.m_StepGYSOtherFee.Size = new System.Drawing.Size(776, 472);
            this.m_StepGYSOtherFee.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}" +
                "\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}" +
                "\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}" +
                "\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}" +
                "\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" +
                "\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}" +
                "\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}" +
                "\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}" +
                "\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_StepGYSOtherFee.TabIndex = 11;
            this.m_StepGYSOtherFee.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_StepGYSOtherFee.UIElement = null;
            this.m_StepGYSOtherFee.UserData = null;
            this.m_StepGYSOtherFee.UserData2 = null;
            this.m_StepGYSOtherFee.UserData3 = null;
            this.m_StepGYSOtherFee.UserData4 = null;
            // 
            // OtherFeeControl
            // 
            this.Controls.Add(this.panelMain);
            this.Name = "OtherFeeControl";
            this.Size = new System.Drawing.Size(776, 472);
            this.panelMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_StepGYSOtherFee)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

		/// <summary>
		/// LoadInitial
		/// </summary>
		protected override void LoadInitial()
		{
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            // Binds the grid to the module's PrjStepOtherFee, so the import command and
            // FuncCalcluteAll's totals act on that same object.
            this.m_StepGYSOtherFee.InitialBaseGrid(m_ItemForm.m_PrjTreeSetting, this.m_ItemForm.m_PrjModule.m_PrjStepOtherFee);

            this.m_PageName = WaterCost.Enum.EnumPageName.StepGYSOtherFee;
            // The grid name is the enum value's name followed by "_Fundation".
            this.m_StepGYSOtherFee.GridName = m_PageName + "_Fundation";

            this.m_StepGYSOtherFee.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);
            C1.Win.C1Command.C1ToolBar toolBar = this.m_StepGYSOtherFee.UIElement.CustmerToolBar("删除|同级插入|下级插入|上移|下移|升级|降级|汇总");
            // The toolbar is assigned before the import link is added, but the grid receives the
            // same object, so it does not get a separate copy.
            this.m_StepGYSOtherFee.GridContextMenu = toolBar;
            C1.Win.C1Command.C1Command cmd3 = new C1.Win.C1Command.C1Command();
            cmd3.Text = "导入";
            cmd3.Image = UI.UIResource.ImageList.Images[UI.UIResourceIndex.Excel];
            C1.Win.C1Command.C1CommandLink share = new C1.Win.C1Command.C1CommandLink(cmd3);
            share.Delimiter = true;
            share.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image | C1.Win.C1Command.ButtonLookFlags.Text;
            toolBar.CommandLinks.Add(share);
            cmd3.Click += new C1.Win.C1Command.ClickEventHandler(this.m_ItemForm.m_PrjModule.m_PrjStepOtherFee.ImportExcel_Click);
            
            this.Controls.Add(toolBar);
            toolBar.Dock = System.Windows.Forms.DockStyle.Top;
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}

		/// <summary>
		/// DataFromSource2UI
		/// </summary>
		protected override void DataFromSource2UI()
		{
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            // Loads the OtherFee list and then binds it. The wait cursor is shown meanwhile.
            this.m_StepGYSOtherFee.UpdateData(true, Business.Static.EngineeListType.OtherFee, null);
            this.m_StepGYSOtherFee.BindData(null);

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }
    
		/// <summary>
		/// PurviewAuthentication
		/// </summary>
		public override void PurviewAuthentication()
		{            
			base.PurviewAuthentication();

            // Repaints the grid each time permissions are applied.
            this.m_StepGYSOtherFee.Invalidate();
            StepGYSControl parentCtrl = (StepGYSControl)this.UserData;
            // Compose mode is switched on, and ConstructPrice becomes the only entry in the price
            // combo and is selected.
            parentCtrl.ComposeMode = true;
            parentCtrl.comboBox1.Items.Clear();
            parentCtrl.comboBox1.Items.Add(Business.Static.PriceType.ConstructPrice);
            parentCtrl.comboBox1.SelectedIndex = 0;
        }

        protected override void FuncRefreshDataForSelected()
        {
            base.FuncRefreshDataForSelected();
            this.m_StepGYSOtherFee.UpdateData(true, null, null);
        }

        protected override void FuncCalcluteAll()
        {
            // Each Projtable row joined to projPrice on priceid gets that price divided by
            // FUN_GetUnitPreNum of its unit, rounded to numeric(19,2). The update runs before any
            // reload so the totals use the new prices.
            string strSql = @"update  a set a.price=  cast (   b.price / dbo.FUN_GetUnitPreNum( b.unit )  as numeric(19,2) )   
                        from  Projtable  A, projPrice B where a.priceid=b.priceid";
            this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, strSql);

            if (this.ItemForm.m_PrjModule.m_PrjStepOtherFee.TheGrid == null)
            {
                // No grid exists for this page, so an off-screen BaseTree is built over a new
                // PrjStepOtherFee bound to the same module. Unlike the machine-fix page, no
                // limit-price step runs here.
                WaterCost.Ixtator.BaseTree basetree = new WaterCost.Ixtator.BaseTree();
                Business.PrjStepGys.PrjStepOtherFee ee = new Business.PrjStepGys.PrjStepOtherFee();
                ee.TheModule = this.m_ItemForm.m_PrjModule;
                basetree.InitialBaseGrid(null, ee);
                basetree.UpdateData(true, Business.Static.EngineeListType.OtherFee, null);
                basetree.BindData(null);
                // Rows.Fixed counts the fixed rows, so the first data row is selected before
                // totals are aggregated.
                basetree.Row = basetree.Rows.Fixed;
                ee.AggreteAllTotalNode();
            }
            else
            {
                // The shown grid is reloaded so the totals read the prices updated above. The
                // cursor then moves to the first non-fixed row before aggregating, so no cell on
                // the visible grid is still being edited during the recalculation.
                this.ItemForm.m_PrjModule.m_PrjStepOtherFee.TheGrid.UpdateData(true, null, null);
                this.ItemForm.m_PrjModule.m_PrjStepOtherFee.TheGrid.Row = this.ItemForm.m_PrjModule.m_PrjStepOtherFee.TheGrid.Rows.Fixed; ;
                this.ItemForm.m_PrjModule.m_PrjStepOtherFee.AggreteAllTotalNode();
                this.ActiveControl = this.ItemForm.m_PrjModule.m_PrjStepOtherFee.TheGrid;
            }
        }

        public override WaterCost.Ixtator.BaseGrid[] SortedBaseGrid
        {
            get 
            {                 
                // Returns a one-element array, since this page has just one grid.
                BaseGrid[] c = new BaseGrid[1];
                c[0] = this.m_StepGYSOtherFee;               
                return c;
            }
        }
    }
}
