/*
 * Binds the given table's default view to a grid, filtered to one ration sort when the table has a
 * RationSort column, and leaves only the Fee column editable when the table has both Name and Fee.
 * The constructor accepts all pending changes first, so afterwards only edits made in this dialog
 * mark rows Modified. On OK the click handler walks those rows and sends one update per row
 * through the module, keyed by Name, then accepts the changes again.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex.Dialog
{
	/// <summary>
	/// 统一设置费率：shows the fee items of the project's fee categories (the PR_FetchFee_Match_SHOW
	/// result) and sets one rate for every fee item of the same name. Only the Fee column can be
	/// edited; on OK each changed rate is written to every ItemFetchFee row of that name. When the
	/// result carries a RationSort column only the rows of the project's ration sort are shown.
	/// </summary>
	public class FetchFeeShowSpecial : Form
	{
		private DataGridView gridFee;
		private Panel panelBottom;
		private Button buttonOK;
		private Button buttonCancel;
		private System.ComponentModel.Container components = null;

		private DataTable _table;
		private PrjModule _module;
		private int _rationSort;

		public FetchFeeShowSpecial(DataTable table, PrjModule module, int rationSort)
		{
			InitializeComponent();
			_table = table;
			_module = module;
			_rationSort = rationSort;
			// The filter applies only to the DefaultView the grid shows; filtered-out rows stay in
			// _table, and buttonOK_Click still walks them but skips them unless they were
			// modified.
			if (_table.Columns.Contains("RationSort"))
				_table.DefaultView.RowFilter = "RationSort=" + rationSort;
			// Clears any Modified state the caller left on the rows, so buttonOK_Click writes only
			// rows edited here.
			_table.AcceptChanges();
			gridFee.DataSource = _table.DefaultView;
			this.Load += new EventHandler(FetchFeeShowSpecial_Load);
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
			this.gridFee = new DataGridView();
			this.panelBottom = new Panel();
			this.buttonOK = new Button();
			this.buttonCancel = new Button();
			((System.ComponentModel.ISupportInitialize)(this.gridFee)).BeginInit();
			this.panelBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// gridFee
			// 
			this.gridFee.AllowUserToAddRows = false;
			this.gridFee.AllowUserToDeleteRows = false;
			this.gridFee.Dock = DockStyle.Fill;
			this.gridFee.Name = "gridFee";
			this.gridFee.TabIndex = 0;
			// 
			// panelBottom
			// 
			this.panelBottom.Controls.Add(this.buttonOK);
			this.panelBottom.Controls.Add(this.buttonCancel);
			this.panelBottom.Dock = DockStyle.Bottom;
			this.panelBottom.Name = "panelBottom";
			this.panelBottom.Size = new Size(600, 36);
			this.panelBottom.TabIndex = 1;
			// 
			// buttonOK
			// 
			this.buttonOK.FlatStyle = FlatStyle.System;
			this.buttonOK.Location = new Point(432, 7);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 0;
			this.buttonOK.Text = "确定";
			this.buttonOK.Click += new EventHandler(this.buttonOK_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = DialogResult.Cancel;
			this.buttonCancel.FlatStyle = FlatStyle.System;
			this.buttonCancel.Location = new Point(513, 7);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 1;
			this.buttonCancel.Text = "取消";
			// 
			// FetchFeeShowSpecial
			// 
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new Size(600, 400);
			this.Controls.Add(this.gridFee);
			this.Controls.Add(this.panelBottom);
			this.MinimizeBox = false;
			this.Name = "FetchFeeShowSpecial";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "统一设置费率";
			((System.ComponentModel.ISupportInitialize)(this.gridFee)).EndInit();
			this.panelBottom.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		private bool CanSetRate
		{
			get { return _table.Columns.Contains("Name") && _table.Columns.Contains("Fee"); }
		}

		private void FetchFeeShowSpecial_Load(object sender, EventArgs e)
		{
			// When Name or Fee is missing, the condition is false for every column, so the whole
			// grid is read-only.
			foreach (DataGridViewColumn col in gridFee.Columns)
				col.ReadOnly = !(CanSetRate && string.Equals(col.DataPropertyName, "Fee", StringComparison.OrdinalIgnoreCase));
			if (gridFee.Columns.Contains("RationSort"))
				gridFee.Columns["RationSort"].Visible = false;
		}

		private void buttonOK_Click(object sender, EventArgs e)
		{
			// Commits the cell still being edited, so its row counts as Modified below.
			gridFee.EndEdit();
			if (CanSetRate)
			{
				foreach (DataRow row in _table.Rows)
				{
					if (row.RowState != DataRowState.Modified)
						continue;
					// Keyed by Name alone, so one edited row changes every ItemFetchFee row with
					// that name; if two edited rows share a name, both updates run and the later
					// row in table order decides the value.
					_module.ExecuteNonQuery(CommandType.Text,
						"update dbo.ItemFetchFee set Fee=@Fee where Name=@Name",
						new SqlParameter("@Fee", row["Fee"]),
						new SqlParameter("@Name", row["Name"]));
				}
				_table.AcceptChanges();
			}
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
