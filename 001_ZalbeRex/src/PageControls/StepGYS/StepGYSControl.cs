/*
 * Hosts five cost-calculation page controls in a tab control, with a shared unit-price list docked
 * beneath them. LoadInitial builds the price list and the five pages. It gives each page the same
 * ItemForm, a permission flag and a back-reference to this control. Changing tabs re-runs the
 * permission check on the visible page. Double-clicking a price row, or pressing the suit-price
 * button, passes that row to the data object that matches the visible page's type. ComposeMode
 * collapses and locks the price panel, and FuncCalcluteAll runs the full calculation of every
 * page.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using  System.Collections.Generic;
using ZalbeRex;
using ZalbeRex.PrjStepGys;
using System.Data.SqlClient;
using System.Data;
using VbLibrary;
using UI;
using ZalbeRex.Function;
using C1.Win.C1Command;
using ZalbeRex.SBDriveFee;
using ZalbeRex.Static;

namespace ZalbeRex.PageControls.StepGYS
{
    public class StepGYSControl : PageControlBase
    {
        /// <summary>
        /// Tab headers are never drawn (HideTabsMode.HideAlways), so the visible page changes only
        /// through SelectedIndex or SelectedTab.
        /// </summary>
        public Crownwood.Magic.Controls.TabControl tblStepGys;
        public Crownwood.Magic.Controls.TabPage tblpageFoundation;
        public Crownwood.Magic.Controls.TabPage tblpageMachineFix;
        public Crownwood.Magic.Controls.TabPage tblpageSteelFix;
        public Crownwood.Magic.Controls.TabPage tblpageTempFee;
        public Crownwood.Magic.Controls.TabPage tblEnvProtected;
        private System.Windows.Forms.Splitter splitter1;
        private C1.Win.C1Command.C1CommandHolder c1CommandHolder1;
        private System.Windows.Forms.Label label1;
        public System.Windows.Forms.ComboBox comboBox1;
        private System.Windows.Forms.Panel panelPriceGrid;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox textCalBase;
        private C1.Win.C1Command.C1CommandLink c1CommandLink2;
        private C1.Win.C1Command.C1Command Command_Suit;
        public System.Windows.Forms.CheckBox checkBoxRealTime;
        private System.Windows.Forms.TextBox txtFilter;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button Command_Suita;
        private C1.Win.C1Command.C1Command Command_DownUp;
        public System.Windows.Forms.Button btnComputeHouseFee;
        public System.Windows.Forms.Button btnPrice;
        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Created in LoadInitial and bound to the project's price-list data. It stays null until
        /// then, so the combo-box handler must not run earlier.
        /// </summary>
        private ListPriceControl listPrice = null;

        /// <summary>
        /// True while panel1 is collapsed to zero height. Only Command_Down_Click flips it, and
        /// ComposeMode reads it to decide whether a toggle is needed.
        /// </summary>
        private bool isDown = false;

        /// <summary>
        /// These five page fields are filled in LoadInitial. FuncCalcluteAll also creates any that
        /// are still null.
        /// </summary>
        public FoundationContro foudation = null;
        public MachineFixControl machineFix = null;
        public SteelFixControl SteelFix = null;
        public TempFeeControl TempFee = null;
        public EnvProtectEng EnvFee = null;

        /// <summary>
        /// Only the designer layout is built here, so the page fields and listPrice remain null
        /// until LoadInitial runs.
        /// </summary>
        public StepGYSControl()
        {
            //
            // Windows 窗体设计器支持所必需的
            //
            InitializeComponent();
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

        #region 组件设计器生成的代码
        /// <summary>
        /// 设计器支持所需的方法 - 不要使用代码编辑器修改
        /// 此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.tblStepGys = new Crownwood.Magic.Controls.TabControl();
            this.tblpageTempFee = new Crownwood.Magic.Controls.TabPage();
            this.tblpageFoundation = new Crownwood.Magic.Controls.TabPage();
            this.tblEnvProtected = new Crownwood.Magic.Controls.TabPage();
            this.tblpageMachineFix = new Crownwood.Magic.Controls.TabPage();
            this.tblpageSteelFix = new Crownwood.Magic.Controls.TabPage();
            this.label3 = new System.Windows.Forms.Label();
            this.txtFilter = new System.Windows.Forms.TextBox();
            this.checkBoxRealTime = new System.Windows.Forms.CheckBox();
            this.c1CommandHolder1 = new C1.Win.C1Command.C1CommandHolder();
            this.Command_Suit = new C1.Win.C1Command.C1Command();
            this.Command_DownUp = new C1.Win.C1Command.C1Command();
            this.textCalBase = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.comboBox1 = new System.Windows.Forms.ComboBox();
            this.panelPriceGrid = new System.Windows.Forms.Panel();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.c1CommandLink2 = new C1.Win.C1Command.C1CommandLink();
            this.panel1 = new System.Windows.Forms.Panel();
            this.btnComputeHouseFee = new System.Windows.Forms.Button();
            this.Command_Suita = new System.Windows.Forms.Button();
            this.btnPrice = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.c1CommandHolder1)).BeginInit();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tblStepGys
            // 
            this.tblStepGys.BoldSelectedPage = true;
            this.tblStepGys.Dock = System.Windows.Forms.DockStyle.Top;
            this.tblStepGys.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, ((byte)(134)));
            this.tblStepGys.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.HideAlways;
            this.tblStepGys.Location = new System.Drawing.Point(0, 0);
            this.tblStepGys.Name = "tblStepGys";
            this.tblStepGys.PositionTop = true;
            this.tblStepGys.RecordFocus = false;
            this.tblStepGys.SelectedIndex = 0;
            this.tblStepGys.SelectedTab = this.tblpageTempFee;
            this.tblStepGys.Size = new System.Drawing.Size(952, 316);
            this.tblStepGys.TabIndex = 0;
            this.tblStepGys.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
            this.tblpageTempFee,
            this.tblpageFoundation,
            this.tblEnvProtected,
            this.tblpageMachineFix,
            this.tblpageSteelFix});
            // 
            // tblpageTempFee
            // 
            this.tblpageTempFee.Location = new System.Drawing.Point(0, 0);
            this.tblpageTempFee.Name = "tblpageTempFee";
            this.tblpageTempFee.Size = new System.Drawing.Size(952, 291);
            this.tblpageTempFee.TabIndex = 3;
            this.tblpageTempFee.Title = "施工辅助工程";
            // 
            // tblpageFoundation
            // 
            this.tblpageFoundation.Location = new System.Drawing.Point(0, 0);
            this.tblpageFoundation.Name = "tblpageFoundation";
            this.tblpageFoundation.Selected = false;
            this.tblpageFoundation.Size = new System.Drawing.Size(952, 291);
            this.tblpageFoundation.TabIndex = 0;
            this.tblpageFoundation.Title = "建筑工程";
            // 
            // tblEnvProtected
            // 
            this.tblEnvProtected.Location = new System.Drawing.Point(0, 0);
            this.tblEnvProtected.Name = "tblEnvProtected";
            this.tblEnvProtected.Selected = false;
            this.tblEnvProtected.Size = new System.Drawing.Size(952, 291);
            this.tblEnvProtected.TabIndex = 4;
            this.tblEnvProtected.Title = "环境保护和水土保持工程";
            // 
            // tblpageMachineFix
            // 
            this.tblpageMachineFix.Location = new System.Drawing.Point(0, 0);
            this.tblpageMachineFix.Name = "tblpageMachineFix";
            this.tblpageMachineFix.Selected = false;
            this.tblpageMachineFix.Size = new System.Drawing.Size(952, 291);
            this.tblpageMachineFix.TabIndex = 1;
            this.tblpageMachineFix.Title = "机电设备及安装工程";
            // 
            // tblpageSteelFix
            // 
            this.tblpageSteelFix.Location = new System.Drawing.Point(0, 0);
            this.tblpageSteelFix.Name = "tblpageSteelFix";
            this.tblpageSteelFix.Selected = false;
            this.tblpageSteelFix.Size = new System.Drawing.Size(952, 291);
            this.tblpageSteelFix.TabIndex = 2;
            this.tblpageSteelFix.Title = "金属结构设备及安装工程";
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(268, 4);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(68, 23);
            this.label3.TabIndex = 11;
            this.label3.Text = "关键字查询";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtFilter
            // 
            this.txtFilter.BackColor = System.Drawing.SystemColors.Info;
            this.txtFilter.Location = new System.Drawing.Point(340, 4);
            this.txtFilter.Name = "txtFilter";
            this.txtFilter.Size = new System.Drawing.Size(128, 21);
            this.txtFilter.TabIndex = 10;
            this.txtFilter.Text = "";
            this.txtFilter.TextChanged += new System.EventHandler(this.txtFilter_TextChanged);
            // 
            // checkBoxRealTime
            // 
            this.checkBoxRealTime.Cursor = System.Windows.Forms.Cursors.Default;
            this.checkBoxRealTime.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.checkBoxRealTime.ForeColor = System.Drawing.Color.Red;
            this.checkBoxRealTime.Location = new System.Drawing.Point(476, 4);
            this.checkBoxRealTime.Name = "checkBoxRealTime";
            this.checkBoxRealTime.Size = new System.Drawing.Size(136, 24);
            this.checkBoxRealTime.TabIndex = 7;
            this.checkBoxRealTime.Text = "实时计算(影响速度)";
            // 
            // c1CommandHolder1
            // 
            this.c1CommandHolder1.Commands.Add(this.Command_Suit);
            this.c1CommandHolder1.Commands.Add(this.Command_DownUp);
            this.c1CommandHolder1.Owner = this;
            // 
            // Command_Suit
            // 
            this.Command_Suit.Name = "Command_Suit";
            this.Command_Suit.Text = "套价";
            // 
            // Command_DownUp
            // 
            this.Command_DownUp.Name = "Command_DownUp";
            this.Command_DownUp.Text = "最小";
            this.Command_DownUp.Click += new C1.Win.C1Command.ClickEventHandler(this.Command_Down_Click);
            // 
            // textCalBase
            // 
            this.textCalBase.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.textCalBase.BackColor = System.Drawing.SystemColors.InactiveCaptionText;
            this.textCalBase.Location = new System.Drawing.Point(660, 4);
            this.textCalBase.Name = "textCalBase";
            this.textCalBase.Size = new System.Drawing.Size(192, 21);
            this.textCalBase.TabIndex = 4;
            this.textCalBase.Text = "";
            this.textCalBase.Visible = false;
            // 
            // label2
            // 
            this.label2.ForeColor = System.Drawing.SystemColors.HotTrack;
            this.label2.Location = new System.Drawing.Point(700, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(72, 23);
            this.label2.TabIndex = 3;
            this.label2.Text = "计算数量";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.label2.Visible = false;
            // 
            // label1
            // 
            this.label1.ForeColor = System.Drawing.Color.Black;
            this.label1.Location = new System.Drawing.Point(0, 4);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(40, 24);
            this.label1.TabIndex = 1;
            this.label1.Text = "分类";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // comboBox1
            // 
            this.comboBox1.BackColor = System.Drawing.SystemColors.InactiveCaptionText;
            this.comboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBox1.ForeColor = System.Drawing.Color.Black;
            this.comboBox1.Location = new System.Drawing.Point(40, 4);
            this.comboBox1.Name = "comboBox1";
            this.comboBox1.Size = new System.Drawing.Size(140, 20);
            this.comboBox1.TabIndex = 2;
            this.comboBox1.SelectedIndexChanged += new System.EventHandler(this.comboBox1_SelectedIndexChanged);
            // 
            // panelPriceGrid
            // 
            this.panelPriceGrid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panelPriceGrid.Location = new System.Drawing.Point(0, 32);
            this.panelPriceGrid.Name = "panelPriceGrid";
            this.panelPriceGrid.Size = new System.Drawing.Size(952, 120);
            this.panelPriceGrid.TabIndex = 1;
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.splitter1.Location = new System.Drawing.Point(0, 316);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(952, 4);
            this.splitter1.TabIndex = 2;
            this.splitter1.TabStop = false;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.btnPrice);
            this.panel1.Controls.Add(this.btnComputeHouseFee);
            this.panel1.Controls.Add(this.Command_Suita);
            this.panel1.Controls.Add(this.checkBoxRealTime);
            this.panel1.Controls.Add(this.txtFilter);
            this.panel1.Controls.Add(this.label3);
            this.panel1.Controls.Add(this.comboBox1);
            this.panel1.Controls.Add(this.label1);
            this.panel1.Controls.Add(this.panelPriceGrid);
            this.panel1.Controls.Add(this.label2);
            this.panel1.Controls.Add(this.textCalBase);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel1.Location = new System.Drawing.Point(0, 320);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(952, 152);
            this.panel1.TabIndex = 3;
            // 
            // btnComputeHouseFee
            // 
            this.btnComputeHouseFee.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnComputeHouseFee.ForeColor = System.Drawing.Color.Red;
            this.btnComputeHouseFee.Location = new System.Drawing.Point(712, 4);
            this.btnComputeHouseFee.Name = "btnComputeHouseFee";
            this.btnComputeHouseFee.Size = new System.Drawing.Size(136, 24);
            this.btnComputeHouseFee.TabIndex = 13;
            this.btnComputeHouseFee.Text = "办公及生活营地投资";
            this.btnComputeHouseFee.Visible = false;
            // 
            // Command_Suita
            // 
            this.Command_Suita.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.Command_Suita.ForeColor = System.Drawing.Color.Red;
            this.Command_Suita.Location = new System.Drawing.Point(192, 4);
            this.Command_Suita.Name = "Command_Suita";
            this.Command_Suita.Size = new System.Drawing.Size(64, 24);
            this.Command_Suita.TabIndex = 12;
            this.Command_Suita.Text = "套价(&T)";
            this.Command_Suita.Click += new System.EventHandler(this.Command_Suita_Click);
            // 
            // btnPrice
            // 
            this.btnPrice.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnPrice.ForeColor = System.Drawing.Color.Red;
            this.btnPrice.Location = new System.Drawing.Point(616, 4);
            this.btnPrice.Name = "btnPrice";
            this.btnPrice.Size = new System.Drawing.Size(80, 24);
            this.btnPrice.TabIndex = 14;
            this.btnPrice.Text = "单价管理";
            this.btnPrice.Visible = false;
            this.btnPrice.Click += new System.EventHandler(this.btnPrice_Click);
            // 
            // StepGYSControl
            // 
            this.Controls.Add(this.tblStepGys);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.panel1);
            this.Name = "StepGYSControl";
            this.Size = new System.Drawing.Size(952, 472);
            ((System.ComponentModel.ISupportInitialize)(this.c1CommandHolder1)).EndInit();
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        #region UserControlBase的函数

        /// <summary>
        /// 初始化界面的数据
        /// </summary>
        protected override void LoadInitial()
        {
            Cursor.Current = Cursors.WaitCursor;

            // The tab events are subscribed here rather than in InitializeComponent, so the
            // SelectedIndex set at the end of this method already triggers the permission check.
            WinUtility.ChangeUserControlUI(this);
            this.tblStepGys.SelectionChanging += new EventHandler(tblStepGys_SelectionChanging);
            this.tblStepGys.SelectionChanged+=new EventHandler(tblStepGys_SelectionChanged);
            this.Command_DownUp.Image = UIResource.ImageList.Images[UIResourceIndex.downarrow];
            this.Command_Suit.Image = UIResource.ImageList.Images[UIResourceIndex.MatchFee];

            listPrice = new ListPriceControl();
            listPrice.Dock = DockStyle.Fill;
            listPrice.ItemForm = this.ItemForm;
            listPrice.m_PageName = "单价清单";
            // The grid is initialised on m_PrjLstPrice, the same table whose DefaultView.RowFilter
            // txtFilter_TextChanged rewrites.
            listPrice.m_GridPrice.InitialBaseGrid(null, ItemForm.m_PrjModule.m_PrjLstPrice);
            this.panelPriceGrid.Controls.Add(listPrice);
            listPrice.OnRowDoubleClicked += new RowDoubleClicked(listPrice_OnRowDoubleClicked);

            comboBox1.Items.Add(PriceType.ConstructPrice);
            comboBox1.Items.Add(PriceType.InstallPrice);
            comboBox1.Items.Add(PriceType.SemiPrice);
            comboBox1.Items.Add(PriceType.SslPrice);
            comboBox1.Items.Add(PriceType.NonePrice);
            // Changing the index from -1 to 0 raises SelectedIndexChanged, which loads the first
            // category's prices. This must come after listPrice exists at the top of the method,
            // because the handler dereferences it.
            comboBox1.SelectedIndex = 0;

            this.foudation = new FoundationContro();
            this.foudation.ItemForm = this.ItemForm;
            // Each page gets its own CanDoEnum flag, which identifies the page whose permissions
            // PurviewAuthentication re-checks.
            this.foudation.CandoFlag = CanDoEnum.施工计算_建筑工程;
            this.foudation.Dock = DockStyle.Fill;
            this.tblpageFoundation.Controls.Add(foudation);


            this.machineFix = new MachineFixControl();
            this.machineFix.ItemForm = this.ItemForm;
            this.machineFix.CandoFlag = CanDoEnum.施工计算_机械设备及安装工程;
            this.machineFix.Dock = DockStyle.Fill;
            this.tblpageMachineFix.Controls.Add(machineFix);


            this.SteelFix = new SteelFixControl();
            this.SteelFix.ItemForm = this.ItemForm;
            this.SteelFix.CandoFlag = CanDoEnum.施工计算_金属结构设备及安装工程;
            this.SteelFix.Dock = DockStyle.Fill;
            this.tblpageSteelFix.Controls.Add(SteelFix);

            //
            //临时工程
            //
            this.TempFee = new TempFeeControl();
            this.TempFee.ItemForm = this.ItemForm;
            this.TempFee.CandoFlag = CanDoEnum.施工计算_临时工程;
            this.TempFee.Dock = DockStyle.Fill;
            this.tblpageTempFee.Controls.Add(TempFee);

            //
            //环保工程
            //
            this.EnvFee = new EnvProtectEng();
            this.EnvFee.ItemForm = this.ItemForm;
            this.EnvFee.CandoFlag = CanDoEnum.施工计算_环保工程;
            this.EnvFee.Dock = DockStyle.Fill;
            this.tblEnvProtected.Controls.Add(EnvFee);

            //设置别墅房屋计算的基数为此
            this.ItemForm.m_PrjModule.m_PrjStepTempFee.TheGrid.UserData = this.textCalBase;

            // Index 0 is tblpageTempFee, because the tab pages were added in the order TempFee,
            // Foundation, EnvProtected, MachineFix, SteelFix.
            this.tblStepGys.SelectedIndex = 0;
            // Each page receives this control through UserData, so a page can reach its host.
            foudation.UserData = this;
            machineFix.UserData = this;
            SteelFix.UserData = this;
            TempFee.UserData = this;
            EnvFee.UserData=this;

             // The click handler belongs to the temp-fee data object, not to this control.
             this.btnComputeHouseFee.Click += new EventHandler(ItemForm.m_PrjModule.m_PrjStepTempFee.btnComputeHouseFee_Click);
            Cursor.Current = Cursors.Default;
           
        }
        #endregion
        /// <summary>
        /// 是否成组模式
        /// </summary>
        public bool ComposeMode
        {
            // The setter calls Command_Down_Click only when the panel's state differs from the
            // requested one. For example, value true while expanded collapses the panel, and the
            // second check then sees isDown true with value true and does nothing. Value false
            // while collapsed expands it.
            set
            {
                if (!isDown)
                {
                    if (value)
                        this.Command_Down_Click(null, null);
                }
                if (isDown)
                {
                    if (!value)
                        this.Command_Down_Click(null, null);
                }
                // In compose mode both the splitter and the price grid are disabled, so the list
                // can be neither resized nor used to pick prices.
                this.splitter1.Enabled = !value;
                this.panelPriceGrid.Enabled = !value;
            }
        }

        /// <summary>
        /// 如果权限发生变化，则调用此函数 2007/05/18
        /// </summary>
        public override void PurviewAuthentication()
        {
            // Only the page that is currently visible is re-checked. Other pages are checked when
            // a tab change raises SelectionChanged.
            ChangeCando();
            //设备运费命令要重新生成
            UpdateDriveFeeCommand();


        }

        /// <summary>
        /// 更新设备运费命令
        /// </summary>
        public void UpdateDriveFeeCommand()
        {
            // Both equipment pages receive the same ArrayList instance, or null when the query
            // returned no rows or failed.
            ArrayList arr = GenDriveFeeCmd();
            machineFix.cmdDriveFees = arr;
            SteelFix.cmdDriveFees = arr;
        }


        /// <summary>
        /// 改变权限
        /// </summary>
        private void ChangeCando()
        {
            // When no tab is selected or the tab holds no page control, the permission change is
            // skipped.
            PageControlBase page = this.getCurPage();

            if (page == null)
                return;
            page.PurviewAuthentication();
        }

        /// <summary>
        /// 产生设备运费命令
        /// </summary>
        /// <returns></returns>
        private ArrayList GenDriveFeeCmd()
        {
            PrjModule module = this.ItemForm.m_PrjModule;
            try
            {
                ArrayList arr = new ArrayList();


                // Each row returned by this stored procedure becomes one C1Command. Its caption
                // comes from the equipment-name column, and the whole DataRow is kept in UserData
                // for the click handler.
                string s1 = "dbo.GS_GetSBDriveFee_select";

                DataSet ds = module.ExecuteDataset(CommandType.StoredProcedure, s1);
                int count = ds.Tables[0].Rows.Count;

                C1.Win.C1Command.C1Command cmd;


                foreach (DataRow ccrow in ds.Tables[0].Rows)
                {
                    cmd = new C1.Win.C1Command.C1Command();
                    cmd.Text = ccrow[PrjSBDriveFeeCols.colSBName].ToString();
                    cmd.UserData = ccrow;

                    arr.Add(cmd);
                }


                // An empty result is returned as null rather than as an empty list, so callers
                // receive null in both the no-data case and the error case.
                if (arr.Count > 0)
                    return arr;
                else
                    return null;
            }
            catch (Exception exp)
            {
                // After the exception is reported, control falls through to the final return null.
                ExceptionFinction.HandleOtherExption(exp, this);
            }
            return null;
        }

        /// <summary>
        /// 得到当前页
        /// </summary>
        /// <returns></returns>
        private PageControlBase getCurPage()
        {
            // The page is the first PageControlBase among the selected tab's child controls. The
            // method returns null when no tab is selected, when the tab has no children, or when
            // none of the children is a page.
            Crownwood.Magic.Controls.TabPage tab = tblStepGys.SelectedTab;

            if (tab == null || tab.Controls.Count == 0)
                return null;

            PageControlBase page = null;
            //
            //获取当前page
            foreach (Control con in tab.Controls)
                if (con is PageControlBase)
                {
                    page = (PageControlBase)con;
                    break;
                }
            return page;

        }

        /// <summary>
        /// 响应tabControl变化事件
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void tblStepGys_SelectionChanged(object sender, EventArgs e)
        {
            ChangeCando();
        }

        /// <summary>
        /// 弹出下篮框
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Command_Down_Click(object sender, ClickEventArgs e)
        {
            // The two heights are not symmetric. Starting at the designed 152, a first click
            // collapses the panel to 0 and sets isDown to true. A second click expands it to 200,
            // not back to 152.
            if (isDown)
                this.panel1.Height = 200;
            else
                this.panel1.Height = 0;
            isDown = !isDown;
            // The up arrow is shown while collapsed and the down arrow while expanded.
            Image img = isDown ? UIResource.ImageList.Images[UIResourceIndex.uparrow] : UIResource.ImageList.Images[UIResourceIndex.downarrow];
            Command_DownUp.Image = img;

        }


        /// <summary>
        /// 响应ComboBox1的变化
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void comboBox1_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // The selected PriceType's Type value is passed as the first filter parameter,
                // together with a fixed second string, to a full reload of the price grid.
                object value = ((PriceType)comboBox1.SelectedItem).Type;
                object other = "@@unkonown!!";
                object[] param = new object[]{value,other};
                this.listPrice.m_GridPrice.UpdateData(true, param, null);
            }
            catch (Exception)
            {
            }

        }

        private void tblStepGys_SelectionChanging(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// 取得当前TabPage的DataAccess
        /// </summary>
        /// <returns></returns>
        private BasePrjStepGys getCurrentDataAccess()
        {
            // The current page's type is mapped to its project data object. Any unlisted type, or
            // no page at all, yields null.
            PageControlBase page = getCurPage();

            if (page is FoundationContro)
                return ItemForm.m_PrjModule.m_PrjStepFundation;

            if (page is MachineFixControl)
                return ItemForm.m_PrjModule.m_PrjStepMachineFix;

            if (page is OtherFeeControl)
                return ItemForm.m_PrjModule.m_PrjStepProtectEng;

            if (page is SteelFixControl)
                return ItemForm.m_PrjModule.m_PrjStepStellFix;

            if (page is TempFeeControl)
                return ItemForm.m_PrjModule.m_PrjStepTempFee;

            return null;
        }

        /// <summary>
        /// 价格行双击事件
        /// </summary>
        /// <param name="row"></param>
        /// <param name="colFixed"></param>
        private void listPrice_OnRowDoubleClicked(C1.Win.C1FlexGrid.Row row, int colFixed)
        {
            // Each type check is independent. When the current page matches none of them, or is
            // null, the double-click has no effect.
            PageControlBase page = getCurPage();

            if (page is FoundationContro)
                ItemForm.m_PrjModule.m_PrjStepFundation.PriceSelect(row, colFixed);


            if (page is MachineFixControl)
                ItemForm.m_PrjModule.m_PrjStepMachineFix.PriceSelect(row, colFixed);

            if (page is EnvProtectEng)
                ItemForm.m_PrjModule.m_PrjStepProtectEng.PriceSelect(row, colFixed);

            if (page is SteelFixControl)
                ItemForm.m_PrjModule.m_PrjStepStellFix.PriceSelect(row, colFixed);

            if (page is TempFeeControl)
                ItemForm.m_PrjModule.m_PrjStepTempFee.PriceSelect(row, colFixed);
        }

        /// <summary>
        /// 响应工具条套价按钮事件
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Command_Suita_Click(object sender, EventArgs e)
        {
            //得到鼠标点击位置
            if (!listPrice.m_GridPrice.IsSelectionValid())
                return;

            // The button reuses the double-click path with the grid's current row, and it does
            // nothing when IsSelectionValid reports no usable selection.
            listPrice_OnRowDoubleClicked(
                listPrice.m_GridPrice.Rows[listPrice.m_GridPrice.Row],
                listPrice.m_GridPrice.ColFixed);
        }

        /// <summary>
        /// 过滤价格清单
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void txtFilter_TextChanged(object sender, EventArgs e)
        {
            // Replace puts the escaped text around both '%' signs without rescanning what it
            // inserted. For example, the input ab gives " PriceCode like '%ab%' or Name like
            // '%ab%'", and an empty box gives '%%' in both places.
            string s1 = " PriceCode like '%' or Name like '%'";

            this.ItemForm.m_PrjModule.m_PrjLstPrice.TheDataTable.DefaultView.
                RowFilter = s1.Replace("%", "%" + EscapeLikeValue(this.txtFilter.Text) + "%");


        }

        /// <summary>
        /// 转义过滤表达式中的特殊字符
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        private static string EscapeLikeValue(string value)
        {
            // A null input becomes an empty string, so the filter falls back to the bare '%%'
            // pattern.
            if (value == null)
                return string.Empty;
            System.Text.StringBuilder sb = new System.Text.StringBuilder(value.Length);
            foreach (char c in value)
            {
                // In a DataView LIKE, the characters *, %, [ and ] are made literal by wrapping
                // them in brackets, and a quote is doubled so it cannot close the string literal.
                // For example, 50%'s becomes 50[%]''s.
                if (c == '*' || c == '%' || c == '[' || c == ']')
                    sb.Append('[').Append(c).Append(']');
                else if (c == '\'')
                    sb.Append("''");
                else
                    sb.Append(c);
            }
            return sb.ToString();
        }

        //
        //允许修改
        //
        protected override void EnableAllowEdit()
        {
            base.EnableAllowEdit();
            // Besides the base behaviour, edit mode re-enables the suit-price button and the
            // real-time calculation checkbox.
            Command_Suita.Enabled = true;
            checkBoxRealTime.Enabled = true;
        }

        //
        //禁用修改
        //2007-02-28
        //
        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();
            // Read-only mode disables the same two controls that EnableAllowEdit turns back on.
            Command_Suita.Enabled = false;
            checkBoxRealTime.Enabled = false;
        }

        private void btnPrice_Click(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// 重写全部计算的函数
        /// </summary>
        protected override void  FuncCalcluteAll()
        {
            // Missing pages are created on the spot, so a full calculation still works when
            // LoadInitial never ran. The array order (foundation, machine, steel, environment,
            // temp) is the calculation order, which differs from the tab order.
            PageControlBase[] pages = new PageControlBase[] { foudation = foudation != null ? foudation : new FoundationContro(),
            machineFix = machineFix != null ? machineFix : new MachineFixControl(),
            SteelFix = SteelFix != null ? SteelFix : new SteelFixControl(),
            EnvFee = EnvFee != null ? EnvFee : new EnvProtectEng(),
            TempFee = TempFee != null ? TempFee : new TempFeeControl()
            };
            // A page created just above has no ItemForm yet, so all five pages are assigned it
            // here before any calculation runs.
            EnvFee.ItemForm = this.ItemForm;
            foudation.ItemForm = this.ItemForm;
            machineFix.ItemForm = this.ItemForm;
            SteelFix.ItemForm = this.ItemForm;
            TempFee.ItemForm = this.ItemForm;

            // The loop bound is the tab count, which relies on tblStepGys holding exactly the five
            // pages that the array holds.
            for (int i = 0; i < this.tblStepGys.TabPages.Count; i++)
            {
                pages[i].CalcluteAll();
            }

        }
    }
}
