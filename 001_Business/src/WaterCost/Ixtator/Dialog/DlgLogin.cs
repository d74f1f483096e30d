/*
 * Runs the startup login dialog. It collects an application user name and password along with SQL
 * Server connection settings, and keeps them all in one shared LoginConfig object. On login,
 * GetConfig copies the controls into that object, InstallFoundation makes sure the GSFoundation
 * database exists on the server, and FoundationConnstr then connects and checks the user. Success
 * saves the configuration and closes the dialog. Any close without a successful login exits the
 * application. The SQL settings panel is shown or hidden by switching the form height between
 * MIN_HEIGHT and MAX_HEIGHT.
 */
#region

using System;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;
using VbLibrary;
using VbLibrary.DataLayer;
using WaterCost.Ixtator.Struct;

#endregion

namespace WaterCost.Ixtator.Dialog
{
    /// <summary>
    /// DlgLogin 的摘要说明。
    /// </summary>
    public class DlgLogin : BaseForm
    {
        internal System.Windows.Forms.Button Button_SqlConfig;
        internal System.Windows.Forms.Button Button_Login;
        internal System.Windows.Forms.Label Label_UserPassW;
        internal System.Windows.Forms.Button Button_Exit;
        internal System.Windows.Forms.GroupBox GroupBox_SqlConfig;
        internal System.Windows.Forms.Button Button_ConfigOk;
        internal System.Windows.Forms.Label Label_ConnUse;
        internal System.Windows.Forms.TextBox TextBox_SqlPassW;
        internal System.Windows.Forms.TextBox TextBox_SqlLoginName;
        internal System.Windows.Forms.Label Label_SqlPassW;
        internal System.Windows.Forms.Label Label_SqlUser;
        internal System.Windows.Forms.ComboBox ComboBox_SqlServer;
        internal System.Windows.Forms.Label Label_SqlServer;
        internal System.Windows.Forms.PictureBox PictureBox1;
        internal System.Windows.Forms.TextBox TextBox_UserPassW;
        internal System.Windows.Forms.Label Label_UserName;
        internal System.Windows.Forms.ComboBox ComboBox_UserName;
        internal System.Windows.Forms.CheckBox CheckBox_AutoLogin;
        internal System.Windows.Forms.Button buttonRefresh;
        /// <summary>
        /// When true, the login skips the check on bit 0 of FoundationConnstr.UserAbility.
        /// </summary>
        private bool m_bIsItemLogin;
        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Shared settings object. GetConfig writes into this instance rather than into a copy, so
        /// every handler sees the latest values from the controls.
        /// </summary>
        private LoginConfig loginCfg = null;
        /// <summary>
        /// Read by DlgLogin_Closed. If it is still false when the form closes, the whole
        /// application exits.
        /// </summary>
        public bool LoginSuccess = false;
        /// <summary>
        /// Only Button_SqlConfig_Click toggles this flag. It records which of the two heights that
        /// button last applied.
        /// </summary>
        private bool IsExpand = false;

        public DlgLogin(LoginConfig cfg, bool isItemLogin)
        {
            //
            // Windows 窗体设计器支持所必需的
            //
            this.InitializeComponent();
            // A null cfg is replaced with a default LoginConfig, so the handlers never have to
            // test the field for null.
            this.loginCfg = cfg;

            if (this.loginCfg == null)
                this.loginCfg = new LoginConfig();

            // Starting at MIN_HEIGHT hides the SQL settings group, which sits below the user
            // fields at y=119.
            this.Height = this.loginCfg.MIN_HEIGHT;

            m_bIsItemLogin = isItemLogin;
            ComboBox_SqlServer.Enabled = true;

            // These handlers are attached here, in addition to the DlgLogin_Load_1 handler that
            // InitializeComponent wires up.
            Load += new EventHandler(DlgLogin_Load);
            Closed += new EventHandler(DlgLogin_Closed);
        }

        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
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

        #region Windows 窗体设计器生成的代码

        /// <summary>
        /// 设计器支持所需的方法 - 不要使用代码编辑器修改
        /// 此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(DlgLogin));
            this.Button_SqlConfig = new System.Windows.Forms.Button();
            this.Button_Login = new System.Windows.Forms.Button();
            this.Label_UserPassW = new System.Windows.Forms.Label();
            this.Button_Exit = new System.Windows.Forms.Button();
            this.GroupBox_SqlConfig = new System.Windows.Forms.GroupBox();
            this.Button_ConfigOk = new System.Windows.Forms.Button();
            this.Label_ConnUse = new System.Windows.Forms.Label();
            this.TextBox_SqlPassW = new System.Windows.Forms.TextBox();
            this.TextBox_SqlLoginName = new System.Windows.Forms.TextBox();
            this.Label_SqlPassW = new System.Windows.Forms.Label();
            this.Label_SqlUser = new System.Windows.Forms.Label();
            this.ComboBox_SqlServer = new System.Windows.Forms.ComboBox();
            this.Label_SqlServer = new System.Windows.Forms.Label();
            this.buttonRefresh = new System.Windows.Forms.Button();
            this.PictureBox1 = new System.Windows.Forms.PictureBox();
            this.TextBox_UserPassW = new System.Windows.Forms.TextBox();
            this.Label_UserName = new System.Windows.Forms.Label();
            this.ComboBox_UserName = new System.Windows.Forms.ComboBox();
            this.CheckBox_AutoLogin = new System.Windows.Forms.CheckBox();
            this.GroupBox_SqlConfig.SuspendLayout();
            this.SuspendLayout();
            // 
            // Button_SqlConfig
            // 
            this.Button_SqlConfig.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.Button_SqlConfig.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Button_SqlConfig.Location = new System.Drawing.Point(339, 73);
            this.Button_SqlConfig.Name = "Button_SqlConfig";
            this.Button_SqlConfig.TabIndex = 32;
            this.Button_SqlConfig.Text = "设置(&C)>>";
            this.Button_SqlConfig.Click += new System.EventHandler(this.Button_SqlConfig_Click);
            // 
            // Button_Login
            // 
            this.Button_Login.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Button_Login.Location = new System.Drawing.Point(338, 13);
            this.Button_Login.Name = "Button_Login";
            this.Button_Login.TabIndex = 30;
            this.Button_Login.Text = "登录(&O)";
            this.Button_Login.Click += new System.EventHandler(this.Button_Login_Click);
            // 
            // Label_UserPassW
            // 
            this.Label_UserPassW.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label_UserPassW.Location = new System.Drawing.Point(70, 49);
            this.Label_UserPassW.Name = "Label_UserPassW";
            this.Label_UserPassW.Size = new System.Drawing.Size(68, 16);
            this.Label_UserPassW.TabIndex = 27;
            this.Label_UserPassW.Text = "口令(&K):";
            this.Label_UserPassW.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Button_Exit
            // 
            this.Button_Exit.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Button_Exit.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Button_Exit.Location = new System.Drawing.Point(338, 41);
            this.Button_Exit.Name = "Button_Exit";
            this.Button_Exit.TabIndex = 31;
            this.Button_Exit.Text = "退出(&E)";
            this.Button_Exit.Click += new System.EventHandler(this.Button_Exit_Click);
            // 
            // GroupBox_SqlConfig
            // 
            this.GroupBox_SqlConfig.Controls.Add(this.Button_ConfigOk);
            this.GroupBox_SqlConfig.Controls.Add(this.Label_ConnUse);
            this.GroupBox_SqlConfig.Controls.Add(this.TextBox_SqlPassW);
            this.GroupBox_SqlConfig.Controls.Add(this.TextBox_SqlLoginName);
            this.GroupBox_SqlConfig.Controls.Add(this.Label_SqlPassW);
            this.GroupBox_SqlConfig.Controls.Add(this.Label_SqlUser);
            this.GroupBox_SqlConfig.Controls.Add(this.ComboBox_SqlServer);
            this.GroupBox_SqlConfig.Controls.Add(this.Label_SqlServer);
            this.GroupBox_SqlConfig.Controls.Add(this.buttonRefresh);
            this.GroupBox_SqlConfig.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.GroupBox_SqlConfig.Location = new System.Drawing.Point(7, 119);
            this.GroupBox_SqlConfig.Name = "GroupBox_SqlConfig";
            this.GroupBox_SqlConfig.Size = new System.Drawing.Size(410, 148);
            this.GroupBox_SqlConfig.TabIndex = 33;
            this.GroupBox_SqlConfig.TabStop = false;
            this.GroupBox_SqlConfig.Text = "SQL SERVER 数据库设置";
            // 
            // Button_ConfigOk
            // 
            this.Button_ConfigOk.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Button_ConfigOk.Location = new System.Drawing.Point(32, 116);
            this.Button_ConfigOk.Name = "Button_ConfigOk";
            this.Button_ConfigOk.Size = new System.Drawing.Size(136, 23);
            this.Button_ConfigOk.TabIndex = 7;
            this.Button_ConfigOk.Text = "测试数据库设置(&T)";
            this.Button_ConfigOk.Click += new System.EventHandler(this.Button_ConfigOk_Click);
            // 
            // Label_ConnUse
            // 
            this.Label_ConnUse.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label_ConnUse.Location = new System.Drawing.Point(32, 57);
            this.Label_ConnUse.Name = "Label_ConnUse";
            this.Label_ConnUse.Size = new System.Drawing.Size(72, 16);
            this.Label_ConnUse.TabIndex = 2;
            this.Label_ConnUse.Text = "连接使用:";
            this.Label_ConnUse.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // TextBox_SqlPassW
            // 
            this.TextBox_SqlPassW.Location = new System.Drawing.Point(196, 87);
            this.TextBox_SqlPassW.Name = "TextBox_SqlPassW";
            this.TextBox_SqlPassW.PasswordChar = '*';
            this.TextBox_SqlPassW.Size = new System.Drawing.Size(180, 21);
            this.TextBox_SqlPassW.TabIndex = 6;
            this.TextBox_SqlPassW.Text = "";
            // 
            // TextBox_SqlLoginName
            // 
            this.TextBox_SqlLoginName.Location = new System.Drawing.Point(196, 55);
            this.TextBox_SqlLoginName.Name = "TextBox_SqlLoginName";
            this.TextBox_SqlLoginName.Size = new System.Drawing.Size(180, 21);
            this.TextBox_SqlLoginName.TabIndex = 4;
            this.TextBox_SqlLoginName.Text = "";
            // 
            // Label_SqlPassW
            // 
            this.Label_SqlPassW.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label_SqlPassW.Location = new System.Drawing.Point(116, 89);
            this.Label_SqlPassW.Name = "Label_SqlPassW";
            this.Label_SqlPassW.Size = new System.Drawing.Size(70, 16);
            this.Label_SqlPassW.TabIndex = 5;
            this.Label_SqlPassW.Text = "口令(&P):";
            this.Label_SqlPassW.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label_SqlUser
            // 
            this.Label_SqlUser.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label_SqlUser.Location = new System.Drawing.Point(116, 57);
            this.Label_SqlUser.Name = "Label_SqlUser";
            this.Label_SqlUser.Size = new System.Drawing.Size(70, 16);
            this.Label_SqlUser.TabIndex = 3;
            this.Label_SqlUser.Text = "登录名(&L):";
            this.Label_SqlUser.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // ComboBox_SqlServer
            // 
            this.ComboBox_SqlServer.Location = new System.Drawing.Point(116, 24);
            this.ComboBox_SqlServer.Name = "ComboBox_SqlServer";
            this.ComboBox_SqlServer.Size = new System.Drawing.Size(188, 20);
            this.ComboBox_SqlServer.TabIndex = 1;
            this.ComboBox_SqlServer.DropDown += new System.EventHandler(this.ComboBox_SqlServer_DropDown);
            this.ComboBox_SqlServer.SelectedIndexChanged += new System.EventHandler(this.ComboBox_SqlServer_SelectedIndexChanged);
            // 
            // Label_SqlServer
            // 
            this.Label_SqlServer.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label_SqlServer.Location = new System.Drawing.Point(32, 26);
            this.Label_SqlServer.Name = "Label_SqlServer";
            this.Label_SqlServer.Size = new System.Drawing.Size(72, 16);
            this.Label_SqlServer.TabIndex = 0;
            this.Label_SqlServer.Text = "服务器(&S):";
            this.Label_SqlServer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // buttonRefresh
            // 
            this.buttonRefresh.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.buttonRefresh.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.buttonRefresh.Location = new System.Drawing.Point(308, 24);
            this.buttonRefresh.Name = "buttonRefresh";
            this.buttonRefresh.Size = new System.Drawing.Size(68, 23);
            this.buttonRefresh.TabIndex = 32;
            this.buttonRefresh.Text = "刷新(&R)";
            this.buttonRefresh.Click += new System.EventHandler(this.buttonRefresh_Click);
            // 
            // PictureBox1
            // 
            this.PictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("PictureBox1.Image")));
            this.PictureBox1.Location = new System.Drawing.Point(18, 17);
            this.PictureBox1.Name = "PictureBox1";
            this.PictureBox1.Size = new System.Drawing.Size(40, 36);
            this.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.PictureBox1.TabIndex = 34;
            this.PictureBox1.TabStop = false;
            // 
            // TextBox_UserPassW
            // 
            this.TextBox_UserPassW.Location = new System.Drawing.Point(146, 49);
            this.TextBox_UserPassW.Name = "TextBox_UserPassW";
            this.TextBox_UserPassW.PasswordChar = '*';
            this.TextBox_UserPassW.Size = new System.Drawing.Size(168, 21);
            this.TextBox_UserPassW.TabIndex = 28;
            this.TextBox_UserPassW.Text = "";
            // 
            // Label_UserName
            // 
            this.Label_UserName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label_UserName.Location = new System.Drawing.Point(70, 21);
            this.Label_UserName.Name = "Label_UserName";
            this.Label_UserName.Size = new System.Drawing.Size(68, 16);
            this.Label_UserName.TabIndex = 25;
            this.Label_UserName.Text = "用户名(&U):";
            this.Label_UserName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // ComboBox_UserName
            // 
            this.ComboBox_UserName.Location = new System.Drawing.Point(146, 17);
            this.ComboBox_UserName.Name = "ComboBox_UserName";
            this.ComboBox_UserName.Size = new System.Drawing.Size(168, 20);
            this.ComboBox_UserName.TabIndex = 26;
            // 
            // CheckBox_AutoLogin
            // 
            this.CheckBox_AutoLogin.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CheckBox_AutoLogin.Location = new System.Drawing.Point(155, 81);
            this.CheckBox_AutoLogin.Name = "CheckBox_AutoLogin";
            this.CheckBox_AutoLogin.Size = new System.Drawing.Size(168, 24);
            this.CheckBox_AutoLogin.TabIndex = 29;
            this.CheckBox_AutoLogin.Text = "保存口令下次自动登录";
            // 
            // DlgLogin
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.BackColor = System.Drawing.Color.WhiteSmoke;
            this.ClientSize = new System.Drawing.Size(424, 270);
            this.Controls.Add(this.Button_SqlConfig);
            this.Controls.Add(this.Button_Login);
            this.Controls.Add(this.Label_UserPassW);
            this.Controls.Add(this.Button_Exit);
            this.Controls.Add(this.GroupBox_SqlConfig);
            this.Controls.Add(this.PictureBox1);
            this.Controls.Add(this.TextBox_UserPassW);
            this.Controls.Add(this.Label_UserName);
            this.Controls.Add(this.ComboBox_UserName);
            this.Controls.Add(this.CheckBox_AutoLogin);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.HelpButton = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DlgLogin";
            this.ShowInTaskbar = false;
            this.Text = "系统登录";
            this.TopMost = true;
            this.Load += new System.EventHandler(this.DlgLogin_Load_1);
            this.GroupBox_SqlConfig.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        /// <summary>
        /// Copies the current control values into loginCfg and returns that same reference.
        /// Assigning the result back to loginCfg therefore changes nothing beyond the copied
        /// fields.
        /// </summary>
        private LoginConfig GetConfig()
        {
            LoginConfig t = this.loginCfg;
            t.m_AutoLogin = this.CheckBox_AutoLogin.Checked;
            t.m_DefaultPass = this.TextBox_UserPassW.Text;
            t.m_DefaultUser = this.ComboBox_UserName.Text;
            t.m_SqlServName = this.ComboBox_SqlServer.Text;
            t.m_SqlServUser = this.TextBox_SqlLoginName.Text;
            t.m_SqlServPass = this.TextBox_SqlPassW.Text;

            return t;
        }

        //设置SQl Server
        private void Button_SqlConfig_Click(object sender, System.EventArgs e)
        {
            // The first click expands the form to MAX_HEIGHT and the next click collapses it to
            // MIN_HEIGHT. The button caption comes from a resource key for each state.
            if (IsExpand == false)
            {
                this.Height = this.loginCfg.MAX_HEIGHT;
                this.Button_SqlConfig.Text = VbLibrary.Resource.Items["TEXT_EXPAND_LOGINDLGSQL2"];
            }
            else
            {
                this.Height = this.loginCfg.MIN_HEIGHT;
                this.Button_SqlConfig.Text = VbLibrary.Resource.Items["TEXT_EXPAND_LOGINDLGSQL1"];
            }

            IsExpand = !IsExpand;
        }

        private void ComboBox_SqlServer_DropDown(object sender, System.EventArgs e)
        {
        }

        //刷新服务器
        private void buttonRefresh_Click(object sender, System.EventArgs e)
        {
            try
            {
                string[] ss = null;

                // The list is cleared before the server query runs, so if GetList throws, the
                // combo stays empty. m_RecentServers is left untouched in that case.
                this.ComboBox_SqlServer.Items.Clear();
                
                this.Cursor = Cursors.WaitCursor;
                ss = SqlServerList.GetList();
                this.loginCfg.m_RecentServers.Clear();
                // If GetList returns null, the foreach throws NullReferenceException. The catch
                // block handles it and the finally block still resets the cursor.
                foreach (string s in ss)
                {
                    this.ComboBox_SqlServer.Items.Add(s);
                    this.loginCfg.m_RecentServers.Add(s);
                }
            }
            catch (System.Exception)
            {
                return;
            }
            finally
            {
                this.Cursor = Cursors.Default;
            }
        }

        //测试数据库设置
        private void Button_ConfigOk_Click(object sender, System.EventArgs e)
        {
            try
            {
                this.Cursor = Cursors.WaitCursor;

                // This local shadows the field but refers to the same object, because GetConfig
                // returns loginCfg itself.
                LoginConfig loginCfg = GetConfig();

                // Tests the connection to the foundation database without logging in an
                // application user.
                switch (FoundationConnstr.Initial(loginCfg.m_SqlServName, loginCfg.m_SqlServUser, loginCfg.m_SqlServPass, "GsFoundation"))
                {
                    case FoundationConnstr.DbConnetError.Success:
                        VbLibrary.Resource.ShowMessage("KEY_OK_LOGINTEST");
                        break;
                    case FoundationConnstr.DbConnetError.JudgeConnectError:
                        VbLibrary.Resource.ShowWarning("KEY_WAR_LOGINTEST");
                        break;
                    case FoundationConnstr.DbConnetError.JudgeSerialError:
                        VbLibrary.Resource.ShowWarning("KEY_WAR_LOGINTEST");
                        break;
                    // A missing foundation database triggers an attach attempt. A successful
                    // attach shows no message, and only a failed attach warns.
                    case FoundationConnstr.DbConnetError.NoFoundation:
                        if (!InstallFoundation(loginCfg))
                        {
                            VbLibrary.Resource.ShowWarning("KEY_WAR_NOFOUNDATION");
                        }
                        break;
                }
            }
            catch (System.Exception)
            {
                VbLibrary.Resource.ShowError("UNKNOW_ERROR");
            }
            finally
            {
                this.Cursor = Cursors.Default;
            }
        }

        //退出
        private void Button_Exit_Click(object sender, System.EventArgs e)
        {
            Application.Exit();
        }

        //登录
        private void Button_Login_Click(object sender, System.EventArgs e)
        {
            try
            {
                this.LoginSuccess = false;

                this.Cursor = Cursors.WaitCursor;

                this.loginCfg = GetConfig();

                // The base database is attached first, so the connection check below finds it. A
                // false return (the server cannot be reached, refuses the SQL login or cannot
                // attach) opens the settings panel without any message, and the finally block
                // still restores the cursor.
                if (!InstallFoundation(this.loginCfg))
                {
                    this.Height = this.loginCfg.MAX_HEIGHT;
                    Button_SqlConfig.Text = VbLibrary.Resource.Items["TEXT_EXPAND_LOGINDLGSQL2"];
                    return;
                }

                // Connects only after InstallFoundation has returned true.
                FoundationConnstr.DbConnetError err = FoundationConnstr.Initial(loginCfg.m_SqlServName, loginCfg.m_SqlServUser, loginCfg.m_SqlServPass
                    , "GsFoundation");
                // Only bit 0 of UserAbility counts here. For example, UserAbility 6 gives 0
                // (rejected for a non-item login) and 5 gives 1.
                int ability = FoundationConnstr.UserAbility & 1;

                // The checks run in a fixed order: first the connection, then the user name and
                // password, then the ability bit. The first one that fails shows its warning and
                // leaves the dialog open for another try.
                if (err != FoundationConnstr.DbConnetError.Success)
                {
                    if (err == FoundationConnstr.DbConnetError.NoFoundation) VbLibrary.Resource.ShowWarning("KEY_WAR_NOFOUNDATION");
                    if (err == FoundationConnstr.DbConnetError.JudgeConnectError) VbLibrary.Resource.ShowWarning("KEY_WAR_LOGIN");
                    if (err == FoundationConnstr.DbConnetError.JudgeSerialError) VbLibrary.Resource.ShowWarning("UNKNOWN_SERIALERR");

                    // A connection error also expands the settings panel so the server values can
                    // be corrected.
                    this.Height = this.loginCfg.MAX_HEIGHT;
                    Button_SqlConfig.Text = VbLibrary.Resource.Items["TEXT_EXPAND_LOGINDLGSQL2"];
                }
                else if (!FoundationConnstr.LoginSql(loginCfg.m_DefaultUser, loginCfg.m_DefaultPass))
                {
                    VbLibrary.Resource.ShowWarning("KEY_WAR_LOGIN");
                }
                else if (!m_bIsItemLogin && ability == 0)
                {
                    VbLibrary.Resource.ShowWarning("ERR_ABILITY_EDITRATION");
                }
                else
                {
                    // Only on full success is the user recorded as recent and the configuration
                    // persisted under the key "LoginConfig".
                    loginCfg.AddRecentUsers(ComboBox_UserName.Text);
                    ConfigManager.Write("LoginConfig", loginCfg);

                    LoginSuccess = true;
                }
            }
            catch (System.Exception)
            {
                // Closing here while LoginSuccess is false makes DlgLogin_Closed exit the
                // application. The warning is shown after that call.
                this.Close();
                VbLibrary.Resource.ShowWarning("UNKNOWN_SERIALERR");
            }
            finally
            {
                this.Cursor = Cursors.Default;
            }

            // Close is called after the finally block, so the cursor is already reset when the
            // form closes.
            if (LoginSuccess)
            {
                Close();
            }
        }

        //关闭窗口
        private void DlgLogin_Closed(object sender, System.EventArgs e)
        {
            // The Exit button, the title-bar close and the exception path all end the application
            // unless a login has succeeded.
            if (this.LoginSuccess == false)
            {
                Application.Exit();
                return;
            }
        }

        //加载窗口
        private void DlgLogin_Load(object sender, System.EventArgs e)
        {
            this.ComboBox_UserName.Items.Clear();
            // Null entries in m_RecentUsers are skipped.
            foreach (string s in loginCfg.m_RecentUsers)
            {
                if (s != null) this.ComboBox_UserName.Items.Add(s);
            }

            this.ComboBox_SqlServer.Text = this.loginCfg.m_SqlServName;
            this.TextBox_SqlLoginName.Text = this.loginCfg.m_SqlServUser;
            this.TextBox_SqlPassW.Text = this.loginCfg.m_SqlServPass;
            // An empty stored SQL password is replaced with 16 spaces, so the masked box shows
            // asterisks. GetConfig reads those spaces back unless the box is edited.
            if ("".Equals(TextBox_SqlPassW.Text)) this.TextBox_SqlPassW.Text = "                ";
            this.ComboBox_UserName.Text = this.loginCfg.m_DefaultUser;
        }

        //加载窗口
        private void DlgLogin_Load_1(object sender, System.EventArgs e)
        {
        }

        //选择SQLServer
        private void ComboBox_SqlServer_SelectedIndexChanged(object sender, System.EventArgs e)
        {
        }

        //安装系统库
        public static bool InstallFoundation(LoginConfig loginCfg)
        {
            string sConn = null;
            // A null or whitespace-only SQL user selects Windows integrated security; any other
            // value uses SQL authentication with the stored password.
            if (loginCfg.m_SqlServUser == null || loginCfg.m_SqlServUser.Trim().Length == 0)
                sConn = string.Format("Server={0}; Database={1}; Integrated Security=SSPI; Pooling=false",
                    loginCfg.m_SqlServName, "master");
            else
                sConn = string.Format("Server={0}; Database={1}; User Id={2}; Password={3}; Pooling=false",
                    loginCfg.m_SqlServName, "master", loginCfg.m_SqlServUser, loginCfg.m_SqlServPass);
            // Connects to master with pooling off, so Close in the finally block really closes the
            // physical connection.
            SqlConnection ConnectDb = new SqlConnection(sConn);
            try
            {
                // A failure to reach the server is returned as false, as a failed attach is.
                ConnectDb.Open();
                // ExecuteScalar returns the first column of the first row, or null when no
                // database of that name exists.
                string sSQL = "select * from master..sysdatabases where name='GSFoundation'";
                object obj = SqlHelper.ExecuteScalar(ConnectDb, CommandType.Text, sSQL);
                if (obj == null)
                {
                    string sFilename, sFilename1;
                    // The data and log files are expected in a DataBase folder beside the
                    // executable.
                    sFilename = Application.StartupPath + "\\DataBase\\Gsfoundation.mdf";
                    sFilename1 = Application.StartupPath + "\\DataBase\\Gsfoundation.ldf";
                    // Single quotes in the paths are doubled to form a T-SQL string literal; for
                    // example, C:\a'b becomes C:\a''b.
                    sSQL = "EXEC sp_attach_db @dbname = 'GSFoundation', @filename1 ='" + sFilename.Replace("'", "''") + "'" + ",@filename2 ='" + sFilename1.Replace("'", "''") + "'";
                    SqlHelper.ExecuteScalar(ConnectDb, CommandType.Text, sSQL);
                }
                // Returns true both when the database already exists and when the attach has just
                // succeeded.
                return true;
            }
            catch (System.Exception)
            {
                return false;
            }
            finally
            {
                ConnectDb.Close();
            }
        }
    }
}
