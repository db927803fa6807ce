/*
 * Shows every mix-proportion record from dbo.PriceAssort in a grid and lets the user tick one,
 * then hands its code and amount back to the caller through public fields. SpecialInitial runs
 * from the constructor: it loads the rows, binds the grid, sets column widths and captions, and
 * hooks the edit events. A synthetic "取消关联" row with an empty code and zero amount is added to the
 * data. OK reads the first ticked row into the Sel* fields and closes the form. Cancel closes the
 * form without changing those fields.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
 

namespace ZalbeRex.Dialog 
{
	public class dlgItemCompareSelAssort : BaseForm
	{
		internal System.Windows.Forms.Panel PnlShow;
		internal C1.Win.C1FlexGrid.C1FlexGrid m_Grid;
		internal System.Windows.Forms.Label Label1;
		internal System.Windows.Forms.Button btnOK;
		internal System.Windows.Forms.Button btnCancel; 

		PrjModule _Module;
		int _type;
        string _Name;
        string _unit;
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Callers read these fields after the form closes. SelPriceID stays -2 after Cancel or
		/// when nothing is ticked, and becomes -1 only when OK finds a ticked row.
		/// </summary>
		public int SelPriceID=-2;
        public int SelDriveID = -1;
        public string SelCode = "";
		public double SelAmount=0;
   
		public dlgItemCompareSelAssort(PrjModule Module , string unit,string Name,int type)
		{
			//
			// Windows 窗体设计器支持所必需的
			//
			InitializeComponent();
			_Module=Module;
			SpecialInitial();
			_Name=Name;
			_unit=unit;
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

		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(dlgItemCompareSelAssort));
			this.PnlShow = new System.Windows.Forms.Panel();
			this.m_Grid = new C1.Win.C1FlexGrid.C1FlexGrid();
			this.Label1 = new System.Windows.Forms.Label();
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
			// Label1
			// 
			this.Label1.Dock = System.Windows.Forms.DockStyle.Top;
			this.Label1.Location = new System.Drawing.Point(0, 0);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(592, 23);
			this.Label1.TabIndex = 7;
			this.Label1.Text = "选择配合比数量";
			this.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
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
			// dlgItemCompareSelAssort
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(690, 430);
			this.Controls.Add(this.PnlShow);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.Name = "dlgItemCompareSelAssort";
			this.Text = "配合比列表 ";
			this.TopMost = true;
			this.PnlShow.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_Grid)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		void SpecialInitial()
		{
            // The union places the synthetic row next to the PriceAssort rows, with every row
            // unticked, and sorts them by treecode. The select-list order decides the grid column
            // indexes used below.
            string sqlGrid = @" select  cast (0 as bit ) as IsSel ,'0000'as treecode,'' as code ,'取消关联' as name,'' as unit,cast(0 as decimal(18,4)) as amount,cast(0 as decimal(18,4)) as price union
                 select cast (0 as bit ) as IsSel ,   treecode,AssortCode as code,Name  ,unit  ,numpercent as amount,price    from dbo.PriceAssort order by treecode";

            DataTable dtgrid = this._Module.ExecuteDataset(CommandType.Text, sqlGrid).Tables[0];
			m_Grid.DataSource =dtgrid;
			 
  
			// Column 0 is the fixed column, so columns 1–7 follow the select list: IsSel, treecode
			// (hidden by zero width), code, name, unit, amount, price.
			m_Grid.Cols[0].Width=16;
			m_Grid.Cols[1].Width=40;
			m_Grid.Cols[2].Width=0;
			m_Grid.Cols[3].Width=100;
			m_Grid.Cols[4].Width=100;
			m_Grid.Cols[5].Width=100;
			m_Grid.Cols[6].Width=80;
			m_Grid.Cols[7].Width=100;
 

			m_Grid.Cols[1].Caption="选择";
			m_Grid.Cols[3].Caption="编号";
			m_Grid.Cols[4].Caption="名称";
			m_Grid.Cols[5].Caption="单位";
			m_Grid.Cols[6].Caption="数量";
			m_Grid.Cols[7].Caption="单价";

			m_Grid.BeforeEdit+=new C1.Win.C1FlexGrid.RowColEventHandler(this.m_Grid_BeforeEdit);
			m_Grid.AfterEdit+=new C1.Win.C1FlexGrid.RowColEventHandler(this.m_Grid_AfterEdit);

   
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{ 
            bool isCheck = false;
            int iflag = -1;
            // Row 0 is the header. Once a ticked row is found, later rows are skipped, so iflag
            // keeps the first ticked row. For example, if rows 2 and 5 are ticked, iflag ends at
            // 2.
            for (int i = 1; i <= m_Grid.Rows.Count - 1; i++)
            {
                if (isCheck)
                {
                    continue;
                }
				isCheck=(bool)m_Grid[i,1]; 
                iflag = i;
            }
            if (!isCheck)
            {
                MessageBox.Show("没有选择配合比！", "警告！", MessageBoxButtons.OK);
                 
            }
            else
            {
               
                this.SelPriceID =-1;
								// Column 3 holds code and column 6 holds amount. Choosing the
								// synthetic row gives an empty code and 0.
								this.SelCode =Convert.ToString(this.m_Grid[iflag,3]);
								this.SelAmount=Convert.ToDouble(this.m_Grid[iflag,6].ToString());
                this.Close();
                 
            } 
		}
		private void m_Grid_BeforeEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			// In data rows only the tick column (1) can be edited; edits to every other column are
			// cancelled.
			if(e.Row>=m_Grid.Rows.Fixed)
			{
				if(e.Col!=1 )
				{
					e.Cancel=true;
				}
			}
			 
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void m_Grid_AfterEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
		 
		}
  
	}
}
