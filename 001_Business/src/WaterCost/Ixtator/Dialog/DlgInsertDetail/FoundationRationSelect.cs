/*
 * A WinForms control for picking a base ration. A combo box of ration sorts, read from the
 * database, drives a chapter tree, and selecting a tree row loads that chapter's rations into the
 * detail grid. On the first Load the combo is filled and the preset RationSort is reselected;
 * setting the selection raises the combo's change handler, which loads the tree. The shared
 * m_Filter builder holds the keyword row filter applied to the grid's DataTable view. Double
 * clicks on the grid go to a delegate supplied by the caller.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;

using Business;
using Business.Function;
using Business.Dialog.DlgInsertDetail;


namespace WaterCost.Ixtator.Dialog.DlgInsertDetail
{
	public class StructForSelect {
		public object gljCode;					//关联的管理机构的代码
		public object ISZero;					//是否包含为0的记录
		public object selfTableGlJcode;
		public object ISLike;
		public object  TableName				;  
		public object  SelectType				;
		public object  TableColGlj			;  //表中关联管理机构的列名
		public object  SelWhere;
		/// <summary>
		/// Copies each field reference into a new instance, so both copies point at the same field
		/// objects.
		/// </summary>
		public StructForSelect Clone(){
			StructForSelect op = new StructForSelect();
			op.gljCode = this.gljCode;											
			op.selfTableGlJcode = this.selfTableGlJcode;
			op.ISZero = this.ISZero;
			op.ISLike = this.ISLike;
			op.TableName = this.TableName;
			op.SelectType = this.SelectType;
			op.TableColGlj = this.TableColGlj;
			op.SelWhere = this.SelWhere;
			return op;
		}
	}
	public class StructSelectedColsFilter {
		public bool ShowID = true;
		public bool ShowName = true;
		public bool ShowUnit = true;
		public bool ShowPrice = true;
		public bool ShowAmount = true;
		public bool ShowType = true;
		public bool ShowEdrl = true;

	}
	public class ShowPageFlag{
		public readonly static int Manual = 1	;
		public readonly static int Meterial = 2;
		public readonly static int Machine = 4	;
		public readonly static int Semi = 16	;
		public readonly static int FoundationRation = 32		;
		public readonly static int AppendRation = 64	;
		public readonly static int SubPrice = 128		;
		public readonly static int Assort = 8		;
		public readonly static int Other = 16		;
	}
	public class FoundationRationSelect : PageBaseWithFilter {		
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.ComboBox comboRationSort;
		public BaseTree m_TreeChapter;
		public BaseGrid m_GridDetail;
		private System.Windows.Forms.Panel panel3;
		private System.Windows.Forms.Panel panel4;
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// The sort to preselect when the combo is first filled, matched by ID only.
		/// </summary>
		public VbLibrary.CRationSort RationSort=null;
		/// <summary>
		/// Guards the Load work so the SelChange subscription and tooltip setup happen once, even
		/// if Load fires again.
		/// </summary>
		private bool IsLoaded=false;
		ToolTip	tip = new ToolTip();
		public TextBox TxtContent = null;
		/// <summary>
		/// Reused for every FilterGrid call and emptied at its start.
		/// </summary>
		private System.Text.StringBuilder m_Filter = new System.Text.StringBuilder();
		public FoundationRationSelect()
		{
			// 该调用是 Windows.Forms 窗体设计器所必需的。
			InitializeComponent();
			this.Load+=new EventHandler(FoundationRationSelect_Load);
			this.comboRationSort.SelectedIndexChanged+=new EventHandler(comboRationSort_SelectedIndexChanged);
		}
		public FuncGridDetail_DoubleClick funcGridDetail_DoubleClick=null;
		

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
			this.panel1 = new System.Windows.Forms.Panel();
			this.panel4 = new System.Windows.Forms.Panel();
			this.m_TreeChapter = new WaterCost.Ixtator.BaseTree();
			this.panel3 = new System.Windows.Forms.Panel();
			this.comboRationSort = new System.Windows.Forms.ComboBox();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.panel2 = new System.Windows.Forms.Panel();
			this.m_GridDetail = new WaterCost.Ixtator.BaseGrid();
			this.panel1.SuspendLayout();
			this.panel4.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_TreeChapter)).BeginInit();
			this.panel3.SuspendLayout();
			this.panel2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_GridDetail)).BeginInit();
			this.SuspendLayout();
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.panel4);
			this.panel1.Controls.Add(this.panel3);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Left;
			this.panel1.Location = new System.Drawing.Point(0, 0);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(240, 528);
			this.panel1.TabIndex = 2;
			// 
			// panel4
			// 
			this.panel4.Controls.Add(this.m_TreeChapter);
			this.panel4.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel4.Location = new System.Drawing.Point(0, 24);
			this.panel4.Name = "panel4";
			this.panel4.Size = new System.Drawing.Size(240, 504);
			this.panel4.TabIndex = 4;
			this.panel4.Paint += new System.Windows.Forms.PaintEventHandler(this.panel4_Paint);
			// 
			// m_TreeChapter
			// 
			this.m_TreeChapter.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
			this.m_TreeChapter.AutoResize = false;
			this.m_TreeChapter.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
				"}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFi" +
				"xed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBott" +
				"om;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAl" +
				"ignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_TreeChapter.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_TreeChapter.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
			this.m_TreeChapter.ExtendLastCol = true;
			this.m_TreeChapter.GridCaption = "";
			this.m_TreeChapter.GridName = "";
			this.m_TreeChapter.Location = new System.Drawing.Point(0, 0);
			this.m_TreeChapter.Name = "m_TreeChapter";
			this.m_TreeChapter.ParentGrid = null;
			this.m_TreeChapter.PrimaryKeyName = "ID";
			this.m_TreeChapter.Rows.DefaultSize = 18;
			this.m_TreeChapter.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox;
			this.m_TreeChapter.ShowCursor = true;
			this.m_TreeChapter.Size = new System.Drawing.Size(240, 504);
			this.m_TreeChapter.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
			this.m_TreeChapter.TabIndex = 1;
			this.m_TreeChapter.Tree.Column = 1;
			this.m_TreeChapter.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
			this.m_TreeChapter.UIElement = null;
			this.m_TreeChapter.UserData = null;
			this.m_TreeChapter.UserData2 = null;
			this.m_TreeChapter.UserData3 = null;
			this.m_TreeChapter.UserData4 = null;
			// 
			// panel3
			// 
			this.panel3.Controls.Add(this.comboRationSort);
			this.panel3.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel3.Location = new System.Drawing.Point(0, 0);
			this.panel3.Name = "panel3";
			this.panel3.Size = new System.Drawing.Size(240, 24);
			this.panel3.TabIndex = 3;
			// 
			// comboRationSort
			// 
			this.comboRationSort.Dock = System.Windows.Forms.DockStyle.Top;
			this.comboRationSort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboRationSort.Location = new System.Drawing.Point(0, 0);
			this.comboRationSort.Name = "comboRationSort";
			this.comboRationSort.Size = new System.Drawing.Size(240, 20);
			this.comboRationSort.TabIndex = 2;
			// 
			// splitter1
			// 
			this.splitter1.Location = new System.Drawing.Point(240, 0);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(3, 528);
			this.splitter1.TabIndex = 3;
			this.splitter1.TabStop = false;
			// 
			// panel2
			// 
			this.panel2.Controls.Add(this.m_GridDetail);
			this.panel2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel2.Location = new System.Drawing.Point(243, 0);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(421, 528);
			this.panel2.TabIndex = 4;
			// 
			// m_GridDetail
			// 
			this.m_GridDetail.AutoResize = false;
			this.m_GridDetail.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
				"}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFi" +
				"xed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBott" +
				"om;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAl" +
				"ignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_GridDetail.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_GridDetail.ExtendLastCol = true;
			this.m_GridDetail.GridCaption = "";
			this.m_GridDetail.GridName = "GRIDSTATUS_插入定额_基础定额";
			this.m_GridDetail.Location = new System.Drawing.Point(0, 0);
			this.m_GridDetail.Name = "m_GridDetail";
			this.m_GridDetail.ParentGrid = null;
			this.m_GridDetail.PrimaryKeyName = "";
			this.m_GridDetail.Rows.DefaultSize = 18;
			this.m_GridDetail.ScrollTips = true;
			this.m_GridDetail.ShowCursor = true;
			this.m_GridDetail.Size = new System.Drawing.Size(421, 528);
			this.m_GridDetail.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
			this.m_GridDetail.TabIndex = 1;
			this.m_GridDetail.UIElement = null;
			this.m_GridDetail.UserData = null;
			this.m_GridDetail.UserData2 = null;
			this.m_GridDetail.UserData3 = null;
			this.m_GridDetail.UserData4 = null;
			this.m_GridDetail.DoubleClick += new System.EventHandler(this.m_GridDetail_DoubleClick);
			// 
			// FoundationRationSelect
			// 
			this.Controls.Add(this.panel2);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.panel1);
			this.Name = "FoundationRationSelect";
			this.Size = new System.Drawing.Size(664, 528);
			this.panel1.ResumeLayout(false);
			this.panel4.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_TreeChapter)).EndInit();
			this.panel3.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_GridDetail)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
		private void LoadRationSortToComboBox()
		{
			// Returns early once items exist, so repeated calls do not add duplicate entries.
			if(this.comboRationSort.Items.Count>0)
				return;
			System.Data.SqlClient.SqlDataReader dataReader = VbLibrary.DataLayer.RationSort.GetRationList();
			int count=0;
			string temp = "";
			try
			{
				while(dataReader.Read())
				{
					count++;
					int id=dataReader.GetInt32(0);
					this.comboRationSort.Items.Add(new VbLibrary.CRationSort(dataReader.GetString(1),dataReader.GetInt32(0)));
				}
			}
			catch(Exception ex) 
			{
				Business.Function.ExceptionFinction.HandleOtherExption(ex,null);
			}
			finally
			{
				// The reader is closed even when reading fails, and any items added before the
				// failure stay in the combo.
				dataReader.Close();
			}
			if(RationSort!=null)
			{
				for(int i=0;i<this.comboRationSort.Items.Count;i++)
				{
					VbLibrary.CRationSort vrs = (VbLibrary.CRationSort)this.comboRationSort.Items[i];
					if(vrs.ID==RationSort.ID)
					{
						// Setting SelectedIndex raises SelectedIndexChanged, which loads the tree.
						// If no ID matches, nothing is selected and the tree stays empty.
						this.comboRationSort.SelectedIndex = i;
						break;
					}
				}
			}
		}
		private void LoadRationMain(VbLibrary.CRationSort ration)
		{
			// LevelShowTree is stepped from 5 down to 0, leaving it at 0 before UpdateData loads
			// the chapters for ration.ID.
			this.m_TreeChapter.LevelShowTree = 5;
			this.m_TreeChapter.LevelShowTree = 4;
			this.m_TreeChapter.LevelShowTree = 3;
			this.m_TreeChapter.LevelShowTree = 2;
			this.m_TreeChapter.LevelShowTree = 1;
			this.m_TreeChapter.LevelShowTree = 0;
			this.m_TreeChapter.UpdateData(true,ration.ID,null);
			// Every column is made read only, so the tree is used only to navigate.
			for(int i=0;i<this.m_TreeChapter.Cols.Count; i++)
			{
				m_TreeChapter.Cols[i].AllowEditing = false;
			}
		}
		private void LoadPrjRation(object RationSort,object TreeCode)
		{
			// UpdateData receives the sort first and the tree code second.
			object[] param = new object[2];
			param[0] = RationSort;
			param[1] = TreeCode;
			this.m_GridDetail.UpdateData(true,param,null);
			m_GridDetail.BindData(null);
			for(int i=0;i<this.m_GridDetail.Cols.Count; i++)
			{
				m_GridDetail.Cols[i].AllowEditing = false;
			}
			// Column 4 is widened to 288 pixels, so the grid must have at least five columns after
			// binding.
			this.m_GridDetail.Cols[4].Width = 288;
		}
		
		private void FoundationRationSelect_Load(object sender, EventArgs e)
		{
			if(!IsLoaded)
			{
				LoadRationSortToComboBox();
				this.m_TreeChapter.SelChange +=new EventHandler(m_TreeChapter_SelChange);
				this.ActiveControl =m_TreeChapter;
				m_TreeChapter.Focus();
				IsLoaded =true;
				tip.Active = true;
				tip.AutoPopDelay=5000;
				tip.InitialDelay=1000;
				tip.ReshowDelay=500;
				tip.ShowAlways=true;
				tip.SetToolTip(this.m_GridDetail,"双击选择定额");

				// Showing levels 10 down to 0 ends with Show(0), which leaves the tree collapsed
				// to its top level.
				m_TreeChapter.Tree.Show(10);
				m_TreeChapter.Tree.Show(9);
				m_TreeChapter.Tree.Show(8);
				m_TreeChapter.Tree.Show(7);
				m_TreeChapter.Tree.Show(6);
				m_TreeChapter.Tree.Show(5);
				m_TreeChapter.Tree.Show(4);
				m_TreeChapter.Tree.Show(3);
				m_TreeChapter.Tree.Show(2);
				m_TreeChapter.Tree.Show(1);
				m_TreeChapter.Tree.Show(0);
			}
		}

		private void comboRationSort_SelectedIndexChanged(object sender, EventArgs e)
		{
			VbLibrary.CRationSort temp = (VbLibrary.CRationSort)this.comboRationSort.Items[this.comboRationSort.SelectedIndex];
			LoadRationMain(temp);
		}
		private void m_TreeChapter_SelChange(object sender,EventArgs e)
		{
			try 
			{
				// When no table exists yet, an initial UpdateData creates one, so Tables[0] exists
				// before its rows are cleared.
				if(m_GridDetail.PrjDataAccess.m_DataSet.Tables.Count==0)
					this.m_GridDetail.UpdateData(true,null,null);
				this.m_GridDetail.PrjDataAccess.m_DataSet.Tables[0].Rows.Clear();
				// PrjRationChapterCols gives positions relative to the data columns, so the fixed
				// column count is added to each one.
				int colRationSort =this.m_TreeChapter.Cols.Fixed+PrjRationChapterCols.RationSort;
				int colTreeCode =this.m_TreeChapter.Cols.Fixed+PrjRationChapterCols.TreeCode;
				int colContent = m_TreeChapter.Cols.Fixed+PrjRationChapterCols.Content;
				object RationSort = this.m_TreeChapter[this.m_TreeChapter.Row,colRationSort];
				object TreeCode = this.m_TreeChapter[this.m_TreeChapter.Row,colTreeCode];
				string temp = this.m_TreeChapter[this.m_TreeChapter.Row,colContent].ToString().Trim();
				// TxtContent must be assigned before a row is selected; otherwise the exception
				// goes to the shared handler.
				this.TxtContent.Text = temp;
				LoadPrjRation(RationSort,TreeCode);
			}
			catch(Exception ex)
			{
				Business.Function.ExceptionFinction.HandleOtherExption(ex,null);
			}
		}
		public override void FilterGrid(string keyWord,bool ShowBig0,bool SoSoFind)
		{
			base.FilterGrid(keyWord,ShowBig0,SoSoFind);
			BaseGrid grid=this.m_GridDetail;			
			if(grid == null)
				return;
            // An empty or blank keyword leaves the filter empty, so the view shows all rows.
            // ShowBig0 only reaches the base call.
            this.m_Filter.Length = 0;			
			string strWhere;
			if(keyWord.Trim().Length > 0)
			{
				strWhere = keyWord.Trim();
				strWhere = strWhere.Replace("%","").Replace("'","");
				// Brackets around * [ ] make them literal in DataView LIKE. For example, " a*b%"
				// becomes "a[*]b", then "%a[*]b%" when SoSoFind is set, and it is matched against
				// RationCode, Name and Spell.
				strWhere = System.Text.RegularExpressions.Regex.Replace(strWhere, @"[\*\[\]]", "[$0]");
				if(SoSoFind)
					strWhere = "%" + strWhere + "%";
                this.m_Filter.Append(@" ( RationCode LIKE '" + strWhere + "' OR Name LIKE '" + strWhere + "' OR Spell LIKE '" + strWhere + "')");
			}

			// The grid's DataSource must be a DataTable, or the cast throws.
			System.Data.DataTable dt=(System.Data.DataTable)m_GridDetail.DataSource;
			dt.DefaultView.RowFilter = m_Filter.ToString();
		}		
		private void m_GridDetail_DoubleClick(object sender, EventArgs e) {
			// Does nothing when the caller has not set a delegate.
			if(funcGridDetail_DoubleClick != null) funcGridDetail_DoubleClick(sender,e);
		}
		 
		private void panel4_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
		
		}
	}
}
