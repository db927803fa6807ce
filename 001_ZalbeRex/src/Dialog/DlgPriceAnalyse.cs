/*
 * Shows a read-only unit-price analysis for one price entry as a C1FlexGrid tree. On load,
 * ThePrice.TheDetail supplies the detail rows and the cost totals. SQL may add a price-difference
 * amount, and FetchFee turns all of these into the fee tables. The fee rows of FeeSortID are then
 * copied into analyseTable, given their amounts and bound as tree rows, and each detail row is
 * added at the category row recorded in ConstRow. TheModule, ThePrice, PriceID, RationID and
 * FeeSortID must be set before the form loads. A button copies a cell range of the grid to the
 * clipboard.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using VbLibrary;
using System.Data.SqlClient;
using System.Data;
using C1.Win.C1FlexGrid;
using UI;
using UI.Setting;
using System.Data.SqlTypes;
using ZalbeRex.Static;

namespace ZalbeRex.Dialog
{
    /// <summary>
    /// 单价分析
    /// </summary>
    public class DlgPriceAnalyse : BaseForm
    {
        internal System.Windows.Forms.Button ButtonSetPrice;
        internal System.Windows.Forms.Button ButtonCopy;
        internal System.Windows.Forms.Label LablePrice;
        internal System.Windows.Forms.Button ButtonSave;
        internal System.Windows.Forms.Button ButtonDown;
        internal System.Windows.Forms.Button ButtonUp;
        internal System.Windows.Forms.Button ButtonClose;
        internal System.Windows.Forms.Button ButtonRefresh;
        private BaseTree m_GridAnalyseGrid;
        /// <summary>
        /// Its columns come from CreateAnalyseTable and its rows from CreateFetchFrmTable; the
        /// column order must match the AnalyseTableCols offsets, because the grid is indexed as
        /// Cols.Fixed plus those offsets.
        /// </summary>
        private System.Data.DataTable analyseTable = new DataTable();  //单价表格
        private System.Windows.Forms.CheckBox checkBoxDispalyAll;
        private Label lblDj;
        private System.ComponentModel.Container components = null;
        public EnumAnalyseKind AnalyseKine = EnumAnalyseKind.EngineePrice; //价格类型,根据分析引起调用来自
        public object PriceID = 0;
        public object RationID = 0;
        public object FeeSortID = 0;
        /// <summary>
        /// Supplies the grid settings and runs every query in Load, so it must be non-null before
        /// the form is shown.
        /// </summary>
        public PrjModule TheModule = null;
        public ZalbeRex.EngineePrice.PrjPrice ThePrice = null;
        /// <summary>
        /// Maps category placeholders such as "{人工费}" to the grid Row built for them.
        /// BindTableToGrid clears and refills it, and InsertToNode reads it, so a bind must come
        /// before any insert.
        /// </summary>
        Hashtable	ConstRow = new Hashtable();
		internal Button button1;
        #region 构造函数
        public DlgPriceAnalyse()
        {
            //
            // Windows 窗体设计器支持所必需的
            //
            InitializeComponent();
        }
        #endregion
        #region Dispose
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
		#endregion
		#region InitializeComponent()
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			this.ButtonSetPrice = new System.Windows.Forms.Button();
			this.ButtonCopy = new System.Windows.Forms.Button();
			this.LablePrice = new System.Windows.Forms.Label();
			this.ButtonSave = new System.Windows.Forms.Button();
			this.ButtonDown = new System.Windows.Forms.Button();
			this.ButtonUp = new System.Windows.Forms.Button();
			this.ButtonClose = new System.Windows.Forms.Button();
			this.ButtonRefresh = new System.Windows.Forms.Button();
			this.m_GridAnalyseGrid = new ZalbeRex.BaseTree();
			this.checkBoxDispalyAll = new System.Windows.Forms.CheckBox();
			this.lblDj = new System.Windows.Forms.Label();
			this.button1 = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.m_GridAnalyseGrid)).BeginInit();
			this.SuspendLayout();
			// 
			// ButtonSetPrice
			// 
			this.ButtonSetPrice.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.ButtonSetPrice.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ButtonSetPrice.Location = new System.Drawing.Point(739, 176);
			this.ButtonSetPrice.Name = "ButtonSetPrice";
			this.ButtonSetPrice.Size = new System.Drawing.Size(98, 23);
			this.ButtonSetPrice.TabIndex = 18;
			this.ButtonSetPrice.Text = "次材单价(&P)";
			this.ButtonSetPrice.Visible = false;
			// 
			// ButtonCopy
			// 
			this.ButtonCopy.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.ButtonCopy.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ButtonCopy.Location = new System.Drawing.Point(739, 296);
			this.ButtonCopy.Name = "ButtonCopy";
			this.ButtonCopy.Size = new System.Drawing.Size(98, 23);
			this.ButtonCopy.TabIndex = 17;
			this.ButtonCopy.Text = "复制到内存(&A)";
			this.ButtonCopy.Visible = false;
			this.ButtonCopy.Click += new System.EventHandler(this.ButtonCopy_Click);
			// 
			// LablePrice
			// 
			this.LablePrice.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.LablePrice.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.LablePrice.Location = new System.Drawing.Point(8, 458);
			this.LablePrice.Name = "LablePrice";
			this.LablePrice.Size = new System.Drawing.Size(40, 13);
			this.LablePrice.TabIndex = 16;
			this.LablePrice.Text = "合计:";
			this.LablePrice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.LablePrice.Visible = false;
			// 
			// ButtonSave
			// 
			this.ButtonSave.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.ButtonSave.Enabled = false;
			this.ButtonSave.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ButtonSave.Location = new System.Drawing.Point(739, 336);
			this.ButtonSave.Name = "ButtonSave";
			this.ButtonSave.Size = new System.Drawing.Size(98, 23);
			this.ButtonSave.TabIndex = 15;
			this.ButtonSave.Text = "保存(&S)";
			this.ButtonSave.Visible = false;
			// 
			// ButtonDown
			// 
			this.ButtonDown.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.ButtonDown.Enabled = false;
			this.ButtonDown.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ButtonDown.Location = new System.Drawing.Point(739, 256);
			this.ButtonDown.Name = "ButtonDown";
			this.ButtonDown.Size = new System.Drawing.Size(98, 23);
			this.ButtonDown.TabIndex = 14;
			this.ButtonDown.Text = "下移(&D)";
			this.ButtonDown.Visible = false;
			// 
			// ButtonUp
			// 
			this.ButtonUp.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.ButtonUp.Enabled = false;
			this.ButtonUp.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ButtonUp.Location = new System.Drawing.Point(739, 216);
			this.ButtonUp.Name = "ButtonUp";
			this.ButtonUp.Size = new System.Drawing.Size(98, 23);
			this.ButtonUp.TabIndex = 13;
			this.ButtonUp.Text = "上移(&U)";
			this.ButtonUp.Visible = false;
			// 
			// ButtonClose
			// 
			this.ButtonClose.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.ButtonClose.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ButtonClose.Location = new System.Drawing.Point(739, 416);
			this.ButtonClose.Name = "ButtonClose";
			this.ButtonClose.Size = new System.Drawing.Size(98, 23);
			this.ButtonClose.TabIndex = 12;
			this.ButtonClose.Text = "关闭(&C)";
			// 
			// ButtonRefresh
			// 
			this.ButtonRefresh.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.ButtonRefresh.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ButtonRefresh.Location = new System.Drawing.Point(739, 376);
			this.ButtonRefresh.Name = "ButtonRefresh";
			this.ButtonRefresh.Size = new System.Drawing.Size(98, 23);
			this.ButtonRefresh.TabIndex = 11;
			this.ButtonRefresh.Text = "重新计算(&R)";
			this.ButtonRefresh.Visible = false;
			// 
			// m_GridAnalyseGrid
			// 
			this.m_GridAnalyseGrid.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
			this.m_GridAnalyseGrid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.m_GridAnalyseGrid.AutoResize = false;
			this.m_GridAnalyseGrid.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D;
			this.m_GridAnalyseGrid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
                "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
                "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
                "xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_GridAnalyseGrid.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
			this.m_GridAnalyseGrid.ExtendLastCol = true;
			this.m_GridAnalyseGrid.GridCaption = "";
			this.m_GridAnalyseGrid.GridName = "";
			this.m_GridAnalyseGrid.isFresh = false;
			this.m_GridAnalyseGrid.Location = new System.Drawing.Point(8, 8);
			this.m_GridAnalyseGrid.Name = "m_GridAnalyseGrid";
			this.m_GridAnalyseGrid.ParentGrid = null;
			this.m_GridAnalyseGrid.PrimaryKeyName = "";
			this.m_GridAnalyseGrid.Rows.DefaultSize = 18;
			this.m_GridAnalyseGrid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
			this.m_GridAnalyseGrid.ShowCursor = true;
			this.m_GridAnalyseGrid.Size = new System.Drawing.Size(722, 442);
			this.m_GridAnalyseGrid.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackCo" +
                "lor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlD" +
                "ark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor" +
                "{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\t" +
                "NewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGr" +
                "andTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;F" +
                "oreColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal" +
                "2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark" +
                ";ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal" +
                "5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_GridAnalyseGrid.TabIndex = 19;
			this.m_GridAnalyseGrid.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
			this.m_GridAnalyseGrid.UIElement = null;
			this.m_GridAnalyseGrid.UserData = null;
			this.m_GridAnalyseGrid.UserData2 = null;
			this.m_GridAnalyseGrid.UserData3 = null;
			this.m_GridAnalyseGrid.UserData4 = null;
			// 
			// checkBoxDispalyAll
			// 
			this.checkBoxDispalyAll.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.checkBoxDispalyAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkBoxDispalyAll.Location = new System.Drawing.Point(739, 136);
			this.checkBoxDispalyAll.Name = "checkBoxDispalyAll";
			this.checkBoxDispalyAll.Size = new System.Drawing.Size(78, 24);
			this.checkBoxDispalyAll.TabIndex = 20;
			this.checkBoxDispalyAll.Text = "显示所有";
			this.checkBoxDispalyAll.Visible = false;
			this.checkBoxDispalyAll.CheckedChanged += new System.EventHandler(this.checkBoxDispalyAll_CheckedChanged);
			// 
			// lblDj
			// 
			this.lblDj.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lblDj.Location = new System.Drawing.Point(56, 456);
			this.lblDj.Name = "lblDj";
			this.lblDj.Size = new System.Drawing.Size(216, 16);
			this.lblDj.TabIndex = 21;
			this.lblDj.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.lblDj.Visible = false;
			// 
			// button1
			// 
			this.button1.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.button1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.button1.Location = new System.Drawing.Point(739, 352);
			this.button1.Name = "button1";
			this.button1.Size = new System.Drawing.Size(98, 23);
			this.button1.TabIndex = 22;
			this.button1.Text = "复制到内存(&A)";
			this.button1.Click += new System.EventHandler(this.button1_Click);
			// 
			// DlgPriceAnalyse
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(848, 478);
			this.Controls.Add(this.button1);
			this.Controls.Add(this.lblDj);
			this.Controls.Add(this.checkBoxDispalyAll);
			this.Controls.Add(this.m_GridAnalyseGrid);
			this.Controls.Add(this.ButtonSetPrice);
			this.Controls.Add(this.ButtonCopy);
			this.Controls.Add(this.LablePrice);
			this.Controls.Add(this.ButtonSave);
			this.Controls.Add(this.ButtonDown);
			this.Controls.Add(this.ButtonUp);
			this.Controls.Add(this.ButtonClose);
			this.Controls.Add(this.ButtonRefresh);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DlgPriceAnalyse";
			this.ShowInTaskbar = false;
			this.Text = "工程单价分析";
			this.Load += new System.EventHandler(this.DlgPriceAnalyse_Load);
			((System.ComponentModel.ISupportInitialize)(this.m_GridAnalyseGrid)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
        #region 事件
        /// <summary>
        /// 窗体加载
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void DlgPriceAnalyse_Load(object sender, System.EventArgs e)
        {
			// GridName is also the key used at the end of Load to read a saved column layout.
			m_GridAnalyseGrid.SetGridFace(this.TheModule.TheItemForm.m_PrjGridSetting);
			m_GridAnalyseGrid.GridName = "Grid_EngineePriceAnalyse";
            this.m_GridAnalyseGrid.AllowDelete = false;
            this.m_GridAnalyseGrid.AllowEditing = false;
            this.m_GridAnalyseGrid.OwnerDrawCell += new OwnerDrawCellEventHandler(m_GridAnalyseGrid_OwnerDrawCell);
            // Adds the twelve columns to the form-level table; a second call on the same table
            // would throw, because DataTable rejects duplicate column names.
            CreateAnalyseTable();
            Hashtable fee = new Hashtable();
            DataTable detailtable = null;
            // Fills fee with named totals; every key read below must be present and parse as a
            // double, or Load throws.
            detailtable = ThePrice.TheDetail.GetRationDetailPrice("GS_ProjRationDetail_SelectPriceDetail", this.PriceID, null, ref fee);
            double manualtotal = double.Parse(fee["ManualTotal"].ToString());
            double texttotal = double.Parse(fee["MaterialTotal"].ToString());
            double machinetotal = double.Parse(fee["MachineTotal"].ToString());
            double othertotal = double.Parse(fee["OtherTotal"].ToString());
            double notfeematerialtotal = double.Parse(fee["NotFeeMaterial"].ToString());
            double differprice = double.Parse(fee["DiffPrice"].ToString());
            double semifee = double.Parse(fee["SemiFee"].ToString());
            double otherconstantfees = double.Parse(fee["OtherConstantFees"].ToString());
            double gysMulitFeesManual = double.Parse(fee["GysMulitFeesManual"].ToString());
            double gysMulitFeesMaterial = double.Parse(fee["GysMulitFeesMaterial"].ToString());
            double gysMulitFeesMachine = double.Parse(fee["GysMulitFeesMachine"].ToString());
            double gysMulitFeesOther = double.Parse(fee["GysMulitFeesOther"].ToString());
            double gysMulitFeesSemi = double.Parse(fee["GysMulitFeesSemi"].ToString());
            double gysMulitFeesPriceDiff = double.Parse(fee["GysMulitFeesPriceDiff"].ToString());
            // These four are filled by reference in the FetchFee call.
            string[] fetchFeeNames = null;
            Hashtable fees = null, orderfees = null;
            string errmessage = "";
            double analysePriceFromMatFee = 0;

            #region 在该处添加价差的另一种算法

            // The union returns at most one code from each table. It also drops duplicates, so if
            // both values are the same string the count is 1 and the price-difference amount stays
            // 0.
            string sql3 = "select top 1 gljcode from dbo.PriceMaterial where mastergive2016=1 union select top 1 UserCode   from dbo.ItemFetchFee where CalBase='{甲供材料原价}'";
            DataTable dt3 = TheModule.ExecuteDataset(CommandType.Text, sql3).Tables[0];

            if (dt3.Rows.Count == 2)
            {


                string sql4 = "select ItemName from PriceMaterialCalFormula order by SmallOrder";
                DataTable dt4 = TheModule.ExecuteDataset(CommandType.Text, sql4).Tables[0];

                string basePriceAndFromMatFeeDiffSql = "";

                // The SQL is chosen by which item name exists in PriceMaterialCalFormula: '原价' is
                // checked first, then '材料原价', and otherwise the stored procedure runs. Each path
                // reads the first cell of the second result table, with 0.0 as the fallback.
                if (dt4.Select("ItemName ='原价'").Length >= 1)
                {
                    basePriceAndFromMatFeeDiffSql = string.Format(VbLibrary.Resource.Items["20160716_PR_Report_PricefeeDiff_YJ"], this.PriceID, this.RationID);
                    analysePriceFromMatFee = CommonCSharp.Function.ToDouble(TheModule.ExecuteDataset(System.Data.CommandType.Text, basePriceAndFromMatFeeDiffSql).Tables[1].Rows[0][0], 0.0D, false);
                }
                else if (dt4.Select("ItemName ='材料原价'").Length >= 1)
                {
                    basePriceAndFromMatFeeDiffSql = string.Format(VbLibrary.Resource.Items["20160716_PR_Report_PricefeeDiff_CLYJ"], this.PriceID, this.RationID);
                    analysePriceFromMatFee = CommonCSharp.Function.ToDouble(TheModule.ExecuteDataset(System.Data.CommandType.Text, basePriceAndFromMatFeeDiffSql).Tables[1].Rows[0][0], 0.0D, false);
                }
                else
                {
                    SqlParameter param = new SqlParameter("@PriceId", System.Data.SqlDbType.Int, 9, System.Data.ParameterDirection.Input, false, ((byte)(0)), ((byte)(0)), "", System.Data.DataRowVersion.Proposed, this.PriceID);
                    SqlParameter[] parameters = new SqlParameter[]{param};
                    analysePriceFromMatFee = CommonCSharp.Function.ToDouble(TheModule.ExecuteDataset(System.Data.CommandType.StoredProcedure, "PR_Report_PricefeeDiff", new System.Data.SqlClient.SqlParameter[] { param }).Tables[1].Rows[0][0], 0.0D, false);
                }
            }
            else analysePriceFromMatFee = 0;

            #endregion 在该处添加价差的另一种算法

            // The ten totals and the price-difference amount go in; fee names, both fee tables and
            // errmessage come back by reference, and fees and orderfees are used below without a
            // null check.
            ThePrice.TheDetail.FetchFee(this.FeeSortID, differprice, manualtotal, texttotal, machinetotal, othertotal, notfeematerialtotal, semifee, otherconstantfees, gysMulitFeesManual, gysMulitFeesMaterial, gysMulitFeesMachine, gysMulitFeesOther, gysMulitFeesSemi, gysMulitFeesPriceDiff, ref fetchFeeNames, ref fees, ref orderfees, ref errmessage, analysePriceFromMatFee);

            // Returns the fee sort's CalFormula under a fixed marker name with Fee 100. Storing
            // that row in both tables lets calcluteFee evaluate the overall price formula against
            // orderfees. If FeeSortID has no row, Rows[0] throws.
            string sql5 = @"select '@#$!单价%^&*' AS Name, '' AS Unit, CalFormula AS CalBase,100 as Fee from ItemFetchFeeSort where FeeSortID=@FeeSortID";
            DataSet dt = TheModule.ExecuteDataset(CommandType.Text, sql5, new SqlParameter[] { new SqlParameter("@FeeSortID", FeeSortID) });
            fees[dt.Tables[0].Rows[0]["Name"]] = dt.Tables[0].Rows[0];
            orderfees[dt.Tables[0].Rows[0]["Name"]] = dt.Tables[0].Rows[0];
            double price = ThePrice.TheDetail.calcluteFee(dt.Tables[0].Rows[0]["Name"].ToString(), orderfees);
            // The computed price is stored in fees under the errmessage string returned by
            // FetchFee.
            fees[errmessage] = price;

            //根据费用取费
            CreateFetchFrmTable(fetchFeeNames, fees);
            //计算各费用
            for (int i = 0; i < fetchFeeNames.Length; i++)
            {
                ThePrice.TheDetail.calcluteFee(fetchFeeNames[i], fees);
            }
            //添加费用到单价分析表
            SetFetchFee2analyseTable(fees, price);

            //将分析表绑定到Grid中
            BindTableToGrid();
            //从临时表中检索出各分析项
            foreach (System.Data.DataRow cRow in detailtable.Rows)
            {
                // Each detail row is filed under the category that matches its GljSort value; a
                // value with no matching constant adds nothing.
                int mySort = (int)cRow["GljSort"];
                if (mySort == FetchFeeType.Manual)
                    InsertToNode("{人工费}", cRow);

                if (mySort == FetchFeeType.Material)
                    InsertToNode("{材料费}", cRow);

                if (mySort == FetchFeeType.Machine)
                    InsertToNode("{机械使用费}", cRow);

                if (mySort == FetchFeeType.OtherFee)
                    InsertToNode("{其它费用}", cRow);

                if (mySort == FetchFeeType.NotFeeMaterial)
                    InsertToNode("{未计价装置性材料费}", cRow);

                if (mySort == FetchFeeType.OtherConstantFees)
                    InsertToNode("{其他常数费用}", cRow);

                if (mySort == FetchFeeType.SemiPrice)
                    InsertToNode("{中间单价}", cRow);

                if (mySort == FetchFeeType.GysMulity)
                    InsertToNode("{估算扩大}", cRow);

            }

            //如果有存档设置，进行存档设置，进行存档，否则设为自动列宽
			m_GridAnalyseGrid.m_Status = (GridStatus)ConfigManager.Read(m_GridAnalyseGrid.GridName);
			if (m_GridAnalyseGrid.m_Status != null)
			{
				m_GridAnalyseGrid.SetFixedColsInfo();
			}
			else
			{
				this.m_GridAnalyseGrid.AutoSizeCols(2);
				for (int i = m_GridAnalyseGrid.Cols.Fixed; i < m_GridAnalyseGrid.Cols.Count; i++)
					if (CommonCSharp.Function.IsletterOrDigit(m_GridAnalyseGrid.Cols[i].Caption) || m_GridAnalyseGrid.Cols[i].Caption == null || m_GridAnalyseGrid.Cols[i].Caption.Trim().Length == 0)
						m_GridAnalyseGrid.Cols[i].Width = 0;
			}
			// Zeroed after either branch, so a saved layout cannot make this column visible.
			m_GridAnalyseGrid.Cols[1].Width = 0;
        }


        /// <summary>
        /// 将节点添加到节点下
        /// </summary>
        /// <param name="name"></param>
        private void InsertToNode(string name, DataRow drow)
        {
            // This is null when no bound row carried the category placeholder, for example because
            // its fee row had 显示 false and was skipped while binding. The detail row is then
            // dropped after a warning tip with empty text.
            Row r = (Row)ConstRow[name];
            if (r == null)
            {
				BaseForm.ShowGridTip(m_GridAnalyseGrid, "", EnumStatusMode.Warring);
                return;
            }
            // Adds a node positioned by NodeTypeEnum.LastSibling relative to the category row's
            // node.
            Node node = r.Node.AddNode(NodeTypeEnum.LastSibling, null);
			// Values go to grid column Cols.Fixed plus the AnalyseTableCols offset. The drow must
			// have Name, Unit, Amount, Price and Total columns.
			int fixedcols = m_GridAnalyseGrid.Cols.Fixed;
            node.Row[fixedcols + AnalyseTableCols.Name] = drow["Name"];
            node.Row[fixedcols + AnalyseTableCols.Unit] = drow["Unit"];
            node.Row[fixedcols + AnalyseTableCols.Amount] = drow["Amount"];
            node.Row[fixedcols + AnalyseTableCols.Price] = drow["Price"];
            node.Row[fixedcols + AnalyseTableCols.Total] = drow["Total"];
            // SetRowVisible has already run, so these rows show now; they are hidden the next time
            // it runs while the check box is unchecked.
            node.Row[fixedcols + AnalyseTableCols.IsShow] = false;
        }
        /// <summary>
        /// 创建单价分析表
        /// </summary>
        private void CreateAnalyseTable()
        {
            // Index order matters: BindTableToGrid reads index 3 as 名称 and index 4 as 计算基础, and
            // AnalyseTableCols addresses the same positions in the grid.
            DataColumn column;
            //创建单价表结构
            column = new DataColumn("ID", System.Type.GetType("System.String"), "");
            analyseTable.Columns.Add(column);

            column = new DataColumn("TreeCode", System.Type.GetType("System.String"), "");
            analyseTable.Columns.Add(column);

            column = new DataColumn("编号", System.Type.GetType("System.String"), "");
            analyseTable.Columns.Add(column);

            column = new DataColumn("名称", System.Type.GetType("System.String"), "");
            analyseTable.Columns.Add(column);

            column = new DataColumn("计算基础", System.Type.GetType("System.String"), "");
            analyseTable.Columns.Add(column);

            column = new DataColumn("单位", System.Type.GetType("System.String"), "");
            analyseTable.Columns.Add(column);

            column = new DataColumn("数量", System.Type.GetType("System.Decimal"), "");
            analyseTable.Columns.Add(column);

            column = new DataColumn("单价", System.Type.GetType("System.Decimal"), "");
            analyseTable.Columns.Add(column);

            column = new DataColumn("合价", System.Type.GetType("System.Decimal"), "");
            analyseTable.Columns.Add(column);

            column = new DataColumn("Custom", System.Type.GetType("System.Int32"), "");
            analyseTable.Columns.Add(column);

            column = new DataColumn("GljSort", System.Type.GetType("System.Int32"), "");
            analyseTable.Columns.Add(column);

            column = new DataColumn("显示", System.Type.GetType("System.Boolean"), "");
            analyseTable.Columns.Add(column);

        }
        /// <summary>
        /// 创建费用计算表
        /// </summary>
        /// <param name="feeNames"></param>
        /// <param name="fee"></param>
        private void CreateFetchFrmTable(string[] feeNames, Hashtable fee)
        {
            // The select order must match the FetchFeeCols indices. TreeID is scaled by 10000
            // before it is stored as the string ID.
            string sqlFetchFee = "select Name,Unit,CalBase,Fee,TreeID*10000 as TreeID,TreeCode,UserCode,IsShow from dbo.ItemFetchFee where FeeSortID=@FeeSortID order by TreeCode ";
            DataSet dst = TheModule.ExecuteDataset(CommandType.Text, sqlFetchFee, new SqlParameter[] { new SqlParameter("@FeeSortID", FeeSortID) });

            DataTable fetchFee = dst.Tables[0];

            for (int i = 0; i < fetchFee.Rows.Count; i++)
            {
                // 数量 takes the Fee value. 合价 stays empty until SetFetchFee2analyseTable runs, and
                // 单价, Custom and GljSort are left unset.
                DataRow irow = analyseTable.NewRow();
                irow["ID"] = fetchFee.Rows[i][FetchFeeCols.TreeID];
                irow["TreeCode"] = fetchFee.Rows[i][FetchFeeCols.TreeCode];
                irow["编号"] = fetchFee.Rows[i][FetchFeeCols.UserCode];
                irow["名称"] = fetchFee.Rows[i][FetchFeeCols.Name];
                irow["计算基础"] = fetchFee.Rows[i][FetchFeeCols.CalBase];
                irow["单位"] = fetchFee.Rows[i][FetchFeeCols.Unit];
                irow["数量"] = fetchFee.Rows[i][FetchFeeCols.Fee];
                // BindTableToGrid casts this value to bool, so a null IsShow would throw there.
                irow["显示"] = fetchFee.Rows[i][FetchFeeCols.IsShow];
                analyseTable.Rows.Add(irow);
            }
        }
        /// <summary>
        /// 将费用添加到单价分析表
        /// </summary>
        /// <param name="fee"></param>
        private void SetFetchFee2analyseTable(Hashtable fee,double Gysprice)
        {
            // Each row's amount is looked up in fee by its 名称.
            foreach (System.Data.DataRow row in analyseTable.Rows)
            {
                string name = row["名称"].ToString();
                object val = fee[name];
                // An entry that is still a DataRow becomes 0; any other value is stored as is, so
                // fee["X"] = 12.5 gives 合价 12.5.
                row["合价"] = (val is System.Data.DataRow) ? 0d : val;
            }
        }
        private void BindTableToGrid()
        {
			// Cleared so that Row objects from an earlier bind are not reused.
			this.ConstRow.Clear();
            //按TreeID排序
            analyseTable.DefaultView.Sort = "ID";
            //删除原有项
            this.m_GridAnalyseGrid.Cols.RemoveRange(this.m_GridAnalyseGrid.Cols.Fixed, this.m_GridAnalyseGrid.Cols.Count - this.m_GridAnalyseGrid.Cols.Fixed);
            // Removes every non-fixed column and row before rebuilding.
            this.m_GridAnalyseGrid.Rows.RemoveRange(this.m_GridAnalyseGrid.Rows.Fixed, this.m_GridAnalyseGrid.Rows.Count - this.m_GridAnalyseGrid.Rows.Fixed);
            //添加列
            Column gridColumn;
            // Adds one grid column per table column in the same order, so table index k lands at
            // grid column Cols.Fixed + k.
            foreach (DataColumn col in analyseTable.Columns)
            {
                gridColumn = this.m_GridAnalyseGrid.Cols.Add();
                gridColumn.DataType = col.DataType;
                gridColumn.Caption = col.Caption;
            }
            //添加行
            int baseRow = this.m_GridAnalyseGrid.Rows.Fixed;
            int maxtreelevel = 0;
            // Rows are read from analyseTable.Rows, not the sorted DefaultView, so they keep the
            // query's TreeCode order. Rows with 显示 false are skipped and never added.
            foreach (DataRow irow in analyseTable.Rows)
            {
                if (!(bool)irow[AnalyseTableCols.IsShow])
                    continue;


                Row r = null;
				this.m_GridAnalyseGrid.Row = baseRow;
                // The whole ItemArray is written starting at ColFixed, and UserData keeps the
                // source DataRow.
                r = this.m_GridAnalyseGrid.AddItem(irow.ItemArray, baseRow, m_GridAnalyseGrid.ColFixed);
                r.UserData = irow;
                r.IsNode = true;
                // Every four TreeCode characters make one level: "0001" gives level 0 and
                // "00010002" gives level 1.
                int tlevel = irow["TreeCode"].ToString().Trim().Length / 4 - 1;
                r.Node.Level = tlevel;
                maxtreelevel = maxtreelevel > tlevel ? maxtreelevel : tlevel;
                baseRow++;
                string fname = irow[3].ToString();
                // The match is made on the 计算基础 cell, not the name. If two rows share a
                // placeholder, the later row wins.
                string name = irow[4].ToString();
                //各节点Node赋值
                if (name.Equals("{人工费}"))
                    ConstRow["{人工费}"] = r;
                if (name.Equals("{材料费}"))
                    ConstRow["{材料费}"] = r;
                if (name.Equals("{机械使用费}"))
                    ConstRow["{机械使用费}"] = r;
                if (name.Equals("{其它费用}"))
                    ConstRow["{其它费用}"] = r;
                if (name.Equals("{未计价装置性材料费}"))
                    ConstRow["{未计价装置性材料费}"] = r;
                if (name.Equals("{中间单价}"))
                    ConstRow["{中间单价}"] = r;
                if (name.Equals("{其他常数费用}"))
                    ConstRow["{其他常数费用}"] = r;
                if (name.Equals("{估算扩大}"))
                    ConstRow["{估算扩大}"] = r;
                r.Visible = (bool)irow[AnalyseTableCols.IsShow];
            }
            int fixedcols = this.m_GridAnalyseGrid.Cols.Fixed;
            // The tree lines are drawn in the 编号 column. The ID, TreeCode, 计算基础, Custom, GljSort
            // and 显示 columns are given zero width.
            this.m_GridAnalyseGrid.Tree.Column = (AnalyseTableCols.UserCode + fixedcols);
            this.m_GridAnalyseGrid.Cols[AnalyseTableCols.ID + fixedcols].Width = 0;
            this.m_GridAnalyseGrid.Cols[AnalyseTableCols.TreeCode + fixedcols].Width = 0;

            this.m_GridAnalyseGrid.Cols[AnalyseTableCols.UserCode + fixedcols].Width = 60;
            this.m_GridAnalyseGrid.Cols[AnalyseTableCols.Name + fixedcols].Width = 100;
            this.m_GridAnalyseGrid.Cols[AnalyseTableCols.CalBase + fixedcols].Width = 0;
            this.m_GridAnalyseGrid.Cols[AnalyseTableCols.Unit + fixedcols].Width = 50;
            this.m_GridAnalyseGrid.Cols[AnalyseTableCols.Custom + fixedcols].Width = 0;
            this.m_GridAnalyseGrid.Cols[AnalyseTableCols.GljSort + fixedcols].Width = 0;
            this.m_GridAnalyseGrid.Cols[AnalyseTableCols.IsShow + fixedcols].Width = 0;
            this.m_GridAnalyseGrid.Cols[AnalyseTableCols.Amount + fixedcols].Format = "0.00";
            this.m_GridAnalyseGrid.Cols[AnalyseTableCols.Price + fixedcols].Format = "0.00";
            this.m_GridAnalyseGrid.Cols[AnalyseTableCols.Total + fixedcols].Format = "0.00";
            this.m_GridAnalyseGrid.Cols[3].TextAlign = TextAlignEnum.LeftCenter;
            SetRowVisible();

        }
        /// <summary>
        /// 设置行是否可见
        /// </summary>
        private void SetRowVisible()
        {
            // Reads the 显示 cell of each data row; a checked box shows every row anyway.
            for (int i = m_GridAnalyseGrid.Rows.Fixed; i < m_GridAnalyseGrid.Rows.Count; i++)
            {
                bool ok = (bool)m_GridAnalyseGrid[i, m_GridAnalyseGrid.Cols.Fixed + AnalyseTableCols.IsShow];
                if (checkBoxDispalyAll.Checked)
                    ok = true;
                this.m_GridAnalyseGrid.Rows[i].Visible = ok;
            }
        }
        private void checkBoxDispalyAll_CheckedChanged(object sender, System.EventArgs e)
        {
            SetRowVisible();
        }
        /// <summary>
        /// Cells outside the data area return early, so only data cells are custom-drawn.
        /// </summary>
        private void m_GridAnalyseGrid_OwnerDrawCell(object sender, OwnerDrawCellEventArgs e)
        {
            if (e.Row < m_GridAnalyseGrid.Rows.Fixed || e.Row >= m_GridAnalyseGrid.Rows.Count || e.Col < m_GridAnalyseGrid.Cols.Fixed || e.Col >= m_GridAnalyseGrid.Cols.Count)
                return;
            // Blanks the 数量 cell when it equals 100 within 1e-7, the factor the marker row
            // carries. For example, 100.00000001 draws empty and 99.99 is shown.
            if (e.Col == m_GridAnalyseGrid.Cols.Fixed + AnalyseTableCols.Amount)
            {
                double data = (double.Parse(this.m_GridAnalyseGrid[e.Row, e.Col].ToString()));
                if (Math.Abs(data - 100) < 0.0000001)
                    e.Text = "";
            }

        }

		/// <summary>
		/// Copies from the first data row to the last, starting at the 编号 column. With one fixed
		/// column Cols.Count is 13, so the range ends at column 9, the 合价 column.
		/// </summary>
		private void button1_Click(object sender, EventArgs e)
		{
			//复制分析表到内存
			Clipboard.SetDataObject(this.m_GridAnalyseGrid.GetCellRange(
				this.m_GridAnalyseGrid.Rows.Fixed,
				this.m_GridAnalyseGrid.Cols.Fixed + 2,
				this.m_GridAnalyseGrid.Rows.Count - 1,
				this.m_GridAnalyseGrid.Cols.Count - 4).Clip);
		}
        #endregion

        private void ButtonCopy_Click(object sender, EventArgs e)
        {

        }




    }
}
