/*
 * Hosts a two-grid dialog: the upper grid lists entries from a ChangeMachineMain source, and the
 * lower grid, linked to it as its child, lists entries from a ChangeMachinedetail source.
 * Assigning TheModule passes the module to both sources and builds both grids, so it has to happen
 * before either button is used. The prepare button then calls PrePare on the detail source, and
 * the replace button calls Done and closes the dialog.
 */
namespace ZalbeRex.Dialog.ChangeMachine
{
    using System.ComponentModel;
    using System.Drawing;
    using System.Resources;
    using System.Windows.Forms;
    using C1.Win.C1Command;

    public class DlgChangeMachin : BaseForm
    {
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Label lblMemo;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Button btnPrePareData;
        private System.Windows.Forms.Button BtnChange;
        private System.Windows.Forms.Button btnBack;
        private System.Windows.Forms.Splitter splitter1;
        private BaseGrid m_GridChangeMain;
        private BaseGrid M_Grid_ChangeDetail;
        private PrjModule _theModule;
        /// <summary>
        /// Must be assigned before TheModule, because the setter builds the main grid's UIElement
        /// from it.
        /// </summary>
        public C1CommandHolder holder;
        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Data source behind the upper grid; it receives the module only in the TheModule setter.
        /// </summary>
        private ChangeMachineMain acc = new ChangeMachineMain();
        private ChangeMachinedetail accdetail = new ChangeMachinedetail();

        public DlgChangeMachin()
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

        #region Windows 窗体设计器生成的代码
        /// <summary>
        /// 设计器支持所需的方法 - 不要使用代码编辑器修改
        /// 此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(DlgChangeMachin));
            this.label1 = new System.Windows.Forms.Label();
            this.panel1 = new System.Windows.Forms.Panel();
            this.m_GridChangeMain = new ZalbeRex.BaseGrid();
            this.panel2 = new System.Windows.Forms.Panel();
            this.btnBack = new System.Windows.Forms.Button();
            this.BtnChange = new System.Windows.Forms.Button();
            this.btnPrePareData = new System.Windows.Forms.Button();
            this.lblMemo = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.M_Grid_ChangeDetail = new ZalbeRex.BaseGrid();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridChangeMain)).BeginInit();
            this.panel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.M_Grid_ChangeDetail)).BeginInit();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.Dock = System.Windows.Forms.DockStyle.Top;
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(808, 23);
            this.label1.TabIndex = 0;
            this.label1.Text = "台班替换列表：";
            this.label1.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.m_GridChangeMain);
            this.panel1.Controls.Add(this.label1);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(808, 128);
            this.panel1.TabIndex = 1;
            // 
            // m_GridChangeMain
            // 
            this.m_GridChangeMain.AutoResize = false;
            this.m_GridChangeMain.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
    "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
    "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
    "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
    "xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridChangeMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridChangeMain.ExtendLastCol = true;
            this.m_GridChangeMain.GridCaption = "";
            this.m_GridChangeMain.GridName = "GRIDSTATUS_m_GridChangeMain";
            this.m_GridChangeMain.isFresh = false;
            this.m_GridChangeMain.Location = new System.Drawing.Point(0, 23);
            this.m_GridChangeMain.Name = "m_GridChangeMain";
            this.m_GridChangeMain.ParentGrid = null;
            this.m_GridChangeMain.PrimaryKeyName = "";
            this.m_GridChangeMain.Rows.DefaultSize = 18;
            this.m_GridChangeMain.ShowCursor = true;
            this.m_GridChangeMain.Size = new System.Drawing.Size(808, 105);
            this.m_GridChangeMain.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackCo" +
    "lor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlD" +
    "ark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdit" +
    "or{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige" +
    ";}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" +
    "\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark" +
    ";ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtot" +
    "al2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkD" +
    "ark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSub" +
    "total5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_GridChangeMain.TabIndex = 2;
            this.m_GridChangeMain.UIElement = null;
            this.m_GridChangeMain.UserData = null;
            this.m_GridChangeMain.UserData2 = null;
            this.m_GridChangeMain.UserData3 = null;
            this.m_GridChangeMain.UserData4 = null;
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.btnBack);
            this.panel2.Controls.Add(this.BtnChange);
            this.panel2.Controls.Add(this.btnPrePareData);
            this.panel2.Controls.Add(this.lblMemo);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel2.Location = new System.Drawing.Point(0, 131);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(808, 40);
            this.panel2.TabIndex = 2;
            // 
            // btnBack
            // 
            this.btnBack.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.btnBack.Location = new System.Drawing.Point(552, 8);
            this.btnBack.Name = "btnBack";
            this.btnBack.Size = new System.Drawing.Size(80, 23);
            this.btnBack.TabIndex = 3;
            this.btnBack.Text = "备份原项目";
            this.btnBack.Visible = false;
            // 
            // BtnChange
            // 
            this.BtnChange.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.BtnChange.Location = new System.Drawing.Point(728, 8);
            this.BtnChange.Name = "BtnChange";
            this.BtnChange.Size = new System.Drawing.Size(64, 23);
            this.BtnChange.TabIndex = 2;
            this.BtnChange.Text = "替换";
            this.BtnChange.Click += new System.EventHandler(this.BtnChange_Click);
            // 
            // btnPrePareData
            // 
            this.btnPrePareData.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.btnPrePareData.Location = new System.Drawing.Point(656, 8);
            this.btnPrePareData.Name = "btnPrePareData";
            this.btnPrePareData.Size = new System.Drawing.Size(64, 23);
            this.btnPrePareData.TabIndex = 1;
            this.btnPrePareData.Text = "准备数据";
            this.btnPrePareData.Click += new System.EventHandler(this.btnPrePareData_Click);
            // 
            // lblMemo
            // 
            this.lblMemo.ForeColor = System.Drawing.Color.Red;
            this.lblMemo.Location = new System.Drawing.Point(8, 8);
            this.lblMemo.Name = "lblMemo";
            this.lblMemo.Size = new System.Drawing.Size(520, 24);
            this.lblMemo.TabIndex = 0;
            // 
            // label2
            // 
            this.label2.Dock = System.Windows.Forms.DockStyle.Top;
            this.label2.Location = new System.Drawing.Point(0, 171);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(808, 23);
            this.label2.TabIndex = 4;
            this.label2.Text = "替换机械列表：";
            this.label2.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // M_Grid_ChangeDetail
            // 
            this.M_Grid_ChangeDetail.AutoResize = false;
            this.M_Grid_ChangeDetail.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
    "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
    "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
    "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
    "xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.M_Grid_ChangeDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.M_Grid_ChangeDetail.ExtendLastCol = true;
            this.M_Grid_ChangeDetail.GridCaption = "";
            this.M_Grid_ChangeDetail.GridName = "GRIDSTATUS_M_Grid_ChangeDetail";
            this.M_Grid_ChangeDetail.isFresh = false;
            this.M_Grid_ChangeDetail.Location = new System.Drawing.Point(0, 194);
            this.M_Grid_ChangeDetail.Name = "M_Grid_ChangeDetail";
            this.M_Grid_ChangeDetail.ParentGrid = null;
            this.M_Grid_ChangeDetail.PrimaryKeyName = "";
            this.M_Grid_ChangeDetail.Rows.DefaultSize = 18;
            this.M_Grid_ChangeDetail.ShowCursor = true;
            this.M_Grid_ChangeDetail.Size = new System.Drawing.Size(808, 308);
            this.M_Grid_ChangeDetail.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackCo" +
    "lor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlD" +
    "ark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdit" +
    "or{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige" +
    ";}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" +
    "\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark" +
    ";ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtot" +
    "al2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkD" +
    "ark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSub" +
    "total5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.M_Grid_ChangeDetail.TabIndex = 5;
            this.M_Grid_ChangeDetail.UIElement = null;
            this.M_Grid_ChangeDetail.UserData = null;
            this.M_Grid_ChangeDetail.UserData2 = null;
            this.M_Grid_ChangeDetail.UserData3 = null;
            this.M_Grid_ChangeDetail.UserData4 = null;
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter1.Location = new System.Drawing.Point(0, 128);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(808, 3);
            this.splitter1.TabIndex = 6;
            this.splitter1.TabStop = false;
            // 
            // DlgChangeMachin
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(808, 502);
            this.Controls.Add(this.M_Grid_ChangeDetail);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.panel1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "DlgChangeMachin";
            this.ShowInTaskbar = false;
            this.Text = "替换台班";
            this.panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridChangeMain)).EndInit();
            this.panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.M_Grid_ChangeDetail)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        private void btnPrePareData_Click(object sender, System.EventArgs e)
        {
            // Depends on accdetail having received the module through TheModule first.
            accdetail.PrePare();
        }
        /// <summary>
        /// Applies the replacement through the detail source, then closes the dialog.
        /// </summary>
        private void BtnChange_Click(object sender, System.EventArgs e)
        {
            accdetail.Done();
            Close();
        }

        /// <summary>
        /// Write-only; both grids stay empty until it is set.
        /// </summary>
        public PrjModule TheModule
        {
            set
            {
                acc.TheModule = value;
                accdetail.TheModule = value;
                m_GridChangeMain.InitialBaseGrid(null, acc);
                m_GridChangeMain.GridName = "Machine_Change_Main";
                m_GridChangeMain.UIElement = new UI.UIElement(holder);

                string resut = "添加|删除";

                // The toolbar string lists the add and delete commands separated by '|'; the
                // resulting toolbar is added to panel1 and its add command is relabelled.
                C1.Win.C1Command.C1ToolBar toolbar = m_GridChangeMain.UIElement.CustmerToolBar(resut);
                panel1.Controls.Add(toolbar);
                m_GridChangeMain.UIElement.COMM_ADD.Text = "新建定额台时对应列表";
                m_GridChangeMain.UIElement.COMM_ADD.ToolTipText = "新建定额台时对应列表";

                // The memo label is handed to the main grid through UserData before the grid is
                // filled.
                m_GridChangeMain.UserData = lblMemo;
                m_GridChangeMain.UpdateData(true, null, null);

                M_Grid_ChangeDetail.InitialBaseGrid(null, accdetail);
                M_Grid_ChangeDetail.GridName = "Machine_Change_Detail";
                // The detail grid is linked to the main grid as its parent before it is filled.
                M_Grid_ChangeDetail.ParentGrid = m_GridChangeMain;
                M_Grid_ChangeDetail.UpdateData(true, null, null);
                // Stepping the cursor to -1 and back to the saved row makes the main grid register
                // a row change on the same row now that the child grid is linked.
                int r = m_GridChangeMain.Row;
                m_GridChangeMain.Row = -1;
                m_GridChangeMain.Row = r;
                _theModule = value;
            }
        }
    }
}
