/*
 * Lists the project databases the caller supplies through TheTable and returns the chosen one's
 * name in ImportDb. The TheTable setter binds the table to the grid and relabels whichever known
 * columns exist. OK, Enter or a double-click on a data row all go through btnOK_Click, which reads
 * the selected row's cell, stores it trimmed and closes with DialogResult.OK. Cancel closes
 * without touching ImportDb.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;

namespace Business.Dialog.Special
{
	/// <summary>
	/// 从其他项目导入：列出调用者查到的项目库（TheTable，列 DbName、ItemName），
	/// 确定后 ImportDb 为选中行的库名。没有 DbName 列时取第一列。
	/// </summary>
	public class OtemItemDlg : WaterCost.Ixtator.BaseForm
	{
		private C1FlexGrid gridItems;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private DataTable _table = null;
		public string ImportDb = null;

		public OtemItemDlg()
		{
			InitializeComponent();
		}

		public DataTable TheTable
		{
			get { return _table; }
			set
			{
				_table = value;
				// Bound before the null check, so a null table clears the grid.
				gridItems.DataSource = value;
				if (value == null)
					return;
				if (gridItems.Cols["DbName"] != null)
					gridItems.Cols["DbName"].Caption = "数据库";
				if (gridItems.Cols["ItemName"] != null)
					gridItems.Cols["ItemName"].Caption = "项目名称";
				gridItems.AutoSizeCols();
			}
		}

		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.gridItems = new C1FlexGrid();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(300, 18);
			this.label1.Text = "请选择要从中导入数据的项目：";
			// 
			// gridItems
			// 
			this.gridItems.AllowEditing = false;
			this.gridItems.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom
				| System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.gridItems.ExtendLastCol = true;
			this.gridItems.Location = new System.Drawing.Point(8, 30);
			this.gridItems.Name = "gridItems";
			this.gridItems.SelectionMode = SelectionModeEnum.Row;
			this.gridItems.Size = new System.Drawing.Size(416, 240);
			this.gridItems.TabIndex = 0;
			this.gridItems.DoubleClick += new System.EventHandler(this.gridItems_DoubleClick);
			// 
			// btnOK
			// 
			this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
			this.btnOK.Location = new System.Drawing.Point(256, 280);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 1;
			this.btnOK.Text = "确定";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(348, 280);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "取消";
			// 
			// OtemItemDlg
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(432, 312);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.gridItems);
			this.Controls.Add(this.label1);
			this.MinimizeBox = false;
			this.Name = "OtemItemDlg";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "从其他项目导入";
			this.ResumeLayout(false);
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			int row = gridItems.Row;
			if (_table == null || row < gridItems.Rows.Fixed || row >= gridItems.Rows.Count)
			{
				MessageBox.Show("请选择一个项目。", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			int col = gridItems.Cols["DbName"] != null ? gridItems.Cols["DbName"].Index : gridItems.Cols.Fixed;
			object db = gridItems[row, col];
			// A blank name returns quietly: the dialog stays open and ImportDb keeps its old
			// value.
			if (db == null || db == DBNull.Value || db.ToString().Trim().Length == 0)
				return;
			ImportDb = db.ToString().Trim();
			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		private void gridItems_DoubleClick(object sender, System.EventArgs e)
		{
			if (gridItems.MouseRow >= gridItems.Rows.Fixed)
				btnOK_Click(sender, e);
		}
	}
}
