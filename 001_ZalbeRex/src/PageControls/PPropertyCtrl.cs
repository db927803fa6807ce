/*
 * Shows one project's property record in a page of editors, lets the user edit it, and writes it
 * back. DataFromSource2UI refreshes _PrjProperty and fills the controls. DataFromUI2Source parses
 * the controls back into _PrjProperty, with fallback values for bad numbers, and writes its first
 * row. The editors share a changed flag: a TextChanged event sets it and the next Leave saves
 * through the base UpdateData. The check boxes and buttons run SQL directly on the module's
 * database to remove price-difference rows, cancel a comparison link, set the area and volume
 * units, or convert the ration sort from 100 to 200.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

using ZalbeRex.Function;
using ZalbeRex.Dialog;
using ZalbeRex.Dialog.ChangeMachine;

using ZalbeRex.PrjManage;
using ZalbeRex.PrjMaterialCal;
namespace ZalbeRex.PageControls
{
    /// <summary>
    /// PPropertyCtrl 页面的摘要说明。
    /// </summary>
    public class PPropertyCtrl : PageControlBase
    {
        /// <summary>
        /// Resolved on every access through ItemForm.m_PrjModule, so it follows whatever module the
        /// owning form holds. Every data method and handler below reads and writes through it.
        /// </summary>
        PrjManage.PrjProperty _PrjProperty
        {
            get { return ItemForm.m_PrjModule.m_PrjProperty; }
        }
        public override void PurviewAuthentication()
        {
            base.PurviewAuthentication();
        }
        #region 构造函数

        /// <summary>
        /// _itemtype is stored after SpecialInitial has wired the handlers. Only DataFromSource2UI
        /// reads it, to decide which unit and 2014 controls to hide.
        /// </summary>
        public PPropertyCtrl(int itemtype)
            : base()
        {
            //
            // Windows 窗体设计器支持所必需的
            //
            InitializeComponent();
            //--
            m_PageName = Enum.EnumPageName.Property;

            //在此处添加任何构造函数代码
            SpecialInitial();
            _itemtype = itemtype;
        }
        #endregion

        #region 释放

        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // InitializeComponent never assigns components, so it stays null and only the base
            // disposal does any work.
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }
        #endregion

        #region Windows 窗体设计器生成的代码

        private System.ComponentModel.Container components = null;
        internal System.Windows.Forms.Label Label4;
        internal System.Windows.Forms.TextBox TItemPlace;
        internal System.Windows.Forms.TextBox TCheckName;
        internal System.Windows.Forms.TextBox TEditUnit;
        internal System.Windows.Forms.TextBox TCheckUnit;
        internal System.Windows.Forms.TextBox TCheckCode;
        internal System.Windows.Forms.TextBox TEditerCode;
        internal System.Windows.Forms.DateTimePicker DEditTime;
        internal System.Windows.Forms.Panel Panel2;
        internal System.Windows.Forms.Label Label12;
        internal System.Windows.Forms.TextBox TItemName;
        internal System.Windows.Forms.TextBox TEditerName;
        internal System.Windows.Forms.GroupBox GroupBox4;
        internal System.Windows.Forms.TextBox TWatchUnit;
        internal System.Windows.Forms.TextBox TConstructUnit;
        internal System.Windows.Forms.TextBox TBuildUnit;
        internal System.Windows.Forms.Label Label18;
        internal System.Windows.Forms.Label Label16;
        internal System.Windows.Forms.Label Label15;
        internal System.Windows.Forms.GroupBox GroupBox3;
        internal System.Windows.Forms.TextBox LFormula;
        internal System.Windows.Forms.CheckBox CheckLimit;
        internal System.Windows.Forms.Button BEditFormula;
        internal System.Windows.Forms.Label Label7;
        internal System.Windows.Forms.GroupBox GroupBox1;
        internal System.Windows.Forms.Label Label11;
        internal System.Windows.Forms.Label Label10;
        internal System.Windows.Forms.Label Label9;
        internal System.Windows.Forms.Button Button1;
        internal System.Windows.Forms.Label Label22;
        internal System.Windows.Forms.Label Label21;
        internal System.Windows.Forms.Label Label20;
        internal System.Windows.Forms.Label Label19;
        internal System.Windows.Forms.Label Label17;
        internal System.Windows.Forms.Label Label14;
        internal System.Windows.Forms.Label Label13;
        internal System.Windows.Forms.Label Label3;
        internal System.Windows.Forms.Label Label2;
        internal System.Windows.Forms.Label Label1;
        private VbLibrary.VEditBox VManualNum;
        private VbLibrary.VEditBox VMaterialNum;
        private VbLibrary.VEditBox VMachineNum;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.RichTextBox TMemo;
        private System.Windows.Forms.Panel pnlMemo;
        internal System.Windows.Forms.Label label6;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.CheckBox ckbISGYs;
        private VbLibrary.VEditBox vtxtGysNum;
        private System.Windows.Forms.Button btnSetHightnum;
        private System.Windows.Forms.ComboBox comboBoxUnit;
        private System.Windows.Forms.Label labelunit;
        private VbLibrary.VEditBox vtxtGysNumMachine;
        private VbLibrary.VEditBox vtxtGysNumMaterial;
        internal System.Windows.Forms.Label label5;
        internal System.Windows.Forms.Label label8;
        internal System.Windows.Forms.Label label23;
        internal System.Windows.Forms.Label label24;
        internal System.Windows.Forms.Label label25;
        private System.Windows.Forms.CheckBox ckblistMulti;
        internal System.Windows.Forms.Button btnChangeMachine;
        internal System.Windows.Forms.Label lblCompare;
        internal System.Windows.Forms.Button btnCancelCompare;
        internal System.Windows.Forms.Button btn07to13;
        private System.Windows.Forms.Label label26;
        private System.Windows.Forms.ComboBox ckbItemType;
        private VbLibrary.VEditBox VJlFee;
        private VbLibrary.VEditBox VDesignFee;
        internal System.Windows.Forms.Label label27;
        internal System.Windows.Forms.Label label28;
        internal System.Windows.Forms.Button btnAdmin;
        internal System.Windows.Forms.TextBox LRationSort;
        internal System.Windows.Forms.Button btnShowOther;
        internal System.Windows.Forms.Button ButtonSetUnit;
        private System.Windows.Forms.CheckBox ckb2014;
        private System.Windows.Forms.Button button2;
        private VbLibrary.VEditBox VItemPrice;
        private int _itemtype;
        private int UsedNumber = 0;

        /// <summary>
        /// panel1 is docked left at 592 pixels wide and holds all the property editors. panel3
        /// fills the rest with the memo box. Several controls start hidden but are still bound by
        /// SpecialInitial and the data methods. These include GroupBox4, CheckLimit, Button1,
        /// VMaterialNum, the two fee boxes and the item type combo. Note that btnSetHightnum is
        /// wired to button2_Click, while button2 is wired to button2_Click_1.
        /// </summary>
        private void InitializeComponent()
        {
            this.Label4 = new System.Windows.Forms.Label();
            this.TItemPlace = new System.Windows.Forms.TextBox();
            this.TCheckName = new System.Windows.Forms.TextBox();
            this.TEditUnit = new System.Windows.Forms.TextBox();
            this.TCheckUnit = new System.Windows.Forms.TextBox();
            this.TCheckCode = new System.Windows.Forms.TextBox();
            this.TEditerCode = new System.Windows.Forms.TextBox();
            this.DEditTime = new System.Windows.Forms.DateTimePicker();
            this.Panel2 = new System.Windows.Forms.Panel();
            this.btnShowOther = new System.Windows.Forms.Button();
            this.Label12 = new System.Windows.Forms.Label();
            this.btnChangeMachine = new System.Windows.Forms.Button();
            this.LRationSort = new System.Windows.Forms.TextBox();
            this.TItemName = new System.Windows.Forms.TextBox();
            this.TEditerName = new System.Windows.Forms.TextBox();
            this.GroupBox4 = new System.Windows.Forms.GroupBox();
            this.TWatchUnit = new System.Windows.Forms.TextBox();
            this.TConstructUnit = new System.Windows.Forms.TextBox();
            this.TBuildUnit = new System.Windows.Forms.TextBox();
            this.Label18 = new System.Windows.Forms.Label();
            this.Label15 = new System.Windows.Forms.Label();
            this.Label16 = new System.Windows.Forms.Label();
            this.GroupBox3 = new System.Windows.Forms.GroupBox();
            this.LFormula = new System.Windows.Forms.TextBox();
            this.CheckLimit = new System.Windows.Forms.CheckBox();
            this.BEditFormula = new System.Windows.Forms.Button();
            this.Label7 = new System.Windows.Forms.Label();
            this.button2 = new System.Windows.Forms.Button();
            this.GroupBox1 = new System.Windows.Forms.GroupBox();
            this.btnSetHightnum = new System.Windows.Forms.Button();
            this.VMachineNum = new VbLibrary.VEditBox();
            this.VMaterialNum = new VbLibrary.VEditBox();
            this.VManualNum = new VbLibrary.VEditBox();
            this.Label11 = new System.Windows.Forms.Label();
            this.Label10 = new System.Windows.Forms.Label();
            this.Label9 = new System.Windows.Forms.Label();
            this.Button1 = new System.Windows.Forms.Button();
            this.Label22 = new System.Windows.Forms.Label();
            this.Label21 = new System.Windows.Forms.Label();
            this.Label20 = new System.Windows.Forms.Label();
            this.Label19 = new System.Windows.Forms.Label();
            this.Label17 = new System.Windows.Forms.Label();
            this.Label14 = new System.Windows.Forms.Label();
            this.Label13 = new System.Windows.Forms.Label();
            this.Label3 = new System.Windows.Forms.Label();
            this.Label2 = new System.Windows.Forms.Label();
            this.Label1 = new System.Windows.Forms.Label();
            this.VItemPrice = new VbLibrary.VEditBox();
            this.panel1 = new System.Windows.Forms.Panel();
            this.ckb2014 = new System.Windows.Forms.CheckBox();
            this.ButtonSetUnit = new System.Windows.Forms.Button();
            this.btnAdmin = new System.Windows.Forms.Button();
            this.btnCancelCompare = new System.Windows.Forms.Button();
            this.btn07to13 = new System.Windows.Forms.Button();
            this.lblCompare = new System.Windows.Forms.Label();
            this.ckblistMulti = new System.Windows.Forms.CheckBox();
            this.label25 = new System.Windows.Forms.Label();
            this.label24 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.label23 = new System.Windows.Forms.Label();
            this.vtxtGysNumMaterial = new VbLibrary.VEditBox();
            this.vtxtGysNumMachine = new VbLibrary.VEditBox();
            this.ckbISGYs = new System.Windows.Forms.CheckBox();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.label28 = new System.Windows.Forms.Label();
            this.label27 = new System.Windows.Forms.Label();
            this.VDesignFee = new VbLibrary.VEditBox();
            this.VJlFee = new VbLibrary.VEditBox();
            this.ckbItemType = new System.Windows.Forms.ComboBox();
            this.label26 = new System.Windows.Forms.Label();
            this.labelunit = new System.Windows.Forms.Label();
            this.comboBoxUnit = new System.Windows.Forms.ComboBox();
            this.vtxtGysNum = new VbLibrary.VEditBox();
            this.label6 = new System.Windows.Forms.Label();
            this.panel3 = new System.Windows.Forms.Panel();
            this.pnlMemo = new System.Windows.Forms.Panel();
            this.TMemo = new System.Windows.Forms.RichTextBox();
            this.Panel2.SuspendLayout();
            this.GroupBox4.SuspendLayout();
            this.GroupBox3.SuspendLayout();
            this.GroupBox1.SuspendLayout();
            this.panel1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.panel3.SuspendLayout();
            this.pnlMemo.SuspendLayout();
            this.SuspendLayout();
            // 
            // Label4
            // 
            this.Label4.Dock = System.Windows.Forms.DockStyle.Top;
            this.Label4.Location = new System.Drawing.Point(0, 0);
            this.Label4.Name = "Label4";
            this.Label4.Size = new System.Drawing.Size(248, 24);
            this.Label4.TabIndex = 49;
            this.Label4.Text = "编制说明:";
            this.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // TItemPlace
            // 
            this.TItemPlace.Location = new System.Drawing.Point(88, 137);
            this.TItemPlace.MaxLength = 50;
            this.TItemPlace.Name = "TItemPlace";
            this.TItemPlace.Size = new System.Drawing.Size(480, 21);
            this.TItemPlace.TabIndex = 8;
            this.TItemPlace.Text = "";
            // 
            // TCheckName
            // 
            this.TCheckName.Location = new System.Drawing.Point(88, 89);
            this.TCheckName.MaxLength = 50;
            this.TCheckName.Name = "TCheckName";
            this.TCheckName.Size = new System.Drawing.Size(82, 21);
            this.TCheckName.TabIndex = 5;
            this.TCheckName.Text = "";
            // 
            // TEditUnit
            // 
            this.TEditUnit.Location = new System.Drawing.Point(88, 65);
            this.TEditUnit.MaxLength = 50;
            this.TEditUnit.Name = "TEditUnit";
            this.TEditUnit.Size = new System.Drawing.Size(480, 21);
            this.TEditUnit.TabIndex = 4;
            this.TEditUnit.Text = "";
            // 
            // TCheckUnit
            // 
            this.TCheckUnit.Location = new System.Drawing.Point(88, 113);
            this.TCheckUnit.MaxLength = 50;
            this.TCheckUnit.Name = "TCheckUnit";
            this.TCheckUnit.Size = new System.Drawing.Size(480, 21);
            this.TCheckUnit.TabIndex = 7;
            this.TCheckUnit.Text = "";
            // 
            // TCheckCode
            // 
            this.TCheckCode.Location = new System.Drawing.Point(264, 89);
            this.TCheckCode.MaxLength = 50;
            this.TCheckCode.Name = "TCheckCode";
            this.TCheckCode.Size = new System.Drawing.Size(106, 21);
            this.TCheckCode.TabIndex = 6;
            this.TCheckCode.Text = "";
            // 
            // TEditerCode
            // 
            this.TEditerCode.Location = new System.Drawing.Point(264, 41);
            this.TEditerCode.MaxLength = 50;
            this.TEditerCode.Name = "TEditerCode";
            this.TEditerCode.Size = new System.Drawing.Size(106, 21);
            this.TEditerCode.TabIndex = 2;
            this.TEditerCode.Text = "";
            // 
            // DEditTime
            // 
            this.DEditTime.Location = new System.Drawing.Point(456, 41);
            this.DEditTime.Name = "DEditTime";
            this.DEditTime.Size = new System.Drawing.Size(112, 21);
            this.DEditTime.TabIndex = 3;
            // 
            // Panel2
            // 
            this.Panel2.Controls.Add(this.btnShowOther);
            this.Panel2.Controls.Add(this.Label12);
            this.Panel2.Controls.Add(this.btnChangeMachine);
            this.Panel2.Controls.Add(this.LRationSort);
            this.Panel2.Location = new System.Drawing.Point(8, 296);
            this.Panel2.Name = "Panel2";
            this.Panel2.Size = new System.Drawing.Size(581, 26);
            this.Panel2.TabIndex = 46;
            // 
            // btnShowOther
            // 
            this.btnShowOther.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnShowOther.Location = new System.Drawing.Point(476, 1);
            this.btnShowOther.Name = "btnShowOther";
            this.btnShowOther.Size = new System.Drawing.Size(106, 22);
            this.btnShowOther.TabIndex = 22;
            this.btnShowOther.Text = "下载安装其它定额";
            this.btnShowOther.Click += new System.EventHandler(this.btnShowOther_Click);
            // 
            // Label12
            // 
            this.Label12.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label12.Location = new System.Drawing.Point(10, 7);
            this.Label12.Name = "Label12";
            this.Label12.Size = new System.Drawing.Size(55, 13);
            this.Label12.TabIndex = 0;
            this.Label12.Text = "定额版本:";
            // 
            // btnChangeMachine
            // 
            this.btnChangeMachine.Enabled = false;
            this.btnChangeMachine.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnChangeMachine.Location = new System.Drawing.Point(484, 1);
            this.btnChangeMachine.Name = "btnChangeMachine";
            this.btnChangeMachine.Size = new System.Drawing.Size(60, 22);
            this.btnChangeMachine.TabIndex = 16;
            this.btnChangeMachine.Text = "更换台时";
            this.btnChangeMachine.Visible = false;
            this.btnChangeMachine.Click += new System.EventHandler(this.btnChangeMachine_Click);
            // 
            // LRationSort
            // 
            this.LRationSort.Location = new System.Drawing.Point(72, 2);
            this.LRationSort.MaxLength = 50;
            this.LRationSort.Name = "LRationSort";
            this.LRationSort.ReadOnly = true;
            this.LRationSort.Size = new System.Drawing.Size(402, 21);
            this.LRationSort.TabIndex = 21;
            this.LRationSort.Text = "";
            // 
            // TItemName
            // 
            this.TItemName.Location = new System.Drawing.Point(88, 17);
            this.TItemName.MaxLength = 50;
            this.TItemName.Name = "TItemName";
            this.TItemName.Size = new System.Drawing.Size(480, 21);
            this.TItemName.TabIndex = 0;
            this.TItemName.Text = "";
            // 
            // TEditerName
            // 
            this.TEditerName.Location = new System.Drawing.Point(88, 41);
            this.TEditerName.MaxLength = 50;
            this.TEditerName.Name = "TEditerName";
            this.TEditerName.Size = new System.Drawing.Size(82, 21);
            this.TEditerName.TabIndex = 1;
            this.TEditerName.Text = "";
            // 
            // GroupBox4
            // 
            this.GroupBox4.Controls.Add(this.TWatchUnit);
            this.GroupBox4.Controls.Add(this.TConstructUnit);
            this.GroupBox4.Controls.Add(this.TBuildUnit);
            this.GroupBox4.Controls.Add(this.Label18);
            this.GroupBox4.Controls.Add(this.Label15);
            this.GroupBox4.Controls.Add(this.Label16);
            this.GroupBox4.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.GroupBox4.Location = new System.Drawing.Point(592, 160);
            this.GroupBox4.Name = "GroupBox4";
            this.GroupBox4.Size = new System.Drawing.Size(560, 90);
            this.GroupBox4.TabIndex = 45;
            this.GroupBox4.TabStop = false;
            this.GroupBox4.Text = "相关单位";
            this.GroupBox4.Visible = false;
            // 
            // TWatchUnit
            // 
            this.TWatchUnit.Location = new System.Drawing.Point(82, 42);
            this.TWatchUnit.MaxLength = 50;
            this.TWatchUnit.Name = "TWatchUnit";
            this.TWatchUnit.Size = new System.Drawing.Size(480, 21);
            this.TWatchUnit.TabIndex = 5;
            this.TWatchUnit.Text = "";
            // 
            // TConstructUnit
            // 
            this.TConstructUnit.Location = new System.Drawing.Point(662, 38);
            this.TConstructUnit.MaxLength = 50;
            this.TConstructUnit.Name = "TConstructUnit";
            this.TConstructUnit.Size = new System.Drawing.Size(400, 21);
            this.TConstructUnit.TabIndex = 3;
            this.TConstructUnit.Text = "";
            // 
            // TBuildUnit
            // 
            this.TBuildUnit.Location = new System.Drawing.Point(80, 15);
            this.TBuildUnit.MaxLength = 50;
            this.TBuildUnit.Name = "TBuildUnit";
            this.TBuildUnit.Size = new System.Drawing.Size(480, 21);
            this.TBuildUnit.TabIndex = 1;
            this.TBuildUnit.Text = "";
            // 
            // Label18
            // 
            this.Label18.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label18.Location = new System.Drawing.Point(10, 20);
            this.Label18.Name = "Label18";
            this.Label18.Size = new System.Drawing.Size(54, 16);
            this.Label18.TabIndex = 0;
            this.Label18.Text = "建设单位:";
            // 
            // Label15
            // 
            this.Label15.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label15.Location = new System.Drawing.Point(12, 48);
            this.Label15.Name = "Label15";
            this.Label15.Size = new System.Drawing.Size(54, 16);
            this.Label15.TabIndex = 4;
            this.Label15.Text = "监理单位:";
            // 
            // Label16
            // 
            this.Label16.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label16.Location = new System.Drawing.Point(548, 38);
            this.Label16.Name = "Label16";
            this.Label16.Size = new System.Drawing.Size(24, 16);
            this.Label16.TabIndex = 2;
            this.Label16.Text = "投标单位:";
            this.Label16.Visible = false;
            // 
            // GroupBox3
            // 
            this.GroupBox3.Controls.Add(this.LFormula);
            this.GroupBox3.Controls.Add(this.CheckLimit);
            this.GroupBox3.Controls.Add(this.BEditFormula);
            this.GroupBox3.Controls.Add(this.Label7);
            this.GroupBox3.Controls.Add(this.button2);
            this.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.GroupBox3.Location = new System.Drawing.Point(8, 400);
            this.GroupBox3.Name = "GroupBox3";
            this.GroupBox3.Size = new System.Drawing.Size(581, 120);
            this.GroupBox3.TabIndex = 47;
            this.GroupBox3.TabStop = false;
            this.GroupBox3.Text = "材料单价";
            // 
            // LFormula
            // 
            this.LFormula.Location = new System.Drawing.Point(77, 20);
            this.LFormula.Multiline = true;
            this.LFormula.Name = "LFormula";
            this.LFormula.ReadOnly = true;
            this.LFormula.Size = new System.Drawing.Size(411, 70);
            this.LFormula.TabIndex = 1;
            this.LFormula.Text = "";
            // 
            // CheckLimit
            // 
            this.CheckLimit.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CheckLimit.Location = new System.Drawing.Point(77, 94);
            this.CheckLimit.Name = "CheckLimit";
            this.CheckLimit.Size = new System.Drawing.Size(417, 16);
            this.CheckLimit.TabIndex = 22;
            this.CheckLimit.Text = "在分部概算部分列出价差(注意：选中该项后将删除所有取费类别的价差项)";
            this.CheckLimit.Visible = false;
            this.CheckLimit.CheckedChanged += new System.EventHandler(this.CheckLimit_CheckedChanged);
            // 
            // BEditFormula
            // 
            this.BEditFormula.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.BEditFormula.Location = new System.Drawing.Point(496, 38);
            this.BEditFormula.Name = "BEditFormula";
            this.BEditFormula.Size = new System.Drawing.Size(84, 40);
            this.BEditFormula.TabIndex = 21;
            this.BEditFormula.Text = "设置公式";
            this.BEditFormula.Click += new System.EventHandler(this.BEditFormula_Click);
            // 
            // Label7
            // 
            this.Label7.AutoSize = true;
            this.Label7.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label7.Location = new System.Drawing.Point(13, 25);
            this.Label7.Name = "Label7";
            this.Label7.Size = new System.Drawing.Size(60, 17);
            this.Label7.TabIndex = 0;
            this.Label7.Text = "计算公式:";
            // 
            // button2
            // 
            this.button2.Location = new System.Drawing.Point(500, 82);
            this.button2.Name = "button2";
            this.button2.TabIndex = 67;
            this.button2.Text = "button2";
            this.button2.Visible = false;
            this.button2.Click += new System.EventHandler(this.button2_Click_1);
            // 
            // GroupBox1
            // 
            this.GroupBox1.Controls.Add(this.btnSetHightnum);
            this.GroupBox1.Controls.Add(this.VMachineNum);
            this.GroupBox1.Controls.Add(this.VMaterialNum);
            this.GroupBox1.Controls.Add(this.VManualNum);
            this.GroupBox1.Controls.Add(this.Label11);
            this.GroupBox1.Controls.Add(this.Label10);
            this.GroupBox1.Controls.Add(this.Label9);
            this.GroupBox1.Controls.Add(this.Button1);
            this.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.GroupBox1.Location = new System.Drawing.Point(8, 336);
            this.GroupBox1.Name = "GroupBox1";
            this.GroupBox1.Size = new System.Drawing.Size(488, 56);
            this.GroupBox1.TabIndex = 48;
            this.GroupBox1.TabStop = false;
            this.GroupBox1.Text = "高程调整系数";
            // 
            // btnSetHightnum
            // 
            this.btnSetHightnum.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnSetHightnum.Location = new System.Drawing.Point(338, 24);
            this.btnSetHightnum.Name = "btnSetHightnum";
            this.btnSetHightnum.Size = new System.Drawing.Size(68, 24);
            this.btnSetHightnum.TabIndex = 19;
            this.btnSetHightnum.Text = "设置";
            this.btnSetHightnum.Click += new System.EventHandler(this.button2_Click);
            // 
            // VMachineNum
            // 
            this.VMachineNum.Location = new System.Drawing.Point(230, 24);
            this.VMachineNum.Name = "VMachineNum";
            this.VMachineNum.TabIndex = 18;
            this.VMachineNum.Text = "";
            this.VMachineNum.XKey = "";
            this.VMachineNum.XRowIndex = 0;
            // 
            // VMaterialNum
            // 
            this.VMaterialNum.Location = new System.Drawing.Point(468, 24);
            this.VMaterialNum.Name = "VMaterialNum";
            this.VMaterialNum.TabIndex = 20;
            this.VMaterialNum.Text = "";
            this.VMaterialNum.Visible = false;
            this.VMaterialNum.XKey = "";
            this.VMaterialNum.XRowIndex = 0;
            // 
            // VManualNum
            // 
            this.VManualNum.Location = new System.Drawing.Point(68, 22);
            this.VManualNum.Name = "VManualNum";
            this.VManualNum.TabIndex = 17;
            this.VManualNum.Text = "";
            this.VManualNum.XKey = "";
            this.VManualNum.XRowIndex = 0;
            // 
            // Label11
            // 
            this.Label11.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label11.Location = new System.Drawing.Point(25, 23);
            this.Label11.Name = "Label11";
            this.Label11.Size = new System.Drawing.Size(35, 16);
            this.Label11.TabIndex = 0;
            this.Label11.Text = "人工:";
            // 
            // Label10
            // 
            this.Label10.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label10.Location = new System.Drawing.Point(444, 26);
            this.Label10.Name = "Label10";
            this.Label10.Size = new System.Drawing.Size(33, 16);
            this.Label10.TabIndex = 2;
            this.Label10.Text = "材料:";
            this.Label10.Visible = false;
            // 
            // Label9
            // 
            this.Label9.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label9.Location = new System.Drawing.Point(190, 26);
            this.Label9.Name = "Label9";
            this.Label9.Size = new System.Drawing.Size(33, 16);
            this.Label9.TabIndex = 4;
            this.Label9.Text = "机械:";
            // 
            // Button1
            // 
            this.Button1.Enabled = false;
            this.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Button1.Location = new System.Drawing.Point(134, 60);
            this.Button1.Name = "Button1";
            this.Button1.Size = new System.Drawing.Size(164, 32);
            this.Button1.TabIndex = 0;
            this.Button1.Text = "按机械分类设置调整系数";
            this.Button1.Visible = false;
            this.Button1.Click += new System.EventHandler(this.Button1_Click);
            // 
            // Label22
            // 
            this.Label22.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label22.Location = new System.Drawing.Point(184, 44);
            this.Label22.Name = "Label22";
            this.Label22.Size = new System.Drawing.Size(70, 13);
            this.Label22.TabIndex = 30;
            this.Label22.Text = "编制人证号:";
            // 
            // Label21
            // 
            this.Label21.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label21.Location = new System.Drawing.Point(184, 91);
            this.Label21.Name = "Label21";
            this.Label21.Size = new System.Drawing.Size(69, 13);
            this.Label21.TabIndex = 38;
            this.Label21.Text = "审核人证号:";
            // 
            // Label20
            // 
            this.Label20.Location = new System.Drawing.Point(8, 68);
            this.Label20.Name = "Label20";
            this.Label20.Size = new System.Drawing.Size(60, 13);
            this.Label20.TabIndex = 34;
            this.Label20.Text = "编制单位:";
            // 
            // Label19
            // 
            this.Label19.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label19.Location = new System.Drawing.Point(392, 44);
            this.Label19.Name = "Label19";
            this.Label19.Size = new System.Drawing.Size(56, 13);
            this.Label19.TabIndex = 32;
            this.Label19.Text = "编制时间:";
            // 
            // Label17
            // 
            this.Label17.Location = new System.Drawing.Point(8, 117);
            this.Label17.Name = "Label17";
            this.Label17.Size = new System.Drawing.Size(60, 13);
            this.Label17.TabIndex = 40;
            this.Label17.Text = "审核单位:";
            // 
            // Label14
            // 
            this.Label14.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label14.Location = new System.Drawing.Point(8, 141);
            this.Label14.Name = "Label14";
            this.Label14.Size = new System.Drawing.Size(70, 13);
            this.Label14.TabIndex = 42;
            this.Label14.Text = "工程所在地:";
            // 
            // Label13
            // 
            this.Label13.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label13.Location = new System.Drawing.Point(8, 167);
            this.Label13.Name = "Label13";
            this.Label13.Size = new System.Drawing.Size(70, 13);
            this.Label13.TabIndex = 44;
            this.Label13.Text = "工程总造价:";
            // 
            // Label3
            // 
            this.Label3.Location = new System.Drawing.Point(8, 92);
            this.Label3.Name = "Label3";
            this.Label3.Size = new System.Drawing.Size(60, 13);
            this.Label3.TabIndex = 36;
            this.Label3.Text = "审核人:";
            // 
            // Label2
            // 
            this.Label2.Location = new System.Drawing.Point(8, 44);
            this.Label2.Name = "Label2";
            this.Label2.Size = new System.Drawing.Size(60, 13);
            this.Label2.TabIndex = 28;
            this.Label2.Text = "编制人:";
            // 
            // Label1
            // 
            this.Label1.Location = new System.Drawing.Point(8, 20);
            this.Label1.Name = "Label1";
            this.Label1.Size = new System.Drawing.Size(60, 14);
            this.Label1.TabIndex = 26;
            this.Label1.Text = "工程名称:";
            // 
            // VItemPrice
            // 
            this.VItemPrice.Location = new System.Drawing.Point(88, 161);
            this.VItemPrice.Name = "VItemPrice";
            this.VItemPrice.Size = new System.Drawing.Size(96, 21);
            this.VItemPrice.TabIndex = 9;
            this.VItemPrice.Text = "";
            this.VItemPrice.XKey = "";
            this.VItemPrice.XRowIndex = 0;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.ckb2014);
            this.panel1.Controls.Add(this.ButtonSetUnit);
            this.panel1.Controls.Add(this.btnAdmin);
            this.panel1.Controls.Add(this.btnCancelCompare);
            this.panel1.Controls.Add(this.btn07to13);
            this.panel1.Controls.Add(this.lblCompare);
            this.panel1.Controls.Add(this.ckblistMulti);
            this.panel1.Controls.Add(this.label25);
            this.panel1.Controls.Add(this.label24);
            this.panel1.Controls.Add(this.label5);
            this.panel1.Controls.Add(this.label8);
            this.panel1.Controls.Add(this.label23);
            this.panel1.Controls.Add(this.vtxtGysNumMaterial);
            this.panel1.Controls.Add(this.vtxtGysNumMachine);
            this.panel1.Controls.Add(this.ckbISGYs);
            this.panel1.Controls.Add(this.groupBox2);
            this.panel1.Controls.Add(this.GroupBox4);
            this.panel1.Controls.Add(this.Panel2);
            this.panel1.Controls.Add(this.GroupBox3);
            this.panel1.Controls.Add(this.GroupBox1);
            this.panel1.Controls.Add(this.vtxtGysNum);
            this.panel1.Controls.Add(this.label6);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Left;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(592, 592);
            this.panel1.TabIndex = 52;
            // 
            // ckb2014
            // 
            this.ckb2014.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckb2014.Location = new System.Drawing.Point(328, 561);
            this.ckb2014.Name = "ckb2014";
            this.ckb2014.Size = new System.Drawing.Size(168, 24);
            this.ckb2014.TabIndex = 66;
            this.ckb2014.Text = "采用水利2014年编制办法";
            // 
            // ButtonSetUnit
            // 
            this.ButtonSetUnit.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonSetUnit.Location = new System.Drawing.Point(504, 346);
            this.ButtonSetUnit.Name = "ButtonSetUnit";
            this.ButtonSetUnit.Size = new System.Drawing.Size(84, 40);
            this.ButtonSetUnit.TabIndex = 65;
            this.ButtonSetUnit.Text = "项目单位设置";
            this.ButtonSetUnit.Click += new System.EventHandler(this.ButtonSetUnit_Click);
            // 
            // btnAdmin
            // 
            this.btnAdmin.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnAdmin.Location = new System.Drawing.Point(16, 562);
            this.btnAdmin.Name = "btnAdmin";
            this.btnAdmin.Size = new System.Drawing.Size(80, 23);
            this.btnAdmin.TabIndex = 64;
            this.btnAdmin.Text = "管理员功能";
            this.btnAdmin.Click += new System.EventHandler(this.btnAdmin_Click);
            // 
            // btnCancelCompare
            // 
            this.btnCancelCompare.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnCancelCompare.Location = new System.Drawing.Point(496, 528);
            this.btnCancelCompare.Name = "btnCancelCompare";
            this.btnCancelCompare.Size = new System.Drawing.Size(80, 23);
            this.btnCancelCompare.TabIndex = 63;
            this.btnCancelCompare.Text = "撤消比选关联";
            this.btnCancelCompare.Click += new System.EventHandler(this.btnCancelCompare_Click);
            // 
            // btn07to13
            // 
            this.btn07to13.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btn07to13.Location = new System.Drawing.Point(368, 528);
            this.btn07to13.Name = "btn07to13";
            this.btn07to13.Size = new System.Drawing.Size(120, 23);
            this.btn07to13.TabIndex = 63;
            this.btn07to13.Text = "（编规）07转换13";
            this.btn07to13.Visible = false;
            this.btn07to13.Click += new System.EventHandler(this.btn07to13_Click);
            // 
            // lblCompare
            // 
            this.lblCompare.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblCompare.ForeColor = System.Drawing.Color.Red;
            this.lblCompare.Location = new System.Drawing.Point(24, 528);
            this.lblCompare.Name = "lblCompare";
            this.lblCompare.Size = new System.Drawing.Size(464, 32);
            this.lblCompare.TabIndex = 62;
            this.lblCompare.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // ckblistMulti
            // 
            this.ckblistMulti.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckblistMulti.Location = new System.Drawing.Point(448, 256);
            this.ckblistMulti.Name = "ckblistMulti";
            this.ckblistMulti.Size = new System.Drawing.Size(128, 24);
            this.ckblistMulti.TabIndex = 15;
            this.ckblistMulti.Text = "单价中计列估算扩大";
            // 
            // label25
            // 
            this.label25.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label25.Font = new System.Drawing.Font("宋体", 12F);
            this.label25.Location = new System.Drawing.Point(424, 264);
            this.label25.Name = "label25";
            this.label25.Size = new System.Drawing.Size(16, 16);
            this.label25.TabIndex = 61;
            this.label25.Text = "%";
            this.label25.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label24
            // 
            this.label24.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label24.Font = new System.Drawing.Font("宋体", 12F);
            this.label24.Location = new System.Drawing.Point(288, 264);
            this.label24.Name = "label24";
            this.label24.Size = new System.Drawing.Size(16, 16);
            this.label24.TabIndex = 60;
            this.label24.Text = "%";
            this.label24.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label5
            // 
            this.label5.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label5.Location = new System.Drawing.Point(40, 264);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(35, 16);
            this.label5.TabIndex = 57;
            this.label5.Text = "人工:";
            // 
            // label8
            // 
            this.label8.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label8.Location = new System.Drawing.Point(312, 264);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(33, 16);
            this.label8.TabIndex = 58;
            this.label8.Text = "材料:";
            // 
            // label23
            // 
            this.label23.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label23.Location = new System.Drawing.Point(176, 264);
            this.label23.Name = "label23";
            this.label23.Size = new System.Drawing.Size(33, 16);
            this.label23.TabIndex = 59;
            this.label23.Text = "机械:";
            // 
            // vtxtGysNumMaterial
            // 
            this.vtxtGysNumMaterial.Location = new System.Drawing.Point(352, 256);
            this.vtxtGysNumMaterial.Name = "vtxtGysNumMaterial";
            this.vtxtGysNumMaterial.Size = new System.Drawing.Size(64, 21);
            this.vtxtGysNumMaterial.TabIndex = 14;
            this.vtxtGysNumMaterial.Text = "";
            this.vtxtGysNumMaterial.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.vtxtGysNumMaterial.XKey = "";
            this.vtxtGysNumMaterial.XRowIndex = 0;
            // 
            // vtxtGysNumMachine
            // 
            this.vtxtGysNumMachine.Location = new System.Drawing.Point(216, 256);
            this.vtxtGysNumMachine.Name = "vtxtGysNumMachine";
            this.vtxtGysNumMachine.Size = new System.Drawing.Size(64, 21);
            this.vtxtGysNumMachine.TabIndex = 13;
            this.vtxtGysNumMachine.Text = "";
            this.vtxtGysNumMachine.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.vtxtGysNumMachine.XKey = "";
            this.vtxtGysNumMachine.XRowIndex = 0;
            // 
            // ckbISGYs
            // 
            this.ckbISGYs.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckbISGYs.Location = new System.Drawing.Point(16, 224);
            this.ckbISGYs.Name = "ckbISGYs";
            this.ckbISGYs.Size = new System.Drawing.Size(80, 24);
            this.ckbISGYs.TabIndex = 11;
            this.ckbISGYs.Text = "投资估算";
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.label28);
            this.groupBox2.Controls.Add(this.label27);
            this.groupBox2.Controls.Add(this.VDesignFee);
            this.groupBox2.Controls.Add(this.VJlFee);
            this.groupBox2.Controls.Add(this.ckbItemType);
            this.groupBox2.Controls.Add(this.label26);
            this.groupBox2.Controls.Add(this.Label17);
            this.groupBox2.Controls.Add(this.Label2);
            this.groupBox2.Controls.Add(this.Label19);
            this.groupBox2.Controls.Add(this.Label13);
            this.groupBox2.Controls.Add(this.TItemPlace);
            this.groupBox2.Controls.Add(this.TCheckCode);
            this.groupBox2.Controls.Add(this.Label14);
            this.groupBox2.Controls.Add(this.TEditUnit);
            this.groupBox2.Controls.Add(this.TCheckUnit);
            this.groupBox2.Controls.Add(this.Label3);
            this.groupBox2.Controls.Add(this.TEditerCode);
            this.groupBox2.Controls.Add(this.DEditTime);
            this.groupBox2.Controls.Add(this.VItemPrice);
            this.groupBox2.Controls.Add(this.Label1);
            this.groupBox2.Controls.Add(this.TItemName);
            this.groupBox2.Controls.Add(this.TCheckName);
            this.groupBox2.Controls.Add(this.TEditerName);
            this.groupBox2.Controls.Add(this.Label22);
            this.groupBox2.Controls.Add(this.Label21);
            this.groupBox2.Controls.Add(this.Label20);
            this.groupBox2.Controls.Add(this.labelunit);
            this.groupBox2.Controls.Add(this.comboBoxUnit);
            this.groupBox2.Location = new System.Drawing.Point(8, 8);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(576, 200);
            this.groupBox2.TabIndex = 52;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "工程特性";
            // 
            // label28
            // 
            this.label28.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label28.Location = new System.Drawing.Point(192, 192);
            this.label28.Name = "label28";
            this.label28.Size = new System.Drawing.Size(88, 13);
            this.label28.TabIndex = 63;
            this.label28.Text = "勘测设计费(元):";
            this.label28.Visible = false;
            // 
            // label27
            // 
            this.label27.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label27.Location = new System.Drawing.Point(8, 194);
            this.label27.Name = "label27";
            this.label27.Size = new System.Drawing.Size(70, 13);
            this.label27.TabIndex = 62;
            this.label27.Text = "监理费(元):";
            this.label27.Visible = false;
            // 
            // VDesignFee
            // 
            this.VDesignFee.Location = new System.Drawing.Point(288, 189);
            this.VDesignFee.Name = "VDesignFee";
            this.VDesignFee.Size = new System.Drawing.Size(104, 21);
            this.VDesignFee.TabIndex = 61;
            this.VDesignFee.Text = "";
            this.VDesignFee.Visible = false;
            this.VDesignFee.XKey = "";
            this.VDesignFee.XRowIndex = 0;
            // 
            // VJlFee
            // 
            this.VJlFee.Location = new System.Drawing.Point(88, 189);
            this.VJlFee.Name = "VJlFee";
            this.VJlFee.Size = new System.Drawing.Size(96, 21);
            this.VJlFee.TabIndex = 60;
            this.VJlFee.Text = "";
            this.VJlFee.Visible = false;
            this.VJlFee.XKey = "";
            this.VJlFee.XRowIndex = 0;
            // 
            // ckbItemType
            // 
            this.ckbItemType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.ckbItemType.Items.AddRange(new object[] {
            "枢纽工程",
            "引水河道工程"});
            this.ckbItemType.Location = new System.Drawing.Point(464, 192);
            this.ckbItemType.Name = "ckbItemType";
            this.ckbItemType.Size = new System.Drawing.Size(104, 20);
            this.ckbItemType.TabIndex = 59;
            this.ckbItemType.Visible = false;
            // 
            // label26
            // 
            this.label26.Location = new System.Drawing.Point(376, 192);
            this.label26.Name = "label26";
            this.label26.Size = new System.Drawing.Size(56, 16);
            this.label26.TabIndex = 58;
            this.label26.Text = "工程性质";
            this.label26.Visible = false;
            // 
            // labelunit
            // 
            this.labelunit.Location = new System.Drawing.Point(192, 168);
            this.labelunit.Name = "labelunit";
            this.labelunit.Size = new System.Drawing.Size(120, 16);
            this.labelunit.TabIndex = 57;
            this.labelunit.Text = "分部概算计算单位";
            // 
            // comboBoxUnit
            // 
            this.comboBoxUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxUnit.Items.AddRange(new object[] {
            "元",
            "万元"});
            this.comboBoxUnit.Location = new System.Drawing.Point(312, 161);
            this.comboBoxUnit.Name = "comboBoxUnit";
            this.comboBoxUnit.Size = new System.Drawing.Size(80, 20);
            this.comboBoxUnit.TabIndex = 10;
            // 
            // vtxtGysNum
            // 
            this.vtxtGysNum.Location = new System.Drawing.Point(80, 256);
            this.vtxtGysNum.Name = "vtxtGysNum";
            this.vtxtGysNum.Size = new System.Drawing.Size(64, 21);
            this.vtxtGysNum.TabIndex = 12;
            this.vtxtGysNum.Text = "";
            this.vtxtGysNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.vtxtGysNum.XKey = "";
            this.vtxtGysNum.XRowIndex = 0;
            // 
            // label6
            // 
            this.label6.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label6.Font = new System.Drawing.Font("宋体", 12F);
            this.label6.Location = new System.Drawing.Point(152, 264);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(16, 16);
            this.label6.TabIndex = 44;
            this.label6.Text = "%";
            this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // panel3
            // 
            this.panel3.Controls.Add(this.pnlMemo);
            this.panel3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel3.Location = new System.Drawing.Point(592, 0);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(248, 592);
            this.panel3.TabIndex = 53;
            // 
            // pnlMemo
            // 
            this.pnlMemo.Controls.Add(this.TMemo);
            this.pnlMemo.Controls.Add(this.Label4);
            this.pnlMemo.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMemo.Location = new System.Drawing.Point(0, 0);
            this.pnlMemo.Name = "pnlMemo";
            this.pnlMemo.Size = new System.Drawing.Size(248, 592);
            this.pnlMemo.TabIndex = 51;
            // 
            // TMemo
            // 
            this.TMemo.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.TMemo.Location = new System.Drawing.Point(8, 24);
            this.TMemo.Name = "TMemo";
            this.TMemo.Size = new System.Drawing.Size(232, 560);
            this.TMemo.TabIndex = 24;
            this.TMemo.Text = "";
            // 
            // PPropertyCtrl
            // 
            this.Controls.Add(this.panel3);
            this.Controls.Add(this.panel1);
            this.Name = "PPropertyCtrl";
            this.Size = new System.Drawing.Size(840, 592);
            this.Panel2.ResumeLayout(false);
            this.GroupBox4.ResumeLayout(false);
            this.GroupBox3.ResumeLayout(false);
            this.GroupBox1.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.groupBox2.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            this.pnlMemo.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion
        #region 初始化

        /// <summary>
        /// Shared by all bound editors. Any TextChanged sets it, and the next Leave of any bound
        /// editor consumes it, so a save happens once per focus exit rather than once per
        /// keystroke.
        /// </summary>
        private bool changed = false;  //数据有修改
        /// <summary>
        /// PPropertyCtrl_Load fills this from ITEMSETUP, and btnCancelCompare_Click uses it to
        /// address the main project's database. It stays empty until Load has run.
        /// </summary>
        string _MainItemDataBaseName = "";
        /// <summary>
        /// 特殊的初始化-初始化界面与数据层的映射关系
        /// </summary>
        private void SpecialInitial()
        {
            // The array literal compiles only because VEditBox derives from TextBox, so the
            // numeric boxes get the same change and leave handlers as the plain text boxes.
            foreach (TextBox o in new TextBox[] { TItemName, TEditerName, TEditerCode, TEditUnit, TCheckName, TCheckCode, TCheckUnit, TItemPlace, VItemPrice, TBuildUnit, TConstructUnit, TWatchUnit, LFormula, VManualNum, VMaterialNum, VMachineNum, vtxtGysNum, vtxtGysNumMachine, vtxtGysNumMaterial, VJlFee, VDesignFee })
            {

                o.TextChanged += new EventHandler(TextBox_TextChanged);
                o.Leave += new EventHandler(TextBox_Leave);
            }
            // The date picker is not covered by the changed flag, so losing focus saves it
            // unconditionally.
            this.DEditTime.LostFocus += new EventHandler(DEditTime_LostFocus);
            //--
            TMemo.TextChanged += new EventHandler(TextBox_TextChanged);
            TMemo.Leave += new EventHandler(TextBox_Leave);
            // --
            this.ckbISGYs.CheckedChanged += new EventHandler(ckbISGYs_CheckedChanged);
            this.ckblistMulti.CheckedChanged += new EventHandler(ckblistMulti_CheckedChanged);
            //--
            this.Load += new EventHandler(PPropertyCtrl_Load);
            // CheckLimit has both CheckedChanged, wired in InitializeComponent, and this Click. On
            // a user click the state flips and CheckedChanged runs before Click. Programmatic
            // assignments raise only CheckedChanged, so the deleting SQL in CheckLimit_Click runs
            // only on user clicks.
            this.CheckLimit.Click += new EventHandler(CheckLimit_Click);

            // Both combo boxes join the same changed-flag protocol: a selection change marks the
            // page dirty and leaving the combo saves it.
            this.comboBoxUnit.SelectedIndexChanged += new EventHandler(TextBox_TextChanged);
            this.comboBoxUnit.Leave += new EventHandler(TextBox_Leave);
            this.ckbItemType.Leave += new EventHandler(TextBox_Leave);
            this.ckbItemType.SelectedIndexChanged += new EventHandler(TextBox_TextChanged);
            this.ckbISGYs.Click += new EventHandler(ckbISGYs_Click);
            this.ckb2014.Click += new EventHandler(ckb2014_Click);
            Application.Idle += new EventHandler(Application_Idle);
            // If bit value 8 is set in the user's ability mask, the whole page is disabled, and
            // all child controls with it.
            if ((VbLibrary.DataLayer.FoundationConnstr.UserAbility & 8) != 0)
                Enabled = false;

        }

        #endregion
        #region 数据更新

        /// <summary>
        /// 数据从数据集到用户界面
        /// </summary>
        protected override void DataFromSource2UI()
        {


            // The record is refreshed with false before any property is read, so the controls show
            // current values and not ones cached from an earlier load.
            _PrjProperty.UpdateData(false, null, null);
            //根据数据库初始化数据界面的属性	
            TItemName.Text = _PrjProperty.PrjName;  //工程名称
            TEditerName.Text = _PrjProperty.EditerName;
            TEditerCode.Text = _PrjProperty.EditerCode;
            DEditTime.Text = _PrjProperty.EditTime;
            TEditUnit.Text = _PrjProperty.EditUnit;
            TCheckName.Text = _PrjProperty.CheckerName;
            TCheckCode.Text = _PrjProperty.CheckerCode;
            TCheckUnit.Text = _PrjProperty.CheckUnit;
            TItemPlace.Text = _PrjProperty.ItemPlace;
            // These assignments also raise TextChanged, so the changed flag can be set without any
            // typing. The next Leave then saves the values back unchanged.
            VItemPrice.Text = _PrjProperty.TotalFee.ToString();
            TMemo.Text = _PrjProperty.Memo;


            TBuildUnit.Text = _PrjProperty.BuildUnit;
            TConstructUnit.Text = _PrjProperty.ConstructUnit;
            TWatchUnit.Text = _PrjProperty.WatchUnit;
            LFormula.Text = _PrjProperty.MaterialCalFormula;
            VManualNum.Text = _PrjProperty.ManualNum.ToString();
            VMaterialNum.Text = _PrjProperty.MaterialNum.ToString();
            VMachineNum.Text = _PrjProperty.MachineNum.ToString();

            LRationSort.Text = _PrjProperty.RationSort;
            vtxtGysNum.Text = _PrjProperty.GysNum.ToString();

            VDesignFee.Text = _PrjProperty.ItemDesignFee.ToString();
            VJlFee.Text = _PrjProperty.ItemJLFee.ToString();
            // ckbItemType holds two items, so ItemEngineerType must be -1, 0 or 1. Any other value
            // makes the SelectedIndex setter throw.
            this.ckbItemType.SelectedIndex = _PrjProperty.ItemEngineerType;
            //是否显示价差体现
            bool m_ILimitPril = _PrjProperty.LimitPrice;
            bool m_ISshowNum = _PrjProperty.isShowGysNum;
            this.vtxtGysNumMachine.Text = _PrjProperty.GYSMachineNum.ToString();
            this.vtxtGysNumMaterial.Text = _PrjProperty.GYSMaterialNum.ToString();
            this.ckbISGYs.Checked = _PrjProperty.ckbISGys;
            this.ckblistMulti.Checked = m_ISshowNum;
            this.CheckLimit.Checked = m_ILimitPril;
            this.ItemForm.Text = _PrjProperty.PrjName;

            this.ckb2014.Checked = _PrjProperty.is2014;
            // CalcluteUnit is matched within a small tolerance: 1 selects 元 and 10000 selects 万元.
            // Any other value, such as 1000, leaves the combo's previous text in place.
            if (System.Math.Abs(_PrjProperty.CalcluteUnit - 1) < (Decimal)0.0000001) comboBoxUnit.Text = "元";
            if (System.Math.Abs(_PrjProperty.CalcluteUnit - 10000) < (Decimal)0.0000001) comboBoxUnit.Text = "万元";
            // Item types 1 and 4 hide the unit selector and the 2014 option. Item type 2 keeps the
            // 2014 option only when RationSortID is 500.
            if (_itemtype == 1 || _itemtype == 4)
            {
                comboBoxUnit.Visible = false;
                labelunit.Visible = false;
                this.ckb2014.Visible = false;
            }
            if (_itemtype == 2)
                if (_PrjProperty.RationSortID != 500)
                    this.ckb2014.Visible = false;
            // btn07to13 starts hidden, and this is the only place that shows it, when the ration
            // sort is 100.
            if (_PrjProperty.RationSortID == 100) this.btn07to13.Visible = true;
        }


        /// <summary>
        /// 数据从用户界面到数据集
        /// </summary>
        protected override void DataFromUI2Source()
        {
            //数据从用户界面到源数据
            try
            {
                _PrjProperty.PrjName = this.TItemName.Text;
                _PrjProperty.EditerName = this.TEditerName.Text;
                _PrjProperty.EditerCode = this.TEditerCode.Text;
                _PrjProperty.EditTime = this.DEditTime.Text;
                _PrjProperty.EditUnit = this.TEditUnit.Text;
                _PrjProperty.CheckerName = this.TCheckName.Text;
                _PrjProperty.CheckerCode = this.TCheckCode.Text;
                _PrjProperty.CheckUnit = this.TCheckUnit.Text;
                _PrjProperty.ItemPlace = this.TItemPlace.Text;
                _PrjProperty.ItemEngineerType = this.ckbItemType.SelectedIndex;
                // Each numeric box is parsed separately and a failure falls back to a default, so
                // one bad entry does not abort the save. For example, an empty VJlFee makes
                // decimal.Parse throw FormatException and ItemJLFee becomes 0.
                try
                {
                    _PrjProperty.ItemJLFee = decimal.Parse(VJlFee.Text);
                }
                catch (System.Exception)
                {
                    _PrjProperty.ItemJLFee = 0;
                }
                try
                {
                    _PrjProperty.ItemDesignFee = decimal.Parse(VDesignFee.Text);
                }
                catch (System.Exception)
                {
                    _PrjProperty.ItemDesignFee = 0;
                }

                try
                {
                    _PrjProperty.TotalFee = decimal.Parse(VItemPrice.Text);
                }
                catch (System.Exception)
                {
                    _PrjProperty.TotalFee = 0;
                }
                _PrjProperty.BuildUnit = this.TBuildUnit.Text;
                _PrjProperty.ConstructUnit = this.TConstructUnit.Text;
                _PrjProperty.WatchUnit = this.TWatchUnit.Text;
                _PrjProperty.MaterialCalFormula = this.LFormula.Text;
                try
                {
                    // The elevation adjustment coefficients fall back to 1 rather than 0, so
                    // unparsable text such as "abc" leaves costs unscaled.
                    _PrjProperty.ManualNum = decimal.Parse(this.VManualNum.Text);
                }
                catch (System.Exception)
                {
                    _PrjProperty.ManualNum = 1;
                }
                try
                {
                    _PrjProperty.MaterialNum = decimal.Parse(this.VMaterialNum.Text);
                }
                catch (System.Exception)
                {
                    _PrjProperty.MaterialNum = 1;
                }
                try
                {
                    _PrjProperty.MachineNum = decimal.Parse(this.VMachineNum.Text);
                }
                catch (System.Exception)
                {
                    _PrjProperty.MachineNum = 1;
                }

                try
                {

                    // The estimate percentages fall back to 0, matching what
                    // ckbISGYs_CheckedChanged writes when estimating is switched off.
                    _PrjProperty.GysNum = decimal.Parse(this.vtxtGysNum.Text);
                }
                catch (System.Exception)
                {
                    _PrjProperty.GysNum = 0;
                }

                try
                {
                    _PrjProperty.GYSMachineNum = decimal.Parse(this.vtxtGysNumMachine.Text);
                }
                catch (System.Exception)
                {
                    _PrjProperty.GYSMachineNum = 0;
                }
                try
                {
                    _PrjProperty.GYSMaterialNum = decimal.Parse(this.vtxtGysNumMaterial.Text);
                }
                catch (System.Exception)
                {
                    _PrjProperty.GYSMaterialNum = 0;
                }

                //是否显示价差
                _PrjProperty.isShowGysNum = ckblistMulti.Checked;
                _PrjProperty.ckbISGys = ckbISGYs.Checked;
                _PrjProperty.Memo = TMemo.Text;
                _PrjProperty.LimitPrice = this.CheckLimit.Checked;

                _PrjProperty.is2014 = ckb2014.Checked;
                // If the combo text is neither unit, for example empty before any selection,
                // CalcluteUnit keeps its previous value.
                if (comboBoxUnit.Text.Trim().Equals("元"))
                    _PrjProperty.CalcluteUnit = 1;
                if (comboBoxUnit.Text.Trim().Equals("万元")) _PrjProperty.CalcluteUnit = 10000;
                // Writes the collected values into the first row of the property table, so that
                // table must hold at least one row.
                _PrjProperty.UpdateData(true, _PrjProperty.m_DataSet.Tables[0].Rows[0], null);
            }
            catch (System.Data.SqlClient.SqlException ex)
            {
                // Only SqlException is handled here. A parse failure is caught above, but any
                // other exception propagates to the caller.
                ExceptionFinction.HandleOtherExption(ex);
            }
            finally
            {

            }
        }



        /// <summary>
        /// 将数值从Grid返回到Datarow
        /// </summary>
        private void SaveToDataRow()
        {

        }
        #endregion


        #region 数据变化事件处理

        #region 掩护数据
        /// <summary>
        /// Fires for programmatic assignments as well as typing, and for combo selection changes,
        /// because SpecialInitial wires the combos here too.
        /// </summary>
        private void TextBox_TextChanged(object sender, System.EventArgs e)    //某个数据项的值更新了
        {
            changed = true;
        }
        private void TextBox_Leave(object sender, System.EventArgs e)
        {
            // The flag is cleared even when no save was needed, so the next Leave saves only after
            // a new change.
            if (changed) UpdateData(false);
            changed = false;
        }
        private void DEditTime_LostFocus(object sender, EventArgs e)
        {
            UpdateData(false);
        }

        private void CheckLimit_CheckedChanged(object sender, System.EventArgs e)
        {

            // The page is saved first, so the limit-price setting is in the record before each
            // data access object is told to redisplay.
            UpdateData(false);
   
            foreach (PrjDataAccess _PrjDataAccess in _PrjProperty.TheModule.TheDataAccessList)
            {
                // Failures are swallowed one by one so that one data access object that cannot
                // update does not stop the rest.
                try
                {
                    _PrjDataAccess.DisplayLimitPrice = this.CheckLimit.Checked;
                }
                catch (System.Exception)
                {
                }
            }
        }
        #endregion




        #region （未使用）数据录入(取消机械台时)
        private void Button1_Click(object sender, System.EventArgs e)
        {
            //不使用
            ZalbeRex.Dialog.DlgInsertDetail.DlgInsertDetail dlgInsertDetail = ZalbeRex.Dialog.DlgInsertDetail.DlgInsertDetail.TheDialog;
            // The dialog comes from the static TheDialog property, so Name and TheModule are reset
            // on that shared instance before each show.
            dlgInsertDetail.Name = "机械";
            dlgInsertDetail.TheModule = this.ItemForm.m_PrjModule;
            dlgInsertDetail.ShowDialog();
        }


        #endregion

        #region 材料预算编辑公式
        private void BEditFormula_Click(object sender, System.EventArgs e)
        {
            try
            {
                Dialog.DlgEditFormula BEditFormula = new Dialog.DlgEditFormula();
                BEditFormula.TheMudule = this.ItemForm.m_PrjModule;
                BEditFormula.Formula = this.LFormula.Text;
                BEditFormula.ShowDialog();
                // The formula text changes only on OK, but the grid refresh and the save below run
                // whatever the dialog result.
                if (DialogResult.OK == BEditFormula.DialogResult)
                    this.LFormula.Text = BEditFormula.Formula;

                //单价表已打开时，重新计算并刷新公式单价
                if (_PrjProperty.TheModule.m_PrjMaterialDetail.TheGrid != null)
                {
                    // If the material price grid is open, its caption is cleared and it is
                    // flagged, reloaded and told that the unit column changed, so it recomputes
                    // formula prices.
                    PrjMaterialDetailCols.NeedRefresh = true;
                    _PrjProperty.TheModule.m_PrjMaterialDetail.FormulaCaption = null;
                    _PrjProperty.TheModule.m_PrjMaterialDetail.TheGrid.UpdateData(true, null, null);
                    _PrjProperty.TheModule.m_PrjMaterialDetail.TheGrid.ColNumChanged(PrjMaterialDetailCols.ColUnit);
                }
                UpdateData(false);



            }
            catch (System.Exception ex)
            {
                // Any failure in the dialog or the grid refresh is reported with this page as the
                // owner rather than thrown.
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }







        #endregion

        #endregion

        #region 页面事件处理

        private void PPropertyCtrl_Load(object sender, System.EventArgs e)
        {

            // CheckedChanged fires only on a change, so the estimate editors need their initial
            // enabled state set here on load.
            if (!ckbISGYs.Checked)
            {
                this.vtxtGysNum.Enabled = false;
                this.vtxtGysNumMaterial.Enabled = false;
                this.vtxtGysNumMachine.Enabled = false;
                this.ckblistMulti.Enabled = false;
            }

            #region 比选项目处理

            bool m_flag = true;
            //找出从哪个项目比选而来的
            string m_mainItemDataBase = "SELECT MainItemDataBase,ItemIsmainType FROM ITEMSETUP ";
            // Reads this project's ITEMSETUP and requires at least one row; the first row decides
            // whether this is a comparison project.
            DataTable m_ItemSetup = _PrjProperty.TheModule.ExecuteDataset(CommandType.Text, m_mainItemDataBase).Tables[0];

            // An ItemIsmainType of 2 marks a comparison project. Any other value hides the
            // comparison label and the cancel button.
            int m_ItemIsmainType = (int)m_ItemSetup.Rows[0]["ItemIsmainType"]; //是否是比选项目
            //比选标的主项目名称（下拉框前的Name）
            string m_ItemName = string.Format("SELECT ITEMNAME FROM [{0}]..ITEMSETUP ", m_ItemSetup.Rows[0]["MainItemDataBase"].ToString().Replace("]", "]]"));
            _MainItemDataBaseName = m_ItemSetup.Rows[0]["MainItemDataBase"].ToString();
            string m_ItemNamw = string.Empty;

            if (m_ItemIsmainType == 2)
            {
                object m_TitleName = _PrjProperty.TheModule.ExecuteScalar(CommandType.Text, m_ItemName);
                // A null scalar means the main project's ITEMSETUP returned no row, so a
                // placeholder name is shown instead.
                if (m_TitleName == null)
                    m_ItemNamw = "未知项目(该项目文件可能已不存在)";
                else
                    m_ItemNamw = m_TitleName.ToString();
            }
            else
            {
                m_flag = false;
            }

            this.lblCompare.Visible = m_flag;
            this.btnCancelCompare.Visible = m_flag;
            // The label text is formatted even when it is hidden, with an empty name when this is
            // not a comparison project.
            this.lblCompare.Text = string.Format("本项目是【{0}】项目的比选项目!若需要取消比选关联,请点击右侧按钮!", m_ItemNamw);
            #endregion

        }


        /// <summary>
        /// 投资估算复选框点击事件
        /// </summary>
        private void ckbISGYs_CheckedChanged(object sender, System.EventArgs e)
        {
            //是否可编辑
            this.vtxtGysNum.Enabled = this.ckbISGYs.Checked;
            this.vtxtGysNumMaterial.Enabled = this.ckbISGYs.Checked;
            this.vtxtGysNumMachine.Enabled = this.ckbISGYs.Checked;
            this.ckblistMulti.Enabled = this.ckbISGYs.Checked;

            // Clearing estimating zeroes the three percentages. These assignments raise
            // TextChanged, and the UpdateData call below then saves the zeros.
            if (!this.ckbISGYs.Checked)
            {
                this.vtxtGysNum.Text = "0";
                this.vtxtGysNumMaterial.Text = "0";
                this.vtxtGysNumMachine.Text = "0";
            }
            UpdateData(false);
        }
        /// <summary>
        /// 高程调整系数设置按钮
        /// </summary>
        private void button2_Click(object sender, System.EventArgs e)
        {
            // Opens the elevation coefficient dialog on this module. On OK only the labour and
            // machine coefficients are copied back, and the material coefficient is left as it is.
            PropertySetHight Sethigh = new PropertySetHight();
            Sethigh.TheModule = this._PrjProperty.TheModule;
            Sethigh.ShowDialog();
            if (Sethigh.DialogResult == DialogResult.OK)
            {
                this.VManualNum.Text = Sethigh._numManul.ToString();
                this.VMachineNum.Text = Sethigh._nummachine.ToString();
                UpdateData(false);
            }
        }
        private void btnSetDetail_Click(object sender, System.EventArgs e)
        {
        }
        /// <summary>
        /// Runs after CheckedChanged, so Checked already holds the new state when this handler
        /// reads it.
        /// </summary>
        private void CheckLimit_Click(object sender, System.EventArgs e)
        {
            if (CheckLimit.Checked)
            {
                // Declining puts the box back to unchecked. That raises CheckedChanged again,
                // which saves the reset value and redisplays.
                if (DialogResult.No == MessageBox.Show("是否在分部概算部分列出价差？选择“是”将会删除所有取费类别的价差项。", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information))
                {
                    CheckLimit.Checked = false;
                    return;
                }
                else
                {
                    // Confirming removes every fee item whose calculation base is the
                    // price-difference token, as the dialog warns.
                    string sqlstr = "delete from DBO.ItemFetchFee where calbase='{价差}'";
                    _PrjProperty.TheModule.ExecuteNonQuery(CommandType.Text, sqlstr);
                }
            }
            else
            {
                // Unchecking removes the price-difference and tax rows that the checked mode lists
                // in the divisional estimate.
                string sqlstr = @"delete from dbo.ProjTable where pricecode ='价差和税金' or  pricecode ='价差' or  pricecode ='税金' or  pricecode ='材料价差' ";
                _PrjProperty.TheModule.ExecuteNonQuery(CommandType.Text, sqlstr);
            }

        }

        protected override void FuncRefreshDataForSelected()
        {
            base.FuncRefreshDataForSelected();
            // Re-syncs the page with the data whenever the page is selected again.
            UpdateData(true);
        }

        private void ckblistMulti_CheckedChanged(object sender, EventArgs e)
        {

            UpdateData(false);
        }

        private void ckbISGYs_Click(object sender, System.EventArgs e)
        {
            // Runs after ckbISGYs_CheckedChanged. Unchecking estimating also clears ckblistMulti,
            // whose own CheckedChanged then saves.
            if (!this.ckbISGYs.Checked)
                this.ckblistMulti.Checked = false;

        }

        /// <summary>
        /// 更换台时
        /// </summary>
        private void btnChangeMachine_Click(object sender, EventArgs e)
        {
            DlgChangeMachin f1 = new DlgChangeMachin();

            // The dialog receives the item form's command holder and this module. The page is
            // refreshed with true after it closes, whatever its result.
            f1.holder = _PrjProperty.TheItemForm.c1CmdHolderItem;
            f1.TheModule = _PrjProperty.TheModule;
            f1.ShowDialog();
            //最好刷新用户界面
            UpdateData(true);
        }

        protected override void EnableAllowEdit()
        {
            base.EnableAllowEdit();
            // Only direct children are iterated (panel1 and panel3). Enabling or disabling them
            // carries over to every control they contain.
            foreach (System.Windows.Forms.Control ctrl in Controls)
            {
                ctrl.Enabled = true;
            }

        }

        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();
            foreach (System.Windows.Forms.Control ctrl in Controls)
            {
                ctrl.Enabled = false;
            }
        }


        private void Application_Idle(object sender, EventArgs e)
        {
        }

        #endregion

        /// <summary>
        /// Undoing a comparison link takes two steps. The link row is deleted from the main
        /// project's ItemCompare, keyed on this connection's database name with quotes doubled.
        /// Then this project's ITEMSETUP is cleared so it no longer counts as a comparison project.
        /// </summary>
        private void btnCancelCompare_Click(object sender, EventArgs e)
        {
            //评注：询问用户是否要取消比选关联 
            if (DialogResult.Yes == MessageBox.Show("是否取消项目比选的关联？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information))
            {
                //删除主项目关联项目表里关联关系
                string m_deleteIteCompareSqlString = string.Format("DELETE FROM [{0}]..ItemCompare WHERE DataBaseName='{1}'", _MainItemDataBaseName.Replace("]", "]]"), _PrjProperty.TheModule.Connection.Database.Replace("'", "''"));

                //修改本项目的ITEMSETUP表里相关关联数据
                string m_UpdateItemSetupSqlString = "UPDATE ITEMSETUP SET MainItemDataBase='' ,ItemIsmainType=0";

                // The delete uses _MainItemDataBaseName from Load, so it must run before ITEMSETUP
                // is cleared. The results of both calls are ignored.
                _PrjProperty.TheModule.ExecuteScalar(CommandType.Text, m_deleteIteCompareSqlString);

                _PrjProperty.TheModule.ExecuteScalar(CommandType.Text, m_UpdateItemSetupSqlString);

                lblCompare.Visible = false;
                btnCancelCompare.Visible = false;
            }
        }



        private void btnAdmin_Click(object sender, EventArgs e)
        {
            //项目访问权限
            dlgAdmin dl = new dlgAdmin(UsedNumber, _PrjProperty.TheModule.Connection);
            dl.ShowDialog();
            // The count comes back from the dialog and is passed in again on the next open, so it
            // lasts for the life of this page.
            UsedNumber = dl._Usednumber;
        }
        //点击按钮，跳转到技术支持论坛--编制办法
        private void btnShowOther_Click(object sender, EventArgs e)
        {
            try
            {
                // Any failure to launch the page is silently ignored.
                System.Diagnostics.Process.Start("http://www.vendor.example/zjrj_de.aspx");
            }
            catch (System.Exception)
            {
            }
        }

        //设置m2，m3 单位
        private void ButtonSetUnit_Click(object sender, EventArgs e)
        {
            string m_message = "设置系统中平方及立方：" + Environment.NewLine + "  选【是】则选择m2和m3 ，" + Environment.NewLine + "  选【否】则选择\uE001和\uE000，是否选择？";
            DialogResult dlg = new DialogResult();
            // Cancel is the default button, and choosing it changes nothing.
            dlg = MessageBox.Show(m_message, "单位选择", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3);
            if (dlg == DialogResult.Yes)
            {
                // Yes and No fill the same resource SQL template with the two unit spellings in
                // swapped order. This picks which spelling replaces the other across the project.
                string m_sql = string.Format(VbLibrary.Resource.Items["Unitm2m3"], "m2", "\uE001", "m3", "\uE000");
                _PrjProperty.TheModule.ExecuteNonQuery(CommandType.Text, m_sql);
            }
            else if (dlg == DialogResult.No)
            {
                string m_sql = string.Format(VbLibrary.Resource.Items["Unitm2m3"], "\uE001", "m2", "\uE000", "m3");
                _PrjProperty.TheModule.ExecuteNonQuery(CommandType.Text, m_sql);
            }
        }


        /// <summary>
        /// 是否采用水利2014编规
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ckb2014_Click(object sender, EventArgs e)
        {
            // A click on the 2014 option saves the page at once rather than waiting for a Leave.
            UpdateData(false);
        
        }
        
        

        private void button2_Click_1(object sender, EventArgs e)
        {
        }

        private void btn07to13_Click(object sender, EventArgs e)
        {
            // The sort is checked again before asking, so the confirmation appears only for
            // projects still on sort 100.
            if (_PrjProperty.RationSortID == 100 && MessageBox.Show("转换前请备份项目，是否确定转换？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information) == DialogResult.Yes)
            {
                // The order matters. The sort is changed in the database, the record is reloaded
                // so _PrjProperty sees 200, and the page is refreshed. Only then is every money
                // flow detail row deleted, which is why the message asks for those ratios to be
                // set again.
                string sql = "Update itemsetup set rationsort=200 where rationsort=100";
                _PrjProperty.TheModule.ExecuteNonQuery(CommandType.Text, sql);
                _PrjProperty.UpdateData(false, null, null);
                UpdateData(true);
                _PrjProperty.TheModule.ExecuteNonQuery(CommandType.Text, "delete  from dbo.ProjMoneyFlowDetail ");
                MessageBox.Show("转换完毕，请重新设置资金流各项比例参数!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }


    }
}
