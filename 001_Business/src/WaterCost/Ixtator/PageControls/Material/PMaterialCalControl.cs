/*
 * Shows a material-sort tree on the left and a material detail grid on the right, with a filter
 * strip above the grid. LoadInitial sets up both grids from the project module and routes the
 * filter controls' events to handlers on the material detail module. DataFromSource2UI loads the
 * tree and makes it the parent of the material grid. The refresh and full-calculation paths reload
 * the material grid but keep its row filter. The coefficient button writes one value into a single
 * column, either for the selected rows or for every row, and recalculates each row's formula.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using System.Drawing;

using Business.Dialog.Common;
using Business.Function;
using Business.Static;

using C1.Win.C1FlexGrid;

using CommonCSharp;

using UI;
using WaterCost.Enum;
namespace WaterCost.Ixtator.PageControls.Material
{
	/// <summary>
	/// PMaterialCalc 的摘要说明。
	/// </summary>
	public class PMaterialCalControl : PageControlBase
	{
		#region 组件设计器生成的代码
		/// <summary> 
		/// 必需的设计器变量。
		/// </summary>
		private Panel pnlTree;
		private Splitter splitter1;
		/// <summary>
		/// Made the ParentGrid of m_Grid_Material in DataFromSource2UI; its selection changes reset
		/// the coefficient button.
		/// </summary>
		public BaseTree m_Grid_Tree ;
		#endregion

		private Panel pnlfilter;
		private GroupBox groupBox1;
		internal CheckBox CheckBoxOnlyUsed;
		internal CheckBox CheckBoxBig0;
		internal CheckBox CheckBoxSoSo;
		internal ComboBox ComboBoxType;
		internal Label LabelFilterType;
		private TextBox txtResult;
		private Label lblfind;
		private Label lblmaterialprice;
		private Panel pnlMaterial;
        public BaseGrid m_Grid_Material;
        private Button btnSetupXs;
		private System.ComponentModel.Container components = null;
		private System.Threading.Thread threadRefresh = null;

		public PMaterialCalControl()
		{
			// 该调用是 Windows.Forms 窗体设计器所必需的。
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
			this.pnlTree = new System.Windows.Forms.Panel();
			this.m_Grid_Tree = new BaseTree();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.pnlfilter = new System.Windows.Forms.Panel();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.btnSetupXs = new System.Windows.Forms.Button();
			this.CheckBoxOnlyUsed = new System.Windows.Forms.CheckBox();
			this.CheckBoxBig0 = new System.Windows.Forms.CheckBox();
			this.CheckBoxSoSo = new System.Windows.Forms.CheckBox();
			this.ComboBoxType = new System.Windows.Forms.ComboBox();
			this.LabelFilterType = new System.Windows.Forms.Label();
			this.txtResult = new System.Windows.Forms.TextBox();
			this.lblfind = new System.Windows.Forms.Label();
			this.lblmaterialprice = new System.Windows.Forms.Label();
			this.pnlMaterial = new System.Windows.Forms.Panel();
			this.m_Grid_Material = new BaseGrid();
			this.pnlTree.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_Grid_Tree)).BeginInit();
			this.pnlfilter.SuspendLayout();
			this.groupBox1.SuspendLayout();
			this.pnlMaterial.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_Grid_Material)).BeginInit();
			this.SuspendLayout();
			// 
			// pnlTree
			// 
			this.pnlTree.Controls.Add(this.m_Grid_Tree);
			this.pnlTree.Dock = System.Windows.Forms.DockStyle.Left;
			this.pnlTree.Location = new System.Drawing.Point(0, 0);
			this.pnlTree.Name = "pnlTree";
			this.pnlTree.Size = new System.Drawing.Size(232, 552);
			this.pnlTree.TabIndex = 0;
			// 
			// m_Grid_Tree
			// 
			this.m_Grid_Tree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
			this.m_Grid_Tree.AutoResize = false;
			this.m_Grid_Tree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom" +
				";}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlign" +
				"Fixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBo" +
				"ttom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{Text" +
				"AlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_Grid_Tree.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_Grid_Tree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
			this.m_Grid_Tree.ExtendLastCol = true;
			this.m_Grid_Tree.GridCaption = "";
			this.m_Grid_Tree.GridName = "";
			this.m_Grid_Tree.Location = new System.Drawing.Point(0, 0);
			this.m_Grid_Tree.Name = "m_Grid_Tree";
			this.m_Grid_Tree.ParentGrid = null;
			this.m_Grid_Tree.PrimaryKeyName = "";
			this.m_Grid_Tree.Rows.DefaultSize = 18;
			this.m_Grid_Tree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
			this.m_Grid_Tree.ShowCursor = true;
			this.m_Grid_Tree.Size = new System.Drawing.Size(232, 552);
			this.m_Grid_Tree.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{Back" +
				"Color:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Contro" +
				"lDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tE" +
				"ditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:" +
				"Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark" +
				",Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:Contro" +
				"lDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White" +
				";}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:C" +
				"ontrolDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:" +
				"White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_Grid_Tree.TabIndex = 0;
			this.m_Grid_Tree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
			this.m_Grid_Tree.UIElement = null;
			this.m_Grid_Tree.UserData = null;
			this.m_Grid_Tree.UserData2 = null;
			this.m_Grid_Tree.UserData3 = null;
			this.m_Grid_Tree.UserData4 = null;
			// 
			// splitter1
			// 
			this.splitter1.Location = new System.Drawing.Point(232, 0);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(3, 552);
			this.splitter1.TabIndex = 1;
			this.splitter1.TabStop = false;
			// 
			// pnlfilter
			// 
			this.pnlfilter.Controls.Add(this.groupBox1);
			this.pnlfilter.Controls.Add(this.lblmaterialprice);
			this.pnlfilter.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlfilter.Location = new System.Drawing.Point(0, 0);
			this.pnlfilter.Name = "pnlfilter";
			this.pnlfilter.Size = new System.Drawing.Size(661, 50);
			this.pnlfilter.TabIndex = 2;
			// 
			// groupBox1
			// 
			this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.groupBox1.Controls.Add(this.btnSetupXs);
			this.groupBox1.Controls.Add(this.CheckBoxOnlyUsed);
			this.groupBox1.Controls.Add(this.CheckBoxBig0);
			this.groupBox1.Controls.Add(this.CheckBoxSoSo);
			this.groupBox1.Controls.Add(this.ComboBoxType);
			this.groupBox1.Controls.Add(this.LabelFilterType);
			this.groupBox1.Controls.Add(this.txtResult);
			this.groupBox1.Controls.Add(this.lblfind);
			this.groupBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.groupBox1.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.groupBox1.Location = new System.Drawing.Point(72, 0);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(581, 40);
			this.groupBox1.TabIndex = 4;
			this.groupBox1.TabStop = false;
			// 
            // btnSetupXs
            // 
            this.btnSetupXs.Enabled = false;
            this.btnSetupXs.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnSetupXs.Location = new System.Drawing.Point(416, 12);
            this.btnSetupXs.Name = "btnSetupXs";
            this.btnSetupXs.TabIndex = 16;
            this.btnSetupXs.Text = "设置系数";
            this.btnSetupXs.Click += new System.EventHandler(this.btnSetupXs_Click);
            // 
			// CheckBoxOnlyUsed
			// 
			this.CheckBoxOnlyUsed.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.CheckBoxOnlyUsed.Location = new System.Drawing.Point(224, 16);
			this.CheckBoxOnlyUsed.Name = "CheckBoxOnlyUsed";
			this.CheckBoxOnlyUsed.Size = new System.Drawing.Size(92, 16);
			this.CheckBoxOnlyUsed.TabIndex = 15;
			this.CheckBoxOnlyUsed.Text = "仅显示已使用";
			// 
			// CheckBoxBig0
			// 
			this.CheckBoxBig0.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.CheckBoxBig0.Location = new System.Drawing.Point(144, 15);
			this.CheckBoxBig0.Name = "CheckBoxBig0";
			this.CheckBoxBig0.Size = new System.Drawing.Size(80, 18);
			this.CheckBoxBig0.TabIndex = 13;
			this.CheckBoxBig0.Text = "单价>0";
			// 
			// CheckBoxSoSo
			// 
			this.CheckBoxSoSo.Checked = true;
			this.CheckBoxSoSo.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CheckBoxSoSo.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.CheckBoxSoSo.Location = new System.Drawing.Point(336, 16);
			this.CheckBoxSoSo.Name = "CheckBoxSoSo";
			this.CheckBoxSoSo.Size = new System.Drawing.Size(72, 16);
			this.CheckBoxSoSo.TabIndex = 12;
			this.CheckBoxSoSo.Text = "模糊查询";
			// 
			// ComboBoxType
			// 
			this.ComboBoxType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ComboBoxType.ItemHeight = 12;
			this.ComboBoxType.Items.AddRange(new object[] {
															  "名称首字母",
															  "名称",
															  "代号"});
			this.ComboBoxType.Location = new System.Drawing.Point(504, 16);
			this.ComboBoxType.Name = "ComboBoxType";
			this.ComboBoxType.Size = new System.Drawing.Size(32, 20);
			this.ComboBoxType.TabIndex = 11;
			this.ComboBoxType.Visible = false;
			// 
			// LabelFilterType
			// 
			this.LabelFilterType.AutoSize = true;
			this.LabelFilterType.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.LabelFilterType.Location = new System.Drawing.Point(544, 17);
			this.LabelFilterType.Name = "LabelFilterType";
			this.LabelFilterType.Size = new System.Drawing.Size(35, 17);
			this.LabelFilterType.TabIndex = 10;
			this.LabelFilterType.Text = "方式:";
			this.LabelFilterType.Visible = false;
			// 
			// txtResult
			// 
			this.txtResult.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtResult.Location = new System.Drawing.Point(40, 13);
			this.txtResult.Name = "txtResult";
			this.txtResult.Size = new System.Drawing.Size(88, 21);
			this.txtResult.TabIndex = 5;
			this.txtResult.Text = "";
			// 
			// lblfind
			// 
			this.lblfind.Location = new System.Drawing.Point(8, 13);
			this.lblfind.Name = "lblfind";
			this.lblfind.Size = new System.Drawing.Size(40, 24);
			this.lblfind.TabIndex = 4;
			this.lblfind.Text = "查询";
			this.lblfind.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblmaterialprice
			// 
			this.lblmaterialprice.Location = new System.Drawing.Point(8, 11);
			this.lblmaterialprice.Name = "lblmaterialprice";
			this.lblmaterialprice.Size = new System.Drawing.Size(72, 24);
			this.lblmaterialprice.TabIndex = 3;
			this.lblmaterialprice.Text = "材料单价";
			this.lblmaterialprice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// pnlMaterial
			// 
			this.pnlMaterial.Controls.Add(this.m_Grid_Material);
			this.pnlMaterial.Controls.Add(this.pnlfilter);
			this.pnlMaterial.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlMaterial.Location = new System.Drawing.Point(235, 0);
			this.pnlMaterial.Name = "pnlMaterial";
			this.pnlMaterial.Size = new System.Drawing.Size(661, 552);
			this.pnlMaterial.TabIndex = 2;
			// 
			// m_Grid_Material
			// 
			this.m_Grid_Material.AutoResize = false;
			this.m_Grid_Material.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom" +
				";}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlign" +
				"Fixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBo" +
				"ttom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{Text" +
				"AlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_Grid_Material.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_Grid_Material.ExtendLastCol = true;
			this.m_Grid_Material.GridCaption = "";
			this.m_Grid_Material.GridName = "";
			this.m_Grid_Material.Location = new System.Drawing.Point(0, 50);
			this.m_Grid_Material.Name = "m_Grid_Material";
			this.m_Grid_Material.ParentGrid = null;
			this.m_Grid_Material.PrimaryKeyName = "";
			this.m_Grid_Material.Rows.DefaultSize = 18;
			this.m_Grid_Material.ShowCursor = true;
			this.m_Grid_Material.Size = new System.Drawing.Size(661, 502);
			this.m_Grid_Material.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{Back" +
				"Color:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Contro" +
				"lDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tE" +
				"ditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:" +
				"Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark" +
				",Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:Contro" +
				"lDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White" +
				";}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:C" +
				"ontrolDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:" +
				"White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_Grid_Material.TabIndex = 1;
			this.m_Grid_Material.UIElement = null;
			this.m_Grid_Material.UserData = null;
			this.m_Grid_Material.UserData2 = null;
			this.m_Grid_Material.UserData3 = null;
			this.m_Grid_Material.UserData4 = null;
			// 
			// PMaterialCalControl
			// 
			this.Controls.Add(this.pnlMaterial);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.pnlTree);
			this.Name = "PMaterialCalControl";
			this.Size = new System.Drawing.Size(896, 552);
			this.pnlTree.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_Grid_Tree)).EndInit();
			this.pnlfilter.ResumeLayout(false);
			this.groupBox1.ResumeLayout(false);
			this.pnlMaterial.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_Grid_Material)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion

		protected override void LoadInitial()
		{
			Cursor.Current = Cursors.WaitCursor;

			m_Grid_Tree.InitialBaseTree(ItemForm.m_PrjTreeSetting,ItemForm.m_PrjModule.m_PrjMaterialSort );
			// m_PageName must be set here, because the GridName values on the next lines are built
			// from it.
			m_PageName = EnumPageName.MaterialCal;
			m_Grid_Tree.GridName  =  m_PageName + "_Sort";

			m_Grid_Material.InitialBaseGrid(ItemForm.m_PrjGridSetting,ItemForm.m_PrjModule.m_PrjMaterialDetail);
			m_Grid_Material.GridName  =  m_PageName + "_Detail";
			m_Grid_Material.TheClipFormatFormatEnum = ClipBoardFormatEnum.MaterialDetail;
			//统一工具条
			m_Grid_Material.UIElement = new UIElement(ItemForm.c1CmdHolderItem);
			this.pnlMaterial.Controls.Add(m_Grid_Material.UIElement.COMM_GRIDTOOLBAR);

			Cursor.Current = Cursors.Default;
		

			// The filter controls are stored in the material grid's UserData in this order.
			Control[] cArray = new Control[]{ComboBoxType,CheckBoxOnlyUsed,txtResult,CheckBoxSoSo,CheckBoxBig0};
			m_Grid_Material.UserData = cArray;

			// These handlers belong to the material detail module and are reached through the
			// grid's data access, so this wiring comes after InitialBaseGrid.
			CheckBoxBig0.CheckedChanged +=new EventHandler(m_Grid_Material.PrjDataAccess.TheModule.m_PrjMaterialDetail.CheckBoxBig0_CheckedChanged);
			ComboBoxType.SelectedIndexChanged+=new EventHandler(m_Grid_Material.PrjDataAccess.TheModule.m_PrjMaterialDetail.ComboBoxType_SelectedIndexChanged);
			CheckBoxSoSo.CheckedChanged+=new EventHandler(m_Grid_Material.PrjDataAccess.TheModule.m_PrjMaterialDetail.CheckBoxSoSo_CheckedChanged);
			txtResult.TextChanged+=new EventHandler(m_Grid_Material.PrjDataAccess.TheModule.m_PrjMaterialDetail.txtResult_TextChanged);
			CheckBoxOnlyUsed.CheckedChanged+=new EventHandler(m_Grid_Material.PrjDataAccess.TheModule.m_PrjMaterialDetail.CheckBoxOnlyUsed_CheckedChanged);
			m_Grid_Material.Click+=new EventHandler(m_Grid_Material_Click);
			m_Grid_Tree.SelChange +=new EventHandler(m_Grid_Tree_SelChange);
		}
		protected override void DataFromSource2UI()
		{
			Cursor.Current = Cursors.WaitCursor;

			this.m_Grid_Tree.UpdateData(true,null,null);
			// The tree is loaded before it is linked as the parent. Its current row is then set to
			// the first non-fixed row, and Tree.Show(1) displays the tree to level 1.
			m_Grid_Material.ParentGrid = m_Grid_Tree;
			m_Grid_Tree.Row = m_Grid_Tree.Rows.Fixed;
			m_Grid_Tree.Tree.Show(1);

			Cursor.Current = Cursors.Default;
		}
    
		protected override void  FuncRefreshDataForSelected()
		{
			base.FuncRefreshDataForSelected();

			// On the first load nothing is reloaded. Later, NeedRefresh is set before the material
			// grid is reloaded.
			if(this.TheFirstLoad)return;

			Business.PrjMaterialCal.PrjMaterialDetailCols.NeedRefresh = true;

			RefreshMaterialFunc();
		}

        private void RefreshMaterialFunc()
        {
            // The current row filter is captured before UpdateData and reapplied after it. If
            // reading it throws, the empty string is applied instead, which clears any filter.
            string filterString = "";
            try
            {
                filterString = this.m_Grid_Material.PrjDataAccess.TheDataTable.DefaultView.RowFilter;                
            }
            catch (Exception)
            {

            }

            m_Grid_Material.UpdateData(true, null, null);

            this.m_Grid_Material.PrjDataAccess.TheDataTable.DefaultView.RowFilter = filterString;
        }

		protected override void FuncCalcluteAll()
		{
			try
			{
				// Runs the compute stored procedure. On failure the error is handled and the grid
				// is still reloaded.
				ItemForm.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.StoredProcedure,"[DBO].[GS_Material_Compute]");
			}
			catch(Exception exp)
			{
				ExceptionFinction.HandleOtherExption(exp,this);
			}

			RefreshMaterialFunc();
		}
		#region publice

		public override BaseGrid[] SortedBaseGrid
		{
			get
			{
				// Tree first, then the material grid.
				return new BaseGrid[]{m_Grid_Tree,m_Grid_Material};
			}
		}
		#endregion

        private void btnSetupXs_Click(object sender, EventArgs e)
        {
            CellRange selCell = m_Grid_Material.Selection;
            // Narrows the selection to its first column; for example, columns 5..8 become 5..5.
            selCell.c2 = selCell.c1;//只能设置单列

            m_Grid_Material.Select(selCell);
            ImputValue iv = new ImputValue();
            string colName = m_Grid_Material.Cols[m_Grid_Material.Col].Caption.ToString();
            iv.labelMessage.Text = colName;
            iv.checkBoxOption.Visible = true;
            iv.checkBoxOption.Text = "所有材料";

            iv.ShowDialog();
            if (DialogResult.OK == iv.DialogResult)
            {
                // Input that does not parse gives NaN, and nothing is written.
                double newXs = CommonCSharp.Function.ToDouble(iv.textBoxValue.Text, Double.NaN, false);
                if (Double.IsNaN(newXs))
                    return;
                if (!iv.checkBoxOption.Checked)
                {
                    // Each row in the selection gets the value, then that row's formula is
                    // recalculated by its row index.
                    for (int i = selCell.r1; i <= selCell.r2; i++)
                    {
                        m_Grid_Material[i, selCell.c1, true] = newXs;
                        this.m_ItemForm.m_PrjModule.m_PrjMaterialDetail.calcluteItemFormula(i);
                    }
                }
                else {
                    // The tree's current row moves to its first data row, and every material grid
                    // row is written. Afterwards both grids get back their earlier current rows.
                    int oldTreeRow = this.m_Grid_Tree.Row;
                    int oldMaterialRow = this.m_Grid_Material.Row;

                    this.m_Grid_Tree.Row = this.m_Grid_Tree.Rows.Fixed;
                    for (int i = this.m_Grid_Material.Rows.Fixed; i < this.m_Grid_Material.Rows.Count; i++)
                    {
                        m_Grid_Material[i, selCell.c1, true] = newXs;
                        this.m_ItemForm.m_PrjModule.m_PrjMaterialDetail.calcluteItemFormula(i);
                    }

                    this.m_Grid_Tree.Row = oldTreeRow;
                    this.m_Grid_Material.Row = oldMaterialRow;
                }
            }
        }

        private void m_Grid_Material_Click(object sender, EventArgs e)
        {
            // Enables the button only for columns strictly between ColUnit and ColDriveSortID,
            // each offset by ColFixed. For example, with ColFixed 1, ColUnit 3 and ColDriveSortID
            // 8, columns 5 through 8 qualify. Eligible clicks switch to whole-column selection.
            if ((this.m_Grid_Material.MouseCol > this.m_Grid_Material.ColFixed + Business.PrjMaterialCal.PrjMaterialDetailCols.ColUnit)
                && (this.m_Grid_Material.MouseCol < this.m_Grid_Material.ColFixed + Business.PrjMaterialCal.PrjMaterialDetailCols.ColDriveSortID)
                ) {
                this.btnSetupXs.Enabled = true;
                this.m_Grid_Material.SelectionMode = SelectionModeEnum.ColumnRange;
            }else{
                this.btnSetupXs.Enabled = false;
                this.m_Grid_Material.SelectionMode = SelectionModeEnum.CellRange;
            }

            //不同专业系数列不能设置系数
            string[] calFormula = m_ItemForm.m_PrjModule.m_PrjProperty.MaterialCalFormula.Split(',');
            // MaterialCalFormula is split on commas, and the first entry is skipped. Each later
            // entry is split on '=', and if its left part equals the clicked column's name, the
            // button stays disabled.
            if (calFormula.Length > 1)
            {
                for (int i = 1; i < calFormula.Length; i++)
                {
                    string[] str1 = calFormula[i].Split('=');
                    if (this.m_Grid_Material.Cols[m_Grid_Material.MouseCol].Name.Equals(str1[0]))
                        this.btnSetupXs.Enabled = false;
                }
            }
            // When isDFS returns true, the button is disabled whatever column was clicked.
            if (this.ItemForm.m_PrjModule.m_PrjMaterialDetail.isDFS())
                this.btnSetupXs.Enabled = false;
        }

        private void m_Grid_Tree_SelChange(object sender, EventArgs e)
        {
            // A new tree selection disables the button and returns to cell selection until the
            // next eligible click.
            this.btnSetupXs.Enabled = false;
            this.m_Grid_Material.SelectionMode = SelectionModeEnum.CellRange;
        }

        protected override void EnableAllowEdit()
        {
            base.EnableAllowEdit();
            // Edit mode controls only visibility; whether the button is enabled is still decided
            // by m_Grid_Material_Click.
            this.btnSetupXs.Visible = true;
        }

        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();
            this.btnSetupXs.Visible = false;
        }
	}
}
