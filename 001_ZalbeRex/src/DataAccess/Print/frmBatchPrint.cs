using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex.DataAccess.Print
{
	/// <summary>
	/// 批量打印：lists the project's generated reports (those marked for printing are ticked) and
	/// prints the ticked ones in report order, each from its data file, through the Cell control's
	/// print preview as the single-report print does; the sheets printed are those the report's
	/// export setting names (the first sheet when it names none).
	/// </summary>
	public class frmBatchPrint : Form
	{
		protected Label label1;
		protected CheckedListBox chkReports;
		protected Button btnAll;
		protected Button btnNone;
		protected Button btnPrint;
		protected Button btnClose;
		protected AxCELL50Lib.AxCell cell;
		private System.ComponentModel.Container components = null;

		private PrjModule _module;
		private DataTable _reports;

		public frmBatchPrint(PrjModule module)
		{
			InitializeComponent();
			_module = module;
			this.Load += new EventHandler(frmBatchPrint_Load);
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
			this.label1 = new Label();
			this.chkReports = new CheckedListBox();
			this.btnAll = new Button();
			this.btnNone = new Button();
			this.btnPrint = new Button();
			this.btnClose = new Button();
			this.cell = new AxCELL50Lib.AxCell();
			((System.ComponentModel.ISupportInitialize)(this.cell)).BeginInit();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new Point(8, 8);
			this.label1.Size = new Size(320, 18);
			this.label1.Text = "请选择要打印的报表：";
			// 
			// chkReports
			// 
			this.chkReports.CheckOnClick = true;
			this.chkReports.Location = new Point(8, 28);
			this.chkReports.Name = "chkReports";
			this.chkReports.Size = new Size(320, 292);
			this.chkReports.TabIndex = 0;
			// 
			// btnAll
			// 
			this.btnAll.Location = new Point(340, 28);
			this.btnAll.Name = "btnAll";
			this.btnAll.Size = new Size(80, 23);
			this.btnAll.TabIndex = 1;
			this.btnAll.Text = "全选";
			this.btnAll.Click += new EventHandler(this.btnAll_Click);
			// 
			// btnNone
			// 
			this.btnNone.Location = new Point(340, 60);
			this.btnNone.Name = "btnNone";
			this.btnNone.Size = new Size(80, 23);
			this.btnNone.TabIndex = 2;
			this.btnNone.Text = "全不选";
			this.btnNone.Click += new EventHandler(this.btnNone_Click);
			// 
			// btnPrint
			// 
			this.btnPrint.Location = new Point(340, 264);
			this.btnPrint.Name = "btnPrint";
			this.btnPrint.Size = new Size(80, 23);
			this.btnPrint.TabIndex = 3;
			this.btnPrint.Text = "打印";
			this.btnPrint.Click += new EventHandler(this.btnPrint_Click);
			// 
			// btnClose
			// 
			this.btnClose.DialogResult = DialogResult.Cancel;
			this.btnClose.Location = new Point(340, 296);
			this.btnClose.Name = "btnClose";
			this.btnClose.Size = new Size(80, 23);
			this.btnClose.TabIndex = 4;
			this.btnClose.Text = "关闭";
			// 
			// cell
			// 
			this.cell.Location = new Point(0, 0);
			this.cell.Name = "cell";
			this.cell.Size = new Size(1, 1);
			this.cell.Visible = false;
			// 
			// frmBatchPrint
			// 
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.btnClose;
			this.ClientSize = new Size(432, 332);
			this.Controls.Add(this.cell);
			this.Controls.Add(this.btnClose);
			this.Controls.Add(this.btnPrint);
			this.Controls.Add(this.btnNone);
			this.Controls.Add(this.btnAll);
			this.Controls.Add(this.chkReports);
			this.Controls.Add(this.label1);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmBatchPrint";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "批量打印";
			((System.ComponentModel.ISupportInitialize)(this.cell)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion

		private void frmBatchPrint_Load(object sender, EventArgs e)
		{
			_reports = BatchReportList.Load(_module, chkReports);
		}

		private void btnAll_Click(object sender, EventArgs e)
		{
			for (int i = 0; i < chkReports.Items.Count; i++)
				chkReports.SetItemChecked(i, true);
		}

		private void btnNone_Click(object sender, EventArgs e)
		{
			for (int i = 0; i < chkReports.Items.Count; i++)
				chkReports.SetItemChecked(i, false);
		}

		private void btnPrint_Click(object sender, EventArgs e)
		{
			if (!CanOutput())
				return;
			if (chkReports.CheckedIndices.Count == 0)
			{
				MessageBox.Show("请选择要" + OutputName + "的报表！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			int count = 0;
			string failed = "";
			foreach (int i in chkReports.CheckedIndices)
			{
				DataRow row = _reports.Rows[i];
				// Only a return of 1 counts as the data file being opened, as when a report is
				// loaded on its page.
				if (cell.OpenFile(Convert.ToString(row["TempDataFile"]), "") != 1)
				{
					failed += Environment.NewLine + row["Name"];
					continue;
				}
				Output(row);
				cell.closefile();
				count++;
			}
			OutputDone(count, failed);
		}

		/// <summary>What the form does with the reports, as its messages name it.</summary>
		protected virtual string OutputName
		{
			get { return "打印"; }
		}

		/// <summary>Whether the output can start; printing needs nothing more.</summary>
		protected virtual bool CanOutput()
		{
			return true;
		}

		/// <summary>Prints the sheets of the report open in cell.</summary>
		protected virtual void Output(DataRow row)
		{
			foreach (int sheet in BatchReportList.Sheets(row["exportFilename"], cell.GetTotalSheets()))
				cell.PrintPreview(1, sheet);
		}

		/// <summary>Names the reports whose data file could not be opened.</summary>
		protected virtual void OutputDone(int count, string failed)
		{
			if (failed.Length > 0)
				MessageBox.Show("以下报表尚未生成，请先生成报表：" + failed, "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
		}
	}
}
