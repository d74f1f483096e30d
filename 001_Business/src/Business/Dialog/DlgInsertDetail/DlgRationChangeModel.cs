using System;
using System.Drawing;
using System.Windows.Forms;

namespace Business.Dialog.DlgInsertDetail
{
	/// <summary>
	/// 输入一个数量：构造时给出初值和提示（提示为空时用默认提示），确定后 Model 为输入的数值，
	/// DialogResult 为 OK；取消时 Model 保持初值。
	/// </summary>
	public class DlgRationChangeModel : WaterCost.Ixtator.BaseForm
	{
		private System.Windows.Forms.Label labelContent;
		private System.Windows.Forms.TextBox txtModel;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private double _model;

		public DlgRationChangeModel(double value, string content)
		{
			InitializeComponent();
			_model = value;
			txtModel.Text = value.ToString();
			if (content != null && content.Trim().Length > 0)
				labelContent.Text = content;
		}

		public double Model
		{
			get { return _model; }
		}

		private void InitializeComponent()
		{
			this.labelContent = new System.Windows.Forms.Label();
			this.txtModel = new System.Windows.Forms.TextBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// labelContent
			// 
			this.labelContent.Location = new System.Drawing.Point(16, 16);
			this.labelContent.Name = "labelContent";
			this.labelContent.Size = new System.Drawing.Size(264, 32);
			this.labelContent.Text = "请输入调整的数量：";
			// 
			// txtModel
			// 
			this.txtModel.Location = new System.Drawing.Point(16, 52);
			this.txtModel.Name = "txtModel";
			this.txtModel.Size = new System.Drawing.Size(264, 21);
			this.txtModel.TabIndex = 0;
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(72, 88);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 1;
			this.btnOK.Text = "确定";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(168, 88);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "取消";
			// 
			// DlgRationChangeModel
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(296, 124);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.txtModel);
			this.Controls.Add(this.labelContent);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DlgRationChangeModel";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "输入数量";
			this.ResumeLayout(false);
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			double value = CommonCSharp.Function.ToDouble(txtModel.Text.Trim(), double.NaN, false);
			if (double.IsNaN(value))
			{
				MessageBox.Show("请输入数值。", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				txtModel.Focus();
				return;
			}
			_model = value;
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
