/*
 * Shows the total-estimate page of a hydropower project: a header panel of rates and switches on
 * top, the estimate grid in the middle, and the yearly grid beside the machine-and-labour grid at
 * the bottom. LoadInitial binds each grid to its own data object in the item form's project
 * module, names the grids after the page, and loads the settings row that DataFromSource2UI later
 * copies into the header controls. Every header control shares one change handler, which
 * re-enables the rate boxes and calls the page's UpdateData(false). DataFromUI2Source parses the
 * controls back into the settings row and saves it.
 */
using System;
using System.Drawing;
using System.Data;
using System.Windows.Forms;

using ZalbeRex.prjfinalGYS;
using ZalbeRex.Enum;

namespace ZalbeRex.PageControls.FinalGYS
{
    /// <summary>
    /// 工程总概算(水电项目，类型1)。Twin of PrjAllGYSSL: the total-estimate grid (PrjMoneyFinal) with
    /// its parameters (PrjAllGysinfor) in the header; below it the phased yearly table
    /// (PrjMoneyFinalTime) and the yearly machine and labour costs (PrjMoneyFinalMachine) that only
    /// hydropower projects have.
    /// </summary>
    public class PrjAllGYS : PageControlBase
    {
        private System.Windows.Forms.Panel pnltitle;
        private System.Windows.Forms.Panel pnlMain;
        private System.Windows.Forms.Panel pnlBottom;
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.Splitter splitter2;
        private BaseGrid m_AllGYS;
        private BaseGrid m_FinalTime;
        private BaseGrid m_FinalMachine;
        private System.Windows.Forms.Label lblAllGys;
        private VbLibrary.VEditBox txtcaption;
        private System.Windows.Forms.Label lblCaption;
        private System.Windows.Forms.Label lblBankNum;
        private VbLibrary.VEditBox txtbankNum;
        private System.Windows.Forms.CheckBox ckbByhand;
        private VbLibrary.VEditBox txtPriceDiffFee;
        private System.Windows.Forms.Label label1;
        private VbLibrary.VEditBox txtBaseFeeP;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.CheckBox ckbUseMoneyYear;
        private System.Windows.Forms.CheckBox ckb2007NewWay;
        private System.ComponentModel.Container components = null;

        private ZalbeRex.prjfinalGYS.PrjAllGysinfor m_prjMoneyFinalInfor
        {
            // Read on every access, so it always reflects the module currently held by ItemForm.
            get { return ItemForm.m_PrjModule.m_PrjMoneyFinalInfor; }
        }

        public PrjAllGYS()
        {
            // specialIn attaches handlers to controls that InitializeComponent creates, so it has
            // to run second; before InitializeComponent those fields are still null and the +=
            // would throw a NullReferenceException.
            InitializeComponent();
            specialIn();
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

        #region 组件设计器生成的代码
        /// <summary>
        /// Layout: pnltitle is docked to the top, pnlBottom to the bottom with splitter1 above it,
        /// and pnlMain fills the rest. Inside pnlBottom, m_FinalTime is docked left at 470 pixels,
        /// splitter2 sits beside it, and m_FinalMachine fills the remainder. Docking follows the
        /// order of the Controls.Add calls, so reordering those calls changes the layout.
        /// </summary>
        private void InitializeComponent()
        {
            this.pnltitle = new System.Windows.Forms.Panel();
            this.ckb2007NewWay = new System.Windows.Forms.CheckBox();
            this.ckbUseMoneyYear = new System.Windows.Forms.CheckBox();
            this.txtPriceDiffFee = new VbLibrary.VEditBox();
            this.label1 = new System.Windows.Forms.Label();
            this.txtBaseFeeP = new VbLibrary.VEditBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtbankNum = new VbLibrary.VEditBox();
            this.lblCaption = new System.Windows.Forms.Label();
            this.txtcaption = new VbLibrary.VEditBox();
            this.lblAllGys = new System.Windows.Forms.Label();
            this.lblBankNum = new System.Windows.Forms.Label();
            this.ckbByhand = new System.Windows.Forms.CheckBox();
            this.pnlMain = new System.Windows.Forms.Panel();
            this.m_AllGYS = new BaseGrid();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.pnlBottom = new System.Windows.Forms.Panel();
            this.m_FinalTime = new BaseGrid();
            this.splitter2 = new System.Windows.Forms.Splitter();
            this.m_FinalMachine = new BaseGrid();
            this.pnltitle.SuspendLayout();
            this.pnlMain.SuspendLayout();
            this.pnlBottom.SuspendLayout();
            this.m_AllGYS.BeginInit();
            this.m_FinalTime.BeginInit();
            this.m_FinalMachine.BeginInit();
            this.SuspendLayout();
            // 
            // pnltitle
            // 
            this.pnltitle.Controls.Add(this.ckb2007NewWay);
            this.pnltitle.Controls.Add(this.ckbUseMoneyYear);
            this.pnltitle.Controls.Add(this.txtPriceDiffFee);
            this.pnltitle.Controls.Add(this.label1);
            this.pnltitle.Controls.Add(this.txtBaseFeeP);
            this.pnltitle.Controls.Add(this.label2);
            this.pnltitle.Controls.Add(this.txtbankNum);
            this.pnltitle.Controls.Add(this.lblCaption);
            this.pnltitle.Controls.Add(this.txtcaption);
            this.pnltitle.Controls.Add(this.lblAllGys);
            this.pnltitle.Controls.Add(this.lblBankNum);
            this.pnltitle.Controls.Add(this.ckbByhand);
            this.pnltitle.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnltitle.Location = new System.Drawing.Point(0, 0);
            this.pnltitle.Name = "pnltitle";
            this.pnltitle.Size = new System.Drawing.Size(952, 56);
            this.pnltitle.TabIndex = 0;
            // 
            // lblAllGys
            // 
            this.lblAllGys.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblAllGys.Location = new System.Drawing.Point(4, 4);
            this.lblAllGys.Name = "lblAllGys";
            this.lblAllGys.Size = new System.Drawing.Size(84, 20);
            this.lblAllGys.Text = "工程总概算:";
            this.lblAllGys.TextAlign = System.Drawing.ContentAlignment.BottomRight;
            // 
            // label1
            // 
            this.label1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label1.Location = new System.Drawing.Point(88, 4);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(108, 20);
            this.label1.Text = "基本预备费率(%):";
            this.label1.TextAlign = System.Drawing.ContentAlignment.BottomRight;
            // 
            // txtBaseFeeP
            // 
            this.txtBaseFeeP.Location = new System.Drawing.Point(198, 4);
            this.txtBaseFeeP.Name = "txtBaseFeeP";
            this.txtBaseFeeP.Size = new System.Drawing.Size(64, 21);
            this.txtBaseFeeP.TabIndex = 1;
            this.txtBaseFeeP.Text = "";
            this.txtBaseFeeP.XKey = "";
            this.txtBaseFeeP.XRowIndex = 0;
            // 
            // label2
            // 
            this.label2.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label2.Location = new System.Drawing.Point(266, 4);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(96, 20);
            this.label2.Text = "年物价指数(%):";
            this.label2.TextAlign = System.Drawing.ContentAlignment.BottomRight;
            // 
            // txtPriceDiffFee
            // 
            this.txtPriceDiffFee.Location = new System.Drawing.Point(364, 4);
            this.txtPriceDiffFee.Name = "txtPriceDiffFee";
            this.txtPriceDiffFee.Size = new System.Drawing.Size(64, 21);
            this.txtPriceDiffFee.TabIndex = 2;
            this.txtPriceDiffFee.Text = "";
            this.txtPriceDiffFee.XKey = "";
            this.txtPriceDiffFee.XRowIndex = 0;
            // 
            // lblCaption
            // 
            this.lblCaption.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblCaption.Location = new System.Drawing.Point(432, 4);
            this.lblCaption.Name = "lblCaption";
            this.lblCaption.Size = new System.Drawing.Size(96, 20);
            this.lblCaption.Text = "资本金比例(%):";
            this.lblCaption.TextAlign = System.Drawing.ContentAlignment.BottomRight;
            // 
            // txtcaption
            // 
            this.txtcaption.Location = new System.Drawing.Point(530, 4);
            this.txtcaption.Name = "txtcaption";
            this.txtcaption.Size = new System.Drawing.Size(64, 21);
            this.txtcaption.TabIndex = 3;
            this.txtcaption.Text = "";
            this.txtcaption.XKey = "";
            this.txtcaption.XRowIndex = 0;
            // 
            // lblBankNum
            // 
            this.lblBankNum.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblBankNum.Location = new System.Drawing.Point(598, 4);
            this.lblBankNum.Name = "lblBankNum";
            this.lblBankNum.Size = new System.Drawing.Size(120, 20);
            this.lblBankNum.Text = "建设期贷款利率(%):";
            this.lblBankNum.TextAlign = System.Drawing.ContentAlignment.BottomRight;
            // 
            // txtbankNum
            // 
            this.txtbankNum.Location = new System.Drawing.Point(720, 4);
            this.txtbankNum.Name = "txtbankNum";
            this.txtbankNum.Size = new System.Drawing.Size(64, 21);
            this.txtbankNum.TabIndex = 4;
            this.txtbankNum.Text = "";
            this.txtbankNum.XKey = "";
            this.txtbankNum.XRowIndex = 0;
            // 
            // ckbByhand
            // 
            this.ckbByhand.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(255)), ((System.Byte)(255)), ((System.Byte)(192)));
            this.ckbByhand.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckbByhand.Location = new System.Drawing.Point(792, 4);
            this.ckbByhand.Name = "ckbByhand";
            this.ckbByhand.Size = new System.Drawing.Size(80, 20);
            this.ckbByhand.TabIndex = 5;
            this.ckbByhand.Text = "手填利息";
            this.ckbByhand.UseVisualStyleBackColor = false;
            // 
            // ckbUseMoneyYear
            // 
            this.ckbUseMoneyYear.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(255)), ((System.Byte)(255)), ((System.Byte)(192)));
            this.ckbUseMoneyYear.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckbUseMoneyYear.Location = new System.Drawing.Point(8, 30);
            this.ckbUseMoneyYear.Name = "ckbUseMoneyYear";
            this.ckbUseMoneyYear.Size = new System.Drawing.Size(140, 20);
            this.ckbUseMoneyYear.TabIndex = 6;
            this.ckbUseMoneyYear.Text = "项目不计算资金流";
            this.ckbUseMoneyYear.UseVisualStyleBackColor = false;
            // 
            // ckb2007NewWay
            // 
            this.ckb2007NewWay.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(255)), ((System.Byte)(255)), ((System.Byte)(192)));
            this.ckb2007NewWay.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckb2007NewWay.Location = new System.Drawing.Point(156, 30);
            this.ckb2007NewWay.Name = "ckb2007NewWay";
            this.ckb2007NewWay.Size = new System.Drawing.Size(520, 20);
            this.ckb2007NewWay.TabIndex = 7;
            this.ckb2007NewWay.Text = "静态=分年度+基本预备费，各项费用以分年度为基础计算（不选中则以资金流为基础）";
            this.ckb2007NewWay.UseVisualStyleBackColor = false;
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.m_AllGYS);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.TabIndex = 1;
            // 
            // m_AllGYS
            // 
            this.m_AllGYS.AutoResize = false;
            this.m_AllGYS.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_AllGYS.ExtendLastCol = true;
            this.m_AllGYS.GridCaption = "";
            this.m_AllGYS.GridName = "";
            this.m_AllGYS.isFresh = false;
            this.m_AllGYS.Name = "m_AllGYS";
            this.m_AllGYS.ParentGrid = null;
            this.m_AllGYS.PrimaryKeyName = "";
            this.m_AllGYS.Rows.DefaultSize = 18;
            this.m_AllGYS.ShowCursor = true;
            this.m_AllGYS.UIElement = null;
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(952, 3);
            this.splitter1.TabStop = false;
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.m_FinalMachine);
            this.pnlBottom.Controls.Add(this.splitter2);
            this.pnlBottom.Controls.Add(this.m_FinalTime);
            this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new System.Drawing.Size(952, 150);
            this.pnlBottom.TabIndex = 2;
            // 
            // m_FinalTime
            // 
            this.m_FinalTime.AutoResize = false;
            this.m_FinalTime.Dock = System.Windows.Forms.DockStyle.Left;
            this.m_FinalTime.ExtendLastCol = true;
            this.m_FinalTime.GridCaption = "";
            this.m_FinalTime.GridName = "";
            this.m_FinalTime.Name = "m_FinalTime";
            this.m_FinalTime.ParentGrid = null;
            this.m_FinalTime.PrimaryKeyName = "";
            this.m_FinalTime.Rows.DefaultSize = 18;
            this.m_FinalTime.Size = new System.Drawing.Size(470, 150);
            this.m_FinalTime.UIElement = null;
            // 
            // splitter2
            // 
            this.splitter2.Dock = System.Windows.Forms.DockStyle.Left;
            this.splitter2.Name = "splitter2";
            this.splitter2.Size = new System.Drawing.Size(3, 150);
            this.splitter2.TabStop = false;
            // 
            // m_FinalMachine
            // 
            this.m_FinalMachine.AutoResize = false;
            this.m_FinalMachine.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_FinalMachine.ExtendLastCol = true;
            this.m_FinalMachine.GridCaption = "";
            this.m_FinalMachine.GridName = "";
            this.m_FinalMachine.Name = "m_FinalMachine";
            this.m_FinalMachine.ParentGrid = null;
            this.m_FinalMachine.PrimaryKeyName = "";
            this.m_FinalMachine.Rows.DefaultSize = 18;
            this.m_FinalMachine.UIElement = null;
            // 
            // PrjAllGYS
            // 
            this.Controls.Add(this.pnlMain);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.pnlBottom);
            this.Controls.Add(this.pnltitle);
            this.Name = "PrjAllGYS";
            this.Size = new System.Drawing.Size(952, 480);
            this.pnltitle.ResumeLayout(false);
            this.pnlMain.ResumeLayout(false);
            this.pnlBottom.ResumeLayout(false);
            this.m_AllGYS.EndInit();
            this.m_FinalTime.EndInit();
            this.m_FinalMachine.EndInit();
            this.ResumeLayout(false);
        }
        #endregion

        protected override void LoadInitial()
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            base.LoadInitial();
            // All three grids share the project's grid settings, and each one is bound to a
            // different data object of the same project module.
            m_AllGYS.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_prjMoneyFinal);
            m_FinalTime.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_prjMoneyFinalTime);
            m_FinalMachine.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_prjMoneyFinalMachine);
            m_PageName = EnumPageName.FinalGYS;
            // Each grid name is the page enum's name followed by a suffix, for example FinalGYS +
            // "_MoneyFinal" gives "FinalGYS_MoneyFinal". m_PageName must therefore be set before
            // these lines run.
            m_AllGYS.GridName = m_PageName + "_MoneyFinal";
            m_FinalTime.GridName = m_PageName + "_MoneyFinalTime";
            m_FinalMachine.GridName = m_PageName + "_MoneyFinalMachine";
            m_AllGYS.UpdateData(true, null, null);
            // The estimate grid receives the seven header controls, in this order, through
            // UserData4.
            m_AllGYS.UserData4 = new Control[] { ckbByhand, txtbankNum, txtcaption, txtBaseFeeP, txtPriceDiffFee, ckbUseMoneyYear, ckb2007NewWay };
            // The header settings are loaded here because DataFromSource2UI reads them.
            m_prjMoneyFinalInfor.UpdateData(false, null, null);

            // This sets the enabled state from ckbByhand once at load; later toggles reach
            // SetEnabledByHand through the shared change handler.
            SetEnabledByHand();
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }

        /// <summary>
        /// Setting a check box's Checked to a different value raises CheckedChanged, so filling the
        /// header can itself run the shared handler.
        /// </summary>
        protected override void DataFromSource2UI()
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            ckbUseMoneyYear.Checked = m_prjMoneyFinalInfor.ComputeByMoneyYear;
            ckb2007NewWay.Checked = m_prjMoneyFinalInfor.GYS200NewWay;
            ckbByhand.Checked = m_prjMoneyFinalInfor.GYSByhand;
            // The decimals are written with ToString() in the current culture, which is the same
            // culture decimal.Parse reads them back with in DataFromUI2Source.
            txtbankNum.Text = m_prjMoneyFinalInfor.GYSbankNum.ToString();
            txtcaption.Text = m_prjMoneyFinalInfor.GYScaption.ToString();
            txtBaseFeeP.Text = m_prjMoneyFinalInfor.baseFeeP.ToString();
            txtPriceDiffFee.Text = m_prjMoneyFinalInfor.PriceDiffFee.ToString();
            m_AllGYS.UpdateData(true, null, null);
            m_FinalTime.UpdateData(true, null, null);
            m_FinalMachine.UpdateData(true, null, null);
            base.DataFromSource2UI();
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }

        /// <summary>
        /// The header values are written into the loaded settings row and saved; the row carries
        /// every column the update needs, the unchanged ones included.
        /// </summary>
        protected override void DataFromUI2Source()
        {
            try
            {
                // Nothing is written unless the settings have been loaded into a table that has at
                // least one row.
                if (m_prjMoneyFinalInfor.m_DataSet.Tables.Count <= 0 || m_prjMoneyFinalInfor.m_DataSet.Tables[0].Rows.Count <= 0)
                    return;
                m_prjMoneyFinalInfor.GYSByhand = ckbByhand.Checked;
                // decimal.Parse throws on an empty or non-numeric box such as "" or "abc". When
                // that happens, GYSByhand keeps the value assigned just above, the remaining
                // fields are not set, the save below is skipped, and the exception goes to the
                // common handler.
                m_prjMoneyFinalInfor.GYSbankNum = decimal.Parse(txtbankNum.Text);
                m_prjMoneyFinalInfor.GYScaption = decimal.Parse(txtcaption.Text);
                m_prjMoneyFinalInfor.baseFeeP = decimal.Parse(txtBaseFeeP.Text);
                m_prjMoneyFinalInfor.PriceDiffFee = decimal.Parse(txtPriceDiffFee.Text);
                m_prjMoneyFinalInfor.ComputeByMoneyYear = ckbUseMoneyYear.Checked;
                m_prjMoneyFinalInfor.GYS200NewWay = ckb2007NewWay.Checked;
                // The whole loaded row is sent with DataRowState.Modified, so the columns that
                // were not changed are written with their current values.
                m_prjMoneyFinalInfor.UpdateData(true, m_prjMoneyFinalInfor.m_Row, DataRowState.Modified);
            }
            catch (Exception e)
            {
                Function.ExceptionFinction.HandleOtherExption(e, null);
            }
        }

        /// <summary>
        /// All seven header controls share one handler, so an edit in any of them re-evaluates the
        /// enabled states and calls UpdateData(false).
        /// </summary>
        private void specialIn()
        {
            this.txtcaption.TextChanged += new EventHandler(txtcaption_TextChanged);
            this.txtbankNum.TextChanged += new EventHandler(txtcaption_TextChanged);
            this.ckbByhand.CheckedChanged += new EventHandler(txtcaption_TextChanged);
            this.txtBaseFeeP.TextChanged += new EventHandler(txtcaption_TextChanged);
            this.txtPriceDiffFee.TextChanged += new EventHandler(txtcaption_TextChanged);
            this.ckbUseMoneyYear.CheckedChanged += new EventHandler(txtcaption_TextChanged);
            this.ckb2007NewWay.CheckedChanged += new EventHandler(txtcaption_TextChanged);
        }

        /// <summary>
        /// Only ckbByhand drives the enabled states; ckbUseMoneyYear and ckb2007NewWay stay enabled
        /// whether it is checked or not.
        /// </summary>
        private void SetEnabledByHand()
        {
            // The four rates are entered only while the interest is not typed by hand.
            txtbankNum.Enabled = !ckbByhand.Checked;
            txtcaption.Enabled = !ckbByhand.Checked;
            txtBaseFeeP.Enabled = !ckbByhand.Checked;
            txtPriceDiffFee.Enabled = !ckbByhand.Checked;
        }

        /// <summary>
        /// Despite its name, this handler serves the text boxes and the check boxes alike; it
        /// doesn't look at sender.
        /// </summary>
        private void txtcaption_TextChanged(object sender, EventArgs e)
        {
            SetEnabledByHand();
            UpdateData(false);
        }

        /// <summary>
        /// Recalculates the estimate through ComputEnd on its data object; an error here is shown
        /// as a plain message box instead of going to the common exception handler.
        /// </summary>
        protected override void FuncCalcluteAll()
        {
            try
            {
                m_ItemForm.m_PrjModule.m_prjMoneyFinal.ComputEnd();
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message);
            }
        }

        protected override void EnableAllowEdit()
        {
            base.EnableAllowEdit();
            // Enabling or disabling pnltitle covers every header control inside it together with
            // the grids handled by the base class.
            pnltitle.Enabled = true;
        }

        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();
            pnltitle.Enabled = false;
        }

        protected override void FuncRefreshDataForSelected()
        {
            // The row index is restored, not the record, so rows added or removed above it after
            // the refresh move the selection to a different record.
            int row = m_AllGYS.Row;
            base.FuncRefreshDataForSelected();
            m_AllGYS.UpdateData(true, null, null);
            m_FinalTime.UpdateData(true, null, null);
            m_FinalMachine.UpdateData(true, null, null);
            m_AllGYS.Row = row;
        }

        public override BaseGrid[] SortedBaseGrid
        {
            get
            {
                // A new array is built on each access, in the order estimate, yearly, machine.
                return new BaseGrid[] { m_AllGYS, m_FinalTime, m_FinalMachine };
            }
        }
    }
}
