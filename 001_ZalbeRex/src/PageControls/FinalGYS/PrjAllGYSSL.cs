/*
 * A page control for the project's total-estimate settings: capital ratio, loan interest rate,
 * base reserve fee rate, annual price index, a manual-interest flag and two calculation-mode
 * checkboxes, shown above a result grid. LoadInitial binds the grid to the module's
 * m_prjMoneyFinalSL data and loads the settings object. DataFromSource2UI copies the settings into
 * the controls. DataFromUI2Source parses them back, packs them into a new row and hands that row
 * to the settings object with DataRowState.Modified. Changes to the seven header controls go
 * through one shared handler, and FuncCalcluteAll runs ComputEnd on the module data.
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
    /// PrjAllGYSSL 的摘要说明。
    /// </summary>
    public class PrjAllGYSSL : PageControlBase
    {
        private System.Windows.Forms.Panel pnltitle;
        private System.Windows.Forms.Panel pnlMain;
        private BaseGrid m_AllGYS;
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
        private System.Windows.Forms.Button TestExcel;
        private System.Windows.Forms.CheckBox ckbUseMoneyYear;
        private System.Windows.Forms.CheckBox ckb2007NewWay;
        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Read through ItemForm on every access, so the page always uses whatever settings object
        /// the owning form's module currently holds.
        /// </summary>
        private ZalbeRex.prjfinalGYS.PrjAllGysinforSL m_prjMoneyFinalInforSL
        {
            get{return ItemForm.m_PrjModule.m_PrjMoneyFinalInforSL;}
        }
        public PrjAllGYSSL() 
		{
            //该调用是 Windows.Forms 窗体设计器所必需的。
            InitializeComponent();
            // Must follow InitializeComponent, because specialIn subscribes to events on controls
            // created there.
            specialIn();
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

        #region 组件设计器生成的代码
        /// <summary>
        /// 设计器支持所需的方法 - 不要使用代码编辑器修改
        /// 此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.pnltitle = new System.Windows.Forms.Panel();
            this.ckb2007NewWay = new System.Windows.Forms.CheckBox();
            this.ckbUseMoneyYear = new System.Windows.Forms.CheckBox();
            this.TestExcel = new System.Windows.Forms.Button();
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
            this.pnltitle.SuspendLayout();
            this.pnlMain.SuspendLayout();
            this.m_AllGYS.BeginInit();
            this.SuspendLayout();
            // 
            // pnltitle
            // 
            this.pnltitle.Controls.Add(this.ckb2007NewWay);
            this.pnltitle.Controls.Add(this.ckbUseMoneyYear);
            this.pnltitle.Controls.Add(this.TestExcel);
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
            this.pnltitle.Size = new System.Drawing.Size(952, 72);
            this.pnltitle.TabIndex = 8;
            // 
            // ckb2007NewWay
            // 
            this.ckb2007NewWay.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(255)), ((System.Byte)(255)), ((System.Byte)(192)));
            this.ckb2007NewWay.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckb2007NewWay.Location = new System.Drawing.Point(536, 30);
            this.ckb2007NewWay.Name = "ckb2007NewWay";
            this.ckb2007NewWay.Size = new System.Drawing.Size(256, 35);
            this.ckb2007NewWay.TabIndex = 28;
            this.ckb2007NewWay.Text = "静态=分年度+基本预备费，各项费用以分年度为基础计算（不选中则以资金流为基础）";
            // 
            // ckbUseMoneyYear
            // 
            this.ckbUseMoneyYear.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(255)), ((System.Byte)(255)), ((System.Byte)(192)));
            this.ckbUseMoneyYear.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckbUseMoneyYear.ForeColor = System.Drawing.SystemColors.ControlText;
            this.ckbUseMoneyYear.Location = new System.Drawing.Point(536, 11);
            this.ckbUseMoneyYear.Name = "ckbUseMoneyYear";
            this.ckbUseMoneyYear.Size = new System.Drawing.Size(128, 16);
            this.ckbUseMoneyYear.TabIndex = 22;
            this.ckbUseMoneyYear.Text = "项目不计算资金流";
            // 
            // TestExcel
            // 
            this.TestExcel.Location = new System.Drawing.Point(872, 8);
            this.TestExcel.Name = "TestExcel";
            this.TestExcel.Size = new System.Drawing.Size(72, 23);
            this.TestExcel.TabIndex = 15;
            this.TestExcel.Text = "Excel";
            this.TestExcel.Visible = false;
            this.TestExcel.Click += new System.EventHandler(this.TestExcel_Click);
            // 
            // txtPriceDiffFee
            // 
            this.txtPriceDiffFee.Location = new System.Drawing.Point(416, 16);
            this.txtPriceDiffFee.Name = "txtPriceDiffFee";
            this.txtPriceDiffFee.Size = new System.Drawing.Size(88, 21);
            this.txtPriceDiffFee.TabIndex = 14;
            this.txtPriceDiffFee.Text = "";
            this.txtPriceDiffFee.XKey = "";
            this.txtPriceDiffFee.XRowIndex = 0;
            // 
            // label1
            // 
            this.label1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label1.Location = new System.Drawing.Point(104, 16);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(96, 24);
            this.label1.TabIndex = 12;
            this.label1.Text = "基本预备费率(%):";
            this.label1.TextAlign = System.Drawing.ContentAlignment.BottomRight;
            // 
            // txtBaseFeeP
            // 
            this.txtBaseFeeP.Location = new System.Drawing.Point(200, 16);
            this.txtBaseFeeP.Name = "txtBaseFeeP";
            this.txtBaseFeeP.Size = new System.Drawing.Size(88, 21);
            this.txtBaseFeeP.TabIndex = 11;
            this.txtBaseFeeP.Text = "";
            this.txtBaseFeeP.XKey = "";
            this.txtBaseFeeP.XRowIndex = 0;
            // 
            // label2
            // 
            this.label2.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label2.Location = new System.Drawing.Point(304, 16);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(96, 24);
            this.label2.TabIndex = 13;
            this.label2.Text = "年物价指数(%):";
            this.label2.TextAlign = System.Drawing.ContentAlignment.BottomRight;
            // 
            // txtbankNum
            // 
            this.txtbankNum.Location = new System.Drawing.Point(416, 40);
            this.txtbankNum.Name = "txtbankNum";
            this.txtbankNum.Size = new System.Drawing.Size(88, 21);
            this.txtbankNum.TabIndex = 5;
            this.txtbankNum.Text = "";
            this.txtbankNum.XKey = "";
            this.txtbankNum.XRowIndex = 0;
            // 
            // lblCaption
            // 
            this.lblCaption.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblCaption.Location = new System.Drawing.Point(104, 40);
            this.lblCaption.Name = "lblCaption";
            this.lblCaption.Size = new System.Drawing.Size(96, 24);
            this.lblCaption.TabIndex = 3;
            this.lblCaption.Text = "资本金比例(%):";
            this.lblCaption.TextAlign = System.Drawing.ContentAlignment.BottomRight;
            // 
            // txtcaption
            // 
            this.txtcaption.Location = new System.Drawing.Point(200, 40);
            this.txtcaption.Name = "txtcaption";
            this.txtcaption.Size = new System.Drawing.Size(88, 21);
            this.txtcaption.TabIndex = 2;
            this.txtcaption.Text = "";
            this.txtcaption.XKey = "";
            this.txtcaption.XRowIndex = 0;
            // 
            // lblAllGys
            // 
            this.lblAllGys.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblAllGys.Location = new System.Drawing.Point(8, 24);
            this.lblAllGys.Name = "lblAllGys";
            this.lblAllGys.Size = new System.Drawing.Size(100, 16);
            this.lblAllGys.TabIndex = 1;
            this.lblAllGys.Text = "工程总概算:";
            this.lblAllGys.TextAlign = System.Drawing.ContentAlignment.BottomRight;
            // 
            // lblBankNum
            // 
            this.lblBankNum.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblBankNum.Location = new System.Drawing.Point(304, 40);
            this.lblBankNum.Name = "lblBankNum";
            this.lblBankNum.Size = new System.Drawing.Size(136, 24);
            this.lblBankNum.TabIndex = 4;
            this.lblBankNum.Text = "建设期贷款利率(%):";
            this.lblBankNum.TextAlign = System.Drawing.ContentAlignment.BottomRight;
            // 
            // ckbByhand
            // 
            this.ckbByhand.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(255)), ((System.Byte)(255)), ((System.Byte)(192)));
            this.ckbByhand.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckbByhand.Location = new System.Drawing.Point(680, 11);
            this.ckbByhand.Name = "ckbByhand";
            this.ckbByhand.Size = new System.Drawing.Size(112, 16);
            this.ckbByhand.TabIndex = 10;
            this.ckbByhand.Text = "手填利息";
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.m_AllGYS);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 72);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(952, 336);
            this.pnlMain.TabIndex = 9;
            // 
            // m_AllGYS
            // 
            this.m_AllGYS.AutoResize = false;
            this.m_AllGYS.ColumnInfo = 
                "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{" +
                "TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:C" +
                "enterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t" +
                "6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixe" +
                "d:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_AllGYS.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_AllGYS.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_AllGYS.ExtendLastCol = true;
            this.m_AllGYS.GridCaption = "";
            this.m_AllGYS.GridName = "";
            this.m_AllGYS.isFresh = false;
            this.m_AllGYS.Location = new System.Drawing.Point(0, 0);
            this.m_AllGYS.Name = "m_AllGYS";
            this.m_AllGYS.ParentGrid = null;
            this.m_AllGYS.PrimaryKeyName = "";
            this.m_AllGYS.Rows.DefaultSize = 18;
            this.m_AllGYS.ShowCursor = true;
            this.m_AllGYS.Size = new System.Drawing.Size(952, 336);
            this.m_AllGYS.StyleInfo = 
                "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;" +
                "ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;" +
                "ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\t" +
                "Frozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\t" +
                "GrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\t" +
                "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\t" +
                "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\t" +
                "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_AllGYS.TabIndex = 4;
            this.m_AllGYS.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_AllGYS.UIElement = null;
            this.m_AllGYS.UserData = null;
            this.m_AllGYS.UserData2 = null;
            this.m_AllGYS.UserData3 = null;
            this.m_AllGYS.UserData4 = null;
            // 
            // PrjAllGYSSL
            // 
            this.Controls.Add(this.pnlMain);
            this.Controls.Add(this.pnltitle);
            this.Name = "PrjAllGYSSL";
            this.Size = new System.Drawing.Size(952, 408);
            this.pnltitle.ResumeLayout(false);
            this.pnlMain.ResumeLayout(false);
            this.m_AllGYS.EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        protected override void LoadInitial()
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            // The base call runs first; the grid is then initialised with its settings and data
            // source before GridName is set and its data is loaded.
            base.LoadInitial();
            //设置当前pagecontrol基本参数
            m_AllGYS.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_prjMoneyFinalSL);
            //基本赋值
            m_PageName = EnumPageName.FinalGYS+"SL";
            m_AllGYS.GridName = m_PageName + "_MoneyFinal";
            m_AllGYS.UpdateData(true, null, null);
            //UserData4登记
            m_AllGYS.UserData4 = new Control[] { ckbByhand, txtbankNum, txtcaption, txtBaseFeeP, txtPriceDiffFee,ckbUseMoneyYear,ckb2007NewWay};
            m_prjMoneyFinalInforSL.UpdateData(false, null, null);

            //必要的后处理
            txtbankNum.Enabled = !ckbByhand.Checked;
            txtcaption.Enabled = !ckbByhand.Checked;
            txtBaseFeeP.Enabled = !ckbByhand.Checked;
            txtPriceDiffFee.Enabled = !ckbByhand.Checked;
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

        }
        protected override void DataFromSource2UI()
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            // A checkbox assignment raises CheckedChanged when the value differs, which runs
            // txtcaption_TextChanged and UpdateData(false) while loading is still under way.
            ckbUseMoneyYear.Checked = m_prjMoneyFinalInforSL.ComputeByMoneyYear;
            ckb2007NewWay.Checked = m_prjMoneyFinalInforSL.GYS200NewWay;
            ckbByhand.Checked = m_prjMoneyFinalInforSL.GYSByhand;
            txtbankNum.Text = m_prjMoneyFinalInforSL.GYSbankNum.ToString();
            txtcaption.Text = m_prjMoneyFinalInforSL.GYScaption.ToString();
            txtBaseFeeP.Text = m_prjMoneyFinalInforSL.baseFeeP.ToString();
            txtPriceDiffFee.Text = m_prjMoneyFinalInforSL.PriceDiffFee.ToString();
            // When _type is 4, both mode checkboxes are forced on and hidden, so the user cannot
            // clear them.
            if (m_ItemForm._type == 4)
            {
                ckbUseMoneyYear.Checked = true;
                ckb2007NewWay.Checked = true;
                ckbUseMoneyYear.Visible = false;
                ckb2007NewWay.Visible = false;
            }
            // The grid is reloaded after the header fields so it reflects the current data.
            m_AllGYS.UpdateData(true, null, null);
            base.DataFromSource2UI();
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }
        protected override void DataFromUI2Source()
        {
            try
            {
                m_prjMoneyFinalInforSL.GYSByhand = ckbByhand.Checked;
                // decimal.Parse throws on text such as "abc". The catch then reports the error,
                // and any settings assigned before the failing field keep their new values. For
                // example, if txtcaption fails, GYSByhand and GYSbankNum are already updated, but
                // no row is passed to UpdateData.
                m_prjMoneyFinalInforSL.GYSbankNum = decimal.Parse(txtbankNum.Text);
                m_prjMoneyFinalInforSL.GYScaption = decimal.Parse(txtcaption.Text);
                m_prjMoneyFinalInforSL.baseFeeP = decimal.Parse(this.txtBaseFeeP.Text);
                m_prjMoneyFinalInforSL.PriceDiffFee = decimal.Parse(this.txtPriceDiffFee.Text);
                m_prjMoneyFinalInforSL.ComputeByMoneyYear = ckbUseMoneyYear.Checked;
                m_prjMoneyFinalInforSL.GYS200NewWay = this.ckb2007NewWay.Checked;
                // NewRow gives a detached row with the table's schema. Only the seven setting
                // columns are filled before the row is passed with DataRowState.Modified.
                DataRow m_CurRow = m_prjMoneyFinalInforSL.m_DataSet.Tables[0].NewRow();

                m_CurRow["CaptionPercent"] = m_prjMoneyFinalInforSL.GYScaption;
                m_CurRow["BankMoneyPercent"] = m_prjMoneyFinalInforSL.GYSbankNum;
                m_CurRow["IsByhand"] = m_prjMoneyFinalInforSL.GYSByhand;
                m_CurRow["baseFeeP"] = m_prjMoneyFinalInforSL.baseFeeP;
                m_CurRow["PriceDiffFee"] = m_prjMoneyFinalInforSL.PriceDiffFee;
                m_CurRow["ComputeByMoneyYear"] = m_prjMoneyFinalInforSL.ComputeByMoneyYear;
                m_CurRow["Gys2007NewWay"] = m_prjMoneyFinalInforSL.GYS200NewWay;
                m_prjMoneyFinalInforSL.UpdateData(true, m_CurRow, DataRowState.Modified);
                
            }
            catch (Exception e)
            {
                Function.ExceptionFinction.HandleOtherExption(e,null);
            }
            finally
            {
            }
        }
        private void specialIn()
        {
            // All seven header controls share one handler, so any edit re-applies the enable rule
            // and triggers an update.
            this.txtcaption.TextChanged += new EventHandler(txtcaption_TextChanged);
            this.txtbankNum.TextChanged += new EventHandler(txtcaption_TextChanged);
            this.ckbByhand.CheckedChanged += new EventHandler(txtcaption_TextChanged);
            this.txtBaseFeeP.TextChanged += new EventHandler(txtcaption_TextChanged);
            this.txtPriceDiffFee.TextChanged += new EventHandler(txtcaption_TextChanged);
            this.ckbUseMoneyYear.CheckedChanged += new EventHandler(txtcaption_TextChanged);
            this.ckb2007NewWay.CheckedChanged +=new EventHandler(txtcaption_TextChanged);
        }
        /// <summary>
        /// While ckbByhand is checked, the four numeric boxes are disabled. UpdateData(false) then
        /// runs on every change, including each keystroke in a text box.
        /// </summary>
        private void txtcaption_TextChanged(object sender, EventArgs e)
        {
            txtbankNum.Enabled = !ckbByhand.Checked;
            txtcaption.Enabled = !ckbByhand.Checked;
            txtBaseFeeP.Enabled = !ckbByhand.Checked;
            txtPriceDiffFee.Enabled = !ckbByhand.Checked;
            UpdateData(false);
        }
        protected override void FuncCalcluteAll()
        {
            try
            {
     
                // Exceptions from ComputEnd are caught and reported, so a failed calculation does
                // not stop the page.
                m_ItemForm.m_PrjModule.m_prjMoneyFinalSL.ComputEnd();
            }
            catch (Exception e)
            {
                // Shows only the exception message; the calculation is simply not completed for
                // this run.
                MessageBox.Show(e.Message);
            }
            finally
            {
            }
        }
        protected override void EnableAllowEdit()
        {
            base.EnableAllowEdit();
            // Locks or unlocks the whole header panel together with the base editing state.
            pnltitle.Enabled = true;
        }
        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();
            pnltitle.Enabled = false;
        }
        protected override void FuncRefreshDataForSelected()
        {
            // colIdx actually holds the current row index. It is restored after the grid reload so
            // the selection does not jump.
            int colIdx = m_AllGYS.Row;
            base.FuncRefreshDataForSelected();
            m_AllGYS.UpdateData(true, null, null);
            m_AllGYS.Row = colIdx;
        }

        private void TestExcel_Click(object sender, System.EventArgs e)
        {
            // The button is created with Visible set to false, so this export runs only if
            // something makes it visible.
            SaveFileDialog SaveDlg = new System.Windows.Forms.SaveFileDialog();

            SaveDlg.Filter = "xls files (*.xls)|*.xls";
            SaveDlg.FilterIndex = 1;
            SaveDlg.RestoreDirectory = true;
            if (SaveDlg.ShowDialog() == DialogResult.OK)
                m_AllGYS.SaveExcel(SaveDlg.FileName, "利息计算测试", C1.Win.C1FlexGrid.FileFlags.IncludeFixedCells);
        }
        public override BaseGrid[] SortedBaseGrid
        {
            get
            {
                // The page exposes this one grid as its only sorted grid.
                BaseGrid[] grids = new BaseGrid[] { m_AllGYS };
                return grids;
            }
        }
    }
}
