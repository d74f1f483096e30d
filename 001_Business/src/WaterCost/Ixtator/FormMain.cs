/*
 * Serves as the application's main MDI window: it builds the menu bar, toolbar and status bar and
 * sends each menu command to project creation, project opening, project management, password
 * change, user administration, view toggles or help. The one instance lives in the static
 * theMainForm field, built through the private constructor. SpecialInitial points shared hooks at
 * this form's controls so other code reports into them. Creating a project checks the user's
 * ability bits, runs the new-project dialog, builds a database named "GS" plus a GUID, opens it
 * through OpenProject and then runs follow-up SQL against it. OpenProject brings an already open
 * MDI child for the same database to the front; otherwise it creates a new FormItem.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

using UI;
using Business;
using Business.Dialog;
using Business.Function;
using VbLibrary;
using VbLibrary.DataLayer;
using VbLibrary.Dialog;

namespace WaterCost.Ixtator
{
	public class FormMain : BaseForm
	{
		private C1.Win.C1Command.C1MainMenu c1MainMenu1;
		public C1.Win.C1Command.C1CommandHolder c1CmdHolderMain;
		private C1.Win.C1Command.C1CommandLink c1LinkPrj;
		private C1.Win.C1Command.C1CommandMenu MAIN_PRJ;
		private C1.Win.C1Command.C1CommandLink c1LinkPrjNew;
		private C1.Win.C1Command.C1Command MAIN_PRJ_New;
		private C1.Win.C1Command.C1Command MAIN_PRJ_Open;
		private C1.Win.C1Command.C1Command MAIN_PRJ_Manage;
		private C1.Win.C1Command.C1Command MAIN_PRJ_Exit;
		private C1.Win.C1Command.C1CommandLink c1LinkView;
		private C1.Win.C1Command.C1CommandMenu MAIN_VIEW;
		private C1.Win.C1Command.C1CommandLink c1LinkViewToolBar;
		private C1.Win.C1Command.C1Command MAIN_VIEW_Toolbar;
		private C1.Win.C1Command.C1CommandLink c1LinkPrjOpen;
		private C1.Win.C1Command.C1CommandLink c1LinkPrjManage;
		private C1.Win.C1Command.C1CommandLink c1LinkPrjExit;
		private C1.Win.C1Command.C1CommandLink c1LinkViewStatusBar;
		private C1.Win.C1Command.C1Command MAIN_VIEW_StatusBar;
		private C1.Win.C1Command.C1CommandLink c1LinkHelp;
		private C1.Win.C1Command.C1CommandMenu MAIN_HELP;
		private C1.Win.C1Command.C1Command MAIN_HELP_Catalog;
		public System.Windows.Forms.StatusBar statusBar;
		public System.Windows.Forms.StatusBarPanel statusBarSql;
		public System.Windows.Forms.StatusBarPanel statusBarUser;
		public System.Windows.Forms.StatusBarPanel statusBarTime;
		public System.Windows.Forms.StatusBarPanel statusBarOther;
		private C1.Win.C1Command.C1CommandLink c1ToolBarNew;
		private C1.Win.C1Command.C1CommandLink c1ToolBarOpen;
		private C1.Win.C1Command.C1CommandDock c1CommandDock;
		public C1.Win.C1Command.C1ToolBar c1ToolBar;

		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Label labelMessage;
		private C1.Win.C1Command.C1Command MAIN_HELP_About;
		private C1.Win.C1Command.C1CommandMenu MAIN_TOOL;
		private C1.Win.C1Command.C1CommandLink c1CommandLink3;
		private C1.Win.C1Command.C1CommandLink c1CommandLink2;
		private C1.Win.C1Command.C1Command MAIN_TOOL_Password;
		private C1.Win.C1Command.C1CommandLink c1CommandLink4;
		private C1.Win.C1Command.C1Command MAIN_TOOL_UserAdmin;
		private System.Windows.Forms.Panel panelStatus;
	
		public bool OneUser = true;	

		/// <summary>
		/// Private, so the only instance is the one created for theMainForm.
		/// </summary>
		private FormMain()
		{
			InitializeComponent();

			// Must run after InitializeComponent, because it reads controls that are created there
			// and would otherwise still be null.
			SpecialInitial();			
		}

		public void SpecialInitial()
		{
			// Messages sent through TheMainStatusBar appear in labelMessage, a yellow label that
			// starts hidden.
			TheMainStatusBar = labelMessage;

			this.Icon = (System.Drawing.Icon) UI.UIResource.Resource["Talrelia1.Ico"];

			this.MAIN_PRJ_New.Image = (Image) UI.UIResource.Resource["New.bmp"];
			this.MAIN_PRJ_Open.Image = (Image) UI.UIResource.Resource["Open.bmp"];

			// InfoPanel is set through the type name, so every grid reports into this single
			// panel.
			BaseGrid.InfoPanel = statusBarOther;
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
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FormMain));
			this.c1MainMenu1 = new C1.Win.C1Command.C1MainMenu();
			this.c1CmdHolderMain = new C1.Win.C1Command.C1CommandHolder();
			this.MAIN_PRJ = new C1.Win.C1Command.C1CommandMenu();
			this.c1LinkPrjNew = new C1.Win.C1Command.C1CommandLink();
			this.MAIN_PRJ_New = new C1.Win.C1Command.C1Command();
			this.c1LinkPrjOpen = new C1.Win.C1Command.C1CommandLink();
			this.MAIN_PRJ_Open = new C1.Win.C1Command.C1Command();
			this.c1LinkPrjManage = new C1.Win.C1Command.C1CommandLink();
			this.MAIN_PRJ_Manage = new C1.Win.C1Command.C1Command();
			this.c1LinkPrjExit = new C1.Win.C1Command.C1CommandLink();
			this.MAIN_PRJ_Exit = new C1.Win.C1Command.C1Command();
			this.MAIN_VIEW = new C1.Win.C1Command.C1CommandMenu();
			this.c1LinkViewToolBar = new C1.Win.C1Command.C1CommandLink();
			this.MAIN_VIEW_Toolbar = new C1.Win.C1Command.C1Command();
			this.c1LinkViewStatusBar = new C1.Win.C1Command.C1CommandLink();
			this.MAIN_VIEW_StatusBar = new C1.Win.C1Command.C1Command();
			this.MAIN_TOOL = new C1.Win.C1Command.C1CommandMenu();
			this.c1CommandLink3 = new C1.Win.C1Command.C1CommandLink();
			this.MAIN_TOOL_Password = new C1.Win.C1Command.C1Command();
			this.c1CommandLink4 = new C1.Win.C1Command.C1CommandLink();
			this.MAIN_TOOL_UserAdmin = new C1.Win.C1Command.C1Command();
			this.MAIN_HELP = new C1.Win.C1Command.C1CommandMenu();
			this.MAIN_HELP_Catalog = new C1.Win.C1Command.C1Command();
			this.MAIN_HELP_About = new C1.Win.C1Command.C1Command();
			this.c1LinkPrj = new C1.Win.C1Command.C1CommandLink();
			this.c1LinkView = new C1.Win.C1Command.C1CommandLink();
			this.c1CommandLink2 = new C1.Win.C1Command.C1CommandLink();
			this.c1LinkHelp = new C1.Win.C1Command.C1CommandLink();
			this.statusBar = new System.Windows.Forms.StatusBar();
			this.statusBarSql = new System.Windows.Forms.StatusBarPanel();
			this.statusBarUser = new System.Windows.Forms.StatusBarPanel();
			this.statusBarTime = new System.Windows.Forms.StatusBarPanel();
			this.statusBarOther = new System.Windows.Forms.StatusBarPanel();
			this.c1CommandDock = new C1.Win.C1Command.C1CommandDock();
			this.c1ToolBar = new C1.Win.C1Command.C1ToolBar();
			this.c1ToolBarNew = new C1.Win.C1Command.C1CommandLink();
			this.c1ToolBarOpen = new C1.Win.C1Command.C1CommandLink();
			this.panelStatus = new System.Windows.Forms.Panel();
			this.labelMessage = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.c1CmdHolderMain)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.statusBarSql)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.statusBarUser)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.statusBarTime)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.statusBarOther)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.c1CommandDock)).BeginInit();
			this.c1CommandDock.SuspendLayout();
			this.panelStatus.SuspendLayout();
			this.SuspendLayout();
			// 
			// c1MainMenu1
			// 
			this.c1MainMenu1.CommandHolder = this.c1CmdHolderMain;
			this.c1MainMenu1.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
																							this.c1LinkPrj,
																							this.c1LinkView,
																							this.c1CommandLink2,
																							this.c1LinkHelp});
			this.c1MainMenu1.Dock = System.Windows.Forms.DockStyle.Top;
			this.c1MainMenu1.Location = new System.Drawing.Point(0, 0);
			this.c1MainMenu1.Name = "c1MainMenu1";
			this.c1MainMenu1.Size = new System.Drawing.Size(768, 19);
			this.c1MainMenu1.Text = "c1MainMenu1";
			// 
			// c1CmdHolderMain
			// 
			this.c1CmdHolderMain.Commands.Add(this.MAIN_PRJ);
			this.c1CmdHolderMain.Commands.Add(this.MAIN_PRJ_New);
			this.c1CmdHolderMain.Commands.Add(this.MAIN_PRJ_Open);
			this.c1CmdHolderMain.Commands.Add(this.MAIN_PRJ_Manage);
			this.c1CmdHolderMain.Commands.Add(this.MAIN_PRJ_Exit);
			this.c1CmdHolderMain.Commands.Add(this.MAIN_VIEW);
			this.c1CmdHolderMain.Commands.Add(this.MAIN_VIEW_Toolbar);
			this.c1CmdHolderMain.Commands.Add(this.MAIN_VIEW_StatusBar);
			this.c1CmdHolderMain.Commands.Add(this.MAIN_TOOL);
			this.c1CmdHolderMain.Commands.Add(this.MAIN_HELP);
			this.c1CmdHolderMain.Commands.Add(this.MAIN_HELP_Catalog);
			this.c1CmdHolderMain.Commands.Add(this.MAIN_HELP_About);
			this.c1CmdHolderMain.Commands.Add(this.MAIN_TOOL_Password);
			this.c1CmdHolderMain.Commands.Add(this.MAIN_TOOL_UserAdmin);
			this.c1CmdHolderMain.Owner = this;
			// 
			// MAIN_PRJ
			// 
			this.MAIN_PRJ.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
																						 this.c1LinkPrjNew,
																						 this.c1LinkPrjOpen,
																						 this.c1LinkPrjManage,
																						 this.c1LinkPrjExit});
			this.MAIN_PRJ.Name = "MAIN_PRJ";
			this.MAIN_PRJ.Text = "项目(&P)";
			// 
			// c1LinkPrjNew
			// 
			this.c1LinkPrjNew.Command = this.MAIN_PRJ_New;
			this.c1LinkPrjNew.MergeOrder = 1;
			this.c1LinkPrjNew.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
			// 
			// MAIN_PRJ_New
			// 
			this.MAIN_PRJ_New.ImageIndex = 0;
			this.MAIN_PRJ_New.Name = "MAIN_PRJ_New";
			this.MAIN_PRJ_New.Text = "新建(&N)";
			this.MAIN_PRJ_New.Click += new C1.Win.C1Command.ClickEventHandler(this.MAIN_PRJ_New_Click);
			// 
			// c1LinkPrjOpen
			// 
			this.c1LinkPrjOpen.Command = this.MAIN_PRJ_Open;
			this.c1LinkPrjOpen.MergeOrder = 2;
			this.c1LinkPrjOpen.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
			// 
			// MAIN_PRJ_Open
			// 
			this.MAIN_PRJ_Open.ImageIndex = 1;
			this.MAIN_PRJ_Open.Name = "MAIN_PRJ_Open";
			this.MAIN_PRJ_Open.Text = "打开(&O)";
			this.MAIN_PRJ_Open.Click += new C1.Win.C1Command.ClickEventHandler(this.MAIN_PRJ_Open_Click);
			// 
			// c1LinkPrjManage
			// 
			this.c1LinkPrjManage.Command = this.MAIN_PRJ_Manage;
			this.c1LinkPrjManage.MergeOrder = 3;
			this.c1LinkPrjManage.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
			// 
			// MAIN_PRJ_Manage
			// 
			this.MAIN_PRJ_Manage.Name = "MAIN_PRJ_Manage";
			this.MAIN_PRJ_Manage.Text = "项目管理(&M)";
			this.MAIN_PRJ_Manage.Click += new C1.Win.C1Command.ClickEventHandler(this.MAIN_PRJ_Manage_Click);
			// 
			// c1LinkPrjExit
			// 
			this.c1LinkPrjExit.Command = this.MAIN_PRJ_Exit;
			this.c1LinkPrjExit.Delimiter = true;
			this.c1LinkPrjExit.MergeOrder = 100;
			this.c1LinkPrjExit.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
			// 
			// MAIN_PRJ_Exit
			// 
			this.MAIN_PRJ_Exit.ImageIndex = 17;
			this.MAIN_PRJ_Exit.Name = "MAIN_PRJ_Exit";
			this.MAIN_PRJ_Exit.Text = "退出(&E)";
			this.MAIN_PRJ_Exit.Click += new C1.Win.C1Command.ClickEventHandler(this.MAIN_PRJ_Exit_Click);
			// 
			// MAIN_VIEW
			// 
			this.MAIN_VIEW.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
																						  this.c1LinkViewToolBar,
																						  this.c1LinkViewStatusBar});
			this.MAIN_VIEW.Name = "MAIN_VIEW";
			this.MAIN_VIEW.Text = "视图(&V)";
			// 
			// c1LinkViewToolBar
			// 
			this.c1LinkViewToolBar.Command = this.MAIN_VIEW_Toolbar;
			this.c1LinkViewToolBar.MergeOrder = 1;
			this.c1LinkViewToolBar.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
			// 
			// MAIN_VIEW_Toolbar
			// 
			this.MAIN_VIEW_Toolbar.Checked = true;
			this.MAIN_VIEW_Toolbar.Name = "MAIN_VIEW_Toolbar";
			this.MAIN_VIEW_Toolbar.Text = "工具条(&T)";
			this.MAIN_VIEW_Toolbar.Click += new C1.Win.C1Command.ClickEventHandler(this.MAIN_VIEW_Toolbar_Click);
			// 
			// c1LinkViewStatusBar
			// 
			this.c1LinkViewStatusBar.Command = this.MAIN_VIEW_StatusBar;
			this.c1LinkViewStatusBar.MergeOrder = 2;
			this.c1LinkViewStatusBar.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
			// 
			// MAIN_VIEW_StatusBar
			// 
			this.MAIN_VIEW_StatusBar.Checked = true;
			this.MAIN_VIEW_StatusBar.Name = "MAIN_VIEW_StatusBar";
			this.MAIN_VIEW_StatusBar.Text = "状态条(&S)";
			this.MAIN_VIEW_StatusBar.Click += new C1.Win.C1Command.ClickEventHandler(this.MAIN_VIEW_StatusBar_Click);
			// 
			// MAIN_TOOL
			// 
			this.MAIN_TOOL.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
																						  this.c1CommandLink3,
																						  this.c1CommandLink4});
			this.MAIN_TOOL.Name = "MAIN_TOOL";
			this.MAIN_TOOL.Text = "工具(&T)";
			// 
			// c1CommandLink3
			// 
			this.c1CommandLink3.Command = this.MAIN_TOOL_Password;
			// 
			// MAIN_TOOL_Password
			// 
			this.MAIN_TOOL_Password.Name = "MAIN_TOOL_Password";
			this.MAIN_TOOL_Password.Text = "口令(&P)";
			this.MAIN_TOOL_Password.Click += new C1.Win.C1Command.ClickEventHandler(this.MAIN_TOOL_Password_Click);
			// 
			// c1CommandLink4
			// 
			this.c1CommandLink4.Command = this.MAIN_TOOL_UserAdmin;
			this.c1CommandLink4.SortOrder = 1;
			// 
			// MAIN_TOOL_UserAdmin
			// 
			this.MAIN_TOOL_UserAdmin.Name = "MAIN_TOOL_UserAdmin";
			this.MAIN_TOOL_UserAdmin.Text = "用户管理";
			this.MAIN_TOOL_UserAdmin.Click += new C1.Win.C1Command.ClickEventHandler(this.MAIN_TOOL_UserAdmin_Click);
			// 
			// MAIN_HELP
			// 
			this.MAIN_HELP.Name = "MAIN_HELP";
			this.MAIN_HELP.Text = "帮助(&H)";
			this.MAIN_HELP.Click += new C1.Win.C1Command.ClickEventHandler(this.MAIN_HELP_Click);
			// 
			// MAIN_HELP_Catalog
			// 
			this.MAIN_HELP_Catalog.ImageIndex = 16;
			this.MAIN_HELP_Catalog.Name = "MAIN_HELP_Catalog";
			this.MAIN_HELP_Catalog.Text = "目录(&C)";
			this.MAIN_HELP_Catalog.Click += new C1.Win.C1Command.ClickEventHandler(this.MAIN_HELP_Catalog_Click);
			// 
			// MAIN_HELP_About
			// 
			this.MAIN_HELP_About.Name = "MAIN_HELP_About";
			this.MAIN_HELP_About.Text = "关于";
			this.MAIN_HELP_About.Click += new C1.Win.C1Command.ClickEventHandler(this.MAIN_HELP_About_Click);
			// 
			// c1LinkPrj
			// 
			this.c1LinkPrj.Command = this.MAIN_PRJ;
			this.c1LinkPrj.MergeOrder = 1;
			this.c1LinkPrj.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
			// 
			// c1LinkView
			// 
			this.c1LinkView.Command = this.MAIN_VIEW;
			this.c1LinkView.MergeOrder = 2;
			this.c1LinkView.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
			this.c1LinkView.SortOrder = 1;
			// 
			// c1CommandLink2
			// 
			this.c1CommandLink2.Command = this.MAIN_TOOL;
			this.c1CommandLink2.MergeOrder = 99;
			this.c1CommandLink2.SortOrder = 2;
			// 
			// c1LinkHelp
			// 
			this.c1LinkHelp.Command = this.MAIN_HELP;
			this.c1LinkHelp.MergeOrder = 100;
			this.c1LinkHelp.SortOrder = 3;
			// 
			// statusBar
			// 
			this.statusBar.Location = new System.Drawing.Point(0, 0);
			this.statusBar.Name = "statusBar";
			this.statusBar.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
																						 this.statusBarSql,
																						 this.statusBarUser,
																						 this.statusBarTime,
																						 this.statusBarOther});
			this.statusBar.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.statusBar.ShowPanels = true;
			this.statusBar.Size = new System.Drawing.Size(768, 24);
			this.statusBar.SizingGrip = false;
			this.statusBar.TabIndex = 2;
			// 
			// statusBarSql
			// 
			this.statusBarSql.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents;
			this.statusBarSql.Icon = ((System.Drawing.Icon)(resources.GetObject("statusBarSql.Icon")));
			this.statusBarSql.Text = "数据库";
			this.statusBarSql.Width = 73;
			// 
			// statusBarUser
			// 
			this.statusBarUser.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents;
			this.statusBarUser.Icon = ((System.Drawing.Icon)(resources.GetObject("statusBarUser.Icon")));
			this.statusBarUser.Text = "用户";
			this.statusBarUser.Width = 60;
			// 
			// statusBarTime
			// 
			this.statusBarTime.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents;
			this.statusBarTime.Text = "使用时间";
			this.statusBarTime.Width = 64;
			// 
			// statusBarOther
			// 
			this.statusBarOther.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
			this.statusBarOther.Text = "其他...";
			this.statusBarOther.Width = 571;
			// 
			// c1CommandDock
			// 
			this.c1CommandDock.Controls.Add(this.c1ToolBar);
			this.c1CommandDock.Id = 1;
			this.c1CommandDock.Location = new System.Drawing.Point(0, 19);
			this.c1CommandDock.Name = "c1CommandDock";
			this.c1CommandDock.Size = new System.Drawing.Size(768, 28);
			// 
			// c1ToolBar
			// 
			this.c1ToolBar.CommandHolder = this.c1CmdHolderMain;
			this.c1ToolBar.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
																						  this.c1ToolBarNew,
																						  this.c1ToolBarOpen});
			this.c1ToolBar.Location = new System.Drawing.Point(8, 0);
			this.c1ToolBar.Movable = false;
			this.c1ToolBar.Name = "c1ToolBar";
			this.c1ToolBar.Size = new System.Drawing.Size(154, 24);
			this.c1ToolBar.Text = "工具条";
			// 
			// c1ToolBarNew
			// 
			this.c1ToolBarNew.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage;
			this.c1ToolBarNew.Command = this.MAIN_PRJ_New;
			// 
			// c1ToolBarOpen
			// 
			this.c1ToolBarOpen.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage;
			this.c1ToolBarOpen.Command = this.MAIN_PRJ_Open;
			this.c1ToolBarOpen.SortOrder = 1;
			// 
			// panelStatus
			// 
			this.panelStatus.Controls.Add(this.statusBar);
			this.panelStatus.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panelStatus.Location = new System.Drawing.Point(0, 462);
			this.panelStatus.Name = "panelStatus";
			this.panelStatus.Size = new System.Drawing.Size(768, 24);
			this.panelStatus.TabIndex = 5;
			// 
			// labelMessage
			// 
			this.labelMessage.AutoSize = true;
			this.labelMessage.BackColor = System.Drawing.Color.Yellow;
			this.labelMessage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.labelMessage.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.labelMessage.Font = new System.Drawing.Font("宋体", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(134)));
			this.labelMessage.Location = new System.Drawing.Point(304, 416);
			this.labelMessage.Name = "labelMessage";
			this.labelMessage.Size = new System.Drawing.Size(98, 23);
			this.labelMessage.TabIndex = 3;
			this.labelMessage.Text = "错误信息提示";
			this.labelMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.labelMessage.Visible = false;
			// 
			// FormMain
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(768, 486);
			this.Controls.Add(this.panelStatus);
			this.Controls.Add(this.c1CommandDock);
			this.Controls.Add(this.c1MainMenu1);
			this.Controls.Add(this.labelMessage);
			this.IsMdiContainer = true;
			this.Name = "FormMain";
			this.Text = "禾川水利水电工程造价管理系统(概估算试用版)";
			this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
			((System.ComponentModel.ISupportInitialize)(this.c1CmdHolderMain)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.statusBarSql)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.statusBarUser)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.statusBarTime)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.statusBarOther)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.c1CommandDock)).EndInit();
			this.c1CommandDock.ResumeLayout(false);
			this.panelStatus.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion		

		#region 公共
		/// <summary>
		/// A static initializer, so the form is built the first time the FormMain type is used.
		/// </summary>
		public static FormMain theMainForm = new FormMain();
		#endregion

		#region 项目
		private void MAIN_PRJ_New_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			try
			{
				// Bitwise test of the ability mask: if the AppendItem bit is missing, the AND
				// gives 0 and the user name is shown in the CANNOT_EXECUTE message.
				if ((FoundationConnstr.UserAbility & (int)CanDoEnum.AppendItem) == 0)
				{
					System.String nr = "CANNOT_EXECUTE";
					object[] objnewLine = {FoundationConnstr.UserName };
					Resource.ShowMessage(nr, objnewLine);
					return;
				}
				else
				{
					Dialog.DlgNewPrj dlg = new Dialog.DlgNewPrj();
					dlg.ShowDialog();
					if (DialogResult.OK == dlg.DialogResult)
					{
						// Repaints the main form so the area the dialog covered is redrawn before
						// the long creation step starts.
						Refresh();

						StepInDlg fmStep = new StepInDlg();
						fmStep.Show();

						// The "N" format gives 32 hex digits with no hyphens, so "GS" plus this
						// value is a 34-character name with no punctuation.
						string dbName = System.Guid.NewGuid().ToString("N");
						Cursor = Cursors.WaitCursor;
						// The progress dialog's StepIn method is passed in as the callback, and
						// the dialog is closed once the call returns.
						StepInFuc fuc = new StepInFuc(fmStep.StepIn);
						string LogName = FoundationConnstr.UserName;
						string ItemName = dlg.PrjName;
						int can = Convert.ToInt32(CanDoEnum.SAAllDo);
						int num = ADLL.AAA(can, ref LogName, ref ItemName, ref dbName, dlg.RationID, fuc);
						fmStep.Close();

						SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, "GSFoundation.dbo.PR_OnItemNewd",dlg.RationID,"GS" +dbName);
						// The new project is opened with the full SAAllDo ability, whatever the
						// ability mask checked above.
						OpenProject("GS" + dbName, Convert.ToInt32((CanDoEnum.SAAllDo)));

						 // This query is not run alone: it is placed inside the IN (...) of sql1,
						 // selecting material codes whose tree code starts with the 8 characters
						 // "00020005".
						 String  sql  =  "select Gljcode from {0}..PriceMaterial WHERE  [treeid] IN(SELECT [treeid] FROM [GSFOUNDATION].. [GljMaterialSort] WHERE [treecode] IN (SELECT [treecode]  FROM [GSFOUNDATION].. [GljMaterialSort]   WHERE LEFT([treecode], 8) ='00020005')) ";
							sql = string.Format (sql, "GS" +dbName);
							string sql1 = "update {0}.dbo.priceMachine set toprinter =1 where gljcode in(select gljcode from {0}.dbo.priceMachineDetail where detailcode in( {1}))";
							// Both {0} slots receive the same database name, and {1} receives the
							// whole subquery text.
							sql1 = string.Format (sql1,"GS" +dbName, sql );
							SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, sql1);
					
							// Sets toprinter to 1 for machine rows whose name matches either of
							// the two LIKE patterns.
							String  sql2  =  "update {0}.dbo.priceMachine set toprinter =1 where gljcode in( select gljcode from {0}.dbo.priceMachine where name like '%空气压缩机%' or name like '%空压机%')";
							sql2 = string.Format (sql2, "GS" +dbName);
							SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, sql2);
					        
							// Keeps rows with a 4-character treecode and all rows with sortid 5;
							// for example "0001" stays, while "00010002" with sortid 3 is deleted.
							String  sql3  =  "Delete from {0}.dbo. ProjTable where  len(treecode)<>4 and sortid<>5";
							sql3 = string.Format (sql3, "GS" +dbName);
							SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, sql3);
					}
				}
			}
			catch (Exception )
			{
			}
			finally
			{
				// Restores the cursor on every path, including the early return after a failed
				// permission check.
				this.Cursor = Cursors.Default;
			}
		}

		private void MAIN_PRJ_Open_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			try
			{
					Dialog.DlgOpenPrj dlg = new Dialog.DlgOpenPrj();
					dlg.ShowDialog();
					if (DialogResult.OK == dlg.DialogResult)
					{
						this.Cursor = Cursors.WaitCursor;
						
						OpenProject(dlg.OpenDBName, dlg.OpenCanDo);
					}
			}
			catch (Exception exp)
			{
				ExceptionFinction.HandleOtherExption(exp, null);
			}
			finally
			{
				this.Cursor = Cursors.Default;
			}
		}

		private void OpenProject(string dbName, int CanDo)
		{
			// dbName is passed by ref, so the lock, the module and the window search below use
			// whatever value this call leaves.
			ADLL.M(ref dbName);
			VbLibrary.LockItem.LockItemAnalyse(dbName);
			PrjModule item = new PrjModule(dbName, CanDo);
			// A version of zero or less stops the open with a warning, and no window is created.
			if (item.Version <= 0)
			{
				Resource.ShowWarning("Unknown_Version");
				return;
			}
			// Every MDI child is expected to be a FormItem; the DbName comparison is
			// case-sensitive.
			foreach (System.Windows.Forms.Form form in this.MdiChildren)
			{
				FormItem formItem = (FormItem)form;
				if (formItem.DbName.Equals(dbName))
				{
					formItem.WindowState = System.Windows.Forms.FormWindowState.Normal;
					formItem.Activate();
					return;
				}
			}

			FormItem win = new FormItem(item);
			win.DbName = dbName;
			win.Icon = (System.Drawing.Icon)UI.UIResource.Resource["Talrelia2.Ico"];
			// Links the module and its window both ways before the window is shown.
			item.TheItemForm = win;

			win.MdiParent = this;
			win.Text = "Item";
			win.Show();
		}

		private void MAIN_PRJ_Manage_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			if (!DBUtility.IsLocal())
			{
				Resource.ShowMessage("OP_ONLY_LOCAL");
				return;
			}

			// Closing a child removes it from MdiChildren, so index 0 is always the next window
			// still open.
			while (this.MdiChildren.Length > 0)
			{
				try
				{
					FormItem frm = (FormItem)this.MdiChildren[0];
					frm.Close();
				}
				catch (Exception)
				{}
			}
			ItemManager dlg = new ItemManager();
			dlg.ShowDialog();
		}

		private void MAIN_PRJ_Exit_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			this.Close();
		}

		private void MAIN_HELP_About_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			
		}
		#endregion	
		#region 帮助

		private void MAIN_HELP_Catalog_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{	

			// The help file is looked up next to the executable.
			Help.ShowHelp(this, Application.StartupPath + "\\WaterCost.chm");
		}

		#endregion

		#region 账户
		private void MAIN_TOOL_Password_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			// Changing the password needs the MUserAdmin ability bit.
			if ((FoundationConnstr.UserAbility & (int)CanDoEnum.MUserAdmin) == 0)
			{
				System.String nr = "CANNOT_EXECUTE";
				object[] objnewLine = {FoundationConnstr.UserName };
				Resource.ShowMessage(nr, objnewLine);
			}
			else
			{
				ChangePassDlg dlg = new ChangePassDlg();
				dlg.ShowDialog();
			}
		}

		private void MAIN_TOOL_UserAdmin_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			// The comparison ignores case, so "Admin" or "ADMIN" also passes.
			if (String.Compare(VbLibrary.DataLayer.FoundationConnstr.UserName,"admin",true) != 0)
			{
				Resource.ShowMessage("CANNOT_MANAGE_USER");
				return;
			}
			else
			{
				SysUserDlg dlg = new SysUserDlg();
				dlg.ShowDialog();
			}
		}
		#endregion

		#region 视图
		private void MAIN_VIEW_Toolbar_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			// The menu check mark is kept equal to the toolbar's visibility after each toggle.
			c1ToolBar.Visible = ! c1ToolBar.Visible;
			MAIN_VIEW_Toolbar.Checked = c1ToolBar.Visible;
		}
		
		private void MAIN_VIEW_StatusBar_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			// Hides the containing panel rather than the status bar itself.
			this.panelStatus.Visible = ! panelStatus.Visible;
			MAIN_VIEW_StatusBar.Checked = panelStatus.Visible;
		}
		#endregion

		private void MAIN_HELP_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			// This handler is attached to the top-level MAIN_HELP command and opens AboutDlg.
			AboutDlg dlg = new AboutDlg();
			dlg.ShowDialog();
		}
	}
}
