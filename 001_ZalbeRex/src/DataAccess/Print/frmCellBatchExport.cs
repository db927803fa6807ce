using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace ZalbeRex.DataAccess.Print
{
	/// <summary>
	/// 批量导出：lists the project's generated reports (those marked for printing are ticked) and
	/// exports each ticked one from its data file to an Excel file named after the report in the
	/// chosen folder.
	/// </summary>
	public class frmCellBatchExport : Form
	{
		private Label label1;
		private CheckedListBox chkReports;
		private Label label2;
		private TextBox txtFolder;
		private Button btnBrowse;
		private Button btnAll;
		private Button btnNone;
		private Button btnExport;
		private Button btnClose;
		private FolderBrowserDialog folderDialog;
		private AxCELL50Lib.AxCell cell;
		private System.ComponentModel.Container components = null;

		private PrjModule _module;
		private DataTable _reports;

		public frmCellBatchExport(PrjModule module)
		{
			InitializeComponent();
			_module = module;
			this.Load += new EventHandler(frmCellBatchExport_Load);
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
			this.label2 = new Label();
			this.txtFolder = new TextBox();
			this.btnBrowse = new Button();
			this.btnAll = new Button();
			this.btnNone = new Button();
			this.btnExport = new Button();
			this.btnClose = new Button();
			this.folderDialog = new FolderBrowserDialog();
			this.cell = new AxCELL50Lib.AxCell();
			((System.ComponentModel.ISupportInitialize)(this.cell)).BeginInit();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new Point(8, 8);
			this.label1.Size = new Size(320, 18);
			this.label1.Text = "请选择要导出的报表：";
			// 
			// chkReports
			// 
			this.chkReports.CheckOnClick = true;
			this.chkReports.Location = new Point(8, 28);
			this.chkReports.Name = "chkReports";
			this.chkReports.Size = new Size(320, 260);
			this.chkReports.TabIndex = 0;
			// 
			// label2
			// 
			this.label2.Location = new Point(8, 299);
			this.label2.Size = new Size(60, 18);
			this.label2.Text = "导出到";
			// 
			// txtFolder
			// 
			this.txtFolder.Location = new Point(68, 296);
			this.txtFolder.Name = "txtFolder";
			this.txtFolder.Size = new Size(228, 21);
			this.txtFolder.TabIndex = 1;
			// 
			// btnBrowse
			// 
			this.btnBrowse.Location = new Point(300, 295);
			this.btnBrowse.Name = "btnBrowse";
			this.btnBrowse.Size = new Size(28, 23);
			this.btnBrowse.TabIndex = 2;
			this.btnBrowse.Text = "…";
			this.btnBrowse.Click += new EventHandler(this.btnBrowse_Click);
			// 
			// btnAll
			// 
			this.btnAll.Location = new Point(340, 28);
			this.btnAll.Name = "btnAll";
			this.btnAll.Size = new Size(80, 23);
			this.btnAll.TabIndex = 3;
			this.btnAll.Text = "全选";
			this.btnAll.Click += new EventHandler(this.btnAll_Click);
			// 
			// btnNone
			// 
			this.btnNone.Location = new Point(340, 60);
			this.btnNone.Name = "btnNone";
			this.btnNone.Size = new Size(80, 23);
			this.btnNone.TabIndex = 4;
			this.btnNone.Text = "全不选";
			this.btnNone.Click += new EventHandler(this.btnNone_Click);
			// 
			// btnExport
			// 
			this.btnExport.Location = new Point(340, 264);
			this.btnExport.Name = "btnExport";
			this.btnExport.Size = new Size(80, 23);
			this.btnExport.TabIndex = 5;
			this.btnExport.Text = "导出";
			this.btnExport.Click += new EventHandler(this.btnExport_Click);
			// 
			// btnClose
			// 
			this.btnClose.DialogResult = DialogResult.Cancel;
			this.btnClose.Location = new Point(340, 296);
			this.btnClose.Name = "btnClose";
			this.btnClose.Size = new Size(80, 23);
			this.btnClose.TabIndex = 6;
			this.btnClose.Text = "关闭";
			// 
			// cell
			// 
			this.cell.Location = new Point(0, 0);
			this.cell.Name = "cell";
			this.cell.Size = new Size(1, 1);
			this.cell.Visible = false;
			// 
			// frmCellBatchExport
			// 
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.btnClose;
			this.ClientSize = new Size(432, 332);
			this.Controls.Add(this.cell);
			this.Controls.Add(this.btnClose);
			this.Controls.Add(this.btnExport);
			this.Controls.Add(this.btnNone);
			this.Controls.Add(this.btnAll);
			this.Controls.Add(this.btnBrowse);
			this.Controls.Add(this.txtFolder);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.chkReports);
			this.Controls.Add(this.label1);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmCellBatchExport";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "批量导出";
			((System.ComponentModel.ISupportInitialize)(this.cell)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// A report name made usable as a file name: characters a file name may not hold become "_".
		/// </summary>
		public static string FileNameOf(string reportName)
		{
			string name = reportName ?? "";
			foreach (char c in Path.GetInvalidFileNameChars())
				name = name.Replace(c, '_');
			// Windows refuses these as well, so they are replaced on every system alike.
			foreach (char c in "\\/:*?\"<>|")
				name = name.Replace(c, '_');
			return name.Trim().Length == 0 ? "报表" : name.Trim();
		}

		private void frmCellBatchExport_Load(object sender, EventArgs e)
		{
			_reports = BatchReportList.Load(_module, chkReports);
		}

		private void btnBrowse_Click(object sender, EventArgs e)
		{
			if (folderDialog.ShowDialog() == DialogResult.OK)
				txtFolder.Text = folderDialog.SelectedPath;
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

		private void btnExport_Click(object sender, EventArgs e)
		{
			string folder = txtFolder.Text.Trim();
			if (folder.Length == 0 || !Directory.Exists(folder))
			{
				MessageBox.Show("请选择导出的文件夹！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			if (chkReports.CheckedIndices.Count == 0)
			{
				MessageBox.Show("请选择要导出的报表！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			int count = 0;
			string failed = "";
			foreach (int i in chkReports.CheckedIndices)
			{
				DataRow row = _reports.Rows[i];
				if (cell.OpenFile(Convert.ToString(row["TempDataFile"]), "") != 1)
				{
					failed += Environment.NewLine + row["Name"];
					continue;
				}
				cell.ExportExcelFile(Path.Combine(folder, FileNameOf(Convert.ToString(row["Name"])) + ".xls"));
				cell.closefile();
				count++;
			}
			string message = "共导出 " + count + " 张报表。";
			if (failed.Length > 0)
				message += Environment.NewLine + "以下报表尚未生成，请先生成报表：" + failed;
			MessageBox.Show(message, "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
		}
	}
}
