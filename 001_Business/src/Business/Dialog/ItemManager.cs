/*
 * A fixed dialog that lists project databases and lets the user attach old data files, import and
 * export backup files, and drop databases. Load fills a two-column grid from an items list. Each
 * project's display name goes in column 1 and its database name in the row's UserData. Every later
 * action reads the database name from that UserData, and adds or removes grid rows to keep the
 * grid in step with the server. Renames write ITEMNAME in the database's ITEMSETUP table, with the
 * database name bracket-quoted by QuoteDbName.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;

namespace Business.Dialog
{
	public class ItemManager : WaterCost.Ixtator.BaseForm
	{
		internal System.Windows.Forms.Panel Panel1;
		internal System.Windows.Forms.Button ButtonRestore;
		internal System.Windows.Forms.Button ButtonClose;
		internal System.Windows.Forms.Button ButtonDelete;
		internal System.Windows.Forms.Button ButtonImport;
		internal System.Windows.Forms.Button ButtonExport;
		internal System.Windows.Forms.GroupBox GroupBoxItems;
		public WaterCost.Ixtator.BaseGrid m_GridItems;
		/// <summary>
		/// Kept as a field, so the folder chosen on one restore is preselected on the next.
		/// </summary>
		private System.Windows.Forms.FolderBrowserDialog folderDialog;
		private System.Windows.Forms.SaveFileDialog saveDlg;
		private System.Windows.Forms.OpenFileDialog openDialog;
		private System.ComponentModel.Container components = null;
		private VbLibrary.DataLayer.ItemsList itemLst = null;

		public ItemManager()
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
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows 窗体设计器生成的代码

		private void InitializeComponent()
		{
            Panel1 = new Panel();
            ButtonRestore = new Button();
            ButtonClose = new Button();
            ButtonDelete = new Button();
            ButtonImport = new Button();
            ButtonExport = new Button();
            GroupBoxItems = new GroupBox();
            m_GridItems = new WaterCost.Ixtator.BaseGrid();
            folderDialog = new FolderBrowserDialog();
            saveDlg = new SaveFileDialog();
            openDialog = new OpenFileDialog();
            Panel1.SuspendLayout();
            GroupBoxItems.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)m_GridItems).BeginInit();
            SuspendLayout();
            // 
            // Panel1
            // 
            Panel1.Controls.Add(ButtonRestore);
            Panel1.Controls.Add(ButtonClose);
            Panel1.Controls.Add(ButtonDelete);
            Panel1.Controls.Add(ButtonImport);
            Panel1.Controls.Add(ButtonExport);
            Panel1.Dock = DockStyle.Right;
            Panel1.Location = new Point(564, 0);
            Panel1.Name = "Panel1";
            Panel1.Size = new Size(84, 358);
            Panel1.TabIndex = 1;
            // 
            // ButtonRestore
            // 
            ButtonRestore.FlatStyle = FlatStyle.System;
            ButtonRestore.Location = new Point(8, 151);
            ButtonRestore.Name = "ButtonRestore";
            ButtonRestore.TabIndex = 4;
            ButtonRestore.Text = "加载(&E)";
            ButtonRestore.Click += new EventHandler(ButtonRestore_Click);
            // 
            // ButtonClose
            // 
            ButtonClose.DialogResult = DialogResult.OK;
            ButtonClose.FlatStyle = FlatStyle.System;
            ButtonClose.Location = new Point(8, 323);
            ButtonClose.Name = "ButtonClose";
            ButtonClose.TabIndex = 3;
            ButtonClose.Text = "关闭(&C)";
            ButtonClose.Click += new EventHandler(ButtonClose_Click);
            // 
            // ButtonDelete
            // 
            ButtonDelete.FlatStyle = FlatStyle.System;
            ButtonDelete.Location = new Point(8, 280);
            ButtonDelete.Name = "ButtonDelete";
            ButtonDelete.TabIndex = 2;
            ButtonDelete.Text = "删除(&D)";
            ButtonDelete.Click += new EventHandler(ButtonDelete_Click);
            // 
            // ButtonImport
            // 
            ButtonImport.FlatStyle = FlatStyle.System;
            ButtonImport.Location = new Point(8, 237);
            ButtonImport.Name = "ButtonImport";
            ButtonImport.TabIndex = 1;
            ButtonImport.Text = "导入(&I)";
            ButtonImport.Click += new EventHandler(ButtonImport_Click);
            // 
            // ButtonExport
            // 
            ButtonExport.FlatStyle = FlatStyle.System;
            ButtonExport.Location = new Point(8, 194);
            ButtonExport.Name = "ButtonExport";
            ButtonExport.TabIndex = 0;
            ButtonExport.Text = "导出(&E)";
            ButtonExport.Click += new EventHandler(ButtonExport_Click);
            // 
            // GroupBoxItems
            // 
            GroupBoxItems.Controls.Add(m_GridItems);
            GroupBoxItems.Dock = DockStyle.Fill;
            GroupBoxItems.Location = new Point(0, 0);
            GroupBoxItems.Name = "GroupBoxItems";
            GroupBoxItems.Size = new Size(564, 358);
            GroupBoxItems.TabIndex = 5;
            GroupBoxItems.TabStop = false;
            GroupBoxItems.Text = "项目列表";
            // 
            // m_GridItems
            // 
            m_GridItems.AutoResize = false;
            m_GridItems.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            m_GridItems.Dock = DockStyle.Fill;
            m_GridItems.ExtendLastCol = true;
            m_GridItems.GridCaption = "";
            m_GridItems.GridName = "";
            m_GridItems.Location = new Point(3, 17);
            m_GridItems.Name = "m_GridItems";
            m_GridItems.ParentGrid = null;
            m_GridItems.PrimaryKeyName = "";
            m_GridItems.Rows.DefaultSize = 18;
            m_GridItems.ShowCursor = true;
            m_GridItems.Size = new Size(558, 338);
            m_GridItems.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            m_GridItems.TabIndex = 2;
            m_GridItems.UIElement = null;
            m_GridItems.UserData = null;
            m_GridItems.UserData2 = null;
            m_GridItems.UserData3 = null;
            m_GridItems.UserData4 = null;
            // 
            // folderDialog
            // 
            folderDialog.Description = "选择项目文件所在的目录";
            // 
            // ItemManager
            // 
            AutoScaleBaseSize = new Size(6, 14);
            ClientSize = new Size(648, 358);
            Controls.Add(GroupBoxItems);
            Controls.Add(Panel1);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "ItemManager";
            ShowInTaskbar = false;
            Text = "项目管理";
            Load += new EventHandler(ItemManager_Load);
            Panel1.ResumeLayout(false);
            GroupBoxItems.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)m_GridItems).EndInit();
            ResumeLayout(false);

		}
		#endregion

		private void ItemManager_Load(object sender, System.EventArgs e)
		{
			// Manage fills parallel lists for the current user; index i of ItemNameList and
			// DBNameList describe the same project, so the loop below pairs them by index.
			itemLst = new VbLibrary.DataLayer.ItemsList();
			//获得项目列表。
            itemLst.Manage(VbLibrary.DataLayer.FoundationConnstr.UserName);
			//设置表格信息
			m_GridItems.Cols.Count = 2;
			m_GridItems.Cols[1].DataType = System.Type.GetType("System.String");
			m_GridItems.Cols[0].Width = 10;
			m_GridItems.Cols[1].Caption = "项目管理";
			// Setting the count to 1 leaves only the header row before the projects are added.
			m_GridItems.Rows.Count = 1;
			for (int i = 0; i < itemLst.ItemNameList.Count; i++)
			{
				C1.Win.C1FlexGrid.Row theRow = m_GridItems.Rows.Add();
				theRow[1] = itemLst.ItemNameList[i];
				theRow.UserData = itemLst.DBNameList[i];
			}
			// The handler does nothing; OnClosed detaches it with an equal delegate, so the static
			// Idle event no longer holds this form after it closes.
			Application.Idle += new EventHandler(Application_Idle);
		}

		private void Application_Idle(object sender, System.EventArgs e)
		{
		}

		protected override void OnClosed(EventArgs e)
		{
			Application.Idle -= new EventHandler(Application_Idle);
			base.OnClosed(e);
		}

		/// <summary>
		/// Wraps a name as a bracketed SQL Server identifier, doubling any closing bracket: a]b
		/// becomes [a]]b].
		/// </summary>
		private static string QuoteDbName(string name)
		{
			return "[" + name.Replace("]", "]]") + "]";
		}

		/// <summary>
		///恢复以前的项目文件。
		/// </summary>
		private int RestoreOldFiles(string dir)
		{
			// Walks dir depth first and returns how many data files were attached, adding each
			// subdirectory's count from a recursive call.
			try
			{
				int R = 0;
				string[] files = System.IO.Directory.GetFiles(dir);
				for (int i = 0; i < files.Length;i++)
				{
					System.IO.FileInfo aFileIn4 = new System.IO.FileInfo(files[i]);
					// A candidate is an .mdf file, with the extension compared in lower case,
					// whose full name is exactly 38 characters and starts with GS in any case;
					// dropping the 4-character .mdf leaves the 34 characters used as the database
					// name.
					if (aFileIn4.Extension.ToLower() == ".mdf" && aFileIn4.Name.Length == 38)
					{
						if (aFileIn4.Name.Substring(0,2).ToUpper() == "GS")
						{
							if (RestoreFile(files[i],aFileIn4.Name.Substring(0,34)))
								R += 1;
						}
					}
				};
			
				string [] dirs = System.IO.Directory.GetDirectories(dir);
				for (int i = 0 ; i < dirs.Length ;i++)
				{
					R += RestoreOldFiles(dirs[i]);
				}
				return R;
			}
			catch (Exception E)
			{
				// An error at this level is reported and this call returns 0, so files already
				// attached here are not counted; the parent keeps scanning its other
				// subdirectories.
				Business.Function.ExceptionFinction.HandleOtherExption(E,this);
				return 0;
			}
		}

		/// <summary>
		/// 恢复一个项目数据库。
		/// </summary>
		/// <param name="fileName">FileName</param>
		/// <param name="dbName">DbName</param>
		private bool RestoreFile(string fileName ,string dbName)
		{
			// Attaches one data file as dbName only if no database of that name exists, then gives
			// its project a unique name and adds a grid row; returns whether the database exists
			// after attaching, and false when the name was taken or on any exception.
			bool R;
			string itemName = "";
			object nName;
			string tmpName = "";
			try
			{
				if (!VbLibrary.DataLayer.DBUtility.ExistsDbName(dbName))
				{
					try
					{
						// The log path swaps the 4-character extension for _log.LDF; any failure
						// to delete it is ignored so the attach still runs.
						System.IO.File.Delete(fileName.Substring(0,fileName.Length - 4)+"_log.LDF");
					}
					catch (Exception){}
                    //加载数据文件。
                    VbLibrary.DataLayer.DBUtility.RestoreOneDb(dbName, fileName);
					R = VbLibrary.DataLayer.DBUtility.ExistsDbName(dbName);
					if (R)
					{
						//获得项目名称。
						nName = VbLibrary.DataLayer.SqlHelper.ExecuteScalar(VbLibrary.DataLayer.FoundationConnstr.ConnStr, CommandType.Text, string.Format("SELECT ITEMNAME FROM {0}..ITEMSETUP", QuoteDbName(dbName)).ToString());
						if (nName != null)
							itemName = nName.ToString();
						//检查名称是否有重名。
						tmpName = itemName;
						// Appends 1, 2, ... until ExistsItemName reports the name free: if Plant
						// and Plant1 are taken, the project becomes Plant2; a free name is kept
						// unchanged.
						for(int i=1;VbLibrary.DataLayer.DBUtility.ExistsItemName(tmpName,dbName);i++)
						{
							tmpName = itemName + i.ToString();
						}
						// Single quotes are doubled so the name fits inside the SQL string
						// literal.
						VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(VbLibrary.DataLayer.FoundationConnstr.ConnStr, CommandType.Text, string.Format("UPDATE {0}..ITEMSETUP SET ITEMNAME = '{1}'" , QuoteDbName(dbName) , tmpName.Replace("'", "''")));
					}					
					VbLibrary.DataLayer.DBUtility.ClearUsers(dbName);
					C1.Win.C1FlexGrid.Row theRow = m_GridItems.Rows.Add();
					theRow[1] = tmpName;
					theRow.UserData = dbName;
				}
				else
					R = false;
			}
			catch (Exception)
			{
				R = false;
			}
			return R ;
		}

		private string ImportItem(string fileName)
		{
			// Restores a backup file into a new database under the application's data folder and
			// returns the database name RestoreDataBase set, or an empty string after an error.
			string dbName = "";
			try
			{

                if (VbLibrary.DataLayer.DBUtility.RestoreDataBase(ref dbName, fileName, System.Windows.Forms.Application.StartupPath + "\\data"))
                {
				
					object nName = VbLibrary.DataLayer.SqlHelper.ExecuteScalar(VbLibrary.DataLayer.FoundationConnstr.ConnStr, CommandType.Text, string.Format("SELECT ITEMNAME FROM {0}..ITEMSETUP",QuoteDbName(dbName)));
					if (VbLibrary.DataLayer.DBUtility.ExistsItemName(nName.ToString(),dbName))
					{
						// The project is first named after its database. The prompt then repeats
						// until the user enters a non-empty name that ExistsItemName reports free.
						// The file name without extension is offered as the default.
						VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(VbLibrary.DataLayer.FoundationConnstr.ConnStr, CommandType.Text, string.Format("UPDATE {0}..ITEMSETUP SET ITEMNAME = '{1}'" , QuoteDbName(dbName) , dbName.Replace("'", "''")));
						string newName = "";
							
						while (newName.Length == 0)
						{
							newName = VbLibrary.GetInput.GetInputString(VbLibrary.Resource.Items["INPUT"], VbLibrary.Resource.Items["INPUT_ITEM_NAME"],System.IO.Path.GetFileNameWithoutExtension(fileName));
							if (newName.Length > 0)
							{
								if (VbLibrary.DataLayer.DBUtility.ExistsItemName(newName ,dbName))
								{
									VbLibrary.Resource.ShowMessage("ITEM_NAME_EXIT");
									newName  ="";
								}
							}
						}
						VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(VbLibrary.DataLayer.FoundationConnstr.ConnStr, CommandType.Text, string.Format("UPDATE {0}..ITEMSETUP SET ITEMNAME = '{1}'" , QuoteDbName(dbName) , newName.Replace("'", "''")));
					}
				}
			}
			catch(Exception)
			{
				// Any failure, including a null ITEMNAME result reaching ToString, shows a message
				// and returns an empty name, which the caller treats as nothing imported.
				VbLibrary.Resource.ShowMessage("IMPORT_ITEM_FAILED");
				dbName = "";
			}
			return dbName;
				
		}
		/// <summary>
		/// 重新加载项目文件
		/// </summary>
		private void ButtonRestore_Click(object sender, System.EventArgs e)
		{
			// When no folder is set yet, checks each logical drive in order for
			// MsSqlServer\MSSQL\Data and preselects the first that exists.
			if (folderDialog.SelectedPath.Trim().Length <= 0)
			{
				string tmpDir;
				
				string[] Drivers = System.IO.Directory.GetLogicalDrives();
				foreach (string theDriver in Drivers)
				{
					tmpDir = theDriver + "MsSqlServer\\MSSQL\\Data";
					if (System.IO.Directory.Exists(tmpDir))
					{
						folderDialog.SelectedPath = tmpDir;
						break;
					}
				}
			}
			if (folderDialog.SelectedPath.Trim().Length <= 0)
				folderDialog.SelectedPath = System.Windows.Forms.Application.StartupPath.Substring(0,3);
			if (folderDialog.ShowDialog() == DialogResult.OK)
			{
				Cursor.Current = Cursors.WaitCursor;
				int restoreCount;
				restoreCount = RestoreOldFiles(folderDialog.SelectedPath);
				Cursor.Current = Cursors.Default;
				if (restoreCount > 0 )
					VbLibrary.Resource.ShowMessage("RESTORE_OLD_OK",restoreCount);
				else
					VbLibrary.Resource.ShowMessage("RESTORE_OLD_FAILED");
			}
		}

		private void ButtonExport_Click(object sender, System.EventArgs e)
		{
			// Proceeds only when the cursor is on a data row: at or past the fixed header rows and
			// inside the row count.
			if (m_GridItems.Row < m_GridItems.Rows.Fixed || m_GridItems.Row >= m_GridItems.Rows.Count)
				return;
			saveDlg.DefaultExt = "dat";
			saveDlg.FileName = m_GridItems[m_GridItems.Row,1].ToString();
            saveDlg.Filter = "导出项目|*.dat";
			if (saveDlg.ShowDialog() == DialogResult.OK)
			{
				try
				{
					// An existing target file is deleted first; if that fails, the backup is still
					// attempted.
					if (System.IO.File.Exists(saveDlg.FileName))
						System.IO.File.Delete(saveDlg.FileName);
				}
				catch (Exception){;}
			}
			else
			{
				return;
			}
			this.Refresh();
			Cursor.Current = Cursors.WaitCursor;
			if (!VbLibrary.DataLayer.DBUtility.BackupDataBase(m_GridItems.Rows[m_GridItems.Row].UserData.ToString(), saveDlg.FileName))
				VbLibrary.Resource.ShowMessage("EMPORT_ITEM_FAILED");
			Cursor.Current = Cursors.Default;
		}
		/// <summary>
		/// 导入文件。
		/// </summary>
		private void ButtonImport_Click(object sender, System.EventArgs e)
		{
			openDialog.DefaultExt = "dat";
			openDialog.FileName = "";
			openDialog.Filter = "导入项目|*.dat";
			if(openDialog.ShowDialog() == DialogResult.OK)
			{
				this.Refresh();
				Cursor.Current = Cursors.WaitCursor;
				string dbName = ImportItem(openDialog.FileName);
				// On success the final project name is read back from the new database, since
				// ImportItem may have renamed it.
				if (dbName != null && dbName.Length > 0)
				{
					object nName = VbLibrary.DataLayer.SqlHelper.ExecuteScalar(VbLibrary.DataLayer.FoundationConnstr.ConnStr, CommandType.Text, string.Format("SELECT ITEMNAME FROM {0}..ITEMSETUP", QuoteDbName(dbName)));
					C1.Win.C1FlexGrid.Row theRow = m_GridItems.Rows.Add();
					theRow[1] = nName == null ? "" :nName.ToString();
					theRow.UserData = dbName;
				}
				Cursor.Current = Cursors.Default;
			}
		}
		/// <summary>
		/// 删除一个选择的项目。
		/// </summary>
		private void ButtonDelete_Click(object sender, System.EventArgs e)
		{
			if (m_GridItems.Row < m_GridItems.Rows.Fixed || m_GridItems.Row >= m_GridItems.Rows.Count)
				return;
			if (VbLibrary.Resource.ShowYesNo("SURE_DELETE_ITEM",m_GridItems[m_GridItems.Row,1]))
			{
				bool Deleted = false;
				try
				{
					Cursor.Current = Cursors.WaitCursor;
					// The row is removed only when DROP DATABASE runs without throwing; an error
					// leaves the grid unchanged and shows no message.
					VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(VbLibrary.DataLayer.FoundationConnstr.ConnStr, CommandType.Text, "DROP DATABASE " + QuoteDbName(m_GridItems.Rows[m_GridItems.Row].UserData.ToString()));
					Deleted = true;
				}
				catch (Exception){;}
				finally
				{
					Cursor.Current = Cursors.Default;
				}
				if (Deleted)
					m_GridItems.Rows.Remove(m_GridItems.Row);
			}
			
		}

		/// <summary>
		/// Does nothing itself; the button's DialogResult of OK closes the dialog when it is shown
		/// modally.
		/// </summary>
		private void ButtonClose_Click(object sender, System.EventArgs e)
		{
		
		}
    }
}
