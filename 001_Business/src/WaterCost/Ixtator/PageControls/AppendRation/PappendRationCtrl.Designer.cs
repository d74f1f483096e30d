using WaterCost.Ixtator;
using WaterCost.Enum;
using Business.Static;
using UI;
namespace WaterCost.Ixtator.PageControls.AppendRation
{
    /// <summary>
    /// PappendRationCtrl 的摘要说明。
    /// </summary>
    public class PappendRationCtrl : PageControlBase
    {
        #region Windows 窗体设计器生成的代码
        private System.Windows.Forms.Panel pnlappendRation;
        private System.Windows.Forms.Splitter splitter1;
        public BaseGrid m_AppendRationMain;
        private System.Windows.Forms.Panel pnlAppendRationdetail;
        public BaseGrid m_AppendRationDetail;
        /// <summary> 
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.Container components = null;
        public PappendRationCtrl()
        {
            // 该调用是 Windows 窗体设计器所必需的。
            InitializeComponent();
        }
        /// <summary> 
        /// 清理所有正在使用的资源。
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #region 组件设计器生成的代码
        /// <summary> 
        /// 设计器支持所需的方法 - 不要使用代码编辑器修改
        /// 此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.pnlappendRation = new System.Windows.Forms.Panel();
            this.m_AppendRationMain = new WaterCost.Ixtator.BaseGrid();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.pnlAppendRationdetail = new System.Windows.Forms.Panel();
            this.m_AppendRationDetail = new WaterCost.Ixtator.BaseGrid();
            this.pnlappendRation.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_AppendRationMain)).BeginInit();
            this.pnlAppendRationdetail.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_AppendRationDetail)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlappendRation
            // 
            this.pnlappendRation.Controls.Add(this.m_AppendRationMain);
            this.pnlappendRation.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlappendRation.Location = new System.Drawing.Point(0, 0);
            this.pnlappendRation.Name = "pnlappendRation";
            this.pnlappendRation.Size = new System.Drawing.Size(376, 144);
            this.pnlappendRation.TabIndex = 0;
            // 
            // m_AppendRationMain
            // 
            this.m_AppendRationMain.AutoResize = false;
            this.m_AppendRationMain.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_AppendRationMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_AppendRationMain.ExtendLastCol = true;
            this.m_AppendRationMain.GridCaption = "";
            this.m_AppendRationMain.GridName = "";
            this.m_AppendRationMain.Location = new System.Drawing.Point(0, 0);
            this.m_AppendRationMain.Name = "m_AppendRationMain";
            this.m_AppendRationMain.ParentGrid = null;
            this.m_AppendRationMain.PrimaryKeyName = "";
            this.m_AppendRationMain.Rows.DefaultSize = 18;
            this.m_AppendRationMain.ShowCursor = true;
            this.m_AppendRationMain.Size = new System.Drawing.Size(376, 144);
            this.m_AppendRationMain.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_AppendRationMain.TabIndex = 5;
            this.m_AppendRationMain.UIElement = null;
            this.m_AppendRationMain.UserData = null;
            this.m_AppendRationMain.UserData2 = null;
            this.m_AppendRationMain.UserData3 = null;
            this.m_AppendRationMain.UserData4 = null;
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter1.Location = new System.Drawing.Point(0, 144);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(376, 3);
            this.splitter1.TabIndex = 2;
            this.splitter1.TabStop = false;
            // 
            // pnlAppendRationdetail
            // 
            this.pnlAppendRationdetail.Controls.Add(this.m_AppendRationDetail);
            this.pnlAppendRationdetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlAppendRationdetail.Location = new System.Drawing.Point(0, 144);
            this.pnlAppendRationdetail.Name = "pnlAppendRationdetail";
            this.pnlAppendRationdetail.Size = new System.Drawing.Size(376, 144);
            this.pnlAppendRationdetail.TabIndex = 1;
            // 
            // m_AppendRationDetail
            // 
            this.m_AppendRationDetail.AutoResize = false;
            this.m_AppendRationDetail.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_AppendRationDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_AppendRationDetail.ExtendLastCol = true;
            this.m_AppendRationDetail.GridCaption = "";
            this.m_AppendRationDetail.GridName = "";
            this.m_AppendRationDetail.Location = new System.Drawing.Point(0, 0);
            this.m_AppendRationDetail.Name = "m_AppendRationDetail";
            this.m_AppendRationDetail.ParentGrid = null;
            this.m_AppendRationDetail.PrimaryKeyName = "";
            this.m_AppendRationDetail.Rows.DefaultSize = 18;
            this.m_AppendRationDetail.ShowCursor = true;
            this.m_AppendRationDetail.Size = new System.Drawing.Size(376, 144);
            this.m_AppendRationDetail.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_AppendRationDetail.TabIndex = 5;
            this.m_AppendRationDetail.UIElement = null;
            this.m_AppendRationDetail.UserData = null;
            this.m_AppendRationDetail.UserData2 = null;
            this.m_AppendRationDetail.UserData3 = null;
            this.m_AppendRationDetail.UserData4 = null;
            // 
            // PappendRationCtrl
            // 
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.pnlAppendRationdetail);
            this.Controls.Add(this.pnlappendRation);
            this.Name = "PappendRationCtrl";
            this.Size = new System.Drawing.Size(376, 288);
            this.pnlappendRation.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_AppendRationMain)).EndInit();
            this.pnlAppendRationdetail.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_AppendRationDetail)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
        #endregion
        #region 自定义函数
        #region 继承重写的函数
        protected override void LoadInitial()
        {
            //显示光标
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            //加载
            base.LoadInitial();
            this.m_AppendRationMain.InitialBaseGrid(this.m_ItemForm.m_PrjGridSetting, this.m_ItemForm.m_PrjModule.m_PrjAppendRation);
            this.m_PageName = EnumPageName.Appendration;
            this.m_AppendRationMain.GridName = m_PageName + "_AppendRationMain";
            this.m_AppendRationMain.UIElement = new UIElement(this.ItemForm.c1CmdHolderItem);
            this.pnlappendRation.Controls.Add(this.m_AppendRationMain.UIElement.COMM_GRIDTOOLBAR);
            this.m_AppendRationMain.TheClipFormatFormatEnum = ClipBoardFormatEnum.AppentRation;
            this.m_AppendRationDetail.InitialBaseGrid(this.m_ItemForm.m_PrjGridSetting, this.m_ItemForm.m_PrjModule.m_Prjappendrationdetail);
            this.m_AppendRationDetail.GridName = m_PageName + "_AppendrationDetail";
            this.m_AppendRationDetail.UIElement = new UIElement(m_ItemForm.c1CmdHolderItem);
            C1.Win.C1Command.C1ToolBar TheToolBar = this.m_AppendRationDetail.UIElement.CustmerToolBar("添加|删除");
            this.pnlAppendRationdetail.Controls.Add(TheToolBar);
            this.m_AppendRationDetail.GridContextMenu = TheToolBar;
            this.m_AppendRationDetail.ParentGrid = m_AppendRationMain;
            //恢复光标
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }
        protected override void DataFromSource2UI()
        {   //显示光标
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            base.DataFromSource2UI();
            this.m_AppendRationMain.UpdateData(true);
            this.m_AppendRationDetail.UpdateData(true);
            this.m_AppendRationMain.BindData();
            //恢复光标
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

        }
        protected override void FuncRefreshDataForSelected()
        {
            base.FuncRefreshDataForSelected();
            this.m_AppendRationMain.UpdateData(true);
        }
        #region IPageCtrl code
        public override BaseGrid[] SortedBaseGrid
        {
            get
            {
                return new BaseGrid[] { m_AppendRationMain, m_AppendRationDetail };
            }
        }
        #endregion
        #endregion
        #endregion
    }
}
