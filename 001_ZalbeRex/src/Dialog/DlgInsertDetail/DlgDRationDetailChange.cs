/*
 * Provides two dialogs for adjusting a ration. DlgRationChangeAction shows a master grid of
 * adjustment schemes and a child grid of adjustment ways for one ration code, filled through
 * PrjRationChangeMain and PrjRationChangeWay once TheModule is set. On OK it groups the way
 * accessor's MainChange entries by way ID and appends the SQL from getUpdateStrHS to getSQL,
 * recording the way IDs in getwayID. Any close clears the isselect flag in RationChangeWay.
 * DlgRationChangeModel is a numeric input box whose Model property returns the parsed entry, or
 * NaN when the text does not parse.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using System.ComponentModel.Design.Serialization;

using ZalbeRex;
using ZalbeRex.Function;
using VersionControl;
using MagicLocalLibrary.MagicGridGlobal;
using C1.Win.C1FlexGrid;

namespace ZalbeRex.Dialog.DlgInsertDetail
{
    /// <summary>
    /// 定额调整
    /// </summary>
    public class DlgRationChangeAction : BaseForm//Form
    {
        private System.Windows.Forms.Label label2;
        public BaseGrid m_Grid_ChangeMain;
        public BaseGrid m_Grid_ChangeWay;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private PrjModule _theModule;
        /// <summary>
        /// Copied into accWay at the end of the TheModule setter, so it must be assigned before
        /// TheModule.
        /// </summary>
        public int _rationsort;
        /// <summary>
        /// Passed as UserData to both grids by the TheModule setter, so it must be assigned before
        /// TheModule.
        /// </summary>
        public string RationCode = "";
        /// <summary>
        /// Replaced by accWay.MainChange on OK. Keys are read as "&lt;wayid&gt;_&lt;digit&gt;":
        /// digit 1 holds string[] field values, 2 holds double[] update values and 3 holds string[]
        /// material values.
        /// </summary>
        public Hashtable MainChange = new Hashtable();
        /// <summary>
        /// Appended to on every OK that has changes and never cleared here.
        /// </summary>
        public string getSQL = "";
        /// <summary>
        /// Gets one slot per '|'-separated piece of getAllwayID, including empty pieces.
        /// </summary>
        public int[] getwayID = null;
        PrjRationChangeWay accWay = new PrjRationChangeWay();
        PrjRationChangeMain acc = new PrjRationChangeMain();
        private System.ComponentModel.Container components = null;

        public DlgRationChangeAction()
        {
            //
            // Windows 窗体设计器支持所必需的
            //
            InitializeComponent();
        }
        /// <summary>
        ///清理所有正在使用的资源。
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
        /// 设计器支持所必需的方法 - 不要使用代码编辑器修改
        /// 此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.label2 = new System.Windows.Forms.Label();
            this.m_Grid_ChangeMain = new BaseGrid();
            this.m_Grid_ChangeWay = new BaseGrid();
            this.label1 = new System.Windows.Forms.Label();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMain)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeWay)).BeginInit();
            this.SuspendLayout();
            // 
            // label2
            // 
            this.label2.Dock = System.Windows.Forms.DockStyle.Top;
            this.label2.Location = new System.Drawing.Point(0, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(552, 23);
            this.label2.TabIndex = 2;
            this.label2.Text = " 定额调整方案";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // m_Grid_ChangeMain
            // 
            this.m_Grid_ChangeMain.AutoResize = false;
            this.m_Grid_ChangeMain.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
                ":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
                "\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFix" +
                "ed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_ChangeMain.Dock = System.Windows.Forms.DockStyle.Top;
            this.m_Grid_ChangeMain.ExtendLastCol = true;
            this.m_Grid_ChangeMain.GridCaption = "";
            this.m_Grid_ChangeMain.GridName = "GRIDSTATUS_ChangeWay";
            this.m_Grid_ChangeMain.Location = new System.Drawing.Point(0, 23);
            this.m_Grid_ChangeMain.Name = "m_Grid_ChangeMain";
            this.m_Grid_ChangeMain.ParentGrid = null;
            this.m_Grid_ChangeMain.PrimaryKeyName = "";
            this.m_Grid_ChangeMain.Rows.DefaultSize = 18;
            this.m_Grid_ChangeMain.ScrollTips = true;
            this.m_Grid_ChangeMain.ShowCursor = true;
            this.m_Grid_ChangeMain.Size = new System.Drawing.Size(552, 105);
            this.m_Grid_ChangeMain.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternat" +
                "e{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:Ce" +
                "nterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeC" +
                "olor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:High" +
                "lightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace" +
                ";Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White" +
                ";}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:Co" +
                "ntrolDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:W" +
                "hite;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackCol" +
                "or:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeCo" +
                "lor:White;}\t";
            this.m_Grid_ChangeMain.TabIndex = 4;
            this.m_Grid_ChangeMain.UIElement = null;
            this.m_Grid_ChangeMain.UserData = null;
            this.m_Grid_ChangeMain.UserData2 = null;
            this.m_Grid_ChangeMain.UserData3 = null;
            this.m_Grid_ChangeMain.UserData4 = null;
            // 
            // m_Grid_ChangeWay
            // 
            this.m_Grid_ChangeWay.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.m_Grid_ChangeWay.AutoResize = false;
            this.m_Grid_ChangeWay.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
                "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom" +
                ";}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignF" +
                "ixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_ChangeWay.ExtendLastCol = true;
            this.m_Grid_ChangeWay.GridCaption = "";
            this.m_Grid_ChangeWay.GridName = "GRIDSTATUS_ChangeWay";
            this.m_Grid_ChangeWay.Location = new System.Drawing.Point(0, 160);
            this.m_Grid_ChangeWay.Name = "m_Grid_ChangeWay";
            this.m_Grid_ChangeWay.ParentGrid = null;
            this.m_Grid_ChangeWay.PrimaryKeyName = "";
            this.m_Grid_ChangeWay.Rows.DefaultSize = 18;
            this.m_Grid_ChangeWay.ScrollTips = true;
            this.m_Grid_ChangeWay.ShowCursor = true;
            this.m_Grid_ChangeWay.Size = new System.Drawing.Size(552, 176);
            this.m_Grid_ChangeWay.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternat" +
                "e{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:Ce" +
                "nterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeC" +
                "olor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:High" +
                "lightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace" +
                ";Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White" +
                ";}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:Co" +
                "ntrolDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:W" +
                "hite;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackCol" +
                "or:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeCo" +
                "lor:White;}\t";
            this.m_Grid_ChangeWay.TabIndex = 6;
            this.m_Grid_ChangeWay.UIElement = null;
            this.m_Grid_ChangeWay.UserData = null;
            this.m_Grid_ChangeWay.UserData2 = null;
            this.m_Grid_ChangeWay.UserData3 = null;
            this.m_Grid_ChangeWay.UserData4 = null;
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(0, 128);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(512, 23);
            this.label1.TabIndex = 7;
            this.label1.Text = " 定额调整系数";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnOK
            // 
            this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOK.Location = new System.Drawing.Point(328, 352);
            this.btnOK.Name = "btnOK";
            this.btnOK.TabIndex = 8;
            this.btnOK.Text = "确定";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click_1);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnCancel.Location = new System.Drawing.Point(424, 352);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.TabIndex = 9;
            this.btnCancel.Text = "取消";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // DlgRationChangeAction
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(552, 382);
            this.Controls.Add(this.m_Grid_ChangeWay);
            this.Controls.Add(this.m_Grid_ChangeMain);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.label2);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DlgRationChangeAction";
            this.ShowInTaskbar = false;
            this.Text = "定额调整";
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMain)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeWay)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Close raises OnClosed, so cancelling also resets the isselect flags.
        /// </summary>
        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            Close();
        }

        protected override void OnClosed(EventArgs e)
        {

            // Runs on every close, whether from OK or Cancel, and clears every row flagged
            // isselect=1, not only the rows for this ration.
            string sql = "update SDfoundation.dbo.RationChangeWay set isselect=0 where isselect=1";
            this.acc.TheModule.ExecuteNonQuery(System.Data.CommandType.Text, sql);
        }

        public PrjModule TheModule
        {
            set 
            {
                this.m_Grid_ChangeMain.InitialBaseGrid(null, this.acc);
                this.acc.TheModule = value;
                this.m_Grid_ChangeMain.UserData = this.RationCode;
                this.m_Grid_ChangeMain.GridName = "dlg_ChangeMain";
                this.m_Grid_ChangeMain.UpdateData(true, null, null);
                m_Grid_ChangeMain.AllowSorting = AllowSortingEnum.None;
                this.m_Grid_ChangeWay.InitialBaseGrid(null, this.accWay);
                this.m_Grid_ChangeWay.UserData = this.RationCode;
                this.m_Grid_ChangeWay.GridName = "dlg_ChangeWay";
                this.accWay.TheModule = value;
                // Links the way grid to the scheme grid so that it follows the scheme row selected
                // there.
                this.m_Grid_ChangeWay.ParentGrid=this.m_Grid_ChangeMain;
                this.m_Grid_ChangeWay.UpdateData(true, null, null);
                // Moving to -1 first makes the next assignment a real row change even if the
                // cursor was already on the first data row, so the first scheme becomes selected.
                this.m_Grid_ChangeMain.Row = -1;
                this.m_Grid_ChangeMain.Row = this.m_Grid_ChangeMain.Rows.Fixed;
                this.m_Grid_ChangeWay.AllowSorting = AllowSortingEnum.None;
                // The OK handler is attached here rather than in the designer, and each assignment
                // to TheModule adds another subscription, so set TheModule only once per dialog.
                this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
                this._theModule = value;

                this.accWay._rationsort = this._rationsort;
            }
        }

        public void btnOK_Click(object sender, System.EventArgs e)
        {
            MainChange = accWay.MainChange;
            bool IsOne = true;
            // With no recorded changes the dialog closes and leaves getSQL and getwayID untouched.
            if (MainChange.Count <= 0)
                this.Close();
            else
            {
                //更新到调整定额表中
                string allway = accWay.getAllwayID();
                // For example, "3|7|" splits into "3", "7" and "", so getwayID gets length 3 and
                // the empty piece is skipped by the lookup below.
                string[] allwayinfo = allway.Split('|');
                this.getwayID = new int[allwayinfo.Length];
                for (int i = 0; i < allwayinfo.Length; i++)
                {
                    int index = 0;
                    string wayid = allwayinfo[i];
                    this.getwayID[i] = CommonCSharp.Function.ToInt(wayid, -1, false);
                    if (wayid.Trim().Equals(""))
                        continue;
                    // The enumerator restarts for each way. Hashtable order is unspecified, so the
                    // entries of one way are found by scanning instead of being assumed adjacent.
                    IDictionaryEnumerator ie = MainChange.GetEnumerator();
                    ie.Reset();
                    //定义新的赋值空间
                    while (ie.MoveNext())
                    {
                        // The first scan advances until the key minus its last two characters
                        // equals wayid, so key "12_2" matches way "12". index records where the
                        // match was found.
                        for (int i1 = 0; i1 < MainChange.Count; i1++)
                        {
                            string keywayid = ie.Key.ToString();
                            if (!keywayid.Remove(keywayid.Length - 2, 2).Equals(wayid))
                            {
                                ie.MoveNext();
                            }
                            else
                            {
                                index = i1;
                                break;
                            }
                        }

                        string[] fieldValue = null;
                        double[] updateValue = null;
                        string[] matValue = null;
                        int FieldType = -1;

                        // The type is the key's last character, so "12_2" gives 2.
                        int type1 = CommonCSharp.Function.ToInt(ie.Key.ToString().Remove(0, ie.Key.ToString().Length - 1), -1, false);
                        if (type1 == 1)
                        {
                            fieldValue = (string[])ie.Value;
                            // Removing "_1" leaves the way number, so "12_1" gives FieldType 12.
                            FieldType = CommonCSharp.Function.ToInt(ie.Key.ToString().Replace("_1", ""), -1, false);
                        }
                        else if (type1 == 2)
                            updateValue = (double[])ie.Value;
                        else if (type1 == 3)
                            matValue = (string[])ie.Value;
                        // The second scan resumes after the first match and stops at the end of
                        // the table. If nothing matches, type2 stays -1 and nothing is assigned.
                        bool more = ie.MoveNext();
                        bool found = false;
                        for (int i1 = index + 1; more && i1 < MainChange.Count; i1++)
                        {
                            string keywayid = ie.Key.ToString();
                            if (!keywayid.Remove(keywayid.Length - 2, 2).Equals(wayid))
                            {
                                more = ie.MoveNext();
                            }
                            else
                            {
                                index = i1;
                                found = true;
                                break;
                            }
                        }
                        int type2 = found ? CommonCSharp.Function.ToInt(ie.Key.ToString().Remove(0, ie.Key.ToString().Length - 1), -1, false) : -1;
                        if (type2 == 1)
                        {
                            fieldValue = (string[])ie.Value;
                            FieldType = CommonCSharp.Function.ToInt(ie.Key.ToString().Replace("_1", ""), -1, false);
                        }
                        else if (type2 == 2)
                            updateValue = (double[])ie.Value;
                        else if (type2 == 3)
                            matValue = (string[])ie.Value;
                        // The third scan runs only if the second one found an entry, which allows
                        // up to three entries, one per type, for each way.
                        more = found && ie.MoveNext();
                        found = false;
                        for (int i1 = index + 1; more && i1 < MainChange.Count; i1++)
                        {
                            string keywayid = ie.Key.ToString();
                            if (!keywayid.Remove(keywayid.Length - 2, 2).Equals(wayid))
                            {
                                more = ie.MoveNext();
                            }
                            else
                            {
                                found = true;
                                break;
                            }
                        }
                        int type3 = found ? CommonCSharp.Function.ToInt(ie.Key.ToString().Remove(0, ie.Key.ToString().Length - 1), -1, false) : -1;
                        if (type3 == 1)
                        {
                            fieldValue = (string[])ie.Value;
                            FieldType = CommonCSharp.Function.ToInt(ie.Key.ToString().Replace("_1", ""), -1, false);
                        }
                        else if (type3 == 2)
                            updateValue = (double[])ie.Value;
                        else if (type3 == 3)
                            matValue = (string[])ie.Value;
                        // IsOne is true only for the first statement appended during this click.
                        getSQL += accWay.getUpdateStrHS("", FieldType, fieldValue, updateValue, matValue, IsOne);
                        IsOne = false;
                        // The break ends the while after one pass, so the while only guards that
                        // the enumerator has a first entry.
                        break;
                    }
                }
                this.Close();
            }
        }

        private void btnOK_Click_1(object sender, System.EventArgs e)
        {

        }
    }

    /// <summary>
    /// 定额调整算量输入
    /// </summary>
    public class DlgRationChangeModel : BaseForm
    {
        private System.Windows.Forms.Button buttonOk;
        private System.Windows.Forms.Button buttonCancel;

        public System.Windows.Forms.Label labelCaption;
        public VbLibrary.VEditBox txtModel;
        private System.ComponentModel.Container components = null;

        public DlgRationChangeModel(double firstnum,string txtlable)
        {
            //
            // Windows 窗体设计器支持所必需的
            //
            InitializeComponent();
            // Prefills the box with the caller's starting value.
            this.txtModel.Text = firstnum.ToString ();
            // An empty caption argument keeps the designer default "输入算量：".
            if(!txtlable.Equals (""))
                this.labelCaption.Text=txtlable;
        }
        /// <summary>
        ///清理所有正在使用的资源。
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
        /// 设计器支持所必需的方法 - 不要使用代码编辑器修改
        /// 此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.labelCaption = new System.Windows.Forms.Label();
            this.buttonOk = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.txtModel = new VbLibrary.VEditBox();
            this.SuspendLayout();
            // 
            // labelCaption
            // 
            this.labelCaption.Location = new System.Drawing.Point(8, 16);
            this.labelCaption.Name = "labelCaption";
            this.labelCaption.Size = new System.Drawing.Size(192, 48);
            this.labelCaption.TabIndex = 0;
            this.labelCaption.Text = "输入算量：";
            // 
            // buttonOk
            // 
            this.buttonOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.buttonOk.Location = new System.Drawing.Point(144, 80);
            this.buttonOk.Name = "buttonOk";
            this.buttonOk.TabIndex = 2;
            this.buttonOk.Text = "确定";
            this.buttonOk.Click += new System.EventHandler(this.buttonOk_Click);
            // 
            // buttonCancel
            // 
            this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.buttonCancel.Location = new System.Drawing.Point(224, 80);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.TabIndex = 3;
            this.buttonCancel.Text = "取消";
            // 
            // txtModel
            // 
            this.txtModel.Location = new System.Drawing.Point(8, 40);
            this.txtModel.Name = "txtModel";
            this.txtModel.Size = new System.Drawing.Size(296, 21);
            this.txtModel.TabIndex = 1;
            this.txtModel.Text = "";
            this.txtModel.XKey = "";
            this.txtModel.XRowIndex = 0;
            // 
            // DlgRationChangeModel
            // 
            this.AcceptButton = this.buttonOk;
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(318, 116);
            this.Controls.Add(this.txtModel);
            this.Controls.Add(this.buttonCancel);
            this.Controls.Add(this.buttonOk);
            this.Controls.Add(this.labelCaption);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DlgRationChangeModel";
            this.ShowInTaskbar = false;
            this.Text = "算量";
            this.ResumeLayout(false);

        }
        #endregion

        private void buttonOk_Click(object sender, System.EventArgs e)
        {
            try
            {
                // The parse only validates the text. A failure is reported through
                // HandleOtherExption, but the dialog still closes with OK, so callers must check
                // Model for NaN.
                double.Parse(this.txtModel.Text.Trim ());
            }
            catch(System.Exception e1)
            {
                ZalbeRex.Function.ExceptionFinction.HandleOtherExption(e1, null);
            }
            this.DialogResult =DialogResult.OK ;
            this.Close ();
        }
        /// <summary>
        /// Parses the current text each time it is read. An unparsable entry is reported and yields
        /// double.NaN.
        /// </summary>
        public double Model
        {
            get
            {
                try
                {
                    return double.Parse (this.txtModel.Text.Trim ());
                }
                catch(System.Exception e1)
                {
                    ZalbeRex.Function.ExceptionFinction.HandleOtherExption(e1, null);
                }
                return double.NaN;
            }
        }
    }
}
