/*
 * The caller sets ImportFile, TheStepGys, TreecodePre and Treeint before showing the dialog: Load
 * opens the file, and OK uses the rest. Load reads the workbook with NPOI and lists its sheets.
 * Picking a sheet turns it into an all-string table through ReadSheet, binds that table to the
 * grid and refills the four column pickers. OK walks the table from the chosen start row and
 * inserts one row per command on TheStepGys.TheModule.Connection, which is used as it is and not
 * opened here.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using NPOI.SS.UserModel;

namespace ZalbeRex.Dialog.StepGys
{
	/// <summary>
	/// 从 Excel 导入分部工程：reads a sheet of ImportFile, shows it, lets the user say which columns
	/// hold the code, name, unit and quantity and on which row the data starts, and on OK adds one
	/// row to the step list (ProjTable, sortid of TheStepGys) for each sheet row that has a name.
	/// The new rows get the tree codes TreecodePre + Treeint, Treeint + 1, … as four digits.
	/// </summary>
	public class ImportExcelDlg : Form
	{
		private Label labelSheet;
		private ComboBox cmbSheet;
		private Label labelStart;
		private NumericUpDown numStart;
		/// <summary>
		/// Indexed like FieldNames (0 code, 1 name, 2 unit, 3 quantity); CellText and
		/// buttonOK_Click rely on these indices.
		/// </summary>
		private Label[] labelCols = new Label[4];
		private ComboBox[] cmbCols = new ComboBox[4];
		private DataGridView gridSheet;
		private Panel panelTop;
		private Panel panelBottom;
		private Button buttonOK;
		private Button buttonCancel;
		private System.ComponentModel.Container components = null;

		/// <summary>编号、名称、单位、工程量</summary>
		private static readonly string[] FieldNames = { "编号", "名称", "单位", "工程量" };

		private IWorkbook _workbook = null;
		private DataTable _sheetTable = null;

		/// <summary>Excel 文件</summary>
		public string ImportFile = "";
		/// <summary>导入到的分部工程</summary>
		public ZalbeRex.PrjStepGys.BasePrjStepGys TheStepGys = null;
		/// <summary>新行分类编码的前缀（父行的编码）</summary>
		public string TreecodePre = "";
		/// <summary>第一行的序号</summary>
		public int Treeint = 1;

		public ImportExcelDlg()
		{
			InitializeComponent();
			this.Load += new EventHandler(ImportExcelDlg_Load);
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
			this.panelTop = new Panel();
			this.labelSheet = new Label();
			this.cmbSheet = new ComboBox();
			this.labelStart = new Label();
			this.numStart = new NumericUpDown();
			this.gridSheet = new DataGridView();
			this.panelBottom = new Panel();
			this.buttonOK = new Button();
			this.buttonCancel = new Button();
			this.panelTop.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numStart)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.gridSheet)).BeginInit();
			this.panelBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// panelTop
			// 
			this.panelTop.Controls.Add(this.labelSheet);
			this.panelTop.Controls.Add(this.cmbSheet);
			this.panelTop.Controls.Add(this.labelStart);
			this.panelTop.Controls.Add(this.numStart);
			this.panelTop.Dock = DockStyle.Top;
			this.panelTop.Name = "panelTop";
			this.panelTop.Size = new Size(640, 64);
			// 
			// labelSheet
			// 
			this.labelSheet.Location = new Point(8, 11);
			this.labelSheet.Size = new Size(60, 18);
			this.labelSheet.Text = "工作表";
			// 
			// cmbSheet
			// 
			this.cmbSheet.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cmbSheet.Location = new Point(68, 8);
			this.cmbSheet.Name = "cmbSheet";
			this.cmbSheet.Size = new Size(160, 20);
			this.cmbSheet.TabIndex = 0;
			this.cmbSheet.SelectedIndexChanged += new EventHandler(this.cmbSheet_SelectedIndexChanged);
			// 
			// labelStart
			// 
			this.labelStart.Location = new Point(240, 11);
			this.labelStart.Size = new Size(72, 18);
			this.labelStart.Text = "数据起始行";
			// 
			// numStart
			// 
			this.numStart.Location = new Point(316, 8);
			this.numStart.Minimum = 1;
			this.numStart.Maximum = 65536;
			this.numStart.Name = "numStart";
			this.numStart.Size = new Size(64, 21);
			this.numStart.TabIndex = 1;
			this.numStart.Value = 1;
			for (int i = 0; i < 4; i++)
			{
				this.labelCols[i] = new Label();
				this.labelCols[i].Location = new Point(8 + i * 150, 39);
				this.labelCols[i].Size = new Size(48, 18);
				this.labelCols[i].Text = FieldNames[i];
				this.cmbCols[i] = new ComboBox();
				this.cmbCols[i].DropDownStyle = ComboBoxStyle.DropDownList;
				this.cmbCols[i].Location = new Point(56 + i * 150, 36);
				this.cmbCols[i].Size = new Size(84, 20);
				this.cmbCols[i].TabIndex = 2 + i;
				this.panelTop.Controls.Add(this.labelCols[i]);
				this.panelTop.Controls.Add(this.cmbCols[i]);
			}
			// 
			// gridSheet
			// 
			this.gridSheet.AllowUserToAddRows = false;
			this.gridSheet.AllowUserToDeleteRows = false;
			this.gridSheet.Dock = DockStyle.Fill;
			this.gridSheet.Name = "gridSheet";
			this.gridSheet.ReadOnly = true;
			this.gridSheet.TabIndex = 6;
			// 
			// panelBottom
			// 
			this.panelBottom.Controls.Add(this.buttonOK);
			this.panelBottom.Controls.Add(this.buttonCancel);
			this.panelBottom.Dock = DockStyle.Bottom;
			this.panelBottom.Name = "panelBottom";
			this.panelBottom.Size = new Size(640, 36);
			// 
			// buttonOK
			// 
			this.buttonOK.FlatStyle = FlatStyle.System;
			this.buttonOK.Location = new Point(472, 7);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 0;
			this.buttonOK.Text = "导入";
			this.buttonOK.Click += new EventHandler(this.buttonOK_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = DialogResult.Cancel;
			this.buttonCancel.FlatStyle = FlatStyle.System;
			this.buttonCancel.Location = new Point(553, 7);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 1;
			this.buttonCancel.Text = "取消";
			// 
			// ImportExcelDlg
			// 
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new Size(640, 440);
			this.Controls.Add(this.gridSheet);
			this.Controls.Add(this.panelTop);
			this.Controls.Add(this.panelBottom);
			this.MinimizeBox = false;
			this.Name = "ImportExcelDlg";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "从Excel导入分部工程";
			this.panelTop.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numStart)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.gridSheet)).EndInit();
			this.panelBottom.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Excel column letters: 0 gives A, 25 Z, 26 AA.
		/// </summary>
		public static string ColumnName(int index)
		{
			string name = "";
			// Working 1-based makes 26 map to Z instead of carrying; for example, index 27 becomes
			// 28, then m = 1 gives B and index becomes 1, then m = 0 gives A, so the result is
			// "AB".
			index++;
			while (index > 0)
			{
				int m = (index - 1) % 26;
				name = (char)('A' + m) + name;
				index = (index - 1) / 26;
			}
			return name;
		}

		/// <summary>
		/// The cells of a sheet as text, one column per sheet column named A, B, C …, one row per
		/// sheet row (empty rows kept so row numbers stay as in Excel).
		/// </summary>
		public static DataTable ReadSheet(ISheet sheet)
		{
			DataTable table = new DataTable(sheet.SheetName);
			DataFormatter formatter = new DataFormatter();
			// The first pass finds the widest row; NPOI's LastCellNum is one past the last cell
			// index, so it serves directly as a column count.
			int colCount = 0;
			for (int r = 0; r <= sheet.LastRowNum; r++)
			{
				IRow row = sheet.GetRow(r);
				if (row != null && row.LastCellNum > colCount)
					colCount = row.LastCellNum;
			}
			for (int c = 0; c < colCount; c++)
				table.Columns.Add(ColumnName(c), typeof(string));
			for (int r = 0; r <= sheet.LastRowNum; r++)
			{
				IRow row = sheet.GetRow(r);
				DataRow dr = table.NewRow();
				// Missing rows and cells stay DBNull, which CellText turns into an empty string
				// through Convert.ToString.
				if (row != null)
				{
					for (int c = 0; c < colCount; c++)
					{
						ICell cell = row.GetCell(c);
						if (cell == null)
							continue;
						// A formula with a numeric result is written with double.ToString instead
						// of the cell's display format, so a quantity keeps its full value; all
						// other cells go through DataFormatter.
						string text = cell.CellType == CellType.Formula && cell.CachedFormulaResultType == CellType.Numeric
							? cell.NumericCellValue.ToString()
							: formatter.FormatCellValue(cell);
						dr[c] = text.Trim();
					}
				}
				table.Rows.Add(dr);
			}
			return table;
		}

		private void ImportExcelDlg_Load(object sender, EventArgs e)
		{
			try
			{
				// FileShare.ReadWrite lets the file be opened while another handle has it open for
				// writing; the stream is closed right after Create, and the workbook stays in
				// memory.
				using (FileStream fs = new FileStream(ImportFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
					_workbook = WorkbookFactory.Create(fs);
			}
			catch (Exception ex)
			{
				MessageBox.Show("无法读取文件：" + ex.Message, "错误", MessageBoxButtons.OK, MessageBoxIcon.Error);
				// _workbook stays null, so no sheet is listed, the sheet handler returns early and
				// only Cancel is left.
				buttonOK.Enabled = false;
				return;
			}
			for (int i = 0; i < _workbook.NumberOfSheets; i++)
				cmbSheet.Items.Add(_workbook.GetSheetName(i));
			if (cmbSheet.Items.Count > 0)
				cmbSheet.SelectedIndex = 0;
		}

		private void cmbSheet_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (_workbook == null || cmbSheet.SelectedIndex < 0)
				return;
			_sheetTable = ReadSheet(_workbook.GetSheetAt(cmbSheet.SelectedIndex));
			gridSheet.DataSource = _sheetTable;
			for (int i = 0; i < 4; i++)
			{
				cmbCols[i].Items.Clear();
				cmbCols[i].Items.Add("(无)");
				foreach (DataColumn col in _sheetTable.Columns)
					cmbCols[i].Items.Add(col.ColumnName);
				// The columns are taken as A, B, C, D in the order 编号、名称、单位、工程量 until
				// the user picks others.
				cmbCols[i].SelectedIndex = i + 1 < cmbCols[i].Items.Count ? i + 1 : 0;
			}
		}

		private string CellText(DataRow row, int field)
		{
			// Item 0 is (无), so picker item k stands for table column k-1.
			if (cmbCols[field].SelectedIndex <= 0)
				return "";
			return Convert.ToString(row[cmbCols[field].SelectedIndex - 1]).Trim();
		}

		private void buttonOK_Click(object sender, EventArgs e)
		{
			if (_sheetTable == null || TheStepGys == null)
				return;
			// The name column decides which rows are imported, so it is required; the other
			// pickers may stay on (无).
			if (cmbCols[1].SelectedIndex <= 0)
			{
				MessageBox.Show("请指定名称所在的列！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			int treeint = Treeint;
			int count = 0;
			// numStart counts from 1 like Excel, and ReadSheet keeps every sheet row, so sheet row
			// n is table row n-1; a start past the last row imports nothing.
			for (int r = (int)numStart.Value - 1; r < _sheetTable.Rows.Count; r++)
			{
				DataRow row = _sheetTable.Rows[r];
				string name = CellText(row, 1);
				if (name.Length == 0)
					continue;
				double amount;
				// An empty or non-numeric quantity, parsed with the current culture, becomes 0.
				if (!double.TryParse(CellText(row, 3), out amount))
					amount = 0;
				// "#0000" pads to at least four digits; for example, prefix "01" with treeint 7
				// gives "010007", and 12345 stays five digits. treeint advances only for imported
				// rows, so the codes stay consecutive across skipped rows.
				string treeCode = TreecodePre + treeint.ToString("#0000");
				treeint++;
				// Each row is inserted by its own command with no transaction, so rows inserted
				// before a failing one remain in ProjTable.
				SqlCommand cmd = new SqlCommand(
					"insert into ProjTable (Sortid,treecode,code,Unit,name,Amount) values(@Sortid,@TreeCode,@Code,@Unit,@Name,@Amount)",
					TheStepGys.TheModule.Connection);
				cmd.CommandType = CommandType.Text;
				cmd.Parameters.AddWithValue("@Sortid", TheStepGys.SortID);
				cmd.Parameters.AddWithValue("@TreeCode", treeCode);
				cmd.Parameters.AddWithValue("@Code", CellText(row, 0));
				cmd.Parameters.AddWithValue("@Unit", CellText(row, 2));
				cmd.Parameters.AddWithValue("@Name", name);
				cmd.Parameters.AddWithValue("@Amount", amount);
				cmd.ExecuteNonQuery();
				count++;
			}
			MessageBox.Show("共导入 " + count + " 行。", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
