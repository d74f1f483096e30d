/*
 * Asks for a new project's name and a ration version, and hands them back through RationID and
 * PrjName once OK is accepted. Load fills the combo box from a data reader and then hooks
 * Application.Idle, where OK stays enabled only while both fields are non-blank; Closed unhooks it
 * again. OK turns down a name that already exists, and otherwise records both values and closes
 * with DialogResult.OK.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data.SqlClient;
using VbLibrary.DataLayer;
using VbLibrary;

namespace WaterCost.Ixtator.Dialog
{
	public class DlgNewPrj : BaseForm
	{
		internal System.Windows.Forms.Button ButtonCancel;
		internal System.Windows.Forms.Button ButtonOk;
		internal System.Windows.Forms.ComboBox CoboRationSort;
		internal System.Windows.Forms.Label LabelRation;
		internal System.Windows.Forms.Label LabelName;
		private int m_RationId;	
		internal System.Windows.Forms.TextBox TPrjName;
		private string m_PrjName;

		public int RationID
		{
			get{return this.m_RationId;}
		}

		public string PrjName
		{
			get{return this.m_PrjName;}
		}

	
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Kept in a field so that the same delegate instance can be removed from the static
		/// Application.Idle event in DlgNewPrj_Closed.
		/// </summary>
		private EventHandler IdleHandle = null;
		public DlgNewPrj()
		{
			InitializeComponent();
			this.Closed += new EventHandler(this.DlgNewPrj_Closed);
			IdleHandle = new EventHandler(this.Application_Idle);
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.ButtonCancel = new System.Windows.Forms.Button();
			this.ButtonOk = new System.Windows.Forms.Button();
			this.CoboRationSort = new System.Windows.Forms.ComboBox();
			this.TPrjName = new System.Windows.Forms.TextBox();
			this.LabelRation = new System.Windows.Forms.Label();
			this.LabelName = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// ButtonCancel
			// 
			this.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ButtonCancel.Location = new System.Drawing.Point(368, 80);
			this.ButtonCancel.Name = "ButtonCancel";
			this.ButtonCancel.Size = new System.Drawing.Size(96, 23);
			this.ButtonCancel.TabIndex = 13;
			this.ButtonCancel.Text = "取消(&C)";
			// 
			// ButtonOk
			// 
			this.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ButtonOk.Location = new System.Drawing.Point(248, 80);
			this.ButtonOk.Name = "ButtonOk";
			this.ButtonOk.Size = new System.Drawing.Size(96, 23);
			this.ButtonOk.TabIndex = 12;
			this.ButtonOk.Text = "确定(&O)";
			this.ButtonOk.Click += new System.EventHandler(this.ButtonOk_Click);
			// 
			// CoboRationSort
			// 
			this.CoboRationSort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.CoboRationSort.Location = new System.Drawing.Point(88, 48);
			this.CoboRationSort.Name = "CoboRationSort";
			this.CoboRationSort.Size = new System.Drawing.Size(383, 20);
			this.CoboRationSort.TabIndex = 11;
			// 
			// TPrjName
			// 
			this.TPrjName.Location = new System.Drawing.Point(88, 16);
			this.TPrjName.Name = "TPrjName";
			this.TPrjName.Size = new System.Drawing.Size(384, 21);
			this.TPrjName.TabIndex = 10;
			this.TPrjName.Text = "";
			// 
			// LabelRation
			// 
			this.LabelRation.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.LabelRation.Location = new System.Drawing.Point(16, 52);
			this.LabelRation.Name = "LabelRation";
			this.LabelRation.Size = new System.Drawing.Size(55, 13);
			this.LabelRation.TabIndex = 8;
			this.LabelRation.Text = "定额版本:";
			// 
			// LabelName
			// 
			this.LabelName.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.LabelName.Location = new System.Drawing.Point(16, 19);
			this.LabelName.Name = "LabelName";
			this.LabelName.Size = new System.Drawing.Size(55, 14);
			this.LabelName.TabIndex = 9;
			this.LabelName.Text = "项目名称:";
			// 
			// DlgNewPrj
			// 
			this.AcceptButton = this.ButtonOk;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.ButtonCancel;
			this.ClientSize = new System.Drawing.Size(488, 118);
			this.Controls.Add(this.ButtonCancel);
			this.Controls.Add(this.ButtonOk);
			this.Controls.Add(this.CoboRationSort);
			this.Controls.Add(this.TPrjName);
			this.Controls.Add(this.LabelRation);
			this.Controls.Add(this.LabelName);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DlgNewPrj";
			this.ShowInTaskbar = false;
			this.Text = "建立新项目";
			this.Load += new System.EventHandler(this.DlgNewPrj_Load);
			this.ResumeLayout(false);

		}
		#endregion

		private void DlgNewPrj_Load(object sender, EventArgs e)
		{
			SqlDataReader sqlReader = null;
			try
			{
				// Each row supplies column 1 as the display text and column 0 as the ID that
				// ButtonOk_Click reads back. Idle is hooked only after every row has loaded; if
				// anything throws, OK is disabled and stays that way, because no idle handler will
				// enable it again.
				sqlReader = RationSort.GetRationList();
				while (sqlReader.Read())
				{
					this.CoboRationSort.Items.Add(new CRationSort(sqlReader.GetString(1), sqlReader.GetInt32(0)));
				}
				Application.Idle += (IdleHandle);
			}
			catch(Exception ex)
			{
				this.ButtonOk.Enabled = false;
				MessageBox.Show(ex.Message, Resource.Items["KEY_CAPTION_WARNING"], MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
			finally
			{
				if (sqlReader != null)
				{
					sqlReader.Close();
				}
			}
		}

		private void Application_Idle(object sender, EventArgs e)
		{
			this.ButtonOk.Enabled = (this.TPrjName.Text.Trim().Length > 0 && this.CoboRationSort.Text.Trim().Length > 0);
		}

		private void ButtonOk_Click(object sender, System.EventArgs e)
		{			
			// The name is trimmed both for this check and when stored, so "  A " and "A" count as
			// the same name; a duplicate leaves the dialog open.
			if (DBUtility.ExistsProjectName(this.TPrjName.Text.Trim(), null))
			{
				MessageBox.Show(Resource.Items["MSG_ITEMNAME_REPEATED", this.TPrjName.Text.Trim()], Resource.Items["KEY_CAPTION_WARNING"], MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
			else
			{
				this.m_RationId = ((CRationSort)this.CoboRationSort.SelectedItem).ID;
				this.m_PrjName = this.TPrjName.Text.Trim();
				this.DialogResult = DialogResult.OK;
				this.Close();
			}
		}

		private void DlgNewPrj_Closed(object sender, System.EventArgs e)
		{
			Application.Idle -= (IdleHandle);
		}
	}
}
