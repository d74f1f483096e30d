/*
 * Modal prompt that shows a message beside a text box, with an option check box that starts
 * hidden. The caller sets the label, text box and check box through their public fields and reads
 * them back once ShowDialog returns.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Printing;
using C1.Win.C1FlexGrid;
using VBFUNC = Business;

namespace Business.Dialog.Common
{
	public class ImputValue : WaterCost.Ixtator.BaseForm
	{
		public System.Windows.Forms.Label labelMessage;
		public System.Windows.Forms.TextBox textBoxValue;
		private System.Windows.Forms.Button btnOk;
		private System.Windows.Forms.Button btnCalcel;
		public System.Windows.Forms.CheckBox checkBoxOption;
		private System.ComponentModel.IContainer components = null;
		
		public ImputValue()
		{
			InitializeComponent();
		}
		
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		private void InitializeComponent()
		{
			labelMessage = new System.Windows.Forms.Label();
			textBoxValue = new System.Windows.Forms.TextBox();
			btnOk = new System.Windows.Forms.Button();
			btnCalcel = new System.Windows.Forms.Button();
			checkBoxOption = new System.Windows.Forms.CheckBox();
			this.SuspendLayout();
			// 
			// labelMessage
			// 
			this.labelMessage.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.labelMessage.Location = new System.Drawing.Point(8, 16);
			this.labelMessage.Name = "labelMessage";
			this.labelMessage.Size = new System.Drawing.Size(120, 16);
			this.labelMessage.TabIndex = 0;
			// 
			// textBoxValue
			// 
			this.textBoxValue.Location = new System.Drawing.Point(136, 16);
			this.textBoxValue.Name = "textBoxValue";
			this.textBoxValue.Size = new System.Drawing.Size(120, 21);
			this.textBoxValue.TabIndex = 1;
			this.textBoxValue.Text = "";
			// 
			// btnOk
			// 
			this.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnOk.Location = new System.Drawing.Point(40, 80);
			this.btnOk.Name = "btnOk";
			this.btnOk.TabIndex = 2;
			this.btnOk.Text = "确定";
			this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
			// 
			// btnCalcel
			// 
			this.btnCalcel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCalcel.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnCalcel.Location = new System.Drawing.Point(160, 80);
			this.btnCalcel.Name = "btnCalcel";
			this.btnCalcel.TabIndex = 3;
			this.btnCalcel.Text = "取消";
			this.btnCalcel.Click += new System.EventHandler(this.btnCalcel_Click);
			// 
			// checkBoxOption
			// 
			this.checkBoxOption.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBoxOption.Location = new System.Drawing.Point(136, 48);
			this.checkBoxOption.Name = "checkBoxOption";
			this.checkBoxOption.TabIndex = 4;
			this.checkBoxOption.Visible = false;
			// 
			// ImputValue
			// 
			this.AcceptButton = this.btnOk;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.btnCalcel;
			this.ClientSize = new System.Drawing.Size(274, 112);
			this.Controls.Add(checkBoxOption);
			this.Controls.Add(btnCalcel);
			this.Controls.Add(btnOk);
			this.Controls.Add(textBoxValue);
			this.Controls.Add(labelMessage);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ImputValue";
			this.Tag = "";
			this.Text = "输入";
			this.ResumeLayout(false);
		}
		
		private void btnOk_Click(object sender, System.EventArgs e)
		{
			// btnOk has no DialogResult of its own, so this assignment is what tells the caller
			// that input was confirmed.
			this.DialogResult = DialogResult.OK;
			
			this.Close();
		}
		
		private void btnCalcel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
			
			this.Close();
		}
	}
}
