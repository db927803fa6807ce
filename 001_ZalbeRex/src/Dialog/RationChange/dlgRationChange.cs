/*
 * Shows three adjustment coefficients (material, machinery, installation material) in an editable
 * grid and hands the chosen values back through public strings. The constructor stores the sort
 * and module before SpecialInitial runs BindData, which needs both. BindData builds the rows from
 * a constant SQL union, and the OK handler reads the edited cells after the user confirms.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
namespace ZalbeRex.Dialog.RationChange
{
	/// <summary>
	/// Rationsort 1 50 100 200: 材料:机械:装置性材料 = 1.08:1.1:1.15，其他 1.03:1.1:1.17
	/// </summary>
	public class dlgRationChange : System.Windows.Forms.Form
	{
		public BaseGrid m_GridItems;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private System.ComponentModel.Container components = null;
		private PrjModule _module;///用于访问数据库
		internal System.Windows.Forms.Label LabelSort;
        /// <summary>
        /// These result strings stay empty unless the user confirms in btnOK_Click, so a caller can
        /// treat empty as "no change".
        /// </summary>
        public string changeC = "";
        public string changeM = "";
        public string changeC1 = "";
        private int _Rationsort;
        public dlgRationChange(PrjModule module,int Rationsort)
		{
			InitializeComponent();
            _Rationsort=Rationsort;
			_module=module;	
	    	SpecialInitial();
		}

		/// <summary>
		/// 清理所有正在使用的资源。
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

		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			this.m_GridItems = new BaseGrid();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.LabelSort = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).BeginInit();
			this.SuspendLayout();
			// 
			// m_GridItems
			// 
			this.m_GridItems.AutoResize = false;
			this.m_GridItems.ColumnInfo = @"10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}	1{TextAlignFixed:CenterBottom;}	2{TextAlignFixed:CenterBottom;}	3{TextAlignFixed:CenterBottom;}	4{TextAlignFixed:CenterBottom;}	5{TextAlignFixed:CenterBottom;}	6{TextAlignFixed:CenterBottom;}	7{TextAlignFixed:CenterBottom;}	8{TextAlignFixed:CenterBottom;}	9{TextAlignFixed:CenterBottom;}	";							
			this.m_GridItems.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
			this.m_GridItems.ExtendLastCol = true;
			this.m_GridItems.GridCaption = "";
			this.m_GridItems.GridName = "GRIDSTATUS_Machine_ObeNum";
			this.m_GridItems.isFresh = false;
			this.m_GridItems.Location = new System.Drawing.Point(8, 32);
			this.m_GridItems.Name = "m_GridItems";
			this.m_GridItems.ParentGrid = null;
			this.m_GridItems.PrimaryKeyName = "";
			this.m_GridItems.Rows.DefaultSize = 18;
			this.m_GridItems.ShowCursor = true;
			this.m_GridItems.Size = new System.Drawing.Size(432, 184);
			this.m_GridItems.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_GridItems.TabIndex = 6;
			this.m_GridItems.UIElement = null;
			this.m_GridItems.UserData = null;
			this.m_GridItems.UserData2 = null;
			this.m_GridItems.UserData3 = null;
			this.m_GridItems.UserData4 = null;
			// 
			// btnOK
			// 
			this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnOK.Location = new System.Drawing.Point(240, 240);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 7;
			this.btnOK.Text = "确定";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnCancel.Location = new System.Drawing.Point(336, 240);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 7;
			this.btnCancel.Text = "取消";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// LabelSort
			// 
			this.LabelSort.Location = new System.Drawing.Point(16, 0);
			this.LabelSort.Name = "LabelSort";
			this.LabelSort.Size = new System.Drawing.Size(376, 23);
			this.LabelSort.TabIndex = 9;
			this.LabelSort.Text = "调整列表";
			this.LabelSort.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
			// 
			// dlgRationChange
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(450, 276);
			this.Controls.Add(this.LabelSort);
			this.Controls.Add(this.m_GridItems);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "dlgRationChange";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "安装工程定额明细调整（费率形式）";
			this.TopMost = true;
			((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		#region 初始化和数据绑定
		private void SpecialInitial()
		{
			BindData();
		}
		private void BindData()
		{
			try
			{
                string sql = "select cast('C' as varchar(10)) as code ,cast('材料' as varchar(100) )as Name,cast( '/'  as varchar(10)) as f, cast({0} as decimal(18,4)) as num    " +
                " union select 'M' as code ,'机械' as Name, '/' as f, cast({1} as decimal(18,4)) as num     " +
                " union select 'C1' as code ,'装置性材料' as Name, '/' as f, cast({2} as decimal(18,4)) as num ";
                // The sort only selects which coefficient triple is formatted into the {0}..{2}
                // placeholders; the machinery value is 1.1 in both branches.
                if (_Rationsort== 1 || _Rationsort == 50 || _Rationsort == 100 || _Rationsort == 200)
                    sql = string.Format(sql, 1.08, 1.1, 1.15);
                else
                    sql = string.Format(sql, 1.03, 1.1, 1.17);
                // Grid column 0 is the fixed 16-pixel header column, so the query's code, name,
                // symbol and coefficient land in columns 1 to 4.
                System.Data.DataTable dt = _module.ExecuteDataset(System.Data.CommandType.Text, sql).Tables[0];
				this.m_GridItems.DataSource = dt;
			}
			catch(Exception ce)
			{
				System.Windows.Forms.MessageBox.Show(ce.Message,"提示",
					System.Windows.Forms.MessageBoxButtons.OK,System.Windows.Forms.MessageBoxIcon.Error);
				// On any query failure OK is disabled so no coefficients can be returned, yet the
				// caption setup below still runs.
				this.btnOK.Enabled=false;
			}
			this.m_GridItems.AutoSizeCols();
			this.m_GridItems.Cols[1].Caption="编号";
			this.m_GridItems.Cols[2].Caption="名称";
			this.m_GridItems.Cols[3].Caption="符号";
			this.m_GridItems.Cols[4].Caption="调整系数";
            this.m_GridItems.Cols[1].AllowEditing = false;
			this.m_GridItems.Cols[2].AllowEditing=false;
            // The symbol cell can be switched between "/" and "*" through this combo list.
            this.m_GridItems.Cols[3].ComboList = "/|*";
		
		}
		#endregion

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			System.Windows.Forms.DialogResult resTmp=System.Windows.Forms.MessageBox.Show("此操作将按照列表所示的调整系数调整定额明细 是否继续？","提示",
				System.Windows.Forms.MessageBoxButtons.OKCancel,System.Windows.Forms.MessageBoxIcon.Question);
			if(resTmp==System.Windows.Forms.DialogResult.OK)
			{
                // Row 0 is the header, so row 1 is read as material, row 2 as installation
                // material and row 3 as machinery, which relies on the rows arriving ordered C,
                // C1, M. For example, "/" with 1.08 stored as decimal(18,4) gives "/1.0800".
                changeC = this.m_GridItems[1, 3].ToString()+ this.m_GridItems[1,4].ToString();
                changeC1 = this.m_GridItems[2, 3].ToString() + this.m_GridItems[2,4].ToString();
                changeM = this.m_GridItems[3, 3].ToString() + this.m_GridItems[3, 4].ToString();
			}
			// The dialog closes whether or not the user confirmed.
			this.Close();
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}
	}
}
