/*
 * A picker that lists the machine one-num sorts for the module's global ration sort and returns
 * the chosen one. The caller sets TheModule before showing it. Load fills the list, Idle enables
 * Import only while an entry is selected, and Import stores the chosen ID in NumSortID with
 * DialogResult OK.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;

using VbLibrary.DataLayer;
namespace Business.Dialog.Machine
{
	/// <summary>
	/// ImportMachineOneNum 的摘要说明。
	/// </summary>
	public class ImportMachineOneNum : WaterCost.Ixtator.BaseForm
	{
		private System.Windows.Forms.ListBox listMachineOneNumSort;
		private System.Windows.Forms.Button ButtonImport;
		private System.Windows.Forms.Button ButtonClose;

		private System.ComponentModel.IContainer components = null;
		public PrjModule TheModule = null;
		/// <summary>
		/// Stays -999 unless Import is clicked.
		/// </summary>
		public int NumSortID = -999;

		public ImportMachineOneNum()
		{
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
			this.listMachineOneNumSort = new System.Windows.Forms.ListBox();
			this.ButtonImport = new System.Windows.Forms.Button();
			this.ButtonClose = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// listMachineOneNumSort
			// 
			this.listMachineOneNumSort.ItemHeight = 12;
			this.listMachineOneNumSort.Location = new System.Drawing.Point(0, 0);
			this.listMachineOneNumSort.Name = "listMachineOneNumSort";
			this.listMachineOneNumSort.Size = new System.Drawing.Size(424, 244);
			this.listMachineOneNumSort.TabIndex = 0;
			// 
			// ButtonImport
			// 
			this.ButtonImport.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ButtonImport.Location = new System.Drawing.Point(232, 256);
			this.ButtonImport.Name = "ButtonImport";
			this.ButtonImport.TabIndex = 1;
			this.ButtonImport.Text = "导入";
			this.ButtonImport.Click += new System.EventHandler(this.Import_Click);
			// 
			// ButtonClose
			// 
			this.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.ButtonClose.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ButtonClose.Location = new System.Drawing.Point(328, 256);
			this.ButtonClose.Name = "ButtonClose";
			this.ButtonClose.TabIndex = 2;
			this.ButtonClose.Text = "关闭";
			// 
			// ImportMachineOneNum
			// 
			this.AcceptButton = this.ButtonImport;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.ButtonClose;
			this.ClientSize = new System.Drawing.Size(424, 286);
			this.Controls.Add(this.ButtonClose);
			this.Controls.Add(this.ButtonImport);
			this.Controls.Add(this.listMachineOneNumSort);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.Name = "ImportMachineOneNum";
			this.Load += new System.EventHandler(this.ImportMachineOneNum_Load);
			this.ResumeLayout(false);

		}
		#endregion


		private void ImportMachineOneNum_Load(object sender, EventArgs e)
		{
			// With no module, the list stays empty and the Idle handler is not attached.
			if (TheModule == null)
				return;
			DataSet ds = TheModule.ExecuteDataset(CommandType.Text,
				"SELECT OneNumSortID, OneNumSort FROM GsFoundation.dbo.GljMachineOneNumSort where RationSort=" + TheModule.m_PrjMachineMain.TheGlobalRationSort.ID);

			listMachineOneNumSort.DataSource = ds.Tables[0];
			listMachineOneNumSort.DisplayMember = "OneNumSort";
			listMachineOneNumSort.ValueMember = "OneNumSortID";
			listMachineOneNumSort.SelectedIndex = -1;

			Application.Idle += new EventHandler(Application_Idle);
		}

		private void Import_Click(object sender, EventArgs e)
		{
			this.DialogResult = DialogResult.OK;
			// SelectedValue comes from the OneNumSortID column, set as ValueMember in Load.
			NumSortID = int.Parse(listMachineOneNumSort.SelectedValue.ToString());
			this.Close();
		}
		private void Application_Idle(object sender, EventArgs e)
		{
			ButtonImport.Enabled = (listMachineOneNumSort.SelectedIndex >= 0);
		}

		protected override void OnClosed(EventArgs e)
		{
			Application.Idle -= new EventHandler(Application_Idle);
			base.OnClosed(e);
		}
	}
}
