/*
 * Dialog for picking an adjustment scheme from a grid. The caller sets TheModule first, which
 * builds the grid columns and loads the rows. On OK it records whether all mix ratios are to be
 * adjusted in ISALL, and the ID from the first row marked as selected in ChangeWayID, then closes.
 * Callers read these two public fields after the dialog returns.
 */
using System;
using WaterCost.Ixtator;
using System.Windows.Forms;
using WaterCost.Ixtator.Dialog;
using CommonCSharp;

namespace Business.Dialog.DlgInsertDetail.AssortChange
{
	/// <summary>
	/// AssortChange 的摘要说明。
	/// </summary>
	public class AssortChange : WaterCost.Ixtator.BaseForm
	{
		private System.Windows.Forms.CheckBox ckbChangeAll;
		public WaterCost.Ixtator.BaseGrid m_Grid_ChangeMain;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;		
		private System.Windows.Forms.Label label1;
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;
		private PrjModule _theModule;
		public bool ISALL=false;
		/// <summary>
		/// Stays -1 when no row is marked selected on OK.
		/// </summary>
		public int ChangeWayID=-1;

		public AssortChange()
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
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			this.ckbChangeAll = new System.Windows.Forms.CheckBox();
			this.m_Grid_ChangeMain = new WaterCost.Ixtator.BaseGrid();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMain)).BeginInit();
			this.SuspendLayout();
			// 
			// ckbChangeAll
			// 
			this.ckbChangeAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ckbChangeAll.Location = new System.Drawing.Point(32, 224);
			this.ckbChangeAll.Name = "ckbChangeAll";
			this.ckbChangeAll.Size = new System.Drawing.Size(120, 24);
			this.ckbChangeAll.TabIndex = 0;
			this.ckbChangeAll.Text = "调整全部配合比";
			// 
			// m_Grid_ChangeMain
			// 
			this.m_Grid_ChangeMain.AutoResize = false;
			this.m_Grid_ChangeMain.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
				"}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
				"ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
				"\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFix" +
				"ed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_Grid_ChangeMain.ExtendLastCol = true;
			this.m_Grid_ChangeMain.GridCaption = "";
			this.m_Grid_ChangeMain.GridName = "GRIDSTATUS_ChangeWay";
			this.m_Grid_ChangeMain.Location = new System.Drawing.Point(8, 40);
			this.m_Grid_ChangeMain.Name = "m_Grid_ChangeMain";
			this.m_Grid_ChangeMain.ParentGrid = null;
			this.m_Grid_ChangeMain.PrimaryKeyName = "";
			this.m_Grid_ChangeMain.Rows.DefaultSize = 18;
			this.m_Grid_ChangeMain.ScrollTips = true;
			this.m_Grid_ChangeMain.ShowCursor = true;
			this.m_Grid_ChangeMain.Size = new System.Drawing.Size(424, 168);
			this.m_Grid_ChangeMain.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
			this.m_Grid_ChangeMain.TabIndex = 5;
			this.m_Grid_ChangeMain.UIElement = null;
			this.m_Grid_ChangeMain.UserData = null;
			this.m_Grid_ChangeMain.UserData2 = null;
			this.m_Grid_ChangeMain.UserData3 = null;
			this.m_Grid_ChangeMain.UserData4 = null;
			// 
			// btnOK
			// 
			this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnOK.Location = new System.Drawing.Point(216, 224);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 6;
			this.btnOK.Text = "确定";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnCancel.Location = new System.Drawing.Point(312, 224);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 7;
			this.btnCancel.Text = "取消";
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 16);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(104, 16);
			this.label1.TabIndex = 8;
			this.label1.Text = "选择调整方案";
			// 
			// AssortChange
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(440, 262);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.m_Grid_ChangeMain);
			this.Controls.Add(this.ckbChangeAll);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "AssortChange";
			this.ShowInTaskbar = false;
			this.Text = "配合比调整";
			((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMain)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			ISALL=ckbChangeAll.Checked;
			// Starts after the fixed header rows; column indexes are offsets from ColFixed.
			for (int j=m_Grid_ChangeMain.Rows.Fixed;j<m_Grid_ChangeMain.Rows.Count;j++)
			{
				object objCalSelect = m_Grid_ChangeMain[j,m_Grid_ChangeMain.ColFixed+(int)PrjAssortChangeCol.CalisSelect];
				if (CommonCSharp.Function.ToBool(objCalSelect,false,false))
				{
					object objCalID= m_Grid_ChangeMain[j,m_Grid_ChangeMain.ColFixed+(int)PrjAssortChangeCol.CalID];
					this.ChangeWayID =CommonCSharp.Function.ToInt(objCalID,-1,false);
					// Only the first selected row counts.
					break;
				}
			}
			// Close does not set DialogResult to OK, so the outcome is read from ISALL and
			// ChangeWayID.
			this.Close();
		}

		#region 属性
		/// <summary>
		/// 专业属性,TheModuleChanged触发刷新列设置及网格
		/// </summary>
		public PrjModule TheModule
		{
			set
			{
				// The module is assigned to the column set after the grid is bound to it and
				// before UpdateData loads rows.
				WaterCost.Ixtator.Dialog.PrjAssortChange cols=new WaterCost.Ixtator.Dialog.PrjAssortChange();
				m_Grid_ChangeMain.InitialBaseGrid(null,cols);
				cols.TheModule=value;
				m_Grid_ChangeMain.GridName = "dlg_ChangeMain_Assort";
				m_Grid_ChangeMain.UpdateData(true, null, null);
				this.m_Grid_ChangeMain.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
				_theModule = value;
			}
		}
		#endregion

	}
}
