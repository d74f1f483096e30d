/*
 * Shows three linked grids of material fee data: a fee list across the top, and below it a main
 * grid on the left and a detail grid filling the rest, with splitters between them. LoadInitial
 * sets up each grid with its data source from m_ItemForm's module and a name built from
 * m_PageName. It also gives each grid a toolbar that doubles as its context menu.
 * DataFromSource2UI loads the fee grid and chains the grids as parent and child, from fee to main
 * to detail. SortedBaseGrid returns the three grids in that same parent-to-child order.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Static = Business.Static;

namespace WaterCost.Ixtator.PageControls.MaterialDrive
{
	/// <summary>
	/// PrjMaterialDrive 的摘要说明。
	/// </summary>
	public class PrjMaterialDrive : PageControlBase
	{
    /// <summary>
    /// Top-docked panel holding the fee grid and its label; LoadInitial also docks that grid's
    /// toolbar here.
    /// </summary>
    private System.Windows.Forms.Panel pnlDriveFee;
    private System.Windows.Forms.Splitter splitter1;
    /// <summary>
    /// Left-docked panel below splitter1 holding the main grid, its label and, after LoadInitial,
    /// its toolbar.
    /// </summary>
    private System.Windows.Forms.Panel pnlDriveFeeMain;
    private System.Windows.Forms.Splitter splitter2;
    public BaseGrid m_Grid_DriveFee;
    private System.Windows.Forms.Label label1;
    public BaseGrid m_Grid_DriveMain;
    public BaseGrid m_Grid_DriveDetail;
    private System.Windows.Forms.Label label2;
    private System.Windows.Forms.Label label3;
    private System.Windows.Forms.Panel pnlDetail;
		/// <summary> 
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.IContainer components = null;

        public PrjMaterialDrive()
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
          // Only the designer container is disposed here; the panels and grids are child controls
          // and go through base.Dispose.
          if (disposing) 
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
          this.pnlDriveFee = new System.Windows.Forms.Panel();
          this.m_Grid_DriveFee = new WaterCost.Ixtator.BaseGrid();
          this.label1 = new System.Windows.Forms.Label();
          this.splitter1 = new System.Windows.Forms.Splitter();
          this.pnlDriveFeeMain = new System.Windows.Forms.Panel();
          this.m_Grid_DriveMain = new WaterCost.Ixtator.BaseGrid();
          this.label2 = new System.Windows.Forms.Label();
          this.splitter2 = new System.Windows.Forms.Splitter();
          this.pnlDetail = new System.Windows.Forms.Panel();
          this.m_Grid_DriveDetail = new WaterCost.Ixtator.BaseGrid();
          this.label3 = new System.Windows.Forms.Label();
          this.pnlDriveFee.SuspendLayout();
          ((System.ComponentModel.ISupportInitialize)(this.m_Grid_DriveFee)).BeginInit();
          this.pnlDriveFeeMain.SuspendLayout();
          ((System.ComponentModel.ISupportInitialize)(this.m_Grid_DriveMain)).BeginInit();
          this.pnlDetail.SuspendLayout();
          ((System.ComponentModel.ISupportInitialize)(this.m_Grid_DriveDetail)).BeginInit();
          this.SuspendLayout();
          // 
          // pnlDriveFee
          // 
          this.pnlDriveFee.Controls.Add(this.m_Grid_DriveFee);
          this.pnlDriveFee.Controls.Add(this.label1);
          this.pnlDriveFee.Dock = System.Windows.Forms.DockStyle.Top;
          this.pnlDriveFee.Location = new System.Drawing.Point(0, 0);
          this.pnlDriveFee.Name = "pnlDriveFee";
          this.pnlDriveFee.Size = new System.Drawing.Size(672, 184);
          this.pnlDriveFee.TabIndex = 0;
          // 
          // m_Grid_DriveFee
          // 
          this.m_Grid_DriveFee.AutoResize = false;
          this.m_Grid_DriveFee.ColumnInfo = @"10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}	1{TextAlignFixed:CenterBottom;}	2{TextAlignFixed:CenterBottom;}	3{TextAlignFixed:CenterBottom;}	4{TextAlignFixed:CenterBottom;}	5{TextAlignFixed:CenterBottom;}	6{TextAlignFixed:CenterBottom;}	7{TextAlignFixed:CenterBottom;}	8{TextAlignFixed:CenterBottom;}	9{TextAlignFixed:CenterBottom;}	";
          this.m_Grid_DriveFee.Dock = System.Windows.Forms.DockStyle.Fill;
          this.m_Grid_DriveFee.ExtendLastCol = true;
          this.m_Grid_DriveFee.GridCaption = "";
          this.m_Grid_DriveFee.GridName = "";
          this.m_Grid_DriveFee.Location = new System.Drawing.Point(0, 24);
          this.m_Grid_DriveFee.Name = "m_Grid_DriveFee";
          this.m_Grid_DriveFee.ParentGrid = null;
          this.m_Grid_DriveFee.PrimaryKeyName = "";
          this.m_Grid_DriveFee.Rows.DefaultSize = 18;
          this.m_Grid_DriveFee.ShowCursor = true;
          this.m_Grid_DriveFee.Size = new System.Drawing.Size(672, 160);
          this.m_Grid_DriveFee.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
          this.m_Grid_DriveFee.TabIndex = 3;
          this.m_Grid_DriveFee.UIElement = null;
          this.m_Grid_DriveFee.UserData = null;
          this.m_Grid_DriveFee.UserData2 = null;
          this.m_Grid_DriveFee.UserData3 = null;
          this.m_Grid_DriveFee.UserData4 = null;
          // 
          // label1
          // 
          this.label1.Dock = System.Windows.Forms.DockStyle.Top;
          this.label1.Location = new System.Drawing.Point(0, 0);
          this.label1.Name = "label1";
          this.label1.Size = new System.Drawing.Size(672, 24);
          this.label1.TabIndex = 5;
          this.label1.Text = "运杂费列表";
          this.label1.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
          // 
          // splitter1
          // 
          this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
          this.splitter1.Location = new System.Drawing.Point(0, 184);
          this.splitter1.Name = "splitter1";
          this.splitter1.Size = new System.Drawing.Size(672, 3);
          this.splitter1.TabIndex = 1;
          this.splitter1.TabStop = false;
          // 
          // pnlDriveFeeMain
          // 
          this.pnlDriveFeeMain.Controls.Add(this.m_Grid_DriveMain);
          this.pnlDriveFeeMain.Controls.Add(this.label2);
          this.pnlDriveFeeMain.Dock = System.Windows.Forms.DockStyle.Left;
          this.pnlDriveFeeMain.Location = new System.Drawing.Point(0, 187);
          this.pnlDriveFeeMain.Name = "pnlDriveFeeMain";
          this.pnlDriveFeeMain.Size = new System.Drawing.Size(416, 205);
          this.pnlDriveFeeMain.TabIndex = 2;
          // 
          // m_Grid_DriveMain
          // 
          this.m_Grid_DriveMain.AutoResize = false;
          this.m_Grid_DriveMain.ColumnInfo = @"10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}	1{TextAlignFixed:CenterBottom;}	2{TextAlignFixed:CenterBottom;}	3{TextAlignFixed:CenterBottom;}	4{TextAlignFixed:CenterBottom;}	5{TextAlignFixed:CenterBottom;}	6{TextAlignFixed:CenterBottom;}	7{TextAlignFixed:CenterBottom;}	8{TextAlignFixed:CenterBottom;}	9{TextAlignFixed:CenterBottom;}	";
          this.m_Grid_DriveMain.Dock = System.Windows.Forms.DockStyle.Fill;
          this.m_Grid_DriveMain.ExtendLastCol = true;
          this.m_Grid_DriveMain.GridCaption = "";
          this.m_Grid_DriveMain.GridName = "";
          this.m_Grid_DriveMain.Location = new System.Drawing.Point(0, 23);
          this.m_Grid_DriveMain.Name = "m_Grid_DriveMain";
          this.m_Grid_DriveMain.ParentGrid = null;
          this.m_Grid_DriveMain.PrimaryKeyName = "";
          this.m_Grid_DriveMain.Rows.DefaultSize = 18;
          this.m_Grid_DriveMain.ShowCursor = true;
          this.m_Grid_DriveMain.Size = new System.Drawing.Size(416, 182);
          this.m_Grid_DriveMain.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
          this.m_Grid_DriveMain.TabIndex = 8;
          this.m_Grid_DriveMain.UIElement = null;
          this.m_Grid_DriveMain.UserData = null;
          this.m_Grid_DriveMain.UserData2 = null;
          this.m_Grid_DriveMain.UserData3 = null;
          this.m_Grid_DriveMain.UserData4 = null;
          // 
          // label2
          // 
          this.label2.Dock = System.Windows.Forms.DockStyle.Top;
          this.label2.Location = new System.Drawing.Point(0, 0);
          this.label2.Name = "label2";
          this.label2.Size = new System.Drawing.Size(416, 23);
          this.label2.TabIndex = 9;
          this.label2.Text = "来源地:交货地";
          this.label2.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
          // 
          // splitter2
          // 
          this.splitter2.Location = new System.Drawing.Point(416, 187);
          this.splitter2.Name = "splitter2";
          this.splitter2.Size = new System.Drawing.Size(3, 205);
          this.splitter2.TabIndex = 3;
          this.splitter2.TabStop = false;
          // 
          // pnlDetail
          // 
          this.pnlDetail.Controls.Add(this.m_Grid_DriveDetail);
          this.pnlDetail.Controls.Add(this.label3);
          this.pnlDetail.Dock = System.Windows.Forms.DockStyle.Fill;
          this.pnlDetail.Location = new System.Drawing.Point(419, 187);
          this.pnlDetail.Name = "pnlDetail";
          this.pnlDetail.Size = new System.Drawing.Size(253, 205);
          this.pnlDetail.TabIndex = 4;
          // 
          // m_Grid_DriveDetail
          // 
          this.m_Grid_DriveDetail.AutoResize = false;
          this.m_Grid_DriveDetail.ColumnInfo = @"10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}	1{TextAlignFixed:CenterBottom;}	2{TextAlignFixed:CenterBottom;}	3{TextAlignFixed:CenterBottom;}	4{TextAlignFixed:CenterBottom;}	5{TextAlignFixed:CenterBottom;}	6{TextAlignFixed:CenterBottom;}	7{TextAlignFixed:CenterBottom;}	8{TextAlignFixed:CenterBottom;}	9{TextAlignFixed:CenterBottom;}	";
          this.m_Grid_DriveDetail.Dock = System.Windows.Forms.DockStyle.Fill;
          this.m_Grid_DriveDetail.ExtendLastCol = true;
          this.m_Grid_DriveDetail.GridCaption = "";
          this.m_Grid_DriveDetail.GridName = "";
          this.m_Grid_DriveDetail.Location = new System.Drawing.Point(0, 23);
          this.m_Grid_DriveDetail.Name = "m_Grid_DriveDetail";
          this.m_Grid_DriveDetail.ParentGrid = null;
          this.m_Grid_DriveDetail.PrimaryKeyName = "";
          this.m_Grid_DriveDetail.Rows.DefaultSize = 18;
          this.m_Grid_DriveDetail.ShowCursor = true;
          this.m_Grid_DriveDetail.Size = new System.Drawing.Size(253, 182);
          this.m_Grid_DriveDetail.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
          this.m_Grid_DriveDetail.TabIndex = 7;
          this.m_Grid_DriveDetail.UIElement = null;
          this.m_Grid_DriveDetail.UserData = null;
          this.m_Grid_DriveDetail.UserData2 = null;
          this.m_Grid_DriveDetail.UserData3 = null;
          this.m_Grid_DriveDetail.UserData4 = null;
          // 
          // label3
          // 
          this.label3.Dock = System.Windows.Forms.DockStyle.Top;
          this.label3.Location = new System.Drawing.Point(0, 0);
          this.label3.Name = "label3";
          this.label3.Size = new System.Drawing.Size(253, 23);
          this.label3.TabIndex = 8;
          this.label3.Text = "运输类别";
          this.label3.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
          // 
          // PrjMaterialDrive
          // 
          this.Controls.Add(this.pnlDetail);
          this.Controls.Add(this.splitter2);
          this.Controls.Add(this.pnlDriveFeeMain);
          this.Controls.Add(this.splitter1);
          this.Controls.Add(this.pnlDriveFee);
          this.Name = "PrjMaterialDrive";
          this.Size = new System.Drawing.Size(672, 392);
          this.pnlDriveFee.ResumeLayout(false);
          ((System.ComponentModel.ISupportInitialize)(this.m_Grid_DriveFee)).EndInit();
          this.pnlDriveFeeMain.ResumeLayout(false);
          ((System.ComponentModel.ISupportInitialize)(this.m_Grid_DriveMain)).EndInit();
          this.pnlDetail.ResumeLayout(false);
          ((System.ComponentModel.ISupportInitialize)(this.m_Grid_DriveDetail)).EndInit();
          this.ResumeLayout(false);

        }
		#endregion

        protected override void LoadInitial()
        {
          System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

          m_Grid_DriveFee.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_PrjMaterialDriveFee);
          this.m_Grid_DriveFee.GridName = this.m_PageName + "_DriveFee";
          this.m_Grid_DriveFee.UIElement = new UI.UIElement(this.m_ItemForm.c1CmdHolderItem);
          C1.Win.C1Command.C1ToolBar toolCtrl;
          // The toolbar is built from a pipe-separated list of captions: add, delete, import and
          // export. Only the fee grid gets import and export.
          toolCtrl = this.m_Grid_DriveFee.UIElement.CustmerToolBar("添加|删除|导入|导出");
          this.m_Grid_DriveFee.GridContextMenu = toolCtrl;
          // Added after the label, so under WinForms docking order it docks first and sits above
          // the label.
          pnlDriveFee.Controls.Add(toolCtrl);
          toolCtrl.Dock = DockStyle.Top;
          // Only the fee grid gets a clipboard format; the main and detail grids keep BaseGrid's
          // own setting.
          this.m_Grid_DriveFee.TheClipFormatFormatEnum = Static.ClipBoardFormatEnum.MaterialDriveFee;

          m_Grid_DriveMain.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_PrjMaterialDriveMain);
          this.m_Grid_DriveMain.GridName = this.m_PageName + "_DriveMain";
          this.m_Grid_DriveMain.UIElement = new UI.UIElement(this.m_ItemForm.c1CmdHolderItem);
          // toolCtrl is reused, but each grid still holds its own toolbar through GridContextMenu
          // and its panel.
          toolCtrl = this.m_Grid_DriveMain.UIElement.CustmerToolBar("添加|删除");
          this.m_Grid_DriveMain.GridContextMenu = toolCtrl;
          pnlDriveFeeMain.Controls.Add(toolCtrl);
          toolCtrl.Dock = DockStyle.Top;

          m_Grid_DriveDetail.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_PrjMaterialDriveDetail);
          this.m_Grid_DriveDetail.GridName = this.m_PageName + "_DriveDetail";
          this.m_Grid_DriveDetail.UIElement = new UI.UIElement(this.m_ItemForm.c1CmdHolderItem);
          toolCtrl = this.m_Grid_DriveDetail.UIElement.CustmerToolBar("添加|删除");
          this.m_Grid_DriveDetail.GridContextMenu = toolCtrl;
          pnlDetail.Controls.Add(toolCtrl);
          toolCtrl.Dock = DockStyle.Top;

          System.Windows.Forms.Cursor.Current = Cursors.Default;
        }

        protected override void DataFromSource2UI()
        {
          System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

          // Only the fee grid gets UpdateData here; the main and detail grids are instead linked
          // to their parent below.
          m_Grid_DriveFee.UpdateData(true);
          this.m_Grid_DriveMain.ParentGrid = m_Grid_DriveFee;
          m_Grid_DriveFee.Row = m_Grid_DriveFee.Rows.Fixed;
          this.m_Grid_DriveDetail.ParentGrid = m_Grid_DriveMain;
          m_Grid_DriveMain.Row = m_Grid_DriveMain.Rows.Fixed;
          
          System.Windows.Forms.Cursor.Current = Cursors.Default;
        }

        protected override void FuncRefreshDataForSelected()
        {
          base.FuncRefreshDataForSelected ();
          // Reloads only the fee grid, after the base refresh.
          m_Grid_DriveFee.UpdateData(true);
        }

        #region SortedBaseGrid
        public override BaseGrid[] SortedBaseGrid
        {
          get
          {
            // A new array is built on each get, ordered fee, main, detail to match the parent
            // chain.
            BaseGrid[] grids = new BaseGrid[3];
            grids[0]= m_Grid_DriveFee;
            grids[1] = m_Grid_DriveMain;
            grids[2] = m_Grid_DriveDetail;
            return grids;
          }
        }
        #endregion
    }
}
