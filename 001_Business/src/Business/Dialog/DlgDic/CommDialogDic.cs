/*
 * Modal editor for a database lookup table whose table and column names are passed in at run time
 * and spliced into SQL text. Each add, delete, move or edit writes straight to the database
 * through the module, then reloads through RefreshData and rebinds the grid with the same column
 * widths. An Application.Idle handler, attached in the constructor and detached in OnClosed,
 * enables the move buttons only where a neighbouring row exists.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Drawing.Printing;
using C1.Win.C1FlexGrid;
using VBFUNC = Business;

namespace Business.Dialog.DlgDic
{
	public class CommDialogDic : WaterCost.Ixtator.BaseForm
	{
		private WaterCost.Ixtator.BaseGrid c1FlexGrid;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button buttonNew;
		private System.Windows.Forms.Button buttonDelete;
		private System.Windows.Forms.Button buttonCancel;
		private System.Windows.Forms.Button buttonOK;
		private System.Windows.Forms.Button buttonMoveup;
		private System.Windows.Forms.Button buttonMoveDown;

		private System.ComponentModel.Container components = null;
		private Business.PrjModule module=null;									//模块实例
		private string dicTableName="";											//字典名称
		private string IdName = "";												//字典名称唯一ID
		private string keyName = "";											//字典中的对应关键词字段名
		private string smallOrder = "''";				//排序信息
		
		public CommDialogDic()
		{
			InitializeComponent();
			Application.Idle += new EventHandler(Application_Idle);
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
			this.c1FlexGrid = new WaterCost.Ixtator.BaseGrid();
			this.label1 = new System.Windows.Forms.Label();
			this.buttonNew = new System.Windows.Forms.Button();
			this.buttonDelete = new System.Windows.Forms.Button();
			this.buttonCancel = new System.Windows.Forms.Button();
			this.buttonOK = new System.Windows.Forms.Button();
			this.buttonMoveup = new System.Windows.Forms.Button();
			this.buttonMoveDown = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.c1FlexGrid)).BeginInit();
			this.SuspendLayout();
			// 
			// c1FlexGrid
			// 
			this.c1FlexGrid.ColumnInfo = "1,1,0,0,0,0,Columns:0{Width:16;AllowResizing:False;}\t";
			this.c1FlexGrid.ExtendLastCol = true;
			this.c1FlexGrid.GridCaption = "";
			this.c1FlexGrid.GridName = "";
			this.c1FlexGrid.Location = new System.Drawing.Point(8, 32);
			this.c1FlexGrid.Name = "c1FlexGrid";
			this.c1FlexGrid.ParentGrid = null;
			this.c1FlexGrid.PrimaryKeyName = "";
			this.c1FlexGrid.Rows.Count = 2;
			this.c1FlexGrid.Rows.DefaultSize = 18;
			this.c1FlexGrid.Size = new System.Drawing.Size(360, 232);
			this.c1FlexGrid.TabIndex = 0;
			this.c1FlexGrid.UIElement = null;
			this.c1FlexGrid.UserData = null;
			this.c1FlexGrid.UserData2 = null;
			this.c1FlexGrid.UserData3 = null;
			this.c1FlexGrid.UserData4 = null;
			this.c1FlexGrid.AfterEdit += new C1.Win.C1FlexGrid.RowColEventHandler(this.c1FlexGrid_AfterEdit);
			// 
			// label1
			// 
			this.label1.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.label1.Location = new System.Drawing.Point(8, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(352, 23);
			this.label1.TabIndex = 1;
			this.label1.Text = "工程类别列表：";
			// 
			// buttonNew
			// 
			this.buttonNew.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.buttonNew.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.buttonNew.Location = new System.Drawing.Point(392, 32);
			this.buttonNew.Name = "buttonNew";
			this.buttonNew.TabIndex = 2;
			this.buttonNew.Text = "新建";
			this.buttonNew.Click += new System.EventHandler(this.buttonNew_Click);
			// 
			// buttonDelete
			// 
			this.buttonDelete.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.buttonDelete.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.buttonDelete.Location = new System.Drawing.Point(392, 69);
			this.buttonDelete.Name = "buttonDelete";
			this.buttonDelete.TabIndex = 3;
			this.buttonDelete.Text = "删除";
			this.buttonDelete.Click += new System.EventHandler(this.buttonDelete_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.buttonCancel.Location = new System.Drawing.Point(392, 192);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 5;
			this.buttonCancel.Text = "取消";
			// 
			// buttonOK
			// 
			this.buttonOK.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.buttonOK.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.buttonOK.Location = new System.Drawing.Point(392, 232);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 6;
			this.buttonOK.Text = "确定";
			this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
			// 
			// buttonMoveup
			// 
			this.buttonMoveup.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.buttonMoveup.Location = new System.Drawing.Point(392, 106);
			this.buttonMoveup.Name = "buttonMoveup";
			this.buttonMoveup.TabIndex = 7;
			this.buttonMoveup.Text = "上   移";
			this.buttonMoveup.Click += new System.EventHandler(this.buttonMove_Click);
			// 
			// buttonMoveDown
			// 
			this.buttonMoveDown.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.buttonMoveDown.Location = new System.Drawing.Point(392, 143);
			this.buttonMoveDown.Name = "buttonMoveDown";
			this.buttonMoveDown.TabIndex = 8;
			this.buttonMoveDown.Text = "下   移";
			this.buttonMoveDown.Click += new System.EventHandler(this.buttonMove_Click);
			// 
			// CommDialogDic
			// 
			this.AcceptButton = this.buttonOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new System.Drawing.Size(474, 278);
			this.Controls.Add(this.buttonMoveDown);
			this.Controls.Add(this.buttonMoveup);
			this.Controls.Add(this.c1FlexGrid);
			this.Controls.Add(this.buttonOK);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonDelete);
			this.Controls.Add(this.buttonNew);
			this.Controls.Add(this.label1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "CommDialogDic";
			this.ShowInTaskbar = false;
			this.Text = "对话框";
			((System.ComponentModel.ISupportInitialize)(this.c1FlexGrid)).EndInit();
			this.ResumeLayout(false);
		}
		
		//公共方法，显示通用对话框
		public static void ShowDialog(PrjModule module,string dicTableName,string IdName,string keyName,string smallorder,ref object retureValue)
		{
		
			// If setup throws, the error is reported but the dialog is still shown.
			CommDialogDic dialog=new CommDialogDic();		
			//1、给数据赋值
			try
			{
				dialog.dicTableName=dicTableName;
				dialog.IdName = IdName;
				dialog.keyName = keyName;
				dialog.module = module;
				
				if (smallorder != null && smallorder.Length > 0)
					dialog.smallOrder = smallorder;
				
				DataSet ds = dialog.RefreshData();
				dialog.c1FlexGrid.BindData(ds.Tables[0]);
				// Column 0 is the row header, columns 1 (ID) and 2 (order value) are hidden, and
				// column 3 shows the name, matching the select list in RefreshData.
				dialog.c1FlexGrid.Cols[0].Width = 10;
				dialog.c1FlexGrid.Cols[1].Width = 0;
				dialog.c1FlexGrid.Cols[2].Width = 0;
				dialog.c1FlexGrid.Cols[3].Width = 300;
			}
			catch (Exception ex)
			{
				Business.Function.ExceptionFinction.HandleOtherExption(ex,dialog);
			}
						
			dialog.ShowDialog();
			// retureValue keeps its incoming value unless the dialog closes with OK, in which case
			// it takes column 2 of the selected row.
			if(dialog.DialogResult==DialogResult.OK)
				retureValue = dialog.c1FlexGrid[dialog.c1FlexGrid.Row, 2];
						
		}
		//刷新字典数据
		private DataSet RefreshData()
		{
			string sql;
			DataSet ds;
			try
			{
				//按自定义顺序排序
				sql = "select {1},{3},{2} as 名称 from {0} where {1}>0 order by {3}";
				// Table T with ID column Id, name column Nm and order column Ord gives: select
				// Id,Ord,Nm as 名称 from T where Id>0 order by Ord. On an exception the error is
				// reported and null is returned.
				sql = string.Format(sql, dicTableName, IdName, keyName, smallOrder);			
				ds = module.ExecuteDataset(CommandType.Text, sql);			
				return ds;
			}catch(Exception ex)
			{
				Business.Function.ExceptionFinction.HandleOtherExption(ex,this);
			}
			return null;
		}
		
		//新建
		private void buttonNew_Click(object sender, System.EventArgs e)
		{
			// Ends any cell edit in progress before the table is changed and reloaded.
			c1FlexGrid.FinishEditing();
			
			//增加新的字典，将对应关键词字段设为空， 以后由用户编辑
			string sql = "INSERT INTO {0} ({1}, {2}) SELECT TOP 1 '' AS {1},isnull(max({2}),0)+1 as {2} FROM {0}";
			// The new row gets an empty key and an order value one above the current maximum, so
			// it sorts last: a maximum of 5 gives 6, and an empty table gives 1. No ID value is
			// supplied, and insert errors are ignored.
			sql = string.Format(sql, dicTableName, keyName, smallOrder);		
			try
			{ 
				module.ExecuteNonQuery(CommandType.Text, sql);
			}
			catch(Exception)
			{}
			//刷新数据
			DataSet ds = RefreshData();
			c1FlexGrid.BindData(ds.Tables[0]);
			c1FlexGrid.Cols[0].Width = 10;
			c1FlexGrid.Cols[1].Width = 0;
			c1FlexGrid.Cols[2].Width = 0;
			c1FlexGrid.Cols[3].Width = 300;
		}
		
		private void buttonDelete_Click(object sender, System.EventArgs e)
		{
			c1FlexGrid.FinishEditing();
			int row;
			row = c1FlexGrid.Row;
			// Row 0 is the header, so only rows 1 to Count-1 can be deleted.
			if (row < 1 || row >= c1FlexGrid.Rows.Count) // 不是有效的数据行
				return;
			
			object ID = c1FlexGrid[row, 1];//ID
			string sql = "delete {0} where {1}={2}";
			sql = string.Format(sql, dicTableName, IdName, ID);		
			module.ExecuteNonQuery(CommandType.Text, sql);
			
			//刷新
			DataSet ds = RefreshData();
			c1FlexGrid.BindData(ds.Tables[0]);
			c1FlexGrid.Cols[0].Width = 10;
			c1FlexGrid.Cols[1].Width = 0;
			c1FlexGrid.Cols[2].Width = 0;
			c1FlexGrid.Cols[3].Width = 300;

		}
		
		private void buttonOK_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
		//移动,主要还是交换排序字段smallOrder的值
		private void buttonMove_Click(object sender, System.EventArgs e)
		{
			c1FlexGrid.FinishEditing();
			
			if (!c1FlexGrid.IsSelectionValid())
				return;

			// otherRow stays in range only because Application_Idle disables the button on the
			// first or last row.
			int otherRow = (sender == buttonMoveDown) ? c1FlexGrid.Row + 1 : c1FlexGrid.Row - 1;
			object smallID1 = c1FlexGrid[otherRow, 2];	//被交换的item
			object smallID2 = c1FlexGrid[c1FlexGrid.Row, 2];			//当前选中item
			object ID1 = c1FlexGrid[otherRow, 1];	//被交换item的ID
			object ID2 = c1FlexGrid[c1FlexGrid.Row, 1];			//当前选中item的ID
									
			string sql = @"update {0} set {1}={2} where {3}={4};update {0} set {1}={5} where {3}={6}";
			// Both updates run in one batch and swap the two order values: if the current row (ID
			// 7) has 3 and the row above (ID 4) has 2, then ID 7 gets 2 and ID 4 gets 3.
			sql = string.Format(sql, dicTableName,  smallOrder, smallID1, IdName, ID2, smallID2,ID1);
				
			module.ExecuteNonQuery(CommandType.Text, sql);
			
			//刷新
			DataSet ds = RefreshData();
			c1FlexGrid.BindData(ds.Tables[0]);
			c1FlexGrid.Cols[0].Width = 10;
			c1FlexGrid.Cols[1].Width = 0;
			c1FlexGrid.Cols[2].Width = 0;
			c1FlexGrid.Cols[3].Width = 300;
		}
		
		protected override void OnClosed(EventArgs e)
		{
			// Application.Idle is static, so without this removal the handler would go on running
			// and keep this form referenced after it closes.
			Application.Idle -= new EventHandler(Application_Idle);
			base.OnClosed(e);
		}

		private void Application_Idle(object sender, EventArgs e)
		{
			if (!c1FlexGrid.IsSelectionValid() || c1FlexGrid.Rows.Count <= c1FlexGrid.Rows.Fixed)
			{
				buttonMoveup.Enabled = false;
				buttonMoveDown.Enabled = false;
			}
			else
			{
				bool MoveUp = true;
				bool MoveDown = true;
				
				// With one fixed row and four data rows (Count 5), row 1 cannot move up and row 4
				// cannot move down.
				if (c1FlexGrid.Row <= c1FlexGrid.Rows.Fixed) 
						MoveUp = false;
				if (c1FlexGrid.Row >= c1FlexGrid.Rows.Count - 1) //非最后行
						MoveDown = false;
				
				buttonMoveup.Enabled = MoveUp;
				buttonMoveDown.Enabled = MoveDown;
			}
		}

		private void c1FlexGrid_AfterEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			string sql = "update {0} set {1}='{2}' where {3}={4}";
			string temp = (c1FlexGrid[e.Row,3] == null ? "" : c1FlexGrid[e.Row,3].ToString().Trim());
			// Units are rewritten, then single quotes are doubled for the SQL literal: " 10 m2 "
			// becomes "10 ㎡", and O'x becomes O''x.
			temp=temp.Replace("m2","㎡").Replace("M2","㎡").Replace("m3","㎥").Replace("M3","㎥");
			temp = temp.Replace("'", "''");
			sql = string.Format(sql, dicTableName,keyName, temp, IdName, c1FlexGrid[e.Row,1]);		
			module.ExecuteNonQuery(CommandType.Text, sql);
			
			//刷新
			DataSet ds = RefreshData();
			c1FlexGrid.BindData(ds.Tables[0]);
			c1FlexGrid.Cols[0].Width = 10;
			c1FlexGrid.Cols[1].Width = 0;
			c1FlexGrid.Cols[2].Width = 0;
			c1FlexGrid.Cols[3].Width = 300;
		}
	}
}
