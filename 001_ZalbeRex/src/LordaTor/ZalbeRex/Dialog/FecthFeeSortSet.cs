/*
 * Form for maintaining a project's fee categories in the database through _Module. load(0) lists
 * the categories already in ItemFetchFeeSort so they can be deleted. load(1) lists foundation
 * categories for the project's RationSortID that are not yet in ItemFetchFeeSort, so they can be
 * loaded. The radio buttons switch between the two lists and enable the matching button, and each
 * delete or load reloads its list afterwards.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;

namespace LordaTor.ZalbeRex.Dialog
{
	/// <summary>
	/// 取费分类维护：删除项目取费分类，或从基础取费中加载取费分类
	/// </summary>
	public class FecthFeeSortSet : System.Windows.Forms.Form
	{
		internal System.Windows.Forms.Panel PnlShow;
		internal C1.Win.C1FlexGrid.C1FlexGrid m_Grid; //预览列表
		internal System.Windows.Forms.Label lbl;
		private System.Windows.Forms.RadioButton rbtnItem;
		private System.Windows.Forms.RadioButton rbtnFoundation;
		private System.Windows.Forms.Button btndel;
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.Button btnAdd;
		private global::ZalbeRex.PrjModule _Module;

		private System.ComponentModel.Container components = null;
	
		public FecthFeeSortSet(global::ZalbeRex.PrjModule Module)
		{
			InitializeComponent();
            this._Module=Module;
			// Matches the designer defaults of rbtnItem checked and btnAdd disabled.
			load(0);
		}
	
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
			this.PnlShow = new System.Windows.Forms.Panel();
			this.m_Grid = new C1.Win.C1FlexGrid.C1FlexGrid();
			this.lbl = new System.Windows.Forms.Label();
			this.rbtnItem = new System.Windows.Forms.RadioButton();
			this.rbtnFoundation = new System.Windows.Forms.RadioButton();
			this.btndel = new System.Windows.Forms.Button();
			this.btnAdd = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			this.PnlShow.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_Grid)).BeginInit();
			this.SuspendLayout();
			// 
			// PnlShow
			// 
			this.PnlShow.Controls.Add(this.m_Grid);
			this.PnlShow.Controls.Add(this.lbl);
			this.PnlShow.Location = new System.Drawing.Point(8, 3);
			this.PnlShow.Name = "PnlShow";
			this.PnlShow.Size = new System.Drawing.Size(592, 320);
			this.PnlShow.TabIndex = 12;
			// 
			// m_Grid
			// 
			this.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:";
			this.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_Grid.Location = new System.Drawing.Point(0, 23);
			this.m_Grid.Name = "m_Grid";
			this.m_Grid.Rows.DefaultSize = 18;
			this.m_Grid.Size = new System.Drawing.Size(592, 297);
			this.m_Grid.TabIndex = 6;
			// 
			// lbl
			// 
			this.lbl.Dock = System.Windows.Forms.DockStyle.Top;
			this.lbl.Location = new System.Drawing.Point(0, 0);
			this.lbl.Name = "lbl";
			this.lbl.Size = new System.Drawing.Size(592, 23);
			this.lbl.TabIndex = 7;
			this.lbl.Text = "取费分类列表";
			this.lbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// rbtnItem
			// 
			this.rbtnItem.Checked = true;
			this.rbtnItem.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.rbtnItem.Location = new System.Drawing.Point(624, 40);
			this.rbtnItem.Name = "rbtnItem";
			this.rbtnItem.TabIndex = 13;
			this.rbtnItem.TabStop = true;
			this.rbtnItem.Text = "项目取费";
			this.rbtnItem.CheckedChanged += new System.EventHandler(this.rbtnItem_CheckedChanged);
			// 
			// rbtnFoundation
			// 
			this.rbtnFoundation.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.rbtnFoundation.Location = new System.Drawing.Point(624, 136);
			this.rbtnFoundation.Name = "rbtnFoundation";
			this.rbtnFoundation.TabIndex = 13;
			this.rbtnFoundation.Text = "基础取费";
			this.rbtnFoundation.CheckedChanged += new System.EventHandler(this.rbtnFoundation_CheckedChanged);
			// 
			// btndel
			// 
			this.btndel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btndel.Location = new System.Drawing.Point(632, 72);
			this.btndel.Name = "btndel";
			this.btndel.TabIndex = 14;
			this.btndel.Text = "删除";
			this.btndel.Click += new System.EventHandler(this.btndel_Click);
			// 
			// btnAdd
			// 
			this.btnAdd.Enabled = false;
			this.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnAdd.Location = new System.Drawing.Point(632, 168);
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.TabIndex = 14;
			this.btnAdd.Text = "加载";
			this.btnAdd.Click += new System.EventHandler(this.button1_Click);
			// 
			// btnClose
			// 
			this.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnClose.Location = new System.Drawing.Point(632, 280);
			this.btnClose.Name = "btnClose";
			this.btnClose.TabIndex = 14;
			this.btnClose.Text = "确定";
			this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
			// 
			// FecthFeeSortSet
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(744, 342);
			this.Controls.Add(this.btndel);
			this.Controls.Add(this.rbtnItem);
			this.Controls.Add(this.PnlShow);
			this.Controls.Add(this.rbtnFoundation);
			this.Controls.Add(this.btnAdd);
			this.Controls.Add(this.btnClose);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FecthFeeSortSet";
			this.ShowInTaskbar = false;
			this.Text = "FecthFeeSortSet";
			this.PnlShow.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_Grid)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void btndel_Click(object sender, System.EventArgs e)
		{
			string str="";

			for (int i=1;i<m_Grid.Rows.Count;i++)
			{
				if (((bool)m_Grid.Rows[i][1]))
				{
					str+=Convert.ToInt64(m_Grid.Rows[i][2]).ToString()+",";

				}
			}
			// Appending -1 keeps the IN list non-empty: checking 3 and 5 gives "3,5,-1", and
			// checking nothing gives "-1". Each value passes through Convert.ToInt64 before it is
			// placed in the SQL text.
			str+="-1";

				// Button2 makes No the default answer.
				if (System.Windows.Forms.MessageBox.Show("确认删除？","提示",MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)==DialogResult.Yes)
				{
					string strsql="delete from ItemFetchFeeSort where EngineerType in( {0} ) ";
					this._Module.ExecuteNonQuery(CommandType.Text,string.Format(strsql,str));
					load(0);
				}
			
		}

		private void button1_Click(object sender, System.EventArgs e)
		{
			for (int i=1;i<m_Grid.Rows.Count;i++)
			{
				if (((bool)m_Grid.Rows[i][1]))
				{
					// The stored procedure runs once for each checked row, with the project's
					// RationSortID and that row's category.
					string Strsql="PR_ItemFetchFee_InsertFoundation_FeePart {0},{1}";
					this._Module.ExecuteNonQuery(CommandType.Text,string.Format(Strsql,this._Module.m_PrjProperty.RationSortID,Convert.ToInt64(m_Grid.Rows[i][2])));
				}
			}
			// Re-running the exclusion query lists only the categories still absent from
			// ItemFetchFeeSort.
			load(1);
		}

		private void load(int type)
		{
			string strsql=" select distinct cast(0 as bit) as isSel ,  egtype from sdfoundation.dbo.FetchFeeSort where egtype not in(select distinct EngineerType from dbo.ItemFetchFeeSort) "+
				" and rationsort={0} order by egtype";
			string strsql1="select distinct cast(0 as bit) as isSel ,  EngineerType from dbo.ItemFetchFeeSort "+
				" order by EngineerType";
			string strWord="";
			System.Data.DataTable Tt=null;
			if (type==0)
			{
				Tt=this._Module.ExecuteDataset(CommandType.Text,strsql1).Tables[0];
				strWord="删除";
			}
			else if (type==1)
			{
				Tt=this._Module.ExecuteDataset(CommandType.Text,string.Format(strsql,this._Module.m_PrjProperty.RationSortID)).Tables[0];
				strWord="加载";
			}
			
			// Both queries return the check flag and then the category, which land in grid columns
			// 1 and 2.
			m_Grid.DataSource=Tt;
			m_Grid.Cols[0].Width=16;
			m_Grid.Cols[1].Width=60;
			m_Grid.Cols[2].Width=300;

			m_Grid.Cols[1].Caption=strWord;
			m_Grid.Cols[2].Caption="取费名称";

			global::ZalbeRex.Static.EngineeTypeFee ET=new global::ZalbeRex.Static.EngineeTypeFee();
			// The DataMap shows names from ET.dic in place of the stored category codes. Column 2
			// is made read-only, so only the check column can be edited.
			m_Grid.Cols[2].DataMap=ET.dic;
			
			m_Grid.AllowSorting=C1.Win.C1FlexGrid.AllowSortingEnum.None;
			m_Grid.Cols[2].AllowEditing=false;
		}

		private void rbtnFoundation_CheckedChanged(object sender, System.EventArgs e)
		{
			// Checking one radio button unchecks the other, so this handler runs on either switch
			// and sets the button states for both modes.
			if (rbtnFoundation.Checked)
				load(1);
			this.btnAdd.Enabled=rbtnFoundation.Checked;
			this.btndel.Enabled=rbtnItem.Checked;
		}

		private void rbtnItem_CheckedChanged(object sender, System.EventArgs e)
		{
			if (rbtnItem.Checked)
				load(0);
		}
	}
}
