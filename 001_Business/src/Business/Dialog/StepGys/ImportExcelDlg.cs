/*
 * Shows the Excel file named by ImportFile in a cell control so the user can mark the block to
 * import; the caller sets ImportFile and TheStepGys before showing it. Load opens the file, and a
 * null name or an OpenFile result of 0 or less warns and closes. Next hands the same control to
 * ImportNext modally.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Business.Dialog.StepGys
{
	/// <summary>
	/// 从 Excel 导入清单的第一步：显示 ImportFile 的表格，用户在其中选定要导入的区域，
	/// “下一步”进入 ImportNext 对应数据列并写入 TheStepGys 的清单。
	/// </summary>
	public class ImportExcelDlg : WaterCost.Ixtator.BaseForm
	{
		private AxCELL50Lib.AxCell cellExcel;
		private System.Windows.Forms.Panel pnlBottom;
		private System.Windows.Forms.Label labelHint;
		private System.Windows.Forms.Button btnNext;
		private System.Windows.Forms.Button btnCancel;

		public string ImportFile = null;
		public Business.PrjStepGys.BasePrjStepGys TheStepGys = null;

		public ImportExcelDlg()
		{
			InitializeComponent();
		}

		private void InitializeComponent()
		{
			this.cellExcel = new AxCELL50Lib.AxCell();
			this.pnlBottom = new System.Windows.Forms.Panel();
			this.labelHint = new System.Windows.Forms.Label();
			this.btnNext = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.cellExcel)).BeginInit();
			this.pnlBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// cellExcel
			// 
			this.cellExcel.ContainingControl = this;
			this.cellExcel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.cellExcel.Name = "cellExcel";
			this.cellExcel.TabIndex = 0;
			// 
			// pnlBottom
			// 
			this.pnlBottom.Controls.Add(this.labelHint);
			this.pnlBottom.Controls.Add(this.btnNext);
			this.pnlBottom.Controls.Add(this.btnCancel);
			this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.pnlBottom.Name = "pnlBottom";
			this.pnlBottom.Size = new System.Drawing.Size(824, 40);
			// 
			// labelHint
			// 
			this.labelHint.Location = new System.Drawing.Point(8, 12);
			this.labelHint.Name = "labelHint";
			this.labelHint.Size = new System.Drawing.Size(560, 18);
			this.labelHint.Text = "请在表格中选定要导入的数据区域（不含标题行），然后点击“下一步”。";
			// 
			// btnNext
			// 
			this.btnNext.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.btnNext.Location = new System.Drawing.Point(624, 8);
			this.btnNext.Name = "btnNext";
			this.btnNext.TabIndex = 1;
			this.btnNext.Text = "下一步";
			this.btnNext.Click += new System.EventHandler(this.btnNext_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(720, 8);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "取消";
			// 
			// ImportExcelDlg
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(824, 526);
			this.Controls.Add(this.cellExcel);
			this.Controls.Add(this.pnlBottom);
			this.Name = "ImportExcelDlg";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "从Excel导入 - 选择数据区域";
			this.Load += new System.EventHandler(this.ImportExcelDlg_Load);
			((System.ComponentModel.ISupportInitialize)(this.cellExcel)).EndInit();
			this.pnlBottom.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		private void ImportExcelDlg_Load(object sender, System.EventArgs e)
		{
			Cursor.Current = Cursors.WaitCursor;
			int result = ImportFile == null ? 0 : cellExcel.OpenFile(ImportFile, "");
			Cursor.Current = Cursors.Default;
			if (result <= 0)
			{
				MessageBox.Show("无法打开文件：" + ImportFile, "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				// Queued with BeginInvoke so the close runs after the Load handler returns.
				this.BeginInvoke(new MethodInvoker(this.Close));
				return;
			}
			this.Text = "从Excel导入 - " + System.IO.Path.GetFileName(ImportFile);
		}

		/// <summary>
		/// ImportNext 读取本窗口表格的当前表页和选定区域；它关闭后导入即告结束。
		/// </summary>
		private void btnNext_Click(object sender, System.EventArgs e)
		{
			ImportNext next = new ImportNext();
			next.cellImport = cellExcel;
			next.TheStepGys = TheStepGys;
			next.ShowDialog(this);
			// OK is set whatever ImportNext did.
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
