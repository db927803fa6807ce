/*
 * Shows a login dialog that collects SQL Server connection settings and an application user name
 * and password. It then connects to the "SDFoundation" database through FoundationConnstr, logs
 * the user in and checks their ability bit. On success it saves the LoginConfig through
 * ConfigManager, runs mm and closes. loginCfg is the shared state: Load fills the controls from
 * it, and GetConfig writes the controls back into it. The Closed handler ends the whole
 * application unless LoginSuccess was set, so cancelling or closing the dialog quits the program.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using VbLibrary;
using VbLibrary.DataLayer;
using VbLibrary.Define;
using ZalbeRex;
using ZalbeRex.Struct;
namespace ZalbeRex.Dialog
{
	public class DlgLogin : BaseForm
	{
		internal Button Button_SqlConfig;
		internal Button Button_Login;
		internal Label Label_UserPassW;
		internal Button Button_Exit;
		internal GroupBox GroupBox_SqlConfig;
		internal Button Button_ConfigOk;
		internal TextBox TextBox_SqlPassW;
		internal TextBox TextBox_SqlLoginName;
		internal Label Label_SqlPassW;
		internal Label Label_SqlUser;
		internal ComboBox ComboBox_SqlServer;
		internal Label Label_SqlServer;

		private System.ComponentModel.Container components = null;
		internal PictureBox PictureBox1;
        internal TextBox TextBox_UserPassW;
        internal Label Label_UserName;
        internal ComboBox ComboBox_UserName;
        internal CheckBox CheckBox_AutoLogin;
        /// <summary>
        /// When true, Button_Login_Click skips the edit-ability check on the user's ability bit.
        /// </summary>
        private bool m_bIsItemLogin;

        internal Button buttonRefresh;
        internal Label Label2;
        internal Label Label3;
        internal GroupBox GroupBox_SoftType;
        internal Button BtnTestNetRockey;
        internal RadioButton RbtnNet;
        internal RadioButton RbtnS;
        private CheckBox ckb2005;
        /// <summary>
        /// Never null after construction. Load reads it, and GetConfig, the refresh button and the
        /// login path write it.
        /// </summary>
        private LoginConfig loginCfg = null;
        private bool _IsFoundation = false;
        /// <summary>
        /// Set only after every login step has passed. DlgLogin_Closed reads it to decide whether
        /// to exit the application.
        /// </summary>
        public bool LoginSuccess = false;

        /// <summary>
        /// A null cfg is replaced with a new LoginConfig, so the rest of the class can dereference
        /// loginCfg without null checks.
        /// </summary>
        public DlgLogin(LoginConfig cfg, bool isItemLogin, bool IsFoundation)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            _IsFoundation = IsFoundation;
            loginCfg = cfg;
            if (loginCfg ==  null) loginCfg = new ZalbeRex.Struct.LoginConfig();
            m_bIsItemLogin = isItemLogin;

            // Attached after InitializeComponent, so Load raises the designer's empty
            // DlgLogin_Load_1 and then this handler.
            this.Load += new System.EventHandler(this.DlgLogin_Load);
            // Any close without a successful login, including the Exit button and the title-bar
            // close, ends the application through this handler.
            this.Closed += new EventHandler(DlgLogin_Closed);
        }

        /// <summary>
        /// Clean up any resources being used.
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

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(DlgLogin));
            this.Button_SqlConfig = new System.Windows.Forms.Button();
            this.Button_Login = new System.Windows.Forms.Button();
            this.Label_UserPassW = new System.Windows.Forms.Label();
            this.Button_Exit = new System.Windows.Forms.Button();
            this.GroupBox_SqlConfig = new System.Windows.Forms.GroupBox();
            this.ckb2005 = new System.Windows.Forms.CheckBox();
            this.Button_ConfigOk = new System.Windows.Forms.Button();
            this.TextBox_SqlPassW = new System.Windows.Forms.TextBox();
            this.TextBox_SqlLoginName = new System.Windows.Forms.TextBox();
            this.Label_SqlPassW = new System.Windows.Forms.Label();
            this.Label_SqlUser = new System.Windows.Forms.Label();
            this.ComboBox_SqlServer = new System.Windows.Forms.ComboBox();
            this.Label_SqlServer = new System.Windows.Forms.Label();
            this.buttonRefresh = new System.Windows.Forms.Button();
            this.Label3 = new System.Windows.Forms.Label();
            this.Label2 = new System.Windows.Forms.Label();
            this.PictureBox1 = new System.Windows.Forms.PictureBox();
            this.TextBox_UserPassW = new System.Windows.Forms.TextBox();
            this.Label_UserName = new System.Windows.Forms.Label();
            this.ComboBox_UserName = new System.Windows.Forms.ComboBox();
            this.CheckBox_AutoLogin = new System.Windows.Forms.CheckBox();
            this.GroupBox_SoftType = new System.Windows.Forms.GroupBox();
            this.BtnTestNetRockey = new System.Windows.Forms.Button();
            this.RbtnNet = new System.Windows.Forms.RadioButton();
            this.RbtnS = new System.Windows.Forms.RadioButton();
            this.GroupBox_SqlConfig.SuspendLayout();
            this.GroupBox_SoftType.SuspendLayout();
            this.SuspendLayout();
            // 
            // Button_SqlConfig
            // 
            this.Button_SqlConfig.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.Button_SqlConfig.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.Button_SqlConfig.Location = new System.Drawing.Point(424, 128);
            this.Button_SqlConfig.Name = "Button_SqlConfig";
            this.Button_SqlConfig.Size = new System.Drawing.Size(80, 23);
            this.Button_SqlConfig.TabIndex = 32;
            this.Button_SqlConfig.Text = "设置(&C)>>";
            this.Button_SqlConfig.Visible = false;
            this.Button_SqlConfig.Click += new System.EventHandler(this.Button_SqlConfig_Click);
            // 
            // Button_Login
            // 
            this.Button_Login.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.Button_Login.Location = new System.Drawing.Point(384, 16);
            this.Button_Login.Name = "Button_Login";
            this.Button_Login.Size = new System.Drawing.Size(120, 23);
            this.Button_Login.TabIndex = 30;
            this.Button_Login.Text = "登录(&O)";
            this.Button_Login.Click += new System.EventHandler(this.Button_Login_Click);
            // 
            // Label_UserPassW
            // 
            this.Label_UserPassW.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.Label_UserPassW.Location = new System.Drawing.Point(70, 49);
            this.Label_UserPassW.Name = "Label_UserPassW";
            this.Label_UserPassW.Size = new System.Drawing.Size(68, 16);
            this.Label_UserPassW.TabIndex = 27;
            this.Label_UserPassW.Text = "口令(&K):";
            this.Label_UserPassW.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // Button_Exit
            // 
            this.Button_Exit.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Button_Exit.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.Button_Exit.Location = new System.Drawing.Point(384, 48);
            this.Button_Exit.Name = "Button_Exit";
            this.Button_Exit.Size = new System.Drawing.Size(120, 23);
            this.Button_Exit.TabIndex = 31;
            this.Button_Exit.Text = "退出(&E)";
            this.Button_Exit.Click += new System.EventHandler(this.Button_Exit_Click);
            // 
            // GroupBox_SqlConfig
            // 
            this.GroupBox_SqlConfig.Controls.Add(this.ckb2005);
            this.GroupBox_SqlConfig.Controls.Add(this.Button_ConfigOk);
            this.GroupBox_SqlConfig.Controls.Add(this.TextBox_SqlPassW);
            this.GroupBox_SqlConfig.Controls.Add(this.TextBox_SqlLoginName);
            this.GroupBox_SqlConfig.Controls.Add(this.Label_SqlPassW);
            this.GroupBox_SqlConfig.Controls.Add(this.Label_SqlUser);
            this.GroupBox_SqlConfig.Controls.Add(this.ComboBox_SqlServer);
            this.GroupBox_SqlConfig.Controls.Add(this.Label_SqlServer);
            this.GroupBox_SqlConfig.Controls.Add(this.buttonRefresh);
            this.GroupBox_SqlConfig.Controls.Add(this.Label3);
            this.GroupBox_SqlConfig.Controls.Add(this.Label2);
            this.GroupBox_SqlConfig.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.GroupBox_SqlConfig.Location = new System.Drawing.Point(7, 184);
            this.GroupBox_SqlConfig.Name = "GroupBox_SqlConfig";
            this.GroupBox_SqlConfig.Size = new System.Drawing.Size(497, 177);
            this.GroupBox_SqlConfig.TabIndex = 33;
            this.GroupBox_SqlConfig.TabStop = false;
            this.GroupBox_SqlConfig.Text = "数据库访问设置";
            // 
            // ckb2005
            // 
            this.ckb2005.Checked = true;
            this.ckb2005.CheckState = System.Windows.Forms.CheckState.Checked;
            this.ckb2005.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.ckb2005.Location = new System.Drawing.Point(320, 24);
            this.ckb2005.Name = "ckb2005";
            this.ckb2005.Size = new System.Drawing.Size(80, 24);
            this.ckb2005.TabIndex = 37;
            this.ckb2005.Text = "版本切换";
            // 
            // Button_ConfigOk
            // 
            this.Button_ConfigOk.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.Button_ConfigOk.Location = new System.Drawing.Point(368, 51);
            this.Button_ConfigOk.Name = "Button_ConfigOk";
            this.Button_ConfigOk.Size = new System.Drawing.Size(120, 23);
            this.Button_ConfigOk.TabIndex = 7;
            this.Button_ConfigOk.Text = "测试数据库设置(&T)";
            this.Button_ConfigOk.Click += new System.EventHandler(this.Button_ConfigOk_Click);
            // 
            // TextBox_SqlPassW
            // 
            this.TextBox_SqlPassW.Location = new System.Drawing.Point(120, 87);
            this.TextBox_SqlPassW.Name = "TextBox_SqlPassW";
            this.TextBox_SqlPassW.Size = new System.Drawing.Size(184, 21);
            this.TextBox_SqlPassW.TabIndex = 6;
            this.TextBox_SqlPassW.Text = "";
            // 
            // TextBox_SqlLoginName
            // 
            this.TextBox_SqlLoginName.Location = new System.Drawing.Point(120, 55);
            this.TextBox_SqlLoginName.Name = "TextBox_SqlLoginName";
            this.TextBox_SqlLoginName.Size = new System.Drawing.Size(184, 21);
            this.TextBox_SqlLoginName.TabIndex = 4;
            this.TextBox_SqlLoginName.Text = "";
            // 
            // Label_SqlPassW
            // 
            this.Label_SqlPassW.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.Label_SqlPassW.Location = new System.Drawing.Point(32, 89);
            this.Label_SqlPassW.Name = "Label_SqlPassW";
            this.Label_SqlPassW.Size = new System.Drawing.Size(80, 16);
            this.Label_SqlPassW.TabIndex = 5;
            this.Label_SqlPassW.Text = "登录口令(&P):";
            this.Label_SqlPassW.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // Label_SqlUser
            // 
            this.Label_SqlUser.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.Label_SqlUser.Location = new System.Drawing.Point(32, 57);
            this.Label_SqlUser.Name = "Label_SqlUser";
            this.Label_SqlUser.Size = new System.Drawing.Size(70, 16);
            this.Label_SqlUser.TabIndex = 3;
            this.Label_SqlUser.Text = "登录名(&L):";
            this.Label_SqlUser.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // ComboBox_SqlServer
            // 
            this.ComboBox_SqlServer.Location = new System.Drawing.Point(120, 24);
            this.ComboBox_SqlServer.Name = "ComboBox_SqlServer";
            this.ComboBox_SqlServer.Size = new System.Drawing.Size(184, 20);
            this.ComboBox_SqlServer.TabIndex = 1;
            this.ComboBox_SqlServer.DropDown += new System.EventHandler(this.ComboBox_SqlServer_DropDown);
            this.ComboBox_SqlServer.SelectedIndexChanged += new System.EventHandler(this.ComboBox_SqlServer_SelectedIndexChanged);
            // 
            // Label_SqlServer
            // 
            this.Label_SqlServer.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.Label_SqlServer.Location = new System.Drawing.Point(32, 26);
            this.Label_SqlServer.Name = "Label_SqlServer";
            this.Label_SqlServer.Size = new System.Drawing.Size(72, 16);
            this.Label_SqlServer.TabIndex = 0;
            this.Label_SqlServer.Text = "服务器(&S):";
            this.Label_SqlServer.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // buttonRefresh
            // 
            this.buttonRefresh.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.buttonRefresh.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.buttonRefresh.Location = new System.Drawing.Point(408, 21);
            this.buttonRefresh.Name = "buttonRefresh";
            this.buttonRefresh.Size = new System.Drawing.Size(80, 23);
            this.buttonRefresh.TabIndex = 32;
            this.buttonRefresh.Text = "刷新(&R)";
            this.buttonRefresh.Click += new System.EventHandler(this.buttonRefresh_Click);
            // 
            // Label3
            // 
            this.Label3.BackColor = System.Drawing.Color.Transparent;
            this.Label3.Location = new System.Drawing.Point(88, 152);
            this.Label3.Name = "Label3";
            this.Label3.Size = new System.Drawing.Size(332, 16);
            this.Label3.TabIndex = 35;
            this.Label3.Text = "访问其它机器登录名与登录口令一般分别设置为sa、talrelia";
            this.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // Label2
            // 
            this.Label2.BackColor = System.Drawing.Color.Transparent;
            this.Label2.Location = new System.Drawing.Point(72, 128);
            this.Label2.Name = "Label2";
            this.Label2.Size = new System.Drawing.Size(248, 16);
            this.Label2.TabIndex = 36;
            this.Label2.Text = "注:访问本机可不输入登录名与登录口令";
            this.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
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
            this.TextBox_UserPassW.Size = new System.Drawing.Size(214, 21);
            this.TextBox_UserPassW.TabIndex = 28;
            this.TextBox_UserPassW.Text = "";
            // 
            // Label_UserName
            // 
            this.Label_UserName.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.Label_UserName.Location = new System.Drawing.Point(70, 21);
            this.Label_UserName.Name = "Label_UserName";
            this.Label_UserName.Size = new System.Drawing.Size(68, 16);
            this.Label_UserName.TabIndex = 25;
            this.Label_UserName.Text = "用户名(&U):";
            this.Label_UserName.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // ComboBox_UserName
            // 
            this.ComboBox_UserName.Location = new System.Drawing.Point(146, 17);
            this.ComboBox_UserName.Name = "ComboBox_UserName";
            this.ComboBox_UserName.Size = new System.Drawing.Size(214, 20);
            this.ComboBox_UserName.TabIndex = 26;
            // 
            // CheckBox_AutoLogin
            // 
            this.CheckBox_AutoLogin.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.CheckBox_AutoLogin.Location = new System.Drawing.Point(176, 80);
            this.CheckBox_AutoLogin.Name = "CheckBox_AutoLogin";
            this.CheckBox_AutoLogin.Size = new System.Drawing.Size(144, 24);
            this.CheckBox_AutoLogin.TabIndex = 29;
            this.CheckBox_AutoLogin.Text = "保存口令下次自动登录";
            // 
            // GroupBox_SoftType
            // 
            this.GroupBox_SoftType.Controls.Add(this.BtnTestNetRockey);
            this.GroupBox_SoftType.Controls.Add(this.RbtnNet);
            this.GroupBox_SoftType.Controls.Add(this.RbtnS);
            this.GroupBox_SoftType.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.GroupBox_SoftType.Location = new System.Drawing.Point(8, 112);
            this.GroupBox_SoftType.Name = "GroupBox_SoftType";
            this.GroupBox_SoftType.Size = new System.Drawing.Size(496, 56);
            this.GroupBox_SoftType.TabIndex = 35;
            this.GroupBox_SoftType.TabStop = false;
            // 
            // BtnTestNetRockey
            // 
            this.BtnTestNetRockey.Enabled = false;
            this.BtnTestNetRockey.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.BtnTestNetRockey.Location = new System.Drawing.Point(264, 20);
            this.BtnTestNetRockey.Name = "BtnTestNetRockey";
            this.BtnTestNetRockey.Size = new System.Drawing.Size(192, 24);
            this.BtnTestNetRockey.TabIndex = 19;
            this.BtnTestNetRockey.Text = "设置网络锁服务器IP地址";
            this.BtnTestNetRockey.Click += new System.EventHandler(this.BtnTestNetRockey_Click);
            // 
            // RbtnNet
            // 
            this.RbtnNet.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.RbtnNet.Location = new System.Drawing.Point(144, 23);
            this.RbtnNet.Name = "RbtnNet";
            this.RbtnNet.Size = new System.Drawing.Size(76, 24);
            this.RbtnNet.TabIndex = 18;
            this.RbtnNet.Text = "网络版";
            // 
            // RbtnS
            // 
            this.RbtnS.Checked = true;
            this.RbtnS.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.RbtnS.Location = new System.Drawing.Point(56, 23);
            this.RbtnS.Name = "RbtnS";
            this.RbtnS.Size = new System.Drawing.Size(76, 24);
            this.RbtnS.TabIndex = 17;
            this.RbtnS.TabStop = true;
            this.RbtnS.Text = "单机版";
            // 
            // DlgLogin
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.BackColor = System.Drawing.Color.WhiteSmoke;
            this.ClientSize = new System.Drawing.Size(514, 368);
            this.Controls.Add(this.GroupBox_SoftType);
            this.Controls.Add(this.Button_Login);
            this.Controls.Add(this.Label_UserPassW);
            this.Controls.Add(this.Button_Exit);
            this.Controls.Add(this.GroupBox_SqlConfig);
            this.Controls.Add(this.PictureBox1);
            this.Controls.Add(this.TextBox_UserPassW);
            this.Controls.Add(this.Label_UserName);
            this.Controls.Add(this.ComboBox_UserName);
            this.Controls.Add(this.Button_SqlConfig);
            this.Controls.Add(this.CheckBox_AutoLogin);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.HelpButton = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DlgLogin";
            this.ShowInTaskbar = false;
            this.Text = "系统登录(软件版本:201606)";
            this.TopMost = true;
            this.Load += new System.EventHandler(this.DlgLogin_Load_1);
            this.GroupBox_SqlConfig.ResumeLayout(false);
            this.GroupBox_SoftType.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Copies the current control values into loginCfg and returns it. Login, connection
        /// testing and saving all see the same settings. The typed user password is stored whatever
        /// the auto-login box says.
        /// </summary>
        private LoginConfig GetConfig()
        {
            LoginConfig loginConfig = loginCfg;

            loginConfig.m_AutoLogin = CheckBox_AutoLogin.Checked;
            loginConfig.m_DefaultPass = this.TextBox_UserPassW.Text;
            loginConfig.m_DefaultUser = this.ComboBox_UserName.Text;
            loginConfig.m_SqlServName = this.ComboBox_SqlServer.Text;
            loginConfig.m_SqlServUser = this.TextBox_SqlLoginName.Text;
            loginConfig.m_SqlServPass = this.TextBox_SqlPassW.Text;

            return loginConfig;
        }

        private bool IsExpand = false;
        private void Button_SqlConfig_Click(object sender, System.EventArgs e)
        {
            // When collapsed, grows the form to loginCfg.MAX_HEIGHT so the SQL settings group
            // placed at y=184 becomes visible.
            if (!IsExpand)
            {
                this.Height = loginCfg.MAX_HEIGHT;
                this.Button_SqlConfig.Text = Resource.Items["TEXT_EXPAND_LOGINDLGSQL2"];
            }
            else
                this.Button_SqlConfig.Text = Resource.Items["TEXT_EXPAND_LOGINDLGSQL1"];
            IsExpand = !IsExpand;
        }

        private void ComboBox_SqlServer_DropDown(object sender, System.EventArgs e)
        {
           
        }

		/// <summary>
		/// Fills the server dropdown and loginCfg.m_RecentServers from SqlServerList.GetList. Any
		/// exception quietly ends the refresh, and the finally block restores the cursor even on
		/// that early return.
		/// </summary>
		private void buttonRefresh_Click(object sender, System.EventArgs e)
		{
			try
			{	
				string [] ArrServerName = null;
			
				this.ComboBox_SqlServer.Items.Clear();
				this.Cursor = Cursors.WaitCursor;

                ArrServerName = SqlServerList.GetList();

                // Cleared just before the loop, so after a successful refresh the saved
                // recent-server list matches the dropdown item for item.
                loginCfg.m_RecentServers.Clear();
                foreach (string s in ArrServerName)
                {
                    this.ComboBox_SqlServer.Items.Add(s);
                    loginCfg.m_RecentServers.Add(s);
                }
			}
			catch(Exception)
			{
				return;
			}
			finally
			{
				this.Cursor = Cursors.Default;
			}
		}
		/// <summary>
		/// Only tests the SQL connection. The user is not logged in and nothing is saved, but
		/// GetConfig still writes the current field values into loginCfg.
		/// </summary>
		private void Button_ConfigOk_Click(object sender, System.EventArgs e)
		{
			try
			{
				this.Cursor = Cursors.WaitCursor;

				LoginConfig loginConfig = GetConfig();
				
				switch (FoundationConnstr.Initial(loginConfig.m_SqlServName,loginConfig.m_SqlServUser,
								loginConfig.m_SqlServPass,"SDFoundation"))
				{
				case VbLibrary.DataLayer.FoundationConnstr.DbConnetError.None:
					Resource.ShowMessage("KEY_OK_LOGINTEST");
					break;
				case VbLibrary.DataLayer.FoundationConnstr.DbConnetError.Error:
					Resource.ShowWarning("KEY_WAR_LOGINTEST");
					break;
				// ErrorPlat gets the same warning as Error here, unlike the login path, which
				// shows a different message for it.
				case VbLibrary.DataLayer.FoundationConnstr.DbConnetError.ErrorPlat:
					Resource.ShowWarning("KEY_WAR_LOGINTEST");
					break;
				case VbLibrary.DataLayer.FoundationConnstr.DbConnetError.NoFoundation:
					Resource.ShowWarning("KEY_WAR_NOFOUNDATION");
					break;
				default:
					break;
				}

				return;
			}
			catch
			{
				Resource.ShowError("UNKNOW_ERROR");
				return;
			}
			finally
			{
				this.Cursor = Cursors.Default;
			}
		}

        private void Button_Exit_Click(object sender, EventArgs e)
        {
            // The button also has DialogResult.Cancel set, but this call ends the application
            // directly.
            Application.Exit();
        }
        /// <summary>
        /// Runs the steps in order: connect, log the user in, check ability, save the config, run
        /// mm, then close. Any failed step shows a warning and returns with LoginSuccess false,
        /// leaving the dialog open.
        /// </summary>
        private void Button_Login_Click(object sender, System.EventArgs e)
        {
            try
            {
                LoginSuccess = false;
                this.Cursor = Cursors.WaitCursor;
                this.loginCfg = GetConfig();

                //平台连接--初始化连接平台数据库;
                FoundationConnstr.DbConnetError connectError = FoundationConnstr.Initial(loginCfg.m_SqlServName, loginCfg.m_SqlServUser, loginCfg.m_SqlServPass, "SDFoundation");
                
                int nAbility = 0;
                // Keeps only the lowest bit of UserAbility. It is read right after Initial and
                // before LoginSql. For example, 5 (binary 101) gives 1 and 4 gives 0.
                nAbility = FoundationConnstr.UserAbility & 1;
                if (connectError != FoundationConnstr.DbConnetError.None)
                {
                    if (connectError == FoundationConnstr.DbConnetError.NoFoundation)
                        Resource.ShowWarning("KEY_WAR_NOFOUNDATION");
                    if (connectError == FoundationConnstr.DbConnetError.Error)
                        Resource.ShowWarning("KEY_WAR_LOGIN");
                    if (connectError == FoundationConnstr.DbConnetError.ErrorPlat)
                        Resource.ShowWarning("UNKNOWN_SERIALERR");
                    // After a connection failure, expands the dialog and sets the toggle text so
                    // the user can correct the SQL settings.
                    this.Height = loginCfg.MAX_HEIGHT;
                    this.Button_SqlConfig.Text = Resource.Items["TEXT_EXPAND_LOGINDLGSQL2"];
                    return;
                }

                //登录基础库;
                if (!FoundationConnstr.LoginSql(loginCfg.m_DefaultUser, loginCfg.m_DefaultPass))
                {
                    Resource.ShowWarning("KEY_WAR_LOGIN");
                    return;
                }

                //检查用户权限,非项目程序登录时用户须有编辑权限;
                if (!m_bIsItemLogin && nAbility == 0)
                {
                    // Only non-item logins reach this check, and only when the lowest ability bit
                    // is 0.
                    Resource.ShowWarning("ERR_ABILITY_EDITRATION");
                    return;
                }

                // The single-user or network choice is applied globally to FoundationConnstr and
                // is also saved in the config.
                FoundationConnstr.IsS = RbtnS.Checked;
                loginCfg.m_SoftS = RbtnS.Checked;
                //记录用户登录信息,此处记录目的是为了,下次可以选择;
                loginCfg.AddRecentUsers(this.ComboBox_UserName.Text);
                // The config is written after AddRecentUsers, so the saved file contains the new
                // recent user and the values from GetConfig.
                ConfigManager.Write("LoginConfig", loginCfg);
                LoginSuccess = true;
                // Called after LoginSuccess is set. mm may call Application.Exit.
                mm("");
            }
            catch
            {
                // Close raises DlgLogin_Closed. That handler exits the application if the
                // exception came before LoginSuccess was set.
                this.Close();
                Resource.ShowWarning("UNKNOWN_SERIALERR");
            }
            finally
            {
                this.Cursor = Cursors.Default;
            }
            // Runs outside the try block, so exceptions from this database step or from the final
            // Close are not caught here.
            if (LoginSuccess)
            {
                DBUtility.TalreliaMasterDetailInsertfromSysDatabase();
                this.Close();
            }
        }

        private void DlgLogin_Closed(object sender, EventArgs e)
        {
            if (!LoginSuccess)
                Application.Exit();
        }
        private void DlgLogin_Load(object sender, System.EventArgs e)
        {
            // Null entries in the saved recent-user list are skipped.
            this.ComboBox_UserName.Items.Clear();
            foreach (string str in loginCfg.m_RecentUsers)
            {
                if (str != null)
                    this.ComboBox_UserName.Items.Add(str);
            }
            #region 检查是否安装正确的SQLSERVER
            // These two flags come from registry version strings and decide whether the local
            // server name gets the "\sqlkiyun" instance suffix.
            bool isCheck2008 = false;
            bool isCheck2000 = false;
            string sqlT = ""; 
            string sqlS = ""; 
           
            // Both strings start empty, so a value ReadReg does not fill in counts as absent in
            // the length checks below.
            DBUtility.ReadReg("SOFTWARE\\Microsoft\\Microsoft SQL Server Native Client 10.0\\CurrentVersion", "Version", ref sqlT);

            DBUtility.ReadReg("SOFTWARE\\Microsoft\\MSSQLServer\\MSSQLServer\\CurrentVersion", "CurrentVersion", ref sqlS);
            // For example, "10.0.1600" has more than two characters and starts with "10", which
            // sets isCheck2008.
            if (sqlT.Length > 2)
            {
                if (sqlT.StartsWith("10"))
                   isCheck2008 = true;
            }
            if (sqlS.Length > 1)
            {

                // Version strings starting with "8" or "9", such as "8.00.194", set isCheck2000.
                if ((sqlS.StartsWith("8") || sqlS.StartsWith("9")))
                    isCheck2000 = true;
            }
            #endregion
            #region 往下的Text框内线添加  "(LOCAL)\\sqlkiyun"
            string sqlSer = loginCfg.m_SqlServName;
             // A saved name counts as local when it is empty, null, "本机", "(LOCAL)" or "LOCALHOST"
             // in any case, or "." Other names are used unchanged.
             if (loginCfg.m_SqlServName == "" || loginCfg.m_SqlServName == null || loginCfg.m_SqlServName.Equals("本机") ||
              loginCfg.m_SqlServName.ToUpper() == "(LOCAL)" || loginCfg.m_SqlServName.ToUpper() == "LOCALHOST" ||  loginCfg.m_SqlServName == ".")
             {
                 // When both flags are set, the local name is kept exactly as saved.
                 if (isCheck2008 && isCheck2000 == true)
                 { 
                 }
                 else

                 {
                     // A local name becomes "(LOCAL)\sqlkiyun", and the suffix is then removed
                     // when no version-10 client was found. For example, an empty name with only
                     // an "8.x" server gives "(LOCAL)".
                     if (loginCfg.m_SqlServName == "" || loginCfg.m_SqlServName == null || loginCfg.m_SqlServName.Equals("本机") ||
                    loginCfg.m_SqlServName.ToUpper() == "(LOCAL)" || loginCfg.m_SqlServName.ToUpper() == "LOCALHOST" ||  loginCfg.m_SqlServName == ".")
                         sqlSer = "(LOCAL)\\sqlkiyun";

                     if (sqlSer.EndsWith("sqlkiyun"))
                     {
                         if (!isCheck2008)
                         {
                             sqlSer = sqlSer.Replace("\\sqlkiyun", "");
                         }

                     }
                     else
                     {
                         if (isCheck2008)
                         {
                             sqlSer = sqlSer + "\\sqlkiyun";
                         }
                     }
                 }
             }
            #endregion

             // The checkbox mirrors the suffix. Its CheckedChanged handler is attached only at the
             // end of Load, so setting it here leaves the text unchanged.
             if (sqlSer.EndsWith("sqlkiyun"))
                 this.ckb2005.Checked = true;
             else
                 this.ckb2005.Checked = false;

            //-added on 2016.5.17
            BtnTestNetRockey.Enabled = !loginCfg.m_SoftS;
            // Single-user mode branches on ADLL.N. When it returns false, the server field and
            // refresh button are locked and RockeType is set to 1; otherwise RockeType is 3.
            // Network mode sets 2.
            if (loginCfg.m_SoftS == true)
            {
                if (ADLL.N("",true) == false)
                {
                    this.ComboBox_SqlServer.Text = sqlSer;
                    this.ComboBox_SqlServer.Enabled = false;
                    this.TextBox_SqlLoginName.Text = loginCfg.m_SqlServUser;
                    this.TextBox_SqlPassW.Text = loginCfg.m_SqlServPass;
                    ConstString.RockeType = 1;
                    this.buttonRefresh.Enabled = false;
                }
                else
                {
                    this.ComboBox_SqlServer.Text = sqlSer;
                    this.TextBox_SqlLoginName.Text = loginCfg.m_SqlServUser;
                    this.TextBox_SqlPassW.Text = loginCfg.m_SqlServPass;
                    ConstString.RockeType = 3;
                }

            }
            else
            {
                this.ComboBox_SqlServer.Text = sqlSer;
                this.TextBox_SqlLoginName.Text = loginCfg.m_SqlServUser;
                this.TextBox_SqlPassW.Text = loginCfg.m_SqlServPass;
                ConstString.RockeType = 2;
            }
            //--added end
          
            this.ComboBox_UserName.Text = loginCfg.m_DefaultUser;
            // Radio and checkbox handlers are attached after the initial values are set, so
            // loading does not run RbtnS_CheckedChanged or ckb2005_CheckedChanged.
            RbtnNet.Checked = !loginCfg.m_SoftS;
            RbtnS.CheckedChanged += new EventHandler(RbtnS_CheckedChanged);
            RbtnNet.CheckedChanged += new EventHandler(RbtnS_CheckedChanged);
            ckb2005.CheckedChanged += new EventHandler(ckb2005_CheckedChanged);
        }

        private void DlgLogin_Load_1(object sender, System.EventArgs e)
        {

        }

        private void ComboBox_SqlServer_SelectedIndexChanged(object sender, System.EventArgs e)
        {

        }

        #region new 检查验证
        /// <summary>
        /// Passes the ADLL values to ConstString.CheckNetInfo and then acts on ConstString.WState,
        /// ResultB and WTime. Only WState 2 with ResultB true leads to a message.
        /// </summary>
        private void mm(string EditUnit)
        {
            int s = -1;
            s = 1002;

            uint vUserBuildId = ADLL.H();
            int vSerialId = ADLL.U();
            string str2 = "";
            int vSerialSoftVersion = ADLL.G(str2);
            int vUserSoftVersion = vSerialSoftVersion;  //应该传入本程序的;
            int vWTime = 180;
            string strResult = "";
            VbLibrary.Define.ConstString.CheckNetInfo(vUserBuildId, vSerialId, s, vUserSoftVersion, ref strResult, ref vWTime, vSerialSoftVersion, 0, EditUnit);
            // WState 0 and 1 both return without any message.
            if (VbLibrary.Define.ConstString.WState == 0)
            {
                return;
            }
            if (VbLibrary.Define.ConstString.WState == 1)
            {
                return;
            }
            if (VbLibrary.Define.ConstString.WState == 2)
            {
                if (VbLibrary.Define.ConstString.ResultB)
                {
                    // The result is based on WTime minus 120. For example, 120 shows the message
                    // and exits, 125 warns that 5 uses remain, and 200 shows nothing.
                    if (VbLibrary.Define.ConstString.WTime - 120 <= 0)
                    {
                        System.Windows.Forms.MessageBox.Show(
                         "尊敬的客户,您当前使用软件(软件ID:" + vSerialId + "-" + vUserBuildId + ")未通过正版验证,不能继续使用,请与客服中心联系解决(010-00000000)!",
                         "未验证", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        System.Windows.Forms.Application.Exit();
                    }
                    else if (VbLibrary.Define.ConstString.WTime  - 120 <= 10 && VbLibrary.Define.ConstString.WTime  - 120>= 1)
                    {
                        System.Windows.Forms.MessageBox.Show(
                          string.Format("尊敬的客户,您当前使用软件(软件ID:" + vSerialId + "-" + vUserBuildId + ")未通过正版验证,还可使用次数：{0}次!请与客服中心联系解决(010-00000000)!", VbLibrary.Define.ConstString.WTime - 120),
                                                    "未验证", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                }
            }
        }
        #endregion

        /// <summary>
        /// Wired to both radio buttons in Load, so switching modes raises it from each one. It
        /// rebuilds every dependent field from the current Checked states rather than from sender.
        /// </summary>
        private void RbtnS_CheckedChanged(object sender, EventArgs e)
        {
            // Enabled first, then disabled again only in the single-user branch where ADLL.N
            // returns false.
            this.buttonRefresh.Enabled = true;
            FoundationConnstr.IsS = RbtnS.Checked;
            if (RbtnNet.Checked)
            {
                // Network mode restores the saved server, user and password and unlocks the server
                // field.
                this.ComboBox_SqlServer.Text = loginCfg.m_SqlServName;
                this.TextBox_SqlLoginName.Text = loginCfg.m_SqlServUser;
                this.TextBox_SqlPassW.Text = loginCfg.m_SqlServPass;
                this.ComboBox_SqlServer.Enabled = true;  
                this.buttonRefresh.Enabled = true;
                ConstString.RockeType = 2;
                BtnTestNetRockey.Enabled = true; //-added on 2016.5.17
            }
            else
            {

                if (ADLL.N("",true) == false)
                {
                    // Sets a bare "(LOCAL)" without looking at ckb2005, unlike Load, which may add
                    // the instance suffix.
                    this.ComboBox_SqlServer.Text = "(LOCAL)";
                    this.ComboBox_SqlServer.Enabled = false;
                    this.TextBox_SqlLoginName.Text = loginCfg.m_SqlServUser;
                    this.TextBox_SqlPassW.Text = loginCfg.m_SqlServPass;
                    ConstString.RockeType = 1;
                    this.buttonRefresh.Enabled = false;
                   
                    BtnTestNetRockey.Enabled = false;  //-added on 2016.5.17

                }
                else
                {
                    this.ComboBox_SqlServer.Text = loginCfg.m_SqlServName;
                    this.TextBox_SqlLoginName.Text = loginCfg.m_SqlServUser;
                    this.TextBox_SqlPassW.Text = loginCfg.m_SqlServPass;
                    ConstString.RockeType =3;
                    BtnTestNetRockey.Enabled = false;  //-added on 2016.5.17
                }

            }
        }
        /// <summary>
        ///  设置网络版设置
        ///    add on 2016.5.17
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnTestNetRockey_Click(object sender, EventArgs e)
        {
            // Starts the helper executable from the application's startup folder if it exists;
            // otherwise a message is shown. Any exception from the launch is ignored.
            try
            {
              string NetRockeyExe=  Application.StartupPath + "\\WaterCost.SetNetRockey.exe";
              if (System.IO.File.Exists(NetRockeyExe))
              {
                  System.Diagnostics.Process.Start(NetRockeyExe);
              }
              else
              {
                  MessageBox.Show("网络锁设置文件不存在!");

              }

              
            }
            catch (Exception)
            {
            }
        }

        private void ckb2005_CheckedChanged(object sender, EventArgs e)
        {

            // Adds or removes the "\sqlkiyun" suffix on the server text. For example, "SRV"
            // becomes "SRV\sqlkiyun" when checked.
            if (ckb2005.Checked)
            {
                // The test for an existing suffix ignores case, while the removal below matches
                // only the lowercase form.
                if (!this.ComboBox_SqlServer.Text.ToLower().EndsWith("\\sqlkiyun"))
                {
                    this.ComboBox_SqlServer.Text = this.ComboBox_SqlServer.Text + "\\sqlkiyun";
                }
            }
            else
            {
                this.ComboBox_SqlServer.Text = this.ComboBox_SqlServer.Text.Replace("\\sqlkiyun", "");
            }
        }
    }
}
