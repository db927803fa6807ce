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
	/// chosen folder. The batch print form with a folder to export to.
	/// </summary>
	public class frmCellBatchExport : frmBatchPrint
	{
		private Label label2;
		private TextBox txtFolder;
		private Button btnBrowse;
		private FolderBrowserDialog folderDialog;

		private string _folder;

		public frmCellBatchExport(PrjModule module)
			: base(module)
		{
			InitializeFolder();
		}

		/// <summary>The folder row below the list, and the export button in place of the print one.</summary>
		private void InitializeFolder()
		{
			this.label2 = new Label();
			this.txtFolder = new TextBox();
			this.btnBrowse = new Button();
			this.folderDialog = new FolderBrowserDialog();
			this.SuspendLayout();
			this.label1.Text = "请选择要导出的报表：";
			this.chkReports.Size = new Size(320, 260);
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
			this.btnAll.TabIndex = 3;
			this.btnNone.TabIndex = 4;
			// 
			// btnExport
			// 
			this.btnPrint.Name = "btnExport";
			this.btnPrint.TabIndex = 5;
			this.btnPrint.Text = "导出";
			this.btnClose.TabIndex = 6;
			// 
			// frmCellBatchExport
			// 
			this.Controls.Add(this.btnBrowse);
			this.Controls.Add(this.txtFolder);
			this.Controls.Add(this.label2);
			this.Name = "frmCellBatchExport";
			this.Text = "批量导出";
			this.ResumeLayout(false);
		}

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

		private void btnBrowse_Click(object sender, EventArgs e)
		{
			if (folderDialog.ShowDialog() == DialogResult.OK)
				txtFolder.Text = folderDialog.SelectedPath;
		}

		protected override string OutputName
		{
			get { return "导出"; }
		}

		/// <summary>The export needs an existing folder.</summary>
		protected override bool CanOutput()
		{
			_folder = txtFolder.Text.Trim();
			if (_folder.Length == 0 || !Directory.Exists(_folder))
			{
				MessageBox.Show("请选择导出的文件夹！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
				return false;
			}
			return true;
		}

		/// <summary>Exports the report open in cell to an Excel file named after it.</summary>
		protected override void Output(DataRow row)
		{
			cell.ExportExcelFile(Path.Combine(_folder, FileNameOf(Convert.ToString(row["Name"])) + ".xls"));
		}

		/// <summary>Tells how many reports were exported and names those not yet generated.</summary>
		protected override void OutputDone(int count, string failed)
		{
			string message = "共导出 " + count + " 张报表。";
			if (failed.Length > 0)
				message += Environment.NewLine + "以下报表尚未生成，请先生成报表：" + failed;
			MessageBox.Show(message, "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
		}
	}
}
