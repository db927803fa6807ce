/*
 * Lets the user choose a report of one project type and edit its template file in a Cell control.
 * On Load the list is filled from the report folder that matches the type given to the
 * constructor; the caller has to set _theModule first, because the listing reads it. Choosing an
 * entry closes any template that is open and opens the new one. Save writes the open template back
 * to the path it came from. _current and _opened together record which template is open, and
 * saving needs both of them.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ZalbeRex.DataAccess.PrjReport.ReportClass;
using ZalbeRex.PageControls.DFSCal;

namespace ZalbeRex.PageControls.Report.cell
{
	/// <summary>
	/// 模板管理(修改报表模板)：lists the reports of the project type (the same plug-in folder the
	/// report page uses), opens the chosen report's template (.cll) in the Cell control and saves
	/// the edited template back to its file.
	/// </summary>
	public class frmcellModel : Form
	{
		private ListBox lstReports;
		private Splitter splitter1;
		private AxCELL50Lib.AxCell cellModel;
		private Panel pnlButtons;
		private Button btnSave;
		private Button btnClose;
		private Label lblFile;
		private Container components = null;

		/// <summary>项目模块，由调用者在显示前设置</summary>
		public PrjModule _theModule = null;
		/// <summary>命令集，由调用者设置</summary>
		public C1.Win.C1Command.C1CommandHolder m_Holder = null;

		/// <summary>
		/// The constructor always overwrites this default with the caller's type.
		/// </summary>
		private int _type = ItemType.MainDb;
		private ReportBase _current = null;
		private bool _opened = false;

		/// <param name="type">项目类型：1 水电、2 水利、4 报价</param>
		public frmcellModel(int type)
		{
			_type = type;
			InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
					components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows 窗体设计器生成的代码
		private void InitializeComponent()
		{
			this.lstReports = new ListBox();
			this.splitter1 = new Splitter();
			this.cellModel = new AxCELL50Lib.AxCell();
			this.pnlButtons = new Panel();
			this.btnSave = new Button();
			this.btnClose = new Button();
			this.lblFile = new Label();
			((ISupportInitialize)(this.cellModel)).BeginInit();
			this.pnlButtons.SuspendLayout();
			this.SuspendLayout();
			// 
			// lstReports
			// 
			this.lstReports.Dock = DockStyle.Left;
			this.lstReports.Name = "lstReports";
			this.lstReports.Size = new Size(240, 500);
			this.lstReports.TabIndex = 0;
			this.lstReports.SelectedIndexChanged += new EventHandler(this.lstReports_SelectedIndexChanged);
			// 
			// splitter1
			// 
			this.splitter1.Dock = DockStyle.Left;
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new Size(3, 500);
			// 
			// cellModel
			// 
			this.cellModel.Dock = DockStyle.Fill;
			this.cellModel.Name = "cellModel";
			this.cellModel.TabIndex = 1;
			// 
			// pnlButtons
			// 
			this.pnlButtons.Controls.Add(this.lblFile);
			this.pnlButtons.Controls.Add(this.btnSave);
			this.pnlButtons.Controls.Add(this.btnClose);
			this.pnlButtons.Dock = DockStyle.Bottom;
			this.pnlButtons.Name = "pnlButtons";
			this.pnlButtons.Size = new Size(900, 36);
			this.pnlButtons.TabIndex = 2;
			// 
			// lblFile
			// 
			this.lblFile.Location = new Point(8, 10);
			this.lblFile.Name = "lblFile";
			this.lblFile.Size = new Size(640, 18);
			this.lblFile.Text = "";
			// 
			// btnSave
			// 
			this.btnSave.FlatStyle = FlatStyle.System;
			this.btnSave.Location = new Point(720, 7);
			this.btnSave.Name = "btnSave";
			this.btnSave.TabIndex = 0;
			this.btnSave.Text = "保存模板";
			this.btnSave.Click += new EventHandler(this.btnSave_Click);
			// 
			// btnClose
			// 
			this.btnClose.DialogResult = DialogResult.Cancel;
			this.btnClose.FlatStyle = FlatStyle.System;
			this.btnClose.Location = new Point(808, 7);
			this.btnClose.Name = "btnClose";
			this.btnClose.TabIndex = 1;
			this.btnClose.Text = "关闭";
			// 
			// frmcellModel
			// 
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.btnClose;
			this.ClientSize = new Size(900, 560);
			this.Controls.Add(this.cellModel);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.lstReports);
			this.Controls.Add(this.pnlButtons);
			this.MinimizeBox = false;
			this.Name = "frmcellModel";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "修改报表模板";
			this.Load += new EventHandler(this.frmcellModel_Load);
			((ISupportInitialize)(this.cellModel)).EndInit();
			this.pnlButtons.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// The report plug-in folder of the project type, as the report page uses it.
		/// </summary>
		private string ReportPath
		{
			get
			{
				// Type 2 maps to ReportsSl and type 4 to ReportsSj; every other value, 1 included,
				// falls through to ReportsSd, so type 3 would also get ReportsSd.
				if (_type == ItemType.SLDb_HYDRUAL)
					return Application.StartupPath + "\\ReportsSl";
				if (_type == ItemType.SLDb_POWER_ELECTRIC)
					return Application.StartupPath + "\\ReportsSj";
				return Application.StartupPath + "\\ReportsSd";
			}
		}

		private void frmcellModel_Load(object sender, EventArgs e)
		{
			try
			{
				lstReports.Items.Clear();
				ReportCollection reports = ReportUtility.GetReportList(ReportPath, _theModule, true);
				for (int i = 0; i < reports.Count; i++)
					lstReports.Items.Add(reports[i]);
			}
			catch (Exception ex)
			{
				ZalbeRex.Function.ExceptionFinction.HandleOtherExption(ex, this);
			}
		}

		private void lstReports_SelectedIndexChanged(object sender, EventArgs e)
		{
			ReportBase report = lstReports.SelectedItem as ReportBase;
			if (report == null)
				return;
			// The old file is closed and _opened cleared before the next open, so a failed open
			// leaves no file marked as open.
			if (_opened)
			{
				cellModel.closefile();
				_opened = false;
			}
			_current = report;
			lblFile.Text = report.TempletFileFullName;
			// A negative result from OpenFile means failure; clearing _current then makes Save do
			// nothing until another template opens.
			if (cellModel.OpenFile(report.TempletFileFullName, "") < 0)
			{
				MessageBox.Show("报表模板文件无法打开：" + report.TempletFileFullName, "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				_current = null;
				return;
			}
			_opened = true;
		}

		private void btnSave_Click(object sender, EventArgs e)
		{
			if (_current == null || !_opened)
				return;
			// Only a return value of 1 counts as success; any other value shows the warning.
			if (cellModel.SaveFile(_current.TempletFileFullName, 0) != 1)
				MessageBox.Show("报表模板文件无法保存：" + _current.TempletFileFullName, "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			else
				MessageBox.Show("模板已保存。", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
		}
	}
}
