using System;
using System.Drawing;
using System.Windows.Forms;
using WaterCost.Ixtator;

namespace Business.Dialog.Assort
{
	/// <summary>
	/// 从基础定额导入配合比：左边是定额库的配合比分类，右上是所选分类的配合比（勾选“导入”，
	/// 双击一行也可切换），右下是所选配合比的材料用量。确定后调用者逐行读取 m_GridAssortMain
	/// 中勾选的配合比。
	/// </summary>
	public class DlgBaseRationAssort : BaseForm
	{
		public BaseTree m_TreeAssort;
		public BaseGrid m_GridAssortMain;
		public BaseGrid m_GridAssortDetail;
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Splitter splitter2;
		private System.Windows.Forms.Panel pnlRight;
		private System.Windows.Forms.Panel pnlBottom;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;

		private PrjAssortTree accTree = new PrjAssortTree();
		private PrjAssortMain accMain = new PrjAssortMain();
		private PrjAssortDetail accDetail = new PrjAssortDetail();

		public DlgBaseRationAssort()
		{
			InitializeComponent();
		}

		public PrjModule TheModule
		{
			set
			{
				m_TreeAssort.InitialBaseTree(null, accTree);
				accTree.TheModule = value;
				m_TreeAssort.GridName = "dlg_BaseRationAssort_Tree";
				m_TreeAssort.AllowEditing = false;

				m_GridAssortMain.InitialBaseGrid(null, accMain);
				accMain.TheModule = value;
				m_GridAssortMain.GridName = "dlg_BaseRationAssort_Main";
				m_GridAssortMain.AutoSaveAfterEdit = false;
				m_GridAssortMain.ParentGrid = m_TreeAssort;
				m_GridAssortMain.DoubleClick += new EventHandler(accMain.GridAssortMain_DoubleClick);

				m_GridAssortDetail.InitialBaseGrid(null, accDetail);
				accDetail.TheModule = value;
				m_GridAssortDetail.GridName = "dlg_BaseRationAssort_Detail";
				m_GridAssortDetail.AllowEditing = false;
				m_GridAssortDetail.ParentGrid = m_GridAssortMain;

				m_TreeAssort.UpdateData(true, null, null);
				if (m_TreeAssort.Rows.Count > m_TreeAssort.Rows.Fixed)
				{
					m_TreeAssort.Row = m_TreeAssort.Rows.Fixed;
					accMain.OnParentGrid_SelChange(m_TreeAssort, m_GridAssortMain);
				}
				if (m_GridAssortMain.Rows.Count > m_GridAssortMain.Rows.Fixed)
				{
					m_GridAssortMain.Row = m_GridAssortMain.Rows.Fixed;
					accDetail.OnParentGrid_SelChange(m_GridAssortMain, m_GridAssortDetail);
				}
			}
		}

		private void InitializeComponent()
		{
			this.m_TreeAssort = new WaterCost.Ixtator.BaseTree();
			this.m_GridAssortMain = new WaterCost.Ixtator.BaseGrid();
			this.m_GridAssortDetail = new WaterCost.Ixtator.BaseGrid();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.splitter2 = new System.Windows.Forms.Splitter();
			this.pnlRight = new System.Windows.Forms.Panel();
			this.pnlBottom = new System.Windows.Forms.Panel();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.m_TreeAssort)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.m_GridAssortMain)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.m_GridAssortDetail)).BeginInit();
			this.pnlRight.SuspendLayout();
			this.pnlBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// m_TreeAssort
			// 
			this.m_TreeAssort.Dock = System.Windows.Forms.DockStyle.Left;
			this.m_TreeAssort.ExtendLastCol = true;
			this.m_TreeAssort.Name = "m_TreeAssort";
			this.m_TreeAssort.Rows.DefaultSize = 18;
			this.m_TreeAssort.Size = new System.Drawing.Size(200, 440);
			this.m_TreeAssort.TabIndex = 0;
			// 
			// splitter1
			// 
			this.splitter1.Location = new System.Drawing.Point(200, 0);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(3, 440);
			// 
			// m_GridAssortMain
			// 
			this.m_GridAssortMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_GridAssortMain.Name = "m_GridAssortMain";
			this.m_GridAssortMain.Rows.DefaultSize = 18;
			this.m_GridAssortMain.TabIndex = 1;
			// 
			// splitter2
			// 
			this.splitter2.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.splitter2.Name = "splitter2";
			this.splitter2.Size = new System.Drawing.Size(557, 3);
			// 
			// m_GridAssortDetail
			// 
			this.m_GridAssortDetail.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.m_GridAssortDetail.ExtendLastCol = true;
			this.m_GridAssortDetail.Name = "m_GridAssortDetail";
			this.m_GridAssortDetail.Rows.DefaultSize = 18;
			this.m_GridAssortDetail.Size = new System.Drawing.Size(557, 150);
			this.m_GridAssortDetail.TabIndex = 2;
			// 
			// pnlRight
			// 
			this.pnlRight.Controls.Add(this.m_GridAssortMain);
			this.pnlRight.Controls.Add(this.splitter2);
			this.pnlRight.Controls.Add(this.m_GridAssortDetail);
			this.pnlRight.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlRight.Name = "pnlRight";
			// 
			// pnlBottom
			// 
			this.pnlBottom.Controls.Add(this.btnOK);
			this.pnlBottom.Controls.Add(this.btnCancel);
			this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.pnlBottom.Name = "pnlBottom";
			this.pnlBottom.Size = new System.Drawing.Size(760, 40);
			// 
			// btnOK
			// 
			this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(580, 8);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 3;
			this.btnOK.Text = "导入";
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(672, 8);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 4;
			this.btnCancel.Text = "取消";
			// 
			// DlgBaseRationAssort
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(760, 480);
			this.Controls.Add(this.pnlRight);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.m_TreeAssort);
			this.Controls.Add(this.pnlBottom);
			this.MinimizeBox = false;
			this.Name = "DlgBaseRationAssort";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "从定额导入配合比";
			((System.ComponentModel.ISupportInitialize)(this.m_TreeAssort)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.m_GridAssortMain)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.m_GridAssortDetail)).EndInit();
			this.pnlRight.ResumeLayout(false);
			this.pnlBottom.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}
