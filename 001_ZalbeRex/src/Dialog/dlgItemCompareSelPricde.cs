/*
 * Shows the rows of dbo.ProjPrice, with a synthetic "unbind" row at the top, in a grid where only
 * the checkbox column can be edited. On OK it hands back the first ticked row through public
 * fields. btnOK_Click uses GetPreNumberUnit to scale the chosen price from the price table's unit
 * to the item unit held in _unit. It also rejects any pairing of a % unit with a non-% unit.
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
    /// dlgItemCompareSelPricde 的摘要说明。
    /// </summary>
    public class dlgItemCompareSelPricde : BaseForm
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
		/// Callers read these after Close. -2 means no price was accepted: the fields stay at these
		/// defaults on Cancel and are reset to them when a unit check rejects. Choosing the unbind
		/// row yields -1.
		/// </summary>
		public int SelPriceID=-2;
		public int SelDriveID=-1;
		public string SelCode="";
		public double SelPrice=0.0;
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public dlgItemCompareSelPricde( PrjModule Module,string unit, string Name, int type)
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
            this.Label1.Text = "选择单价";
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
            // dlgItemCompareSelPricde
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(690, 430);
            this.Controls.Add(this.PnlShow);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.Name = "dlgItemCompareSelPricde";
            this.Text = "单价列表 ";
            this.TopMost = true;
            this.PnlShow.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion
		//用于初始化界面
		private void SpecialInitial()
		{
            // The first branch is a synthetic row with PriceID -1 and price 0, used for removing a
            // binding. Its sort keys of -1 put it ahead of rows with higher sort values. UNION
            // also drops duplicate rows.
            string sql = 
                "  select cast(0 as bit )as isSel,-1 as PriceID,''as PriceCode,"
                +"'取消绑定' as Name,''as Unit,'' as ConstructPlan,cast(0 as decimal(18,4)) as Price,-1 as pricesort," +
                "-1 as smallorder "
            + " union select cast(0 as bit )as isSel, PriceID,PriceCode,Name,Unit,ConstructPlan,Price,pricesort,smallorder from dbo.ProjPrice"
           + " order by pricesort,smallorder ";
			
           
			DataTable dt = _Module.ExecuteDataset(CommandType.Text, sql).Tables[0];
			// Binding puts the nine query columns into grid columns 1 to 9, after fixed column 0.
			// Column 1 is the checkbox, 2 the hidden PriceID, 5 the unit and 7 the price.
			// btnOK_Click reads cells by these indexes.
			m_Grid.DataSource = dt;
			m_Grid.Cols[0].Width = 16;
			m_Grid.Cols[1].Width = 40;
			m_Grid.Cols[2].Width = 0;
			m_Grid.Cols[3].Width = 40;
			m_Grid.Cols[4].Width = 100;
			m_Grid.Cols[5].Width = 50;
			m_Grid.Cols[6].Width = 150;
			m_Grid.Cols[7].Width = 80;
            m_Grid.Cols[8].Width = 0;
            m_Grid.Cols[9].Width = 0;

			m_Grid.Cols[1].Caption = "选择";
			m_Grid.Cols[3].Caption = "编号";
			m_Grid.Cols[4].Caption = "名称";
			m_Grid.Cols[5].Caption = "单位";
			m_Grid.Cols[6].Caption = "工作内容";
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
            // Row 0 is the header. Once a ticked row is found the rest are skipped, so rowIndex is
            // the first ticked row.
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
                MessageBox.Show("没有选择单价！", "警告！", MessageBoxButtons.OK);
                return;
            }
            sbUnit = (string)m_Grid[rowIndex, 5];
            SelPriceID = (int)m_Grid[rowIndex, 2];
            SelCode =(string)m_Grid[rowIndex,3] ;
            // Example: price 2500 per "100m3" for item unit "10m3" gives 2500 / (100 / 10) = 250.
            double  constunit = GetPreNumberUnit(sbUnit);
            double curunit = _unit == null ? 1 : GetPreNumberUnit(_unit);
            SelPrice = double.Parse(m_Grid [rowIndex ,7].ToString())/(constunit/curunit);
            // Results up to 1 keep four decimals, so 0.012345 becomes 0.0123; larger ones keep
            // two.
            SelPrice = SelPrice <= 1 ? Math.Round(SelPrice, 4) : Math.Round(SelPrice, 2);
            // A rate price (unit %) fits only a % item, and the next check enforces the reverse.
            // The output fields above are reset when either check rejects.
            if (_unit!=null&&sbUnit.Trim().Equals("%") && !_unit.ToString().Trim().Equals("%"))
               {
                SelPriceID = -2; SelCode = ""; SelPrice = 0.0;
                MessageBox.Show("不能在该清单项套入费率表示的单价！", "警告！", MessageBoxButtons.OK);
                return;
               }
            // The unbind row has an empty unit, so choosing it for a % item also lands here.
            if (_unit != null && !sbUnit.Trim().Equals("%") && _unit.ToString().Trim().Equals("%"))
            {
                SelPriceID = -2; SelCode = ""; SelPrice = 0.0;
                MessageBox.Show("不能替换清单中的比例项！", "警告！", MessageBoxButtons.OK);
                return;
            }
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
			// Header rows pass through, and in data rows every column except the checkbox is
			// read-only.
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
			// The output fields keep their defaults, so the caller sees -2.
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
