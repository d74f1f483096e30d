/*
 * A two-pane page for fee data: a main grid on the left lists fee rows, and a detail tree on the
 * right is linked to that grid as its parent. A read-only text box shows the calculation formula
 * of the selected main-grid row and is refreshed on every selection change. The button opens a
 * formula dialog seeded with names taken from the detail tree, then writes the result to both the
 * box and the grid cell. LoadInitial must wire the grids and the event before DataFromSource2UI
 * fills the main grid.
 */
namespace WaterCost.Ixtator.PageControls.FetchFee
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	using Business;
	using WaterCost.Enum;
	using UI;
	using Business.Dialog.DlgFormula;
	using C1.Win.C1FlexGrid;
    using Business.FetchFee;
    using Business.Function;

	public class FetchFeeCtrl : PageControlBase
	{
        #region

        private BaseTree m_FetchFeeTree;
        Label lblFeeMain;
        Label label1;
        private BaseGrid m_GridFetchFee;
        private Panel pnlFetchMain;
        private Splitter splitter1;
        private TextBox txtFormual;
        private Panel pnlFetchdetail;
        private Panel panel1;
        private Button btnSetFormula;        
        #endregion

		public FetchFeeCtrl()
		{
			InitializeComponent();
		}


		private System.ComponentModel.Container components = null;

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
        {
            this.lblFeeMain = new System.Windows.Forms.Label();
            this.m_FetchFeeTree = new WaterCost.Ixtator.BaseTree();
            this.label1 = new System.Windows.Forms.Label();
            this.m_GridFetchFee = new WaterCost.Ixtator.BaseGrid();
            this.pnlFetchMain = new System.Windows.Forms.Panel();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.txtFormual = new System.Windows.Forms.TextBox();
            this.btnSetFormula = new System.Windows.Forms.Button();
            this.pnlFetchdetail = new System.Windows.Forms.Panel();
            this.panel1 = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(this.m_FetchFeeTree)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridFetchFee)).BeginInit();
            this.pnlFetchMain.SuspendLayout();
            this.pnlFetchdetail.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblFeeMain
            // 
            this.lblFeeMain.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblFeeMain.Location = new System.Drawing.Point(0, 0);
            this.lblFeeMain.Name = "lblFeeMain";
            this.lblFeeMain.Size = new System.Drawing.Size(264, 32);
            this.lblFeeMain.TabIndex = 3;
            this.lblFeeMain.Text = "取费管理列表";
            this.lblFeeMain.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // m_FetchFeeTree
            // 
            this.m_FetchFeeTree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_FetchFeeTree.AutoResize = false;
            this.m_FetchFeeTree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
                ":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
                "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignF" +
                "ixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_FetchFeeTree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_FetchFeeTree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_FetchFeeTree.ExtendLastCol = true;
            this.m_FetchFeeTree.GridCaption = "";
            this.m_FetchFeeTree.GridName = "";
            this.m_FetchFeeTree.Location = new System.Drawing.Point(0, 32);
            this.m_FetchFeeTree.Name = "m_FetchFeeTree";
            this.m_FetchFeeTree.ParentGrid = null;
            this.m_FetchFeeTree.PrimaryKeyName = "";
            this.m_FetchFeeTree.Rows.DefaultSize = 18;
            this.m_FetchFeeTree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
            this.m_FetchFeeTree.ShowCursor = true;
            this.m_FetchFeeTree.Size = new System.Drawing.Size(517, 416);
            this.m_FetchFeeTree.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColo" +
                "r:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDar" +
                "k,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor" +
                "{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;" +
                "}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" +
                "\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDar" +
                "k;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubto" +
                "tal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDark" +
                "Dark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSu" +
                "btotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_FetchFeeTree.TabIndex = 3;
            this.m_FetchFeeTree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_FetchFeeTree.UIElement = null;
            this.m_FetchFeeTree.UserData = null;
            this.m_FetchFeeTree.UserData2 = null;
            this.m_FetchFeeTree.UserData3 = null;
            this.m_FetchFeeTree.UserData4 = null;
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(72, 32);
            this.label1.TabIndex = 6;
            this.label1.Text = "费用明细：";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // m_GridFetchFee
            // 
            this.m_GridFetchFee.AutoResize = false;
            this.m_GridFetchFee.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
                ":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
                "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignF" +
                "ixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridFetchFee.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridFetchFee.ExtendLastCol = true;
            this.m_GridFetchFee.GridCaption = "";
            this.m_GridFetchFee.GridName = "";
            this.m_GridFetchFee.Location = new System.Drawing.Point(0, 32);
            this.m_GridFetchFee.Name = "m_GridFetchFee";
            this.m_GridFetchFee.ParentGrid = null;
            this.m_GridFetchFee.PrimaryKeyName = "";
            this.m_GridFetchFee.Rows.DefaultSize = 18;
            this.m_GridFetchFee.ShowCursor = true;
            this.m_GridFetchFee.Size = new System.Drawing.Size(264, 416);
            this.m_GridFetchFee.TabIndex = 2;
            this.m_GridFetchFee.UIElement = null;
            this.m_GridFetchFee.UserData = null;
            this.m_GridFetchFee.UserData2 = null;
            this.m_GridFetchFee.UserData3 = null;
            this.m_GridFetchFee.UserData4 = null;
            // 
            // pnlFetchMain
            // 
            this.pnlFetchMain.Controls.Add(this.m_GridFetchFee);
            this.pnlFetchMain.Controls.Add(this.lblFeeMain);
            this.pnlFetchMain.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlFetchMain.Location = new System.Drawing.Point(0, 0);
            this.pnlFetchMain.Name = "pnlFetchMain";
            this.pnlFetchMain.Size = new System.Drawing.Size(264, 448);
            this.pnlFetchMain.TabIndex = 7;
            // 
            // splitter1
            // 
            this.splitter1.Location = new System.Drawing.Point(264, 0);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(3, 448);
            this.splitter1.TabIndex = 8;
            this.splitter1.TabStop = false;
            // 
            // txtFormual
            // 
            this.txtFormual.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.txtFormual.BackColor = System.Drawing.Color.White;
            this.txtFormual.ForeColor = System.Drawing.Color.Red;
            this.txtFormual.Location = new System.Drawing.Point(232, 4);
            this.txtFormual.Name = "txtFormual";
            this.txtFormual.ReadOnly = true;
            this.txtFormual.Size = new System.Drawing.Size(280, 21);
            this.txtFormual.TabIndex = 7;
            this.txtFormual.Text = "";
            // 
            // btnSetFormula
            // 
            this.btnSetFormula.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnSetFormula.Location = new System.Drawing.Point(109, 3);
            this.btnSetFormula.Name = "btnSetFormula";
            this.btnSetFormula.Size = new System.Drawing.Size(120, 24);
            this.btnSetFormula.TabIndex = 8;
            this.btnSetFormula.Text = "设置单价计算公式";
            this.btnSetFormula.Click += new System.EventHandler(this.btnSetFormula_Click);
            // 
            // pnlFetchdetail
            // 
            this.pnlFetchdetail.Controls.Add(this.m_FetchFeeTree);
            this.pnlFetchdetail.Controls.Add(this.panel1);
            this.pnlFetchdetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlFetchdetail.Location = new System.Drawing.Point(267, 0);
            this.pnlFetchdetail.Name = "pnlFetchdetail";
            this.pnlFetchdetail.Size = new System.Drawing.Size(517, 448);
            this.pnlFetchdetail.TabIndex = 9;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.label1);
            this.panel1.Controls.Add(this.btnSetFormula);
            this.panel1.Controls.Add(this.txtFormual);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(517, 32);
            this.panel1.TabIndex = 9;
            // 
            // FetchFeeCtrl
            // 
            this.Controls.Add(this.pnlFetchdetail);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.pnlFetchMain);
            this.Name = "FetchFeeCtrl";
            this.Size = new System.Drawing.Size(784, 448);
            ((System.ComponentModel.ISupportInitialize)(this.m_FetchFeeTree)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridFetchFee)).EndInit();
            this.pnlFetchMain.ResumeLayout(false);
            this.pnlFetchdetail.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
		#region 重载函数

        protected override void LoadInitial()
        {
            Cursor.Current = Cursors.WaitCursor;
            base.LoadInitial();
            // The grid is built from the item form's grid settings and fee module data before
            // anything else touches it, since the naming, toolbar and event wiring below act on
            // the initialised grid.
            this.m_GridFetchFee.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_PrjFetchfee);
            this.m_PageName = EnumPageName.FetchFee;
            // Concatenating the enum uses its member name, giving "FetchFee_Main" here and
            // "FetchFee_detail" for the tree.
            this.m_GridFetchFee.GridName = this.m_PageName + "_Main";
            this.m_GridFetchFee.UIElement = new UIElement(m_ItemForm.c1CmdHolderItem);
            this.pnlFetchMain.Controls.Add(this.m_GridFetchFee.UIElement.COMM_GRIDTOOLBAR);
            this.m_GridFetchFee.TheClipFormatFormatEnum = Business.Static.ClipBoardFormatEnum.FetchFee;
            // The tree receives the formula box through UserData, so both controls refer to the
            // same text box.
            m_FetchFeeTree.UserData = this.txtFormual;
            m_GridFetchFee.SelChange += new EventHandler(m_GridFetchFee_SelChange);
            this.m_FetchFeeTree.InitialBaseTree(m_ItemForm.m_PrjTreeSetting, m_ItemForm.m_PrjModule.m_PrjFetchFeeDetail);
            this.m_FetchFeeTree.GridName = this.m_PageName + "_detail";
            // Setting ParentGrid ties the detail tree to the main grid.
            this.m_FetchFeeTree.ParentGrid = this.m_GridFetchFee;
            this.m_FetchFeeTree.UIElement = new UIElement(m_ItemForm.c1CmdHolderItem);
            this.pnlFetchdetail.Controls.Add(this.m_FetchFeeTree.UIElement.COMM_TREETOOLBAR);
            Cursor.Current = Cursors.Default;
        }

        protected override void DataFromSource2UI()
        {
            Cursor.Current = Cursors.WaitCursor;
            base.DataFromSource2UI();
            this.m_GridFetchFee.UpdateData(true, null, null);
            Cursor.Current = Cursors.Default;
        }
		#endregion
        private void btnSetFormula_Click(object sender, System.EventArgs e)
        {
            DlgFormula dlgFormula = new DlgFormula();
            // The column index is offset by ColFixed, so ColCalFormula counts from the first
            // non-fixed column; a null cell becomes an empty starting formula.
            string m_Formula = Convert.ToString(m_GridFetchFee[m_GridFetchFee.Row, m_GridFetchFee.ColFixed + PrjFetchFeeCols.ColCalFormula]);
            if (dlgFormula.ShowDialog(m_ItemForm.m_PrjModule.m_PrjFetchFeeDetail.getNamelist(m_FetchFeeTree), m_Formula, true, false) == DialogResult.OK)
            {
                txtFormual.Text = dlgFormula.m_Formula;
                // Updating the box and the cell together keeps them in step until the next
                // selection change reloads the box from the cell.
                m_GridFetchFee[m_GridFetchFee.Row, m_GridFetchFee.ColFixed + PrjFetchFeeCols.ColCalFormula, true] = dlgFormula.m_Formula;
            }
        }
        private void m_GridFetchFee_SelChange(object sender, System.EventArgs e)
        {
            // An error here goes to the shared handler instead of escaping the grid's event.
            try
            {
                // Convert.ToString turns a null cell value into an empty string, so the box is
                // cleared for a row without a formula.
                object xx = m_GridFetchFee[m_GridFetchFee.Row, m_GridFetchFee.ColFixed + PrjFetchFeeCols.ColCalFormula];
                this.txtFormual.Text = Convert.ToString(xx);
            }
            catch (Exception ex)
            { ExceptionFinction.HandleOtherExption(ex, this); }

        }

        protected override void EnableAllowEdit()
        {
            base.EnableAllowEdit();
            // The formula box and button follow the page's edit state, both on and off.
            this.txtFormual.Enabled = true;
            this.btnSetFormula.Enabled = true;
        }

        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();
            this.txtFormual.Enabled = false;
            this.btnSetFormula.Enabled = false;
        }
    }
}
