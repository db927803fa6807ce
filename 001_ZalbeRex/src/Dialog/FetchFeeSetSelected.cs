/*
 * Dialog that shows a fee-rate DataTable in a grid with a check column and returns the IDs of the
 * checked rows. Column 1 holds the check flag, column 2 the hidden ID and column 3 the name. btnOK
 * turns the checked IDs into the quoted list IDsel, which the caller reads after the form closes.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace ZalbeRex.Dialog
{
	/// <summary>
	/// FetchFeeSetSelected 的摘要说明。
	/// </summary>
	public class FetchFeeSetSelected : BaseForm
	{
		internal System.Windows.Forms.Label Label1;
		internal System.Windows.Forms.Button btnOK;
		internal C1.Win.C1FlexGrid.C1FlexGrid m_Grid;
		private System.Windows.Forms.Panel pnl;
		internal System.Windows.Forms.Button btnAll;
		internal System.Windows.Forms.Button btnAllNo;
		private System.Data.DataTable _dt;
		private PrjModule _Module;

		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Result of btnOK: a single-quoted, comma-separated list of IDs.
		/// </summary>
		public string IDsel="";
		
		public FetchFeeSetSelected(System.Data.DataTable dt,PrjModule Module)
		{
			//
			// Windows 窗体设计器支持所必需的
			//
			InitializeComponent();
			_dt=dt;
			_Module=Module;
			SpecialInitial();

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
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FetchFeeSetSelected));
			this.Label1 = new System.Windows.Forms.Label();
			this.btnOK = new System.Windows.Forms.Button();
			this.m_Grid = new C1.Win.C1FlexGrid.C1FlexGrid();
			this.pnl = new System.Windows.Forms.Panel();
			this.btnAll = new System.Windows.Forms.Button();
			this.btnAllNo = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.m_Grid)).BeginInit();
			this.pnl.SuspendLayout();
			this.SuspendLayout();
			// 
			// Label1
			// 
			this.Label1.Dock = System.Windows.Forms.DockStyle.Top;
			this.Label1.Location = new System.Drawing.Point(0, 0);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(762, 23);
			this.Label1.TabIndex = 12;
			this.Label1.Text = "取费费率列表";
			this.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// btnOK
			// 
			this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnOK.Location = new System.Drawing.Point(616, 384);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 13;
			this.btnOK.Text = "确定(&O)";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// m_Grid
			// 
			this.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:";
			this.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_Grid.Location = new System.Drawing.Point(0, 23);
			this.m_Grid.Name = "m_Grid";
			this.m_Grid.Size = new System.Drawing.Size(762, 345);
			this.m_Grid.TabIndex = 11;
			this.m_Grid.Rows.DefaultSize = 18;
			// 
			// pnl
			// 
			this.pnl.Controls.Add(this.m_Grid);
			this.pnl.Controls.Add(this.Label1);
			this.pnl.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnl.Location = new System.Drawing.Point(0, 0);
			this.pnl.Name = "pnl";
			this.pnl.Size = new System.Drawing.Size(762, 368);
			this.pnl.TabIndex = 14;
			// 
			// btnAll
			// 
			this.btnAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnAll.Location = new System.Drawing.Point(32, 384);
			this.btnAll.Name = "btnAll";
			this.btnAll.TabIndex = 15;
			this.btnAll.Text = "全选";
			this.btnAll.Click += new System.EventHandler(this.btnAll_Click);
			// 
			// btnAllNo
			// 
			this.btnAllNo.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnAllNo.Location = new System.Drawing.Point(120, 384);
			this.btnAllNo.Name = "btnAllNo";
			this.btnAllNo.TabIndex = 15;
			this.btnAllNo.Text = "全部取消";
			this.btnAllNo.Click += new System.EventHandler(this.btnAllNo_Click);
			// 
			// FetchFeeSetSelected
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(762, 414);
			this.Controls.Add(this.btnAll);
			this.Controls.Add(this.pnl);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnAllNo);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FetchFeeSetSelected";
			this.ShowInTaskbar = false;
			this.Text = "取费同步选择";
			((System.ComponentModel.ISupportInitialize)(this.m_Grid)).EndInit();
			this.pnl.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
		
		private void SpecialInitial()
		{
			m_Grid.DataSource=_dt;
			m_Grid.Cols[0].Width=16;
			this.m_Grid.Cols[1].Width=40;
			// A width of 0 hides the ID column while keeping its values readable for btnOK.
			m_Grid.Cols[2].Width=0;
			m_Grid.Cols[3].Width=280;

			m_Grid.Cols[1].Caption="选择";
			m_Grid.Cols[3].Caption="取费名称";
			m_Grid.AllowSorting=C1.Win.C1FlexGrid.AllowSortingEnum.None;

		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// The list always starts with 1 and 2. For example, rows with IDs 7 and 9 checked give
			// "'1,2,7,9'" once the trailing comma is dropped.
			IDsel="1,2,";
			for (int i=1;i<=m_Grid.Rows.Count-1;i++)
			{
				// Each column 1 cell must render as True or False, otherwise bool.Parse throws.
				if (bool.Parse(m_Grid[i,1].ToString()))
				{
					IDsel+=m_Grid[i,2]+",";
				}
			}
			if (IDsel!="")
			{
				IDsel=IDsel.Substring(0,IDsel.Length-1);
				IDsel="'"+IDsel+"'";
			}


			this.Close();
		}

		private void btnAll_Click(object sender, System.EventArgs e)
		{
			for (int i=1;i<=m_Grid.Rows.Count-1;i++)
			{
				m_Grid[i,1]=true;
			}
			
			
		}

		private void btnAllNo_Click(object sender, System.EventArgs e)
		{
			for (int i=1;i<=m_Grid.Rows.Count-1;i++)
			{
				m_Grid[i,1]=false;
			}
			
		}
	}
}
