/*
 * Shows one grid that fills the control and is backed by the module's m_PrjSBDriveFee data.
 * LoadInitial binds the grid and sets m_PageName to the SBDriveFee page name. It also adds a
 * toolbar with add, delete, import and export that doubles as the grid's context menu.
 * DataFromSource2UI and FuncRefreshDataForSelected both reload the grid with UpdateData(true).
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace WaterCost.Ixtator.PageControls.SBDriveFee
{
	/// <summary>
	/// SBDriveFeeControl 的摘要说明。
	/// </summary>
	public class SBDriveFeeControl : PageControlBase
	{
    public BaseGrid m_Grid_SBDriveFee;
		/// <summary> 
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

        public SBDriveFeeControl()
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
          this.m_Grid_SBDriveFee = new WaterCost.Ixtator.BaseGrid();
          ((System.ComponentModel.ISupportInitialize)(this.m_Grid_SBDriveFee)).BeginInit();
          this.SuspendLayout();
          // 
          // m_Grid_SBDriveFee
          // 
          this.m_Grid_SBDriveFee.AutoResize = false;
          this.m_Grid_SBDriveFee.ColumnInfo = @"10,1,0,0,0,75,Columns:0{TextAlignFixed:CenterBottom;}	1{TextAlignFixed:CenterBottom;}	2{TextAlignFixed:CenterBottom;}	3{TextAlignFixed:CenterBottom;}	4{TextAlignFixed:CenterBottom;}	5{TextAlignFixed:CenterBottom;}	6{TextAlignFixed:CenterBottom;}	7{TextAlignFixed:CenterBottom;}	8{TextAlignFixed:CenterBottom;}	9{TextAlignFixed:CenterBottom;}	";
          this.m_Grid_SBDriveFee.Dock = System.Windows.Forms.DockStyle.Fill;
          this.m_Grid_SBDriveFee.ExtendLastCol = true;
          this.m_Grid_SBDriveFee.GridName = "";
          this.m_Grid_SBDriveFee.Location = new System.Drawing.Point(0, 0);
          this.m_Grid_SBDriveFee.Name = "m_Grid_SBDriveFee";
          this.m_Grid_SBDriveFee.ParentGrid = null;
          this.m_Grid_SBDriveFee.PrimaryKeyName = "";
          this.m_Grid_SBDriveFee.Rows.DefaultSize = 18;
          this.m_Grid_SBDriveFee.ShowCursor = true;
          this.m_Grid_SBDriveFee.Size = new System.Drawing.Size(216, 216);
          this.m_Grid_SBDriveFee.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
          this.m_Grid_SBDriveFee.TabIndex = 2;
          this.m_Grid_SBDriveFee.UIElement = null;
          // 
          // SBDriveFeeControl
          // 
          this.Controls.Add(this.m_Grid_SBDriveFee);
          this.Name = "SBDriveFeeControl";
          this.Size = new System.Drawing.Size(216, 216);
          ((System.ComponentModel.ISupportInitialize)(this.m_Grid_SBDriveFee)).EndInit();
          this.ResumeLayout(false);

        }
		#endregion


        protected override void LoadInitial()
        {
          this.m_Grid_SBDriveFee.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_PrjSBDriveFee);
          // m_PageName is set before GridName is built from it, so the grid name is the SBDriveFee
          // page name followed by "Main". Moving this line lower would use the base class's value
          // instead.
          m_PageName = WaterCost.Enum.EnumPageName.SBDriveFee;
          this.m_Grid_SBDriveFee.GridName = this.m_PageName + "Main";

          this.m_Grid_SBDriveFee.UIElement = new UI.UIElement(this.m_ItemForm.c1CmdHolderItem);
          C1.Win.C1Command.C1ToolBar toolCtrl = this.m_Grid_SBDriveFee.UIElement.CustmerToolBar("添加|删除|导入|导出");
          // The toolbar goes straight onto this control, beside the Fill-docked grid; no Dock is
          // set for it here.
          Controls.Add (toolCtrl);
          this.m_Grid_SBDriveFee.GridContextMenu = toolCtrl;
          // Sets the grid's clipboard format tag to SBDriveFee.
          this.m_Grid_SBDriveFee.TheClipFormatFormatEnum = Business.Static.ClipBoardFormatEnum.SBDriveFee;
        }

        protected override void DataFromSource2UI()
        {
          m_Grid_SBDriveFee.UpdateData(true);
          // BindData(null) follows the load here; the refresh path calls only UpdateData.
          m_Grid_SBDriveFee.BindData (null);
        }

        protected override void FuncRefreshDataForSelected()
        {
          base.FuncRefreshDataForSelected ();
          m_Grid_SBDriveFee.UpdateData(true);
        }

        #region SortedBaseGrid
        public override BaseGrid[] SortedBaseGrid
        {
          get
          {
            // A single-element array, rebuilt on each get.
            BaseGrid[] grids = new BaseGrid[1];
            grids[0]= m_Grid_SBDriveFee;
            return grids;
          }
        }
        #endregion
    }
}
