/*
 * Shows a table of cost items with a symbol and coefficient, and writes those coefficients into
 * the type 1 rows of PriceMachineDetail with SQL updates run through the module. Each update
 * covers either every machine or only the one whose gljcode was passed in, depending on the check
 * box. A row is applied with two updates in a fixed order: rows still at formula '*1' get their
 * first adjustment, and rows already adjusted get the coefficient appended to a formula built from
 * OldAmount. A separate button resets the rows to '*1' and restores OldAmount.
 */
namespace ZalbeRex.Dialog.Machine
{
    using System.Drawing;
    using System.Windows.Forms;
    using System.ComponentModel;
    using System.Data;
    using System.Globalization;
    using System;

    public class dlgMachineOnNum : Form
    {
        #region 变量定义
        #region 私有字符串
        /// <summary>
        /// Code of the current machine; used only when the all-machines box is unchecked.
        /// </summary>
        private string _gljcode;
        #endregion 

        #region 其他对象
        private PrjModule _module;
        #endregion 

        #region 数据
        /// <summary>
        /// Rows shown in the grid; BindData and btnOK_Click read columns 1 to 4 as code, name,
        /// symbol and coefficient.
        /// </summary>
        private DataTable _tList;
        #endregion 

        #endregion

        private Button btnCancel;
        private Button btnOK;
        private Button btnOld;
        private CheckBox ckbAll;
        public BaseGrid m_GridItems;
        private Label label1;
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Controls are created first so that SpecialInitial can bind the given table to an
        /// existing grid.
        /// </summary>
        public dlgMachineOnNum(DataTable DtList,string gljcode, PrjModule module)
        {
            InitializeComponent();
            _tList = DtList;
            _gljcode = gljcode;
            _module = module;
            SpecialInitial();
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

        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.btnOld = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.ckbAll = new System.Windows.Forms.CheckBox();
            this.m_GridItems = new ZalbeRex.BaseGrid();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).BeginInit();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(100, 24);
            this.label1.TabIndex = 0;
            this.label1.Text = "一类费列表";
            // 
            // btnOld
            // 
            this.btnOld.Location = new System.Drawing.Point(328, 336);
            this.btnOld.Name = "btnOld";
            this.btnOld.Size = new System.Drawing.Size(96, 23);
            this.btnOld.TabIndex = 7;
            this.btnOld.Text = "移除调整系数";
            this.btnOld.Click += new System.EventHandler(this.btnOld_Click);
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(440, 336);
            this.btnOK.Name = "btnOK";
            this.btnOK.TabIndex = 7;
            this.btnOK.Text = "确定";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(536, 336);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.TabIndex = 7;
            this.btnCancel.Text = "取消";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // ckbAll
            // 
            this.ckbAll.Location = new System.Drawing.Point(128, 336);
            this.ckbAll.Name = "ckbAll";
            this.ckbAll.TabIndex = 8;
            this.ckbAll.Text = "调整所有机械";
            // 
            // m_GridItems
            // 
            this.m_GridItems.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
    "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFi" +
    "xed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
    "m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlign" +
    "Fixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridItems.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_GridItems.ExtendLastCol = true;
            this.m_GridItems.GridCaption = "";
            this.m_GridItems.GridName = "GRIDSTATUS_ManageItem";
            this.m_GridItems.isFresh = false;
            this.m_GridItems.Location = new System.Drawing.Point(8, 32);
            this.m_GridItems.Name = "m_GridItems";
            this.m_GridItems.ParentGrid = null;
            this.m_GridItems.PrimaryKeyName = "";
            this.m_GridItems.Rows.DefaultSize = 18;
            this.m_GridItems.ShowCursor = true;
            this.m_GridItems.Size = new System.Drawing.Size(624, 296);
            this.m_GridItems.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackCo" +
    "lor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlD" +
    "ark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdit" +
    "or{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige" +
    ";}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" +
    "\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark" +
    ";ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtot" +
    "al2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkD" +
    "ark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSub" +
    "total5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_GridItems.TabIndex = 11;
            this.m_GridItems.UIElement = null;
            this.m_GridItems.UserData = null;
            this.m_GridItems.UserData2 = null;
            this.m_GridItems.UserData3 = null;
            this.m_GridItems.UserData4 = null;
            // 
            // dlgMachineOnNum
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(650, 388);
            this.Controls.Add(this.m_GridItems);
            this.Controls.Add(this.ckbAll);
            this.Controls.Add(this.btnOld);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "dlgMachineOnNum";
            this.ShowInTaskbar = false;
            this.Text = "机械一类费调整";
            this.TopMost = true;
            ((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).EndInit();
            this.ResumeLayout(false);
        }

        #region SpecialInitial
        private void SpecialInitial()
        {
            BindData();
        }
        #endregion

        #region BindGrid
        private void BindData()
        {
            m_GridItems.DataSource = _tList;

            m_GridItems.AutoSizeCols();
            #region 栏目设置
            m_GridItems.Cols[1].Caption = "编号";
            m_GridItems.Cols[2].Caption = "名称";
            m_GridItems.Cols[3].Caption = "符号";
            m_GridItems.Cols[4].Caption = "调整系数";
            // Code and name are read-only; only the symbol and the coefficient can be edited.
            m_GridItems.Cols[1].AllowEditing = false;
            m_GridItems.Cols[2].AllowEditing = false;
            // Limits the symbol column to a drop-down of '/' and '*', the only symbols
            // IsSafeAdjust accepts.
            m_GridItems.Cols[3].ComboList= "/|*";
            #endregion
        }
        #endregion

        #region SQL 文本
        /// <summary>
        /// Converts a value to text for a quoted SQL literal by doubling single quotes; null
        /// becomes an empty string.
        /// </summary>
        private static string SqlText(object value)
        {
            return Convert.ToString(value).Replace("'", "''");
        }

        /// <summary>
        /// Accepts a row only when the symbol is exactly '*' or '/' and the coefficient parses as a
        /// floating-point number in invariant culture: '1.5' passes and '1,5' fails. Both values
        /// are then put into the SQL text without quotes.
        /// </summary>
        private static bool IsSafeAdjust(object symbel, object dou)
        {
            string s = Convert.ToString(symbel);
            double d;
            return (s == "*" || s == "/")
                && double.TryParse(Convert.ToString(dou), NumberStyles.Float, CultureInfo.InvariantCulture, out d);
        }
        #endregion

        #region 退出
        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            Close();
        }
        #endregion

        #region 确定
        /// <summary>
        /// Nothing happens unless the prompt is confirmed; the all-machines check box is read anew
        /// for each row of the grid.
        /// </summary>
        private void btnOK_Click(object sender, System.EventArgs e)
        {
            if (MessageBox.Show("此操作将按照列表所示的调整系数调整机械一类费明细 是否继续？", "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) == DialogResult.OK)
            {
                //按费用系数循环
                for (int i = m_GridItems.Rows.Fixed; i <= m_GridItems.Rows.Count - 1; i++)
                {
                    //按所有机械
                    if (ckbAll.Checked)
                    {
                        //根据列表的费用Code和系数,更新项目明细对应费用的系数
                        object detailcode = m_GridItems.Rows[i][1];
                        object symbel = m_GridItems.Rows[i][3];
                        object dou = m_GridItems.Rows[i][4];
                        // A coefficient shown as '1.0000' is shortened to '1' before it enters the
                        // SQL text.
                        if (dou.ToString() == "1.0000")
                        {
                            dou = "1";
                        }
                        // A row with any other symbol or a non-numeric coefficient is skipped, and
                        // the loop goes on with the next row.
                        if (!IsSafeAdjust(symbel, dou))
                            continue;
                        //首次调整执行此条
                        string strFirst = "update PriceMachineDetail set ChangeFormula='{2}'+ cast( '{1}'as varchar(49)), " +
                            "NewAmount =NewAmount {2} {1} " +
                            "where  type=1  " +
                            " and detailcode='{0}' and ChangeFormula ='*1'";
                        //再次调整执行此条,只修改系数，不影响修改前的结果
                        string strAgain = "update PriceMachineDetail set  ChangeFormula= cast( '*0 +('+cast( OldAmount as varchar(20)) + ChangeFormula +')'+'{2}'+'{1}' as varchar(49)) , " +
                            "NewAmount =NewAmount {2} {1} " +
                            "where  type=1 " +
                            " and detailcode='{0}' and ChangeFormula <>'*1'";
                        // The repeat update must run before the first-time update. If the order
                        // were reversed, rows just set away from '*1' would match the repeat
                        // update and be scaled twice. Example: NewAmount 100, OldAmount 100 and
                        // formula '*1' with '*' and 1.2 gives formula '*1.2' and NewAmount 120. A
                        // later '/' and 2 gives a formula of roughly '*0 +(100*1.2)/2' and
                        // NewAmount 60.
                        _module.ExecuteNonQuery(CommandType.Text, string.Format(strAgain, SqlText(detailcode),dou,symbel));
                        _module.ExecuteNonQuery(CommandType.Text, string.Format(strFirst, SqlText(detailcode),dou,symbel));
                    }
                    //按当前机械
                    else
                    {
                        //根据列表的费用Code和系数,更新项目明细对应费用的系数
                        object detailcode = m_GridItems.Rows[i][1];
                        object symbel = m_GridItems.Rows[i][3];
                        object dou = m_GridItems.Rows[i][4];
                        
                        if (dou.ToString() == "1.0000")
                        {
                            dou = "1";
                        }
                        if (!IsSafeAdjust(symbel, dou))
                            continue;
                        //首次调整执行此条
                        string strFirst = "update PriceMachineDetail set ChangeFormula= '{3}'+cast( '{2}'as varchar(50)) , " +
                            "NewAmount =NewAmount {3} {2} " +
                            "where  type=1 and gljcode='{0}' and detailcode='{1}' and ChangeFormula ='*1'";
                       //再次调整执行此条,保留上一次调整的结果
                        string strAgain = "update PriceMachineDetail set  ChangeFormula= cast( '*0 +('+cast( OldAmount as varchar(20)) + ChangeFormula +')'+'{3}'+'{2}' as varchar(49)) , " +
                            "NewAmount =NewAmount {3} {2}  where  type=1 and gljcode='{0}' and detailcode='{1}' and ChangeFormula <>'*1'";
                        // Uses the same two-step order as the all-machines branch, limited to the
                        // current gljcode.
                        _module.ExecuteNonQuery(CommandType.Text, string.Format(strAgain, SqlText(_gljcode), SqlText(detailcode),dou,symbel));
                        _module.ExecuteNonQuery(CommandType.Text, string.Format(strFirst, SqlText(_gljcode), SqlText(detailcode),dou,symbel));
                    }
                }
                // Closes only after every row has been processed; choosing Cancel at the prompt
                // leaves the dialog open.
                Close();
            }
        }
        #endregion

        #region 恢复
        /// <summary>
        /// Resets the type 1 rows to formula '*1' and sets NewAmount to OldAmount, for all machines
        /// when the box is checked and only for the current gljcode otherwise. The dialog closes
        /// whether or not the prompt is confirmed.
        /// </summary>
        private void btnOld_Click(object sender, System.EventArgs e)
        {
            if (MessageBox.Show("此操作将设置机械一类费明细调整系数为 *1, 是否继续？","提示",MessageBoxButtons.OKCancel, MessageBoxIcon.Question)==DialogResult.OK)            
            {
                //全部恢复
                string strAll = "update PriceMachineDetail set ChangeFormula ='*1',NewAmount =OldAmount where  type=1 ";
                //当前机械费用恢复
                string strCurrent = "update PriceMachineDetail set ChangeFormula ='*1',NewAmount =OldAmount where  type=1 and gljcode='{0}' ";
                strCurrent = string.Format(strCurrent, SqlText(_gljcode));
                if (ckbAll.Checked)
                    _module.ExecuteNonQuery(CommandType.Text, strAll);
                else
                    _module.ExecuteNonQuery(CommandType.Text, strCurrent);
            }
            Close();
        }
        #endregion
    }
}
