/*
 * Shows the rows of dbo.PriceFeeForSBDrive, with a synthetic "unlink" row at the top, in a grid
 * where only the checkbox column can be edited. On OK it returns the first ticked row's id and fee
 * through public fields, with no unit conversion.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing.Imaging;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;

namespace ZalbeRex.Dialog
{
    /// <summary>
    /// dlgItemCompareSelsbdriveid 的摘要说明。
    /// </summary>
    public class dlgItemCompareSelsbdriveid : BaseForm
	{
        internal System.Windows.Forms.Panel PnlShow;
		internal C1.Win.C1FlexGrid.C1FlexGrid m_Grid;
		internal System.Windows.Forms.Label Label1;
		internal System.Windows.Forms.Button btnOK;
		internal System.Windows.Forms.Button btnCancel;
		//是单价表绑定，还是其他的绑定，目前简单的把它分为１和０，也就是１:单价表绑定。单独列出，
		private PrjModule _Module;
		private int _type;//绑定类型
		private string _Name;//名称
		private string _unit;//单位

		/// <summary>
		/// SelPriceID stays -2 on Cancel and becomes -1 on a valid OK. SelDriveID stays -1 unless
		/// OK picks a real row. SelCode is not set here.
		/// </summary>
		public int SelPriceID=-2;
		public int SelDriveID=-1;
		public string SelCode="";
		public double SelPrice=0.0;
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public dlgItemCompareSelsbdriveid( PrjModule Module,string unit, string Name, int type)
		{
			//
			// Windows 窗体设计器支持所必需的
			//
			InitializeComponent();
			_Module = Module;
			SpecialInitial();
			_Name = Name;
			_unit=unit;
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
			base.Dispose(disposing);
		}

		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(dlgItemCompareSelsbdriveid));
            this.PnlShow = new System.Windows.Forms.Panel();
            this.Label1 = new System.Windows.Forms.Label();
            this.m_Grid = new C1.Win.C1FlexGrid.C1FlexGrid();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.PnlShow.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid)).BeginInit();
            this.SuspendLayout();
            // 
            // PnlShow
            // 
            this.PnlShow.Controls.Add(this.m_Grid);
            this.PnlShow.Controls.Add(this.Label1);
            this.PnlShow.Dock = System.Windows.Forms.DockStyle.Left;
            this.PnlShow.Location = new System.Drawing.Point(0, 0);
            this.PnlShow.Name = "PnlShow";
            this.PnlShow.Size = new System.Drawing.Size(592, 430);
            this.PnlShow.TabIndex = 11;
            // 
            // Label1
            // 
            this.Label1.Dock = System.Windows.Forms.DockStyle.Top;
            this.Label1.Location = new System.Drawing.Point(0, 0);
            this.Label1.Name = "Label1";
            this.Label1.Size = new System.Drawing.Size(592, 23);
            this.Label1.TabIndex = 7;
            this.Label1.Text = "选择设备运杂费率";
            this.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // m_Grid
            // 
            this.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:";
            this.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Grid.Location = new System.Drawing.Point(0, 23);
            this.m_Grid.Name = "m_Grid";
            this.m_Grid.Rows.DefaultSize = 18;
            this.m_Grid.Size = new System.Drawing.Size(592, 407);
            this.m_Grid.TabIndex = 6;
            this.m_Grid.BeforeEdit += new C1.Win.C1FlexGrid.RowColEventHandler(this.m_Grid_BeforeEdit);
            // 
            // btnOK
            // 
            this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnOK.Location = new System.Drawing.Point(608, 328);
            this.btnOK.Name = "btnOK";
            this.btnOK.TabIndex = 10;
            this.btnOK.Text = "确定(&O)";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnCancel.Location = new System.Drawing.Point(608, 368);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.TabIndex = 10;
            this.btnCancel.Text = "取消(&C)";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // dlgItemCompareSelsbdriveid
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(690, 430);
            this.Controls.Add(this.PnlShow);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "dlgItemCompareSelsbdriveid";
            this.Text = "设备运杂费列表 ";
            this.TopMost = true;
            this.PnlShow.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion
		//用于初始化界面
		private void SpecialInitial()
		{
            // The synthetic row carries SBDriveID -1 and price 0. In the second branch, the empty
            // unit and zero amount fill the same seven columns as the first. UNION drops
            // duplicates, and with no ORDER BY the row order is left to the database.
            string sql =
          "select  cast (0 as bit ) as IsSel ,-1 as SBDriveID,'' as code ,'取消关联' as name,'' as unit,cast(0 as decimal(18,4)) as amount,cast(0 as decimal(18,4)) as price "
         +"union select cast (0 as bit ) as IsSel ,    SBDriveID,  SBUserCode as code,SBName as Name  ,'' as unit  ,0 as amount,  SBAllFee   from   dbo.PriceFeeForSBDrive" ;
			DataTable dt = _Module.ExecuteDataset(CommandType.Text, sql).Tables[0];
			// The seven query columns land in grid columns 1 to 7: 1 is the checkbox, 2 the hidden
			// SBDriveID, 3 the code, 4 the name, 5 and 6 the hidden unit and amount, and 7 the
			// fee. btnOK_Click reads cells by these indexes.
			m_Grid.DataSource = dt;
			m_Grid.Cols[0].Width = 16;
			m_Grid.Cols[1].Width = 40;
			m_Grid.Cols[2].Width = 0;
			m_Grid.Cols[3].Width = 100;
			m_Grid.Cols[4].Width = 100;
			m_Grid.Cols[5].Width = 0;
			m_Grid.Cols[6].Width = 0;
			m_Grid.Cols[7].Width = 100;
            

			m_Grid.Cols[1].Caption = "选择";
			m_Grid.Cols[3].Caption = "编号";
			m_Grid.Cols[4].Caption = "名称";
			m_Grid.Cols[7].Caption = "单价";

			//限制可编辑区域
			m_Grid.BeforeEdit +=new RowColEventHandler(m_Grid_BeforeEdit);
			m_Grid.AfterEdit +=new RowColEventHandler(m_Grid_AfterEdit);

		}

		#region 控制操作
		//确定按钮
		private void btnOK_Click(object sender, System.EventArgs e)
		{
            bool isSel = false;
            int rowIndex = -1;
            string sbUnit = "";
            // Row 0 is the header. Testing stops at the first ticked row, so if several boxes are
            // checked the topmost wins.
            for (int i = 1; i <= m_Grid.Rows.Count - 1; i++)
            {
                if (isSel == true)
                {
                    continue;
                }
                isSel = (bool)m_Grid[i, 1];
                rowIndex = i;
            }
            if (isSel == false)
            {
                MessageBox.Show("没有选择设备运杂费率！", "警告！", MessageBoxButtons.OK);
                return;
            }
            SelPriceID = -1;
            // Choosing the unlink row gives SelDriveID -1 and SelPrice 0.
            SelDriveID = (int)m_Grid[rowIndex, 2];
            SelPrice = double.Parse(m_Grid[rowIndex, 7].ToString());
            this.Close();
		}
        //用于分析获得和单价单位开发数据
        private double GetPreNumberUnit(string unit)
        {
            double constunit =1;
            string constunit0 = "";
            for (int i = 0; i < unit.Length; i++)
            {
                if(Char.IsDigit(unit.Substring(i,1),0))
                        constunit0+=unit.Substring(i,1);
                else
                    break;
            }
            if (constunit0.Length > 0)
            {
                try
                {
                    constunit = double.Parse(constunit0);
                }
                catch (Exception ex)
                {
                    constunit = 1;
                }
            }
            return constunit;
        
        }
        //通过单元格是否为只读来控制单元格是否可编辑
		private void m_Grid_BeforeEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			// Header rows pass through, and in data rows only checkbox column 1 accepts edits.
			if(e.Row < m_Grid.Rows.Fixed)
				return;
			else
			{
				if(e.Col!= 1)
					e.Cancel = true;
				
			}
		}
		//取消按钮
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			// The output fields keep their defaults.
			this.Close();
		}
		private void m_Grid_AfterEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			if(e.Row < m_Grid.Rows.Fixed)
				return;
		}
        #endregion
		
	}
}
