/*
 * Lists the current user's projects and returns the chosen one's name, database name and CanDo
 * value. Load fills the list box from ItemsList, numbering each entry, and hooks Application.Idle
 * so that Open is enabled only while an entry is selected; Closed unhooks it. Open, or a
 * double-click on a selected entry, takes the name back out of the entry text and looks up the
 * other two values by that name.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using VbLibrary.DataLayer;

namespace WaterCost.Ixtator.Dialog
{
	public class DlgOpenPrj : BaseForm
	{
		internal System.Windows.Forms.Button ButtonCancel;
		internal System.Windows.Forms.Button ButtonOk;
		internal System.Windows.Forms.ListBox ListBoxItems;
		
		public string ImportDBName
		{
			get{return this._importDbName;}
		}
		private string _importDbName = "";

		private string _openPrjName;
		public string OpenPrjName
		{
			get{return this._openPrjName;}
		}
		private int _openCando;
		public int OpenCanDo
		{
			get{return this._openCando;}
		}
		private string _openDBName;
		public string OpenDBName 
		{
			get{return this._openDBName;}
		}

		private ItemsList _itemList = new ItemsList();

		private System.ComponentModel.Container components = null;
		private EventHandler IdleHandler = null;
		public DlgOpenPrj()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			IdleHandler = new EventHandler(this.Application_Idle);
			this.Closed +=new EventHandler(DlgOpenPrj_Closed);
			ListBoxItems.DoubleClick+=new EventHandler(ListBoxItems_DoubleClick);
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

		private void InitializeComponent()
		{
			this.ButtonCancel = new System.Windows.Forms.Button();
			this.ButtonOk = new System.Windows.Forms.Button();
			this.ListBoxItems = new System.Windows.Forms.ListBox();
			this.SuspendLayout();
			// 
			// ButtonCancel
			// 
			this.ButtonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ButtonCancel.Location = new System.Drawing.Point(338, 228);
			this.ButtonCancel.Name = "ButtonCancel";
			this.ButtonCancel.Size = new System.Drawing.Size(102, 23);
			this.ButtonCancel.TabIndex = 5;
			this.ButtonCancel.Text = "取消(&C)";
			// 
			// ButtonOk
			// 
			this.ButtonOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.ButtonOk.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ButtonOk.Location = new System.Drawing.Point(218, 228);
			this.ButtonOk.Name = "ButtonOk";
			this.ButtonOk.Size = new System.Drawing.Size(102, 23);
			this.ButtonOk.TabIndex = 4;
			this.ButtonOk.Text = "打开(&O)";
			this.ButtonOk.Click += new System.EventHandler(this.ButtonOk_Click);
			// 
			// ListBoxItems
			// 
			this.ListBoxItems.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.ListBoxItems.ItemHeight = 12;
			this.ListBoxItems.Location = new System.Drawing.Point(0, 0);
			this.ListBoxItems.Name = "ListBoxItems";
			this.ListBoxItems.Size = new System.Drawing.Size(450, 220);
			this.ListBoxItems.TabIndex = 3;
			// 
			// DlgOpenPrj
			// 
			this.AcceptButton = this.ButtonOk;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.ButtonCancel;
			this.ClientSize = new System.Drawing.Size(450, 256);
			this.Controls.Add(this.ButtonCancel);
			this.Controls.Add(this.ButtonOk);
			this.Controls.Add(this.ListBoxItems);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DlgOpenPrj";
			this.ShowInTaskbar = false;
			this.Text = "打开项目";
			this.Load += new System.EventHandler(this.DlgOpenPrj_Load);
			this.ResumeLayout(false);

		}

		private void DlgOpenPrj_Load(object sender, System.EventArgs e)
		{
			_itemList.Open(FoundationConnstr.UserName);
			for ( int i = 0; i < _itemList.ItemNameList.Count; i++)
			{
				// Entries whose database name equals _importDbName are skipped, but the number
				// still comes from i + 1, so the numbers shown can have gaps, such as 1, 3.
				if (! _importDbName.Equals(_itemList.DBNameList[i]) )
				{
					this.ListBoxItems.Items.Add( (i + 1).ToString() + "." + _itemList.ItemNameList[i]);
				}			
			}
			Application.Idle +=(this.IdleHandler);
		}


		private void ButtonOk_Click(object sender, System.EventArgs e)
		{
			string aa = this.ListBoxItems.SelectedItem.ToString();
			// Everything after the first dot is the project name, so "2.Dam.A" yields "Dam.A",
			// since the number prefix never contains a dot.
			this._openPrjName = aa.Substring(aa.IndexOf(".") + 1);

			this._openDBName= _itemList.get_DbName(this._openPrjName);
			this._openCando = _itemList.get_CanDo(this._openPrjName);
			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		private void Application_Idle(object sender, EventArgs e)
		{
			this.ButtonOk.Enabled = !(null == this.ListBoxItems.SelectedItem);
		}

		private void DlgOpenPrj_Closed(object sender, System.EventArgs e)
		{
			Application.Idle -=(this.IdleHandler);
		}
		private void ListBoxItems_DoubleClick(object sender, System.EventArgs e)
		{
			if(ListBoxItems.SelectedItem!=null)
				this.ButtonOk_Click(null,null);
		}

	}
}
