/*
 * Shows the machine-fix rows of a project in one tree grid and sends its commands to the module's
 * shared PrjStepMachineFix object. LoadInitial binds the grid and builds its toolbar, and
 * DataFromSource2UI loads and binds the rows. PurviewAuthentication sets the parent
 * StepGYSControl's price combo and rebuilds the drive-fee submenu from cmdDriveFees, which needs
 * the UIElement that LoadInitial creates. FuncCalcluteAll rewrites prices in the database and then
 * totals either the visible grid or, when the page has none, a grid built just for the
 * calculation.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using WaterCost.Ixtator;
using Business.PrjStepGys;
using System.Data;

namespace WaterCost.Ixtator.PageControls.StepGYS
{
	/// <summary>
	/// MachineFixControl 的摘要说明。
	/// </summary>
	public class MachineFixControl : WaterCost.Ixtator.PageControls.PageControlBase
	{
        private System.Windows.Forms.Panel panelMain;
        /// <summary>
        /// The only grid this page has, and the single entry returned by SortedBaseGrid.
        /// </summary>
        public BaseTree m_StepGYSMachineFix;

        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Set from outside this class. InsertDriveFeeManu casts each element to C1Command, and
        /// cmd_Click expects each command's UserData to be a DataRow; null means no submenu is
        /// built.
        /// </summary>
        public System.Collections.ArrayList cmdDriveFees = null;

		public MachineFixControl()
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
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
            this.panelMain = new System.Windows.Forms.Panel();
            this.m_StepGYSMachineFix = new WaterCost.Ixtator.BaseTree();
            this.panelMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_StepGYSMachineFix)).BeginInit();
            this.SuspendLayout();
            // 
            // panelMain
            // 
            this.panelMain.Controls.Add(this.m_StepGYSMachineFix);
            this.panelMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelMain.Location = new System.Drawing.Point(0, 0);
            this.panelMain.Name = "panelMain";
            this.panelMain.Size = new System.Drawing.Size(512, 464);
            this.panelMain.TabIndex = 0;
            // 
            // m_StepGYSMachineFix
            // 
            this.m_StepGYSMachineFix.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_StepGYSMachineFix.AutoResize = false;
            this.m_StepGYSMachineFix.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
                ":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
                "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
                "xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_StepGYSMachineFix.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_StepGYSMachineFix.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_StepGYSMachineFix.ExtendLastCol = true;
            this.m_StepGYSMachineFix.GridCaption = "";
            this.m_StepGYSMachineFix.GridName = "";
            this.m_StepGYSMachineFix.Location = new System.Drawing.Point(0, 0);
            this.m_StepGYSMachineFix.Name = "m_StepGYSMachineFix";
            this.m_StepGYSMachineFix.ParentGrid = null;
            this.m_StepGYSMachineFix.PrimaryKeyName = "";
            this.m_StepGYSMachineFix.Rows.DefaultSize = 18;
            this.m_StepGYSMachineFix.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
            this.m_StepGYSMachineFix.ShowCursor = true;
            this.m_StepGYSMachineFix.Size = new System.Drawing.Size(512, 464);
            this.m_StepGYSMachineFix.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}" +
                "\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}" +
                "\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}" +
                "\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}" +
                "\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" +
                "\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}" +
                "\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}" +
                "\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}" +
                "\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_StepGYSMachineFix.TabIndex = 10;
            this.m_StepGYSMachineFix.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_StepGYSMachineFix.UIElement = null;
            this.m_StepGYSMachineFix.UserData = null;
            this.m_StepGYSMachineFix.UserData2 = null;
            this.m_StepGYSMachineFix.UserData3 = null;
            this.m_StepGYSMachineFix.UserData4 = null;
            // 
            // MachineFixControl
            // 
            this.Controls.Add(this.panelMain);
            this.Name = "MachineFixControl";
            this.Size = new System.Drawing.Size(512, 464);
            this.panelMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_StepGYSMachineFix)).EndInit();
            this.ResumeLayout(false);

        }
		#endregion

		/// <summary>
		/// LoadInitial
		/// </summary>
		protected override void LoadInitial()
		{
            // Binds the grid to the module's PrjStepMachineFix, so toolbar clicks and
            // FuncCalcluteAll's totals act on the same object. GridName becomes the enum value's
            // name followed by "MachineFix".
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            this.m_StepGYSMachineFix.InitialBaseGrid(m_ItemForm.m_PrjTreeSetting, this.m_ItemForm.m_PrjModule.m_PrjStepMachineFix);
            this.m_PageName = WaterCost.Enum.EnumPageName.StepGYSMachineFix;
            this.m_StepGYSMachineFix.GridName = m_PageName + "MachineFix";

            this.m_StepGYSMachineFix.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);
            C1.Win.C1Command.C1ToolBar toolBar =
                this.m_StepGYSMachineFix.UIElement.CustmerToolBar("删除|同级插入|下级插入|上移|下移|升级|降级|汇总|运杂费");
            //插入按钮  頭部分	无对应单价
            C1.Win.C1Command.C1Command cmd2 = new C1.Win.C1Command.C1Command();
            cmd2.Text = "新建单价";
            cmd2.Image = UI.UIResource.ImageList.Images[UI.UIResourceIndex.Excel];
            C1.Win.C1Command.C1CommandLink link2 = new C1.Win.C1Command.C1CommandLink(cmd2);
            link2.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image | C1.Win.C1Command.ButtonLookFlags.Text;
            link2.Delimiter = true;
            // Index 0 puts the new-price command before every button CustmerToolBar made; the
            // import command below is appended after them.
            toolBar.CommandLinks.Insert(0, link2);
            cmd2.Click += new C1.Win.C1Command.ClickEventHandler(this.m_ItemForm.m_PrjModule.m_PrjStepMachineFix.NewPriceExcel_Click);
            
            
            C1.Win.C1Command.C1Command cmd3 = new C1.Win.C1Command.C1Command();
            cmd3.Text = "导入";
            cmd3.Image = UI.UIResource.ImageList.Images[UI.UIResourceIndex.Excel];
            C1.Win.C1Command.C1CommandLink share = new C1.Win.C1Command.C1CommandLink(cmd3);
            share.Delimiter = true;
            share.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image | C1.Win.C1Command.ButtonLookFlags.Text;
            toolBar.CommandLinks.Add(share);
            cmd3.Click += new C1.Win.C1Command.ClickEventHandler(this.m_ItemForm.m_PrjModule.m_PrjStepMachineFix.ImportExcel_Click);
            
            this.Controls.Add(toolBar);
            toolBar.Dock = System.Windows.Forms.DockStyle.Top;

            // One toolbar object serves as the grid's context menu and is also kept in UserData4.
            this.m_StepGYSMachineFix.GridContextMenu = toolBar;
            this.m_StepGYSMachineFix.UserData4 = toolBar;
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}

		/// <summary>
		/// DataFromSource2UI
		/// </summary>
		protected override void DataFromSource2UI()
		{
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            this.m_StepGYSMachineFix.UpdateData(true, Business.Static.EngineeListType.MachineFix, null);
            this.m_StepGYSMachineFix.BindData(null);
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }

        private void InsertDriveFeeManu()
        {
            // With no commands supplied, it returns early and leaves any earlier submenu as it
            // was; otherwise the submenu is cleared and rebuilt. Removing the handler before
            // adding it keeps one subscription per command, because a new delegate for the same
            // target and method compares equal. Repeated calls therefore don't make one click run
            // SuitDriveFee several times.
            if (this.cmdDriveFees == null) return;
            this.m_StepGYSMachineFix.UIElement.COMM_DRIVE_FEE.CommandLinks.Clear();
            C1.Win.C1Command.ClickEventHandler cmdClick = new C1.Win.C1Command.ClickEventHandler(this.cmd_Click);
            foreach (C1.Win.C1Command.C1Command cmd in this.cmdDriveFees)
            {
                C1.Win.C1Command.C1CommandLink cmdLink = new C1.Win.C1Command.C1CommandLink(cmd);
                this.m_StepGYSMachineFix.UIElement.COMM_DRIVE_FEE.CommandLinks.Add(cmdLink);
                cmd.Click -= cmdClick;
                cmd.Click += cmdClick;
            }
        }

        private void cmd_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            C1.Win.C1Command.C1Command cmd = (C1.Win.C1Command.C1Command)sender;
            // A UserData that is not a DataRow throws InvalidCastException; null is passed on to
            // SuitDriveFee as null.
            DataRow tmpRow = (DataRow)cmd.UserData;

            this.m_ItemForm.m_PrjModule.m_PrjStepMachineFix.SuitDriveFee(tmpRow);
        }
    
		/// <summary>
		/// PurviewAuthentication
		/// </summary>
		public override void PurviewAuthentication()
		{            
			base.PurviewAuthentication();

            // UserData must hold the parent StepGYSControl. The cast throws for any other type.
            StepGYSControl parentCtrl = (StepGYSControl)this.UserData;

            parentCtrl.ComposeMode = false;
            parentCtrl.comboBox1.Items.Clear();
            // InstallPrice becomes the combo's only entry and is selected.
            parentCtrl.comboBox1.Items.Add(Business.Static.PriceType.InstallPrice);
            parentCtrl.comboBox1.SelectedIndex = 0;
            // The parent's drive-fee commands are updated first, then the submenu is rebuilt from
            // cmdDriveFees.
            this.ItemForm.ctrlStepGYS.UpdateDriveFeeCommand();
            InsertDriveFeeManu();
        }
 
        protected override void FuncRefreshDataForSelected()
        {
            base.FuncRefreshDataForSelected();

            this.m_StepGYSMachineFix.UpdateData(true, null, null);
        }

        protected override void FuncCalcluteAll()
        {
            // Each Projtable row joined to projPrice on priceid gets that price divided by
            // FUN_GetUnitPreNum of its unit, cast to numeric(19,2); a price of 150 with a result
            // of 100 stores 1.50. This runs before any grid reload, so the reload reads the new
            // values.
            string strSql = @"update  a set a.price=  cast (   b.price / dbo.FUN_GetUnitPreNum( b.unit )  as numeric(19,2) ) 
                        
                        from  Projtable  A, projPrice B where a.priceid=b.priceid";
            this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, strSql);

            if (this.ItemForm.m_PrjModule.m_PrjStepMachineFix.TheGrid == null)
            {
                // No grid exists for this page, so a separate BaseTree is built off-screen over a
                // new PrjStepMachineFix bound to the same module. It is loaded and bound only so
                // that its totals can be aggregated.
                BaseTree basetree = new BaseTree();
                PrjStepMachineFix machineFix = new PrjStepMachineFix();
                machineFix.TheModule = this.m_ItemForm.m_PrjModule;
                basetree.InitialBaseGrid(null, machineFix);
                basetree.UpdateData(true, Business.Static.EngineeListType.MachineFix, null);
                basetree.BindData(null);

                if (this.m_ItemForm.m_PrjModule.m_PrjProperty.LimitPrice)
                {
                    machineFix.SetPriceDiff(2);
                    basetree.UpdateData(true, Business.Static.EngineeListType.MachineFix, null);
                }

                // Rows.Fixed counts the fixed rows, so this selects the first data row: with one
                // header row, Row becomes 1.
                basetree.Row = basetree.Rows.Fixed;

                machineFix.AggreteAllTotalNode();
            }
            else
            {
                // Same limit-price step as above, applied to the grid that is already shown, which
                // is reloaded in any case so the aggregation reads the prices updated above.
                if (this.m_ItemForm.m_PrjModule.m_PrjProperty.LimitPrice)
                {
                    this.ItemForm.m_PrjModule.m_PrjStepMachineFix.SetPriceDiff(2);
                }
                this.ItemForm.m_PrjModule.m_PrjStepMachineFix.TheGrid.UpdateData(true, null, null);
                this.ItemForm.m_PrjModule.m_PrjStepMachineFix.TheGrid.Row = this.ItemForm.m_PrjModule.m_PrjStepMachineFix.TheGrid.Rows.Fixed; ;
                this.ItemForm.m_PrjModule.m_PrjStepMachineFix.AggreteAllTotalNode();
                this.ActiveControl = this.ItemForm.m_PrjModule.m_PrjStepMachineFix.TheGrid;
            }
        }
    
        public override WaterCost.Ixtator.BaseGrid[] SortedBaseGrid
        {
            get 
            {                 
                BaseGrid[] c = new BaseGrid[1];
                c[0] = this.m_StepGYSMachineFix;               
                return c;
            }
        }
    }
}
