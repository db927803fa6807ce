/*
 * Builds the project-step screen: a tab control hosts five step pages, and a collapsible bottom
 * panel holds a unit-price list that can be filtered by category and keyword. LoadInitial creates
 * the price list and the five page controls, gives each the shared ItemForm, and edits the tabs
 * when ItemForm._type is 4. Actions on the price list (double-click, the set-price button, batch
 * price creation) go through getCurPage to the PrjModule data object that matches the selected
 * tab. Permission checks and drive-fee commands are passed on to the page controls.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Text;
using System.Windows.Forms;
using VbLibrary;
using C1.Win.C1Command;
using ZalbeRex.Function;
using UI;
using ZalbeRex.Static;
using ZalbeRex.SBDriveFee;
using System.Data;

namespace ZalbeRex.PageControls.StepGYS
{
    public class StepGYSControlSL : PageControlBase
    {
        public Crownwood.Magic.Controls.TabControl tblStepGys;
        public Crownwood.Magic.Controls.TabPage tblpageFoundation;
        public Crownwood.Magic.Controls.TabPage tblpageMachineFix;
        public Crownwood.Magic.Controls.TabPage tblpageSteelFix;
        public Crownwood.Magic.Controls.TabPage tblpageTempFee;
        public Crownwood.Magic.Controls.TabPage tblpageOhterFee;
        private System.Windows.Forms.Splitter splitter1;
        private C1.Win.C1Command.C1CommandHolder c1CommandHolder1;
        private System.Windows.Forms.Label label1;
        public System.Windows.Forms.ComboBox comboBox1;
        private System.Windows.Forms.Panel panelPriceGrid;
        private System.Windows.Forms.Label label2;
        private TextBox textCalBase;
        private C1.Win.C1Command.C1CommandLink c1CommandLink2;
        private C1.Win.C1Command.C1Command Command_Suit;
        public CheckBox checkBoxRealTime;
        private TextBox txtFilter;
        private Label label3;
        private Panel panel1;
        private Button Command_Suita;
        private C1Command Command_DownUp;

        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Created in LoadInitial and docked in panelPriceGrid; the price-type combo, keyword
        /// filter and set-price button all depend on it.
        /// </summary>
        ListPriceControl listPrice = null;

        /// <summary>
        /// True while the bottom panel is collapsed to height 0; Command_Down_Click flips it and
        /// ComposeMode forces it to the requested value.
        /// </summary>
        bool isDown = false;
        /// <summary>
        /// The five page controls are null until LoadInitial or FuncCalcluteAll creates them;
        /// UpdateDriveFeeCommand reads machineFix and SteelFix without a null check.
        /// </summary>
        public ZalbeRex.PageControls.StepGYS.FoundationContro  foudation =null ;
        public ZalbeRex.PageControls.StepGYS.MachineFixControl  machineFix =null ;
        public ZalbeRex.PageControls.StepGYS.SteelFixControl SteelFix =null ;
        public ZalbeRex.PageControls.StepGYS.TempFeeControl TempFee = null;
        public ZalbeRex.PageControls.StepGYS.OtherFeeControl OtherFee = null;
        public Button btnComputeHouseFee;
        public Button btnPrice;


        public StepGYSControlSL()
        {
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
            this.tblpageFoundation = new Crownwood.Magic.Controls.TabPage();
            this.tblpageMachineFix = new Crownwood.Magic.Controls.TabPage();
            this.tblpageSteelFix = new Crownwood.Magic.Controls.TabPage();
            this.tblpageTempFee = new Crownwood.Magic.Controls.TabPage();
            this.tblpageOhterFee = new Crownwood.Magic.Controls.TabPage();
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
            this.btnPrice = new System.Windows.Forms.Button();
            this.btnComputeHouseFee = new System.Windows.Forms.Button();
            this.Command_Suita = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.c1CommandHolder1)).BeginInit();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tblStepGys
            // 
            this.tblStepGys.BoldSelectedPage = true;
            this.tblStepGys.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tblStepGys.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.tblStepGys.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
            this.tblStepGys.Location = new System.Drawing.Point(0, 0);
            this.tblStepGys.Name = "tblStepGys";
            this.tblStepGys.PositionTop = true;
            this.tblStepGys.RecordFocus = false;
            this.tblStepGys.SelectedIndex = 0;
            this.tblStepGys.SelectedTab = this.tblpageFoundation;
            this.tblStepGys.Size = new System.Drawing.Size(896, 316);
            this.tblStepGys.TabIndex = 0;
            this.tblStepGys.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
            this.tblpageFoundation,
            this.tblpageMachineFix,
            this.tblpageSteelFix,
            this.tblpageTempFee,
            this.tblpageOhterFee});
            // 
            // tblpageFoundation
            // 
            this.tblpageFoundation.Location = new System.Drawing.Point(0, 0);
            this.tblpageFoundation.Name = "tblpageFoundation";
            this.tblpageFoundation.Size = new System.Drawing.Size(896, 291);
            this.tblpageFoundation.TabIndex = 0;
            this.tblpageFoundation.Title = "建筑工程";
            // 
            // tblpageMachineFix
            // 
            this.tblpageMachineFix.Location = new System.Drawing.Point(0, 0);
            this.tblpageMachineFix.Name = "tblpageMachineFix";
            this.tblpageMachineFix.Selected = false;
            this.tblpageMachineFix.Size = new System.Drawing.Size(896, 291);
            this.tblpageMachineFix.TabIndex = 1;
            this.tblpageMachineFix.Title = "机电设备及安装工程";
            // 
            // tblpageSteelFix
            // 
            this.tblpageSteelFix.Location = new System.Drawing.Point(0, 0);
            this.tblpageSteelFix.Name = "tblpageSteelFix";
            this.tblpageSteelFix.Selected = false;
            this.tblpageSteelFix.Size = new System.Drawing.Size(896, 291);
            this.tblpageSteelFix.TabIndex = 2;
            this.tblpageSteelFix.Title = "金属结构设备及安装工程";
            // 
            // tblpageTempFee
            // 
            this.tblpageTempFee.Location = new System.Drawing.Point(0, 0);
            this.tblpageTempFee.Name = "tblpageTempFee";
            this.tblpageTempFee.Selected = false;
            this.tblpageTempFee.Size = new System.Drawing.Size(896, 291);
            this.tblpageTempFee.TabIndex = 3;
            this.tblpageTempFee.Title = "施工临时工程";
            // 
            // tblpageOhterFee
            // 
            this.tblpageOhterFee.Location = new System.Drawing.Point(0, 0);
            this.tblpageOhterFee.Name = "tblpageOhterFee";
            this.tblpageOhterFee.Selected = false;
            this.tblpageOhterFee.Size = new System.Drawing.Size(896, 291);
            this.tblpageOhterFee.TabIndex = 4;
            this.tblpageOhterFee.Title = "独立费用";
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(264, 4);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(72, 23);
            this.label3.TabIndex = 11;
            this.label3.Text = "关键字查询";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtFilter
            // 
            this.txtFilter.BackColor = System.Drawing.SystemColors.Info;
            this.txtFilter.Location = new System.Drawing.Point(348, 4);
            this.txtFilter.Name = "txtFilter";
            this.txtFilter.Size = new System.Drawing.Size(152, 21);
            this.txtFilter.TabIndex = 10;
            this.txtFilter.Text = "";
            this.txtFilter.TextChanged += new System.EventHandler(this.txtFilter_TextChanged);
            // 
            // checkBoxRealTime
            // 
            this.checkBoxRealTime.Cursor = System.Windows.Forms.Cursors.Default;
            this.checkBoxRealTime.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.checkBoxRealTime.ForeColor = System.Drawing.Color.Red;
            this.checkBoxRealTime.Location = new System.Drawing.Point(508, 4);
            this.checkBoxRealTime.Name = "checkBoxRealTime";
            this.checkBoxRealTime.Size = new System.Drawing.Size(132, 24);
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
            this.textCalBase.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
            this.textCalBase.BackColor = System.Drawing.SystemColors.InactiveCaptionText;
            this.textCalBase.Location = new System.Drawing.Point(676, 4);
            this.textCalBase.Name = "textCalBase";
            this.textCalBase.Size = new System.Drawing.Size(136, 21);
            this.textCalBase.TabIndex = 4;
            this.textCalBase.Text = "";
            this.textCalBase.Visible = false;
            // 
            // label2
            // 
            this.label2.ForeColor = System.Drawing.SystemColors.HotTrack;
            this.label2.Location = new System.Drawing.Point(756, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(56, 23);
            this.label2.TabIndex = 3;
            this.label2.Text = "计算数量";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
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
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // comboBox1
            // 
            this.comboBox1.BackColor = System.Drawing.SystemColors.InactiveCaptionText;
            this.comboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBox1.ForeColor = System.Drawing.Color.Black;
            this.comboBox1.Location = new System.Drawing.Point(40, 4);
            this.comboBox1.Name = "comboBox1";
            this.comboBox1.Size = new System.Drawing.Size(136, 20);
            this.comboBox1.TabIndex = 2;
            this.comboBox1.SelectedIndexChanged += new System.EventHandler(this.comboBox1_SelectedIndexChanged);
            // 
            // panelPriceGrid
            // 
            this.panelPriceGrid.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
            this.panelPriceGrid.Location = new System.Drawing.Point(0, 32);
            this.panelPriceGrid.Name = "panelPriceGrid";
            this.panelPriceGrid.Size = new System.Drawing.Size(896, 120);
            this.panelPriceGrid.TabIndex = 1;
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.splitter1.Location = new System.Drawing.Point(0, 316);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(896, 4);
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
            this.panel1.Size = new System.Drawing.Size(896, 152);
            this.panel1.TabIndex = 3;
            // 
            // btnPrice
            // 
            this.btnPrice.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnPrice.ForeColor = System.Drawing.Color.Red;
            this.btnPrice.Location = new System.Drawing.Point(644, 3);
            this.btnPrice.Name = "btnPrice";
            this.btnPrice.Size = new System.Drawing.Size(84, 24);
            this.btnPrice.TabIndex = 15;
            this.btnPrice.Text = "单价批量生成";
            // 
            // btnComputeHouseFee
            // 
            this.btnComputeHouseFee.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnComputeHouseFee.ForeColor = System.Drawing.Color.Red;
            this.btnComputeHouseFee.Location = new System.Drawing.Point(736, 3);
            this.btnComputeHouseFee.Name = "btnComputeHouseFee";
            this.btnComputeHouseFee.Size = new System.Drawing.Size(136, 24);
            this.btnComputeHouseFee.TabIndex = 14;
            this.btnComputeHouseFee.Text = "办公及生活营地投资";
            this.btnComputeHouseFee.Visible = false;
            // 
            // Command_Suita
            // 
            this.Command_Suita.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Command_Suita.ForeColor = System.Drawing.Color.Red;
            this.Command_Suita.Location = new System.Drawing.Point(184, 4);
            this.Command_Suita.Name = "Command_Suita";
            this.Command_Suita.Size = new System.Drawing.Size(68, 24);
            this.Command_Suita.TabIndex = 12;
            this.Command_Suita.Text = "套价(&T)";
            this.Command_Suita.Click += new System.EventHandler(this.Command_Suita_Click);
            // 
            // StepGYSControlSL
            // 
            this.Controls.Add(this.tblStepGys);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.panel1);
            this.Name = "StepGYSControlSL";
            this.Size = new System.Drawing.Size(896, 472);
            ((System.ComponentModel.ISupportInitialize)(this.c1CommandHolder1)).EndInit();
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion


    
        /// <summary>
        /// The order of steps matters here: listPrice must exist before comboBox1.SelectedIndex is
        /// set, because that assignment raises comboBox1_SelectedIndexChanged, which reloads
        /// listPrice's grid.
        /// </summary>
        protected override void LoadInitial()
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            VbLibrary.WinUtility.ChangeUserControlUI(this);
            tblStepGys.SelectionChanging += new EventHandler(this.tblStepGys_SelectionChanging);
            tblStepGys.SelectionChanged +=new EventHandler(tblStepGys_SelectionChanged);
            Command_DownUp.Image = UIResource.ImageList.Images[UIResourceIndex.downarrow];
            Command_Suit.Image = UIResource.ImageList.Images[UIResourceIndex.MatchFee];
          

             listPrice=new ListPriceControl();      
            listPrice.Dock = System.Windows.Forms.DockStyle.Fill;
            listPrice.ItemForm = ItemForm;
            listPrice.m_PageName = "单价清单";
            // The price grid is bound to the project's price-list data object, which is also the
            // table txtFilter_TextChanged filters.
            listPrice.m_GridPrice.InitialBaseGrid(null , ItemForm.m_PrjModule.m_PrjLstPrice);
            panelPriceGrid.Controls.Add(listPrice);
            listPrice.OnRowDoubleClicked += new RowDoubleClicked(listPrice_OnRowDoubleClicked);

            comboBox1.Items.Add(PriceType.ConstructPrice);
            comboBox1.Items.Add(PriceType.InstallPrice);
            comboBox1.Items.Add(PriceType.SemiPrice);
            comboBox1.Items.Add(PriceType.SslPrice);
            comboBox1.Items.Add(PriceType.NonePrice);
            // Selecting the first category loads the grid with the construction price type right
            // away.
            comboBox1.SelectedIndex = 0;

            //======================
            foudation = new FoundationContro();
            foudation.ItemForm = this.ItemForm;
            foudation.CandoFlag = CanDoEnum.PrjStepFoundation;
            foudation.Dock = DockStyle.Fill;
            this.tblpageFoundation.Controls.Add(foudation);
            //======================
            machineFix = new MachineFixControl();
            machineFix.ItemForm = this.ItemForm;
            machineFix.CandoFlag = CanDoEnum.PrjStepMachineFix;
            machineFix.Dock = DockStyle.Fill;
            this.tblpageMachineFix.Controls.Add(machineFix);

            //======================
            SteelFix = new SteelFixControl();
            SteelFix.ItemForm = this.ItemForm;
            SteelFix.CandoFlag = CanDoEnum.PrjStepStllFix;
            SteelFix.Dock = DockStyle.Fill;
            this.tblpageSteelFix.Controls.Add(SteelFix);
            //======================
            TempFee = new TempFeeControl();
            TempFee.ItemForm = this.ItemForm;
            TempFee.CandoFlag = CanDoEnum.PrjStepTempFee;
            TempFee.Dock = DockStyle.Fill;
            this.tblpageTempFee.Controls.Add(TempFee);
            //=======================
            OtherFee = new OtherFeeControl();
            OtherFee.ItemForm = this.ItemForm;
            OtherFee.CandoFlag = CanDoEnum.PrjStepOhterFee;
            OtherFee.Dock = DockStyle.Fill;
            this.tblpageOhterFee.Controls.Add(OtherFee);

            // The foundation data grid gets the hidden quantity textbox as its UserData, so that
            // object can reach it.
            m_ItemForm.m_PrjModule.m_PrjStepFundation.TheGrid.UserData = this.textCalBase;

            tblStepGys.SelectedIndex = 0;
            // Each page gets this control as UserData, so the page can reach the shared price list
            // and options.
            foudation.UserData = this;
            machineFix.UserData = this;
            SteelFix.UserData = this;
            TempFee.UserData = this;
            OtherFee.UserData = this;


            // The house-fee button calls a handler on the temp-fee data object, not a method of
            // this class; the button starts hidden.
            btnComputeHouseFee.Click += new EventHandler(m_ItemForm.m_PrjModule.m_PrjStepTempFee.btnComputeHouseFeeSL_Click);
            this.btnPrice.Click+=new EventHandler(btnPrice_Click);
            // When ItemForm._type is 4, the steel tab is removed and the other four tabs are
            // renamed. In that case the tab with the foundation control is titled for auxiliary
            // works, and the tab with the temp-fee control is titled for building works.
            if (ItemForm._type == 4)
            {
                tblpageSteelFix.Visible = false;
                tblStepGys.TabPages.Remove(tblpageSteelFix);
                tblpageMachineFix.Title = "设备及安装工程";
                tblpageOhterFee.Title = "其他费用";
                tblpageFoundation.Title = "施工辅助工程";
                tblpageTempFee.Title = "建筑工程";
                // When the global ration sort ID also equals 90022, the foundation tab is removed
                // as well, which leaves three tabs.
                if (ItemForm.m_PrjModule.m_PrjProperty.TheGlobalRationSort.ID == 90022)
                {
                    tblpageFoundation.Visible = false;
                    tblStepGys.TabPages.Remove(tblpageFoundation);
                }
                
            }

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

        }

        /// <summary>
        /// Write-only. The two checks together toggle the panel only when isDown differs from
        /// value, so afterwards isDown equals value. For example, with value true and isDown false,
        /// the first check collapses the panel and the second check then does nothing. While value
        /// is true, the splitter and price grid are disabled.
        /// </summary>
        public bool ComposeMode
        {
            set
            {

                if (!isDown)
                {
                    if (value)
                        Command_Down_Click(null, null);
                }
                if (isDown)
                {
                    if (!value)
                        Command_Down_Click(null, null);
                }

                splitter1.Enabled = !value;
                panelPriceGrid.Enabled = !value;

            }

        }

        /// <summary>
        /// Runs the permission check on the current page only, then rebuilds the drive-fee
        /// commands.
        /// </summary>
        public override void PurviewAuthentication()
        {
            ChangeCando();
            UpdateDriveFeeCommand();
        }


        /// <summary>
        /// The same list instance is handed to both the machine and steel pages; it may be null
        /// when there are no rows or the query failed.
        /// </summary>
        public void UpdateDriveFeeCommand()
        {
            ArrayList cmds = GenDriveFeeCmd();
            this.machineFix.cmdDriveFees = cmds;
            this.SteelFix.cmdDriveFees = cmds;
        }

        private void ChangeCando()
        {
            PageControlBase tmp0 = getCurPage();
            if (tmp0 == null)
                return;
            tmp0.PurviewAuthentication();
        }

        /// <summary>
        /// Builds one C1Command per row returned by the drive-fee query. Each command shows the
        /// row's SB name and keeps the whole DataRow in UserData. It returns null instead of an
        /// empty list when there are no rows, and also after the exception handler has run.
        /// </summary>
        private ArrayList GenDriveFeeCmd()
        {
            PrjModule pmodule = ItemForm.m_PrjModule;
            try
            {
                ArrayList ret = new ArrayList();
                // The procedure name is sent as CommandType.Text, so it is run as a text batch
                // that names the procedure.
                DataSet ds = pmodule.ExecuteDataset(CommandType.Text, "dbo.GS_GetSBDriveFee_select");
                int iii = ds.Tables[0].Rows.Count;
                DataRow dr;
                C1Command cmd;
                foreach (DataRow dr_tmp in ds.Tables[0].Rows)
                {
                    cmd = new C1Command();
                    dr = dr_tmp as DataRow;
                    cmd.Text = dr[PrjSBDriveFeeCols.colSBName].ToString();
                    cmd.UserData = dr;
                    ret.Add(cmd);
                }
                if (ret.Count > 0)
                    return ret;
                return null;
            }
            catch (System.Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
                return null;
            }
        }

        /// <summary>
        /// Returns the first PageControlBase found among the selected tab's children. It returns
        /// null when no tab is selected, the tab is empty, or no child is a page control.
        /// </summary>
        private PageControlBase getCurPage()
        {
            Crownwood.Magic.Controls.TabPage tmp = this.tblStepGys.SelectedTab;
            if (tmp == null || tmp.Controls.Count == 0)
                return null;
            PageControlBase tmp2 = null;
            foreach (Control C in tmp.Controls)
            {
                if (C is PageControlBase)
                {
                    tmp2 = C as PageControlBase;
                    break;
                }
            }
            return tmp2;
        }

        private void tblStepGys_SelectionChanged(object sender, System.EventArgs e)
        {
            ChangeCando();
        }

        /// <summary>
        /// Each call flips the panel: an expanded panel collapses to height 0, and a collapsed one
        /// is restored to 200 (not the designer's 152). The arrow image then shows up while
        /// collapsed and down while expanded. ComposeMode calls this with null arguments, which the
        /// body never reads.
        /// </summary>
        private void Command_Down_Click(object sender, ClickEventArgs e)
        {
            if (isDown)
                panel1.Height = 200;
            else
                panel1.Height = 0;
            isDown = !isDown;
            Image tt = isDown ? UIResource.ImageList.Images[UIResourceIndex.uparrow] :
                               UIResource.ImageList.Images[UIResourceIndex.downarrow];
            Command_DownUp.Image = tt;
        }

        /// <summary>
        /// Reloads the price grid for the chosen price type, passing a fixed project-name string as
        /// the second argument. Any exception from the cast or the reload is caught and ignored.
        /// </summary>
        private void comboBox1_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            try
            {
                object priceType = ((PriceType)comboBox1.SelectedItem).Type;
                object ProjectName = "@@unkonown!!";
                object[] objs = new object[] { priceType, ProjectName };
                listPrice.m_GridPrice.UpdateData(true, objs, null);
            }
            catch (Exception)
            {
            }
        }

        private void tblStepGys_SelectionChanging(object sender, System.EventArgs e)
        {
        }


        /// <summary>
        /// Maps the selected page's control type to its matching PrjModule data object, or returns
        /// null when no known page is selected.
        /// </summary>
        private PrjStepGys.BasePrjStepGys getCurrentDataAccess()
        {
            PageControlBase tmp = getCurPage();
            if (tmp is FoundationContro)
                return ItemForm.m_PrjModule.m_PrjStepFundation;
            if (tmp is MachineFixControl)
                return ItemForm.m_PrjModule.m_PrjStepMachineFix;
            if (tmp is OtherFeeControl)
                return ItemForm.m_PrjModule.m_PrjStepOtherFee;
            if (tmp is SteelFixControl)
                return ItemForm.m_PrjModule.m_PrjStepStellFix;
            if (tmp is TempFeeControl)
                return ItemForm.m_PrjModule.m_PrjStepTempFee;
            return null;
        }
        /// <summary>
        /// Sends the chosen price row to PriceSelect on the data object of the current tab. The
        /// type checks are independent ifs, and since a page has only one of these types, at most
        /// one call is made.
        /// </summary>
        private void listPrice_OnRowDoubleClicked(C1.Win.C1FlexGrid.Row row, int colFixed)
        {
            PageControlBase tmp = getCurPage();
            if (tmp is FoundationContro)
                ItemForm.m_PrjModule.m_PrjStepFundation.PriceSelect(row, colFixed);
            if (tmp is MachineFixControl)
                ItemForm.m_PrjModule.m_PrjStepMachineFix.PriceSelect(row, colFixed);
            if (tmp is OtherFeeControl)
                ItemForm.m_PrjModule.m_PrjStepOtherFee.PriceSelect(row, colFixed);
            if (tmp is SteelFixControl)
                ItemForm.m_PrjModule.m_PrjStepStellFix.PriceSelect(row, colFixed);
            if (tmp is TempFeeControl)
                ItemForm.m_PrjModule.m_PrjStepTempFee.PriceSelect(row, colFixed);
        }
        /// <summary>
        /// Applies the price grid's current row as though it had been double-clicked, but only when
        /// the grid reports a valid selection.
        /// </summary>
        private void Command_Suita_Click(object sender, EventArgs e)
        {
            if (!listPrice.m_GridPrice.IsSelectionValid())
                return;

            this.listPrice_OnRowDoubleClicked(
                listPrice.m_GridPrice.Rows[listPrice.m_GridPrice.Row],
                listPrice.m_GridPrice.ColFixed
                );
        }

        /// <summary>
        /// Pages that LoadInitial has not created are made here and kept in the fields, so every
        /// page can be calculated even if the screen was never loaded.
        /// </summary>
        protected override void FuncCalcluteAll()
        {
            int i;
            PageControlBase[] pages = new PageControlBase[]{
                this.foudation = ((foudation != null) ? foudation : new FoundationContro()),
                this.machineFix = ((machineFix != null) ? machineFix : new MachineFixControl()),
                this.SteelFix = ((SteelFix != null) ? SteelFix : new SteelFixControl()),
                this.TempFee = ((TempFee != null) ? TempFee : new TempFeeControl()),
                this.OtherFee = ((OtherFee != null) ? OtherFee : new OtherFeeControl())
            };
            // Set after the array is built, so newly created pages also get ItemForm before
            // CalcluteAll runs.
            foudation.ItemForm = ItemForm;
            machineFix.ItemForm = ItemForm;
            SteelFix.ItemForm = ItemForm;
            TempFee.ItemForm = ItemForm;
            OtherFee.ItemForm = ItemForm;
            // The loop bound is the length of pages, which is indexed by fixed position:
            // foundation, machine, steel, temp, other.
            for (i = 0; i < pages.Length; i++)
            {
                pages[i].CalcluteAll();
            }
        }



        /// <summary>
        /// Every '%' in the template is replaced with the escaped text wrapped in '%'. Typing "ab"
        /// gives " PriceCode like '%ab%' or Name like '%ab%'". Setting RowFilter on the default
        /// view filters listPrice's grid at once.
        /// </summary>
        private void txtFilter_TextChanged(object sender, EventArgs e)
        {
            string strFilter = " PriceCode like '%' or Name like '%'";
            ItemForm.m_PrjModule.m_PrjLstPrice.TheDataTable.DefaultView.RowFilter = strFilter.Replace("%", "%" + EscapeLikeValue(this.txtFilter.Text) + "%");
        }

        /// <summary>
        /// Escapes text for a DataView LIKE pattern. The characters [, ], % and * are each wrapped
        /// in brackets so they match literally, and a single quote is doubled so it stays inside
        /// the quoted literal. For example, "5%" becomes "5[%]" and "O'K" becomes "O''K". Null
        /// input returns an empty string.
        /// </summary>
        private static string EscapeLikeValue(string value)
        {
            if (value == null)
                return string.Empty;
            StringBuilder sb = new StringBuilder(value.Length);
            foreach (char c in value)
            {
                switch (c)
                {
                    case '[':
                    case ']':
                    case '%':
                    case '*':
                        sb.Append('[').Append(c).Append(']');
                        break;
                    case '\'':
                        sb.Append("''");
                        break;
                    default:
                        sb.Append(c);
                        break;
                }
            }
            return sb.ToString();
        }


        /// <summary>
        /// Beyond the base behaviour, this re-enables the set-price button and the real-time
        /// option; DisableAllowEdit below turns the same two off.
        /// </summary>
        protected override void EnableAllowEdit()
        {
            base.EnableAllowEdit();
            this.Command_Suita.Enabled = true;
            this.checkBoxRealTime.Enabled = true;
        }

        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();
            this.Command_Suita.Enabled = false;
            this.checkBoxRealTime.Enabled = false;
        }

        /// <summary>
        /// Asks the current tab's data object to create unit prices in batch. Foundation and
        /// temp-fee pages pass 1, while machine and steel pages pass 2. The other-fee page has no
        /// branch, so the button does nothing there.
        /// </summary>
        private void btnPrice_Click(object sender, EventArgs e)
        {
            PageControlBase tmp = getCurPage();
            if (tmp is FoundationContro)
                ItemForm.m_PrjModule.m_PrjStepFundation.setPriceCreateBatch(1);
            if (tmp is MachineFixControl)
                ItemForm.m_PrjModule.m_PrjStepMachineFix.setPriceCreateBatch(2);
            if (tmp is SteelFixControl)
                ItemForm.m_PrjModule.m_PrjStepStellFix.setPriceCreateBatch(2);
            if (tmp is TempFeeControl)
                ItemForm.m_PrjModule.m_PrjStepTempFee.setPriceCreateBatch(1);
        }
    }
}
