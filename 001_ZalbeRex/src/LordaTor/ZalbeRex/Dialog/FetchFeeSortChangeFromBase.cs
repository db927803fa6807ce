using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace LordaTor.ZalbeRex.Dialog
{
	/// <summary>
	/// 取费类别选择：lists the foundation's fee categories of the project's ration book grouped by
	/// engineering type (rows with treelevel 0 are the group headings, rows with treelevel 1 the
	/// categories) and lets the user tick the categories to copy into the project. StrFeeSortID
	/// is the comma-separated FeeSortIDs of the ticked categories after OK; it is "-1", which no
	/// category has, when nothing is ticked or the dialog is cancelled, so that the caller's
	/// "FeeSortID in (...)" finds nothing.
	/// </summary>
	public class FetchFeeSortChangeFromBase : System.Windows.Forms.Form
	{
		private Label lbl;
		private DataGridView m_Grid;
		private Panel pnlBottom;
		private Button btnOK;
		private Button btnClose;
		private System.ComponentModel.Container components = null;

		private global::ZalbeRex.PrjModule _Module;
		private DataTable _dt;
		private string _strFeeSortID = "-1";

		public FetchFeeSortChangeFromBase(global::ZalbeRex.PrjModule Module, DataTable dt)
		{
			InitializeComponent();
			_Module = Module;
			_dt = dt;
			m_Grid.DataSource = _dt;
			this.Load += new EventHandler(FetchFeeSortChangeFromBase_Load);
		}

		/// <summary>所选取费类别的 ID，以逗号分隔</summary>
		public string StrFeeSortID
		{
			get { return _strFeeSortID; }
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

		#region Windows 窗体设计器生成的代码
		private void InitializeComponent()
		{
			this.lbl = new Label();
			this.m_Grid = new DataGridView();
			this.pnlBottom = new Panel();
			this.btnOK = new Button();
			this.btnClose = new Button();
			((System.ComponentModel.ISupportInitialize)(this.m_Grid)).BeginInit();
			this.pnlBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// lbl
			// 
			this.lbl.Dock = DockStyle.Top;
			this.lbl.Name = "lbl";
			this.lbl.Size = new Size(480, 22);
			this.lbl.Text = "请选择要加入项目的取费类别：";
			// 
			// m_Grid
			// 
			this.m_Grid.AllowUserToAddRows = false;
			this.m_Grid.AllowUserToDeleteRows = false;
			this.m_Grid.Dock = DockStyle.Fill;
			this.m_Grid.Name = "m_Grid";
			this.m_Grid.RowHeadersVisible = false;
			this.m_Grid.TabIndex = 0;
			this.m_Grid.CellBeginEdit += new DataGridViewCellCancelEventHandler(this.m_Grid_CellBeginEdit);
			// 
			// pnlBottom
			// 
			this.pnlBottom.Controls.Add(this.btnOK);
			this.pnlBottom.Controls.Add(this.btnClose);
			this.pnlBottom.Dock = DockStyle.Bottom;
			this.pnlBottom.Name = "pnlBottom";
			this.pnlBottom.Size = new Size(480, 36);
			// 
			// btnOK
			// 
			this.btnOK.FlatStyle = FlatStyle.System;
			this.btnOK.Location = new Point(312, 7);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 1;
			this.btnOK.Text = "确定";
			this.btnOK.Click += new EventHandler(this.btnOK_Click);
			// 
			// btnClose
			// 
			this.btnClose.DialogResult = DialogResult.Cancel;
			this.btnClose.FlatStyle = FlatStyle.System;
			this.btnClose.Location = new Point(393, 7);
			this.btnClose.Name = "btnClose";
			this.btnClose.TabIndex = 2;
			this.btnClose.Text = "取消";
			// 
			// FetchFeeSortChangeFromBase
			// 
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.btnClose;
			this.ClientSize = new Size(480, 400);
			this.Controls.Add(this.m_Grid);
			this.Controls.Add(this.lbl);
			this.Controls.Add(this.pnlBottom);
			this.MinimizeBox = false;
			this.Name = "FetchFeeSortChangeFromBase";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "取费类别选择";
			((System.ComponentModel.ISupportInitialize)(this.m_Grid)).EndInit();
			this.pnlBottom.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		private static bool IsCategory(DataRow row)
		{
			return Convert.ToInt32(row["treelevel"]) == 1;
		}

		/// <summary>
		/// The ticked categories as "id,id,…", or "-1" when none is ticked.
		/// </summary>
		private static string SelectedIDs(DataTable dt)
		{
			string ids = "";
			foreach (DataRow row in dt.Rows)
			{
				if (!IsCategory(row) || row["isSel"] == DBNull.Value || !Convert.ToBoolean(row["isSel"]))
					continue;
				ids += (ids.Length > 0 ? "," : "") + Convert.ToInt32(row["FeeSortID"]).ToString();
			}
			return ids.Length > 0 ? ids : "-1";
		}

		private void FetchFeeSortChangeFromBase_Load(object sender, EventArgs e)
		{
			foreach (DataGridViewColumn col in m_Grid.Columns)
			{
				col.ReadOnly = col.DataPropertyName != "isSel";
				col.Visible = col.DataPropertyName == "isSel" || col.DataPropertyName == "EgTypeName" || col.DataPropertyName == "Feesort";
			}
			if (m_Grid.Columns.Contains("isSel")) m_Grid.Columns["isSel"].HeaderText = "选择";
			if (m_Grid.Columns.Contains("EgTypeName")) m_Grid.Columns["EgTypeName"].HeaderText = "工程类别";
			if (m_Grid.Columns.Contains("Feesort")) m_Grid.Columns["Feesort"].HeaderText = "取费类别";
			// Group headings are set in bold and carry no tick box of use.
			foreach (DataGridViewRow gridRow in m_Grid.Rows)
			{
				DataRowView view = gridRow.DataBoundItem as DataRowView;
				if (view != null && !IsCategory(view.Row))
					gridRow.DefaultCellStyle.Font = new Font(m_Grid.Font, FontStyle.Bold);
			}
		}

		private void m_Grid_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
		{
			DataRowView view = m_Grid.Rows[e.RowIndex].DataBoundItem as DataRowView;
			// Only category rows can be ticked.
			if (view == null || !IsCategory(view.Row))
				e.Cancel = true;
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			m_Grid.EndEdit();
			BindingContext[_dt].EndCurrentEdit();
			_strFeeSortID = SelectedIDs(_dt);
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
