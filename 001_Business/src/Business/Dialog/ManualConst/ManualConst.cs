using System;
using System.Drawing;
using System.Windows.Forms;
using WaterCost.Ixtator;

namespace Business.Dialog.ManualConst
{
	/// <summary>
	/// 设置人工系数：五个页面（基本工资标准、地区工资系数、辅助工资标准、工资附加费、其他工资），
	/// 各自的表格编辑后即存入本项目。设置 TheModule 时装入全部数据。
	/// </summary>
	public class ManualConst : BaseForm
	{
		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.Panel pnlBottom;
		private System.Windows.Forms.Button btnClose;
		private ManualBase pageBase;
		private ManualArea pageArea;
		private ManualAuxiliary pageAuxiliary;
		private ManulaAppend pageAppend;
		private ManualOther pageOther;
		private PrjModule _theModule = null;

		public ManualConst()
		{
			InitializeComponent();
		}

		public PrjModule TheModule
		{
			get { return _theModule; }
			set
			{
				_theModule = value;
				pageBase.TheModule = value;
				pageArea.TheModule = value;
				pageAuxiliary.TheModule = value;
				pageAppend.TheModule = value;
				pageOther.TheModule = value;
				Bind(pageBase.m_GridItems, new PrjManualBase(), value);
				Bind(pageArea.m_GridItems, new PrjManualArea(), value);
				Bind(pageAuxiliary.m_GridItems, new PrjManualAuxiliary(), value);
				Bind(pageAppend.m_GridItems, new PrjManualAppend(), value);
				Bind(pageOther.m_GridItems, new PrjManualOther(), value);
			}
		}

		private static void Bind(BaseGrid grid, PrjDataAccess access, PrjModule module)
		{
			grid.InitialBaseGrid(null, access);
			access.TheModule = module;
			grid.UpdateData(true, null, null);
			grid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
		}

		private static TabPage NewPage(string text, Control page)
		{
			TabPage tab = new TabPage(text);
			page.Dock = DockStyle.Fill;
			tab.Controls.Add(page);
			return tab;
		}

		private void InitializeComponent()
		{
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.pnlBottom = new System.Windows.Forms.Panel();
			this.btnClose = new System.Windows.Forms.Button();
			this.pageBase = new ManualBase();
			this.pageArea = new ManualArea();
			this.pageAuxiliary = new ManualAuxiliary();
			this.pageAppend = new ManulaAppend();
			this.pageOther = new ManualOther();
			this.pnlBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// tabControl1
			// 
			this.tabControl1.Controls.Add(NewPage("基本工资标准", this.pageBase));
			this.tabControl1.Controls.Add(NewPage("地区工资系数", this.pageArea));
			this.tabControl1.Controls.Add(NewPage("辅助工资标准", this.pageAuxiliary));
			this.tabControl1.Controls.Add(NewPage("工资附加费", this.pageAppend));
			this.tabControl1.Controls.Add(NewPage("其他工资", this.pageOther));
			this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.TabIndex = 0;
			// 
			// pnlBottom
			// 
			this.pnlBottom.Controls.Add(this.btnClose);
			this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.pnlBottom.Name = "pnlBottom";
			this.pnlBottom.Size = new System.Drawing.Size(720, 40);
			// 
			// btnClose
			// 
			this.btnClose.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.btnClose.Location = new System.Drawing.Point(632, 8);
			this.btnClose.Name = "btnClose";
			this.btnClose.TabIndex = 1;
			this.btnClose.Text = "关闭";
			this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
			// 
			// ManualConst
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(720, 480);
			this.Controls.Add(this.tabControl1);
			this.Controls.Add(this.pnlBottom);
			this.MinimizeBox = false;
			this.Name = "ManualConst";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "设置人工系数";
			this.pnlBottom.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		/// <summary>
		/// 结束正在进行的编辑，使最后一格的修改也存入数据库。
		/// </summary>
		private void btnClose_Click(object sender, System.EventArgs e)
		{
			pageBase.m_GridItems.FinishEditing();
			pageArea.m_GridItems.FinishEditing();
			pageAuxiliary.m_GridItems.FinishEditing();
			pageAppend.m_GridItems.FinishEditing();
			pageOther.m_GridItems.FinishEditing();
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
