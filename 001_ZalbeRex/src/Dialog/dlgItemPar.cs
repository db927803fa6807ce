/*
 * Lets the user edit comparison-scheme settings and writes each change straight back to the
 * database. There is no save step, so OK and Cancel both just close the form. SpecialInitial loads
 * three tables: the scheme list into m_Grid, the column-visibility list into m_GridColSel, and a
 * display-order flag into the two radio buttons. It then attaches the edit and CheckedChanged
 * handlers. BeforeEdit handlers make the ID and name columns read-only. AfterEdit handlers issue
 * UPDATEs keyed by the row's ID in column 1. m_Grid also keeps the "recommended" flag exclusive to
 * one scheme.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
 

namespace ZalbeRex.Dialog 
{
	public class dlgItemPar : BaseForm
	{
		internal System.Windows.Forms.Panel PnlShow;
		internal C1.Win.C1FlexGrid.C1FlexGrid m_Grid;
		internal System.Windows.Forms.Label Label1;
		internal System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.GroupBox gboxShowType;
		private System.Windows.Forms.RadioButton rbtn01;
		private System.Windows.Forms.RadioButton rbtn02;
		private System.Windows.Forms.GroupBox gboxColShow;
		internal C1.Win.C1FlexGrid.C1FlexGrid m_GridColSel;
		internal System.Windows.Forms.Button btnCancel;

		/// <summary>
		/// Source of the ExecuteDataset and ExecuteNonQuery calls used for every load and update in
		/// this form.
		/// </summary>
		PrjModule _Module;
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public dlgItemPar( PrjModule Module)
		{
			//
			// Windows 窗体设计器支持所必需的
			//
			InitializeComponent();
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
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(dlgItemPar));
			this.PnlShow = new System.Windows.Forms.Panel();
			this.m_Grid = new C1.Win.C1FlexGrid.C1FlexGrid();
			this.Label1 = new System.Windows.Forms.Label();
			this.btnOK = new System.Windows.Forms.Button();
			this.gboxShowType = new System.Windows.Forms.GroupBox();
			this.rbtn01 = new System.Windows.Forms.RadioButton();
			this.rbtn02 = new System.Windows.Forms.RadioButton();
			this.gboxColShow = new System.Windows.Forms.GroupBox();
			this.m_GridColSel = new C1.Win.C1FlexGrid.C1FlexGrid();
			this.btnCancel = new System.Windows.Forms.Button();
			this.PnlShow.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_Grid)).BeginInit();
			this.gboxShowType.SuspendLayout();
			this.gboxColShow.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_GridColSel)).BeginInit();
			this.SuspendLayout();
			// 
			// PnlShow
			// 
			this.PnlShow.Controls.Add(this.m_Grid);
			this.PnlShow.Controls.Add(this.Label1);
			this.PnlShow.Dock = System.Windows.Forms.DockStyle.Left;
			this.PnlShow.Location = new System.Drawing.Point(0, 0);
			this.PnlShow.Name = "PnlShow";
			this.PnlShow.Size = new System.Drawing.Size(456, 516);
			this.PnlShow.TabIndex = 11;
			// 
			// m_Grid
			// 
			this.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:";
			this.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_Grid.Location = new System.Drawing.Point(0, 23);
			this.m_Grid.Name = "m_Grid";
			this.m_Grid.Rows.DefaultSize = 18;
			this.m_Grid.Size = new System.Drawing.Size(456, 493);
			this.m_Grid.TabIndex = 6;
			this.m_Grid.BeforeEdit += new C1.Win.C1FlexGrid.RowColEventHandler(this.m_Grid_BeforeEdit);
			// 
			// Label1
			// 
			this.Label1.Dock = System.Windows.Forms.DockStyle.Top;
			this.Label1.Location = new System.Drawing.Point(0, 0);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(456, 23);
			this.Label1.TabIndex = 7;
			this.Label1.Text = "方案设置及选择";
			this.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// btnOK
			// 
			this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnOK.Location = new System.Drawing.Point(768, 408);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(80, 23);
			this.btnOK.TabIndex = 10;
			this.btnOK.Text = "确定(&O)";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// gboxShowType
			// 
			this.gboxShowType.Controls.Add(this.rbtn01);
			this.gboxShowType.Controls.Add(this.rbtn02);
			this.gboxShowType.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.gboxShowType.Location = new System.Drawing.Point(488, 8);
			this.gboxShowType.Name = "gboxShowType";
			this.gboxShowType.Size = new System.Drawing.Size(264, 104);
			this.gboxShowType.TabIndex = 14;
			this.gboxShowType.TabStop = false;
			this.gboxShowType.Text = "比选项目排列方式";
			// 
			// rbtn01
			// 
			this.rbtn01.Checked = true;
			this.rbtn01.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.rbtn01.Location = new System.Drawing.Point(16, 32);
			this.rbtn01.Name = "rbtn01";
			this.rbtn01.Size = new System.Drawing.Size(200, 24);
			this.rbtn01.TabIndex = 0;
			this.rbtn01.TabStop = true;
			this.rbtn01.Text = "按照相同方案不同列顺序排列";
			// 
			// rbtn02
			// 
			this.rbtn02.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.rbtn02.Location = new System.Drawing.Point(16, 64);
			this.rbtn02.Name = "rbtn02";
			this.rbtn02.Size = new System.Drawing.Size(200, 24);
			this.rbtn02.TabIndex = 0;
			this.rbtn02.Text = "按照相同列不同方案顺序排列";
			// 
			// gboxColShow
			// 
			this.gboxColShow.Controls.Add(this.m_GridColSel);
			this.gboxColShow.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.gboxColShow.Location = new System.Drawing.Point(488, 128);
			this.gboxColShow.Name = "gboxColShow";
			this.gboxColShow.Size = new System.Drawing.Size(264, 384);
			this.gboxColShow.TabIndex = 15;
			this.gboxColShow.TabStop = false;
			this.gboxColShow.Text = "选择需要比选列";
			// 
			// m_GridColSel
			// 
			this.m_GridColSel.ColumnInfo = "10,1,0,0,0,75,Columns:";
			this.m_GridColSel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_GridColSel.Location = new System.Drawing.Point(3, 17);
			this.m_GridColSel.Name = "m_GridColSel";
			this.m_GridColSel.Rows.DefaultSize = 18;
			this.m_GridColSel.Size = new System.Drawing.Size(258, 364);
			this.m_GridColSel.TabIndex = 7;
			// 
			// btnCancel
			// 
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnCancel.Location = new System.Drawing.Point(768, 448);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(80, 23);
			this.btnCancel.TabIndex = 10;
			this.btnCancel.Text = "取消(&C)";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// dlgItemPar
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(866, 516);
			this.Controls.Add(this.gboxColShow);
			this.Controls.Add(this.gboxShowType);
			this.Controls.Add(this.PnlShow);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.Name = "dlgItemPar";
			this.Text = "方案比选参数设置";
			this.TopMost = true;
			this.PnlShow.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_Grid)).EndInit();
			this.gboxShowType.ResumeLayout(false);
			this.gboxColShow.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_GridColSel)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void m_Grid_AfterEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			if(e.Row>=m_Grid.Rows.Fixed)
			{
				// Every edit of a data row rewrites IsSel (column 2) and CompareNameDetail (column
				// 4) for the row's CompareID (column 1). Single quotes in the detail name are
				// doubled before the value goes into the SQL text.
				string sqlUpdateIsSel="Update  dbo.ProjTableComparePar  set IsSel={0},CompareNameDetail='{1}'   where CompareID={2} ";
				string sqlUpdateCol1="Update  dbo.ProjTableComparePar  set IsEndItem={0}  where CompareID={1} ";
				string sqlUpdateCol2="Update  dbo.ProjTableComparePar  set IsEndItem=0  where CompareID<>{0} ";

				int iID = Convert.ToInt32(m_Grid[e.Row ,1]); 
				bool isSel=Convert.ToBoolean (m_Grid[e.Row ,2]);
				string strCompareNameDetail=Convert.ToString (m_Grid[e.Row ,4]);;
                int issele = 0;
                if (isSel) issele = 1;
                this._Module.ExecuteNonQuery(CommandType.Text, String.Format(sqlUpdateIsSel, issele, strCompareNameDetail.Replace("'", "''"), iID));
				// Column 6 is IsEndItem. Ticking it clears the tick on every other grid row. The
				// two UPDATEs then store this row's value and set IsEndItem to 0 on all other
				// rows. For example, ticking the row with CompareID 7 writes 1 for ID 7 and 0
				// everywhere else.
				if(e.Col==6)
				{
					bool isChecked=Convert.ToBoolean (m_Grid[e.Row ,6]);
					if(isChecked)
					{
						for(int i=m_Grid.Rows.Fixed;i<=m_Grid.Rows.Count-1;i++)
						{
							if(i!=e.Row)
							{
								m_Grid[i,6]=false;
							}
                        }
                    }
                    int ischecked = 0;
                    if (isChecked) ischecked = 1;
                    this._Module.ExecuteNonQuery(CommandType.Text, String.Format(sqlUpdateCol1, ischecked, iID));
                    this._Module.ExecuteNonQuery(CommandType.Text, String.Format(sqlUpdateCol2,  iID));
				}
			} 
		}

		private void m_Grid_BeforeEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			if(e.Row>=m_Grid.Rows.Fixed)
			{
				// The CompareID and CompareName columns stay read-only.
				if(e.Col==1||e.Col==3)
				{
					e.Cancel=true;
				}
			}
		}

		private void m_GridColSel_AfterEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
					if(e.Row>=m_Grid.Rows.Fixed)
			{
				// IsShow comes from column 4 and isLink from column 5. Both are written as 1 or 0
				// for the Id in column 1.
				string sqlUpdateIsSel="Update  dbo.ProjTableComparaColsShow  set IsShow={0},islink={1} where Id={2} ";

				int iID = Convert.ToInt32(m_GridColSel[e.Row ,1]); 
				bool isSel=Convert.ToBoolean (m_GridColSel[e.Row ,4]);
				bool isLink=Convert.ToBoolean (m_GridColSel[e.Row ,5]);
                int issele = 0;
                if (isSel) issele = 1;
                int islink = 0;
                if (isLink) islink = 1;
                this._Module.ExecuteNonQuery(CommandType.Text, String.Format(sqlUpdateIsSel, issele, islink, iID));
			} 
		}

		private void m_GridColSel_BeforeEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			if(e.Row>=m_GridColSel.Rows.Fixed)
			{
				// The Id and Name columns stay read-only.
				if(e.Col==1||e.Col==3)
				{
					e.Cancel=true;
				}
			}
		}

		/// <summary>
		/// Both radio buttons share this handler. The UPDATE has no WHERE clause, so every row of
		/// ProjTableComparShowType gets 1 when rbtn01 is checked and 2 otherwise.
		/// </summary>
		private void rbtn01_CheckedChanged(object sender, System.EventArgs e)
		{
			string sqlCheck="Update  dbo.ProjTableComparShowType  set ColShowType={0} ";
			int iCheck=1;
			if(rbtn01.Checked)
			{
				iCheck=1;
			}
			else
			{
				iCheck=2;
			}
            this._Module.ExecuteNonQuery(CommandType.Text, String.Format(sqlCheck, iCheck));
		}

		void SpecialInitial()
		{
			// Column order matters here. In m_Grid, column 1 is CompareID, 2 is IsSel, 4 is
			// CompareNameDetail and 6 is IsEndItem. In m_GridColSel, column 1 is Id, 4 is IsShow
			// and 5 is isLink.
			string sqlGrid="select CompareID , IsSel, CompareName, CompareNameDetail, CompareNameJC, IsEndItem, Memo, OrderID from dbo.ProjTableComparePar order by OrderID ";
			string sqlGridCol="select  Id, colName, Name, IsShow,isLink  from dbo.ProjTableComparaColsShow  ";
			string sqlCheckType="select top 1 ID, ColShowType from dbo.ProjTableComparShowType ";
            DataTable dtgrid = this._Module.ExecuteDataset(CommandType.Text, sqlGrid).Tables[0];
            DataTable dtgridcol = this._Module.ExecuteDataset(CommandType.Text, sqlGridCol).Tables[0]; 
            DataTable dtChecType = this._Module.ExecuteDataset(CommandType.Text, sqlCheckType).Tables[0];
			m_Grid.DataSource =dtgrid ;
			m_GridColSel.DataSource=dtgridcol;
 
			m_Grid.Cols[0].Width=16;
			m_Grid.Cols[1].Width=40;
			m_Grid.Cols[2].Width=40;
			m_Grid.Cols[3].Width=100;
			m_Grid.Cols[4].Width=150;
			// CompareNameJC, Memo and OrderID are hidden by giving them zero width.
			m_Grid.Cols[5].Width=0;
			m_Grid.Cols[6].Width=40;
			m_Grid.Cols[7].Width=0;
			m_Grid.Cols[8].Width=0;

			m_Grid.Cols[1].Caption="编号 ";
			m_Grid.Cols[2].Caption="选择 ";
			m_Grid.Cols[3].Caption="方案名称 ";
			m_Grid.Cols[4].Caption="方案详细名称";
			m_Grid.Cols[6].Caption="推选项目";

			// Sorting is turned off so the rows keep the OrderID order from the query.
			m_Grid.AllowSorting=C1.Win.C1FlexGrid.AllowSortingEnum.None;


			m_GridColSel.Cols[0].Width=16;
			m_GridColSel.Cols[1].Width=40;
			m_GridColSel.Cols[2].Width=0;
			m_GridColSel.Cols[3].Width=80;
			m_GridColSel.Cols[4].Width=40;
			m_GridColSel.Cols[5].Width=40;

			m_GridColSel.Cols[1].Caption="编号 ";
			m_GridColSel.Cols[3].Caption="名称 ";
			m_GridColSel.Cols[4].Caption="显示";
			m_GridColSel.Cols[5].Caption="与基本项目数据关联";

			m_GridColSel.AllowSorting=C1.Win.C1FlexGrid.AllowSortingEnum.None;

 
			// The stored order type is applied only when exactly one row comes back. Otherwise
			// rbtn01 keeps its designer default of checked. The (int) cast expects an int column.
			if(dtChecType.Rows.Count==1)
			{
				this.rbtn01.Checked=(int)dtChecType.Rows[0][1]==1;
				this.rbtn02.Checked=!this.rbtn01.Checked;
			}
			// Handlers are attached only after the initial state is set. Setting the radio buttons
			// and binding the grids therefore writes nothing back to the database.
			this.rbtn01.CheckedChanged+=new EventHandler(rbtn01_CheckedChanged);
			this.rbtn02.CheckedChanged+=new EventHandler(rbtn01_CheckedChanged);


			this.m_GridColSel.AfterEdit += new C1.Win.C1FlexGrid.RowColEventHandler(this.m_GridColSel_AfterEdit);
			this.m_Grid.AfterEdit+=new C1.Win.C1FlexGrid.RowColEventHandler(this.m_Grid_AfterEdit);
			this.m_Grid.BeforeEdit+=new C1.Win.C1FlexGrid.RowColEventHandler(this.m_Grid_BeforeEdit);
			this.m_GridColSel.BeforeEdit+=new C1.Win.C1FlexGrid.RowColEventHandler(this.m_GridColSel_BeforeEdit);

   
		}
	}
}
