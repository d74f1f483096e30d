/*
 * Dialog for three coefficients (labour, material and machinery) entered as text. On load it hooks
 * Application.Idle so that each text box is enabled only while its check box is ticked, and
 * Dispose unhooks it. OK sets DialogResult.OK and copies the three texts into public string
 * fields. Cancel leaves those fields unchanged.
 */
using System;
using System.Windows.Forms;
using WaterCost.Ixtator;

namespace Business.Dialog.EngineePrice
{
	public class RationXsSetup : BaseForm
	{
        private System.Windows.Forms.TextBox textManual;
        private System.Windows.Forms.TextBox textMaterial;
        private System.Windows.Forms.TextBox textMachine;
        private System.Windows.Forms.Button buttonOK;
        private System.Windows.Forms.Button buttonCancel;
        public System.Windows.Forms.CheckBox checkManual;
        public System.Windows.Forms.CheckBox checkMeterial;
        public System.Windows.Forms.CheckBox checkMachine;
        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// These defaults match the text boxes' initial "1.0", so they hold if OK is never pressed.
        /// The text is copied without parsing, so these fields may hold any string.
        /// </summary>
        public string ManualNum="1.0";
        public string MaterialNum="1.0";
        public string MachineNum="1.0";

		public RationXsSetup()
		{
			InitializeComponent();
		}

		/// <summary>
		/// 清理所有正在使用的资源。
		/// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Idle is a static event; without removing the handler, the application keeps
                // referencing this disposed form and keeps calling the handler.
                System.Windows.Forms.Application.Idle -= new EventHandler(Application_Idle);
            }
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
            this.textManual = new System.Windows.Forms.TextBox();
            this.textMaterial = new System.Windows.Forms.TextBox();
            this.textMachine = new System.Windows.Forms.TextBox();
            this.buttonOK = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.checkManual = new System.Windows.Forms.CheckBox();
            this.checkMeterial = new System.Windows.Forms.CheckBox();
            this.checkMachine = new System.Windows.Forms.CheckBox();
            this.SuspendLayout();
            // 
            // textManual
            // 
            this.textManual.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.textManual.Location = new System.Drawing.Point(136, 24);
            this.textManual.Name = "textManual";
            this.textManual.Size = new System.Drawing.Size(144, 21);
            this.textManual.TabIndex = 0;
            this.textManual.Text = "1.0";
            // 
            // textMaterial
            // 
            this.textMaterial.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.textMaterial.Location = new System.Drawing.Point(136, 64);
            this.textMaterial.Name = "textMaterial";
            this.textMaterial.Size = new System.Drawing.Size(144, 21);
            this.textMaterial.TabIndex = 3;
            this.textMaterial.Text = "1.0";
            // 
            // textMachine
            // 
            this.textMachine.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.textMachine.Location = new System.Drawing.Point(136, 104);
            this.textMachine.Name = "textMachine";
            this.textMachine.Size = new System.Drawing.Size(144, 21);
            this.textMachine.TabIndex = 5;
            this.textMachine.Text = "1.0";
            // 
            // buttonOK
            // 
            this.buttonOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.buttonOK.Location = new System.Drawing.Point(96, 152);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.TabIndex = 6;
            this.buttonOK.Text = "确定";
            this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
            // 
            // buttonCancel
            // 
            this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.buttonCancel.Location = new System.Drawing.Point(192, 152);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.TabIndex = 0;
            this.buttonCancel.Text = "取消";
            // 
            // checkManual
            // 
            this.checkManual.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.checkManual.Location = new System.Drawing.Point(48, 21);
            this.checkManual.Name = "checkManual";
            this.checkManual.Size = new System.Drawing.Size(80, 24);
            this.checkManual.TabIndex = 7;
            this.checkManual.Text = "人工系数";
            // 
            // checkMeterial
            // 
            this.checkMeterial.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.checkMeterial.Location = new System.Drawing.Point(48, 61);
            this.checkMeterial.Name = "checkMeterial";
            this.checkMeterial.Size = new System.Drawing.Size(80, 24);
            this.checkMeterial.TabIndex = 8;
            this.checkMeterial.Text = "材料系数";
            // 
            // checkMachine
            // 
            this.checkMachine.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.checkMachine.Location = new System.Drawing.Point(48, 101);
            this.checkMachine.Name = "checkMachine";
            this.checkMachine.Size = new System.Drawing.Size(80, 24);
            this.checkMachine.TabIndex = 9;
            this.checkMachine.Text = "机械系数";
            // 
            // RationXsSetup
            // 
            this.AcceptButton = this.buttonOK;
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(322, 192);
            this.Controls.Add(this.checkMachine);
            this.Controls.Add(this.checkMeterial);
            this.Controls.Add(this.checkManual);
            this.Controls.Add(this.buttonCancel);
            this.Controls.Add(this.buttonOK);
            this.Controls.Add(this.textMachine);
            this.Controls.Add(this.textMaterial);
            this.Controls.Add(this.textManual);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "RationXsSetup";
            this.ShowInTaskbar = false;
            this.Text = "设置系数";
            this.Load += new System.EventHandler(this.RationXsSetup_Load);
            this.ResumeLayout(false);

        }
		#endregion

        private void buttonOK_Click(object sender, System.EventArgs e)
        {
            try
            {
                this.DialogResult = DialogResult.OK;
                this.ManualNum = textManual.Text;
               this.MaterialNum = textMaterial.Text;
              this.MachineNum = textMachine.Text;
               
            }
            catch (Exception)
            {
            }
		
        }

        private void RationXsSetup_Load(object sender, System.EventArgs e)
        {
            System.Windows.Forms.Application.Idle+=new EventHandler(Application_Idle);
           
        }

        private void Application_Idle(object sender, System.EventArgs e) {
            // This runs on each idle pass, so enabling tracks the check boxes without per-control
            // change handlers.
            this.textManual.Enabled=this.checkManual.Checked;
            this.textMaterial.Enabled=this.checkMeterial.Checked;
            this.textMachine.Enabled=this.checkMachine.Checked;
        }


	}
}
