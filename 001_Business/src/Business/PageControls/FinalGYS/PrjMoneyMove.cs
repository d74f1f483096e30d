/*
 * Shows a tree grid of money-flow items above a detail grid, with a splitter between them.
 * LoadInitial binds both grids to ItemForm's settings and module data and makes the tree the
 * detail grid's ParentGrid. Refresh runs one stored procedure and then reloads the tree.
 * Calculate-all runs four stored procedures in a fixed order, then reloads the tree. Both keep the
 * user's current row across the reload. A button, hidden after load, copies part of the detail
 * grid to the clipboard.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;

using WaterCost.Ixtator;
using WaterCost.Ixtator.PageControls;
using WaterCost.Enum;
using WaterCost.Ixtator.PageControls;
using VbLibrary;


namespace Business.PageControls.FinalGYS
{
    public class PrjMoneyMove : WaterCost.Ixtator.PageControls.PageControlBase
	{
        private System.Windows.Forms.Panel pnlMain;
		private WaterCost.Ixtator.BaseTree m_MoneyMove;
        private System.Windows.Forms.Panel pnldetail;
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.Label label1;
        private WaterCost.Ixtator.BaseGrid m_GridMoneyFlowDetail;
        private System.Windows.Forms.Label lblDetail;
        private System.Windows.Forms.Button button1;
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public PrjMoneyMove()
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
            this.pnlMain = new System.Windows.Forms.Panel();
            this.m_MoneyMove = new WaterCost.Ixtator.BaseTree();
            this.label1 = new System.Windows.Forms.Label();
            this.pnldetail = new System.Windows.Forms.Panel();
            this.button1 = new System.Windows.Forms.Button();
            this.m_GridMoneyFlowDetail = new WaterCost.Ixtator.BaseGrid();
            this.lblDetail = new System.Windows.Forms.Label();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.pnlMain.SuspendLayout();
            this.m_MoneyMove.BeginInit();
            this.pnldetail.SuspendLayout();
            this.m_GridMoneyFlowDetail.BeginInit();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.m_MoneyMove);
            this.pnlMain.Controls.Add(this.label1);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(544, 304);
            this.pnlMain.TabIndex = 7;
            // 
            // m_MoneyMove
            // 
            this.m_MoneyMove.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_MoneyMove.AutoResize = false;
            this.m_MoneyMove.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
                "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom" +
                ";}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlign" +
                "Fixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_MoneyMove.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_MoneyMove.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_MoneyMove.ExtendLastCol = true;
            this.m_MoneyMove.GridCaption = "";
            this.m_MoneyMove.GridName = "";
            this.m_MoneyMove.Location = new System.Drawing.Point(0, 23);
            this.m_MoneyMove.Name = "m_MoneyMove";
            this.m_MoneyMove.ParentGrid = null;
            this.m_MoneyMove.PrimaryKeyName = "";
            this.m_MoneyMove.Rows.DefaultSize = 18;
            this.m_MoneyMove.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
            this.m_MoneyMove.ShowCursor = true;
            this.m_MoneyMove.Size = new System.Drawing.Size(544, 281);
            this.m_MoneyMove.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{B" +
                "ackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Con" +
                "trolDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{" +
                "}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackCol" +
                "or:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkD" +
                "ark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:Con" +
                "trolDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:Wh" +
                "ite;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColo" +
                "r:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeCol" +
                "or:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_MoneyMove.TabIndex = 4;
            this.m_MoneyMove.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_MoneyMove.UIElement = null;
            this.m_MoneyMove.UserData = null;
            this.m_MoneyMove.UserData2 = null;
            this.m_MoneyMove.UserData3 = null;
            this.m_MoneyMove.UserData4 = null;
            // 
            // label1
            // 
            this.label1.Dock = System.Windows.Forms.DockStyle.Top;
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(544, 23);
            this.label1.TabIndex = 5;
            this.label1.Text = "资金流计算项目:";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnldetail
            // 
            this.pnldetail.Controls.Add(this.button1);
            this.pnldetail.Controls.Add(this.m_GridMoneyFlowDetail);
            this.pnldetail.Controls.Add(this.lblDetail);
            this.pnldetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnldetail.Location = new System.Drawing.Point(0, 307);
            this.pnldetail.Name = "pnldetail";
            this.pnldetail.Size = new System.Drawing.Size(544, 101);
            this.pnldetail.TabIndex = 8;
            // 
            // button1
            // 
            this.button1.Location = new System.Drawing.Point(336, 0);
            this.button1.Name = "button1";
            this.button1.TabIndex = 10;
            this.button1.Text = "复制到内存";
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // m_GridMoneyFlowDetail
            // 
            this.m_GridMoneyFlowDetail.AutoResize = false;
            this.m_GridMoneyFlowDetail.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
                "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom" +
                ";}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlign" +
                "Fixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridMoneyFlowDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridMoneyFlowDetail.ExtendLastCol = true;
            this.m_GridMoneyFlowDetail.GridCaption = "";
            this.m_GridMoneyFlowDetail.GridName = "";
            this.m_GridMoneyFlowDetail.Location = new System.Drawing.Point(0, 23);
            this.m_GridMoneyFlowDetail.Name = "m_GridMoneyFlowDetail";
            this.m_GridMoneyFlowDetail.ParentGrid = null;
            this.m_GridMoneyFlowDetail.PrimaryKeyName = "";
            this.m_GridMoneyFlowDetail.Rows.DefaultSize = 18;
            this.m_GridMoneyFlowDetail.ShowCursor = true;
            this.m_GridMoneyFlowDetail.Size = new System.Drawing.Size(544, 78);
            this.m_GridMoneyFlowDetail.TabIndex = 3;
            this.m_GridMoneyFlowDetail.UIElement = null;
            this.m_GridMoneyFlowDetail.UserData = null;
            this.m_GridMoneyFlowDetail.UserData2 = null;
            this.m_GridMoneyFlowDetail.UserData3 = null;
            this.m_GridMoneyFlowDetail.UserData4 = null;
            // 
            // lblDetail
            // 
            this.lblDetail.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblDetail.Location = new System.Drawing.Point(0, 0);
            this.lblDetail.Name = "lblDetail";
            this.lblDetail.Size = new System.Drawing.Size(544, 23);
            this.lblDetail.TabIndex = 6;
            this.lblDetail.Text = "单项资金流详细";
            this.lblDetail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter1.Location = new System.Drawing.Point(0, 304);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(544, 3);
            this.splitter1.TabIndex = 9;
            this.splitter1.TabStop = false;
            // 
            // PrjMoneyMove
            // 
            this.Controls.Add(this.pnldetail);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.pnlMain);
            this.Name = "PrjMoneyMove";
            this.Size = new System.Drawing.Size(544, 408);
            this.pnlMain.ResumeLayout(false);
            this.m_MoneyMove.EndInit();
            this.pnldetail.ResumeLayout(false);
            this.m_GridMoneyFlowDetail.EndInit();
            this.ResumeLayout(false);

		}
		#endregion


        protected override void LoadInitial()
        {
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            // base.LoadInitial runs first. After it, m_PageName has to be set before the two
            // GridName lines, because each name is built from it.
            base.LoadInitial();

            this.m_MoneyMove.InitialBaseGrid(m_ItemForm.m_PrjTreeSetting,
                m_ItemForm.m_PrjModule.m_PrjmoneyFlow);

            this.m_PageName = WaterCost.Enum.EnumPageName.MoneyFlow;
            this.m_MoneyMove.GridName = m_PageName + "_MoneyMoveMain";

            this.m_GridMoneyFlowDetail.InitialBaseGrid(this.m_ItemForm.m_PrjGridSetting,
                this.m_ItemForm.m_PrjModule.m_PrjMoneyFlowDetail);

            this.m_GridMoneyFlowDetail.GridName=m_PageName+"_MoneyMoveDetail" ;

            this.m_GridMoneyFlowDetail.ParentGrid = m_MoneyMove;
            this.m_GridMoneyFlowDetail.UserData=this.lblDetail;


            this.button1.Visible = false;
            Cursor.Current = System.Windows.Forms.Cursors.Default;
        }
        protected override void DataFromSource2UI()
        {
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            m_MoneyMove.UpdateData(true, null, null);
            // Rows.Fixed is the index of the first row below the headers. With one header row, Row
            // becomes 1, the first data item.
            m_MoneyMove.Row = m_MoneyMove.Rows.Fixed;
            Cursor.Current = System.Windows.Forms.Cursors.Default;
        }
        protected override void FuncRefreshDataForSelected()
        {
            base.FuncRefreshDataForSelected();
            // The procedure name is sent as CommandType.Text. The current row is saved and put
            // back so the selection stays in place across UpdateData.
            this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text,
                "[dbo].[GS_MoneyFlow_BegineInsert]");
            int l=m_MoneyMove.Row;
            m_MoneyMove.UpdateData(true, null, null);
            m_MoneyMove.Row = l;
        }
        protected override void FuncCalcluteAll()
        {
            int l = m_MoneyMove.Row;
            // Clears the stored results, then runs the three compute procedures one after another.
            // Only after all of them does the tree reload, so the grid shows the final values.
            this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text,
                "[DBO].[GS_MoneyFlow_clearData]");
            this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text,
                "[DBO].[GS_MoneyFLow_ComputeOneToFour]");
            this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text,
                "[DBO].[GS_MoneyFLow_ComputeFiveToSix_Fixture]");
            this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text,
                "[DBO].[GS_MoneyFLow_ComputeToTopEND]");
            m_MoneyMove.UpdateData(true, null, null);
            m_MoneyMove.Row = l;

        }

        private void button1_Click(object sender, EventArgs e)
        {
            // Copies the rectangle from the first data row and column Cols.Fixed+2 to the last row
            // and column Cols.Count-4, as the range's Clip text. For example, with one fixed
            // column and ten columns, that is columns 3 through 6.
            Clipboard.SetDataObject(this.m_GridMoneyFlowDetail.GetCellRange(this.m_GridMoneyFlowDetail.Rows.Fixed,
                this.m_GridMoneyFlowDetail.Cols.Fixed + 2, this.m_GridMoneyFlowDetail.Rows.Count - 1, this.m_GridMoneyFlowDetail.Cols.Count - 4).Clip);
        }
	}
}
