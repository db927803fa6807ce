using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using ZalbeRex.Function;
using ZalbeRex.PageControls.StepGYS.dialog;

namespace ZalbeRex.Dialog.StepGys
{
	/// <summary>
	/// 导入模版：shows the foundation's templates of the step list (SDFOUNDATION ProjTable of the
	/// project's ration book and the list's sortid, two levels deep: each template and its items)
	/// and hands back in dt the template the user picks, its top row first and then its items.
	/// IsSon asks for the items to go under the current row rather than beside it; when the current
	/// row is a top row (4-character tree code) or the list holds at most one row, they can only go
	/// under it.
	/// </summary>
	public class inputModel : Form
	{
		protected BaseTree m_GridModel;
		protected Panel panelBottom;
		private RadioButton rbtnBrother;
		protected RadioButton rbtnSon;
		private Button buttonOK;
		private Button buttonCancel;
		private System.ComponentModel.Container components = null;

		/// <summary>Depth of the template tree that is shown: templates and their items.</summary>
		protected const int ModelLevel = 2;

		private PrjinputModel acc = new PrjinputModel();
		private PrjModule _module;
		protected int _sortID;
		private bool _isOK = false;
		private DataTable _dt = null;

		/// <param name="treeCode">当前行的分类编码</param>
		/// <param name="sortID">分部工程类别（1 建筑、2 机电、3 金结、4 临时、6 环保）</param>
		/// <param name="totalRows">分部工程的行数</param>
		public inputModel(string treeCode, int sortID, int totalRows)
		{
			InitializeComponent();
			_sortID = sortID;
			if ((treeCode ?? "").Length <= TreeFunction.TreeCodeLength || totalRows <= 1)
			{
				rbtnSon.Checked = true;
				rbtnBrother.Enabled = false;
			}
		}

		public PrjModule TheModule
		{
			get { return _module; }
			set
			{
				_module = value;
				acc.TheModule = value;
				m_GridModel.InitialBaseTree(null, acc);
				m_GridModel.GridName = "StepGys_InputModel";
				m_GridModel.UpdateData(true, new object[] { ModelLevel, _sortID }, null);
				m_GridModel.AllowEditing = false;
			}
		}

		/// <summary>确定且选择了模版</summary>
		public bool IsOK
		{
			get { return _isOK; }
		}

		/// <summary>作为下级插入</summary>
		public bool IsSon
		{
			get { return rbtnSon.Checked; }
		}

		/// <summary>所选模版的行（顶行在前）</summary>
		public DataTable dt
		{
			get { return _dt; }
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
			this.m_GridModel = new ZalbeRex.BaseTree();
			this.panelBottom = new Panel();
			this.rbtnBrother = new RadioButton();
			this.rbtnSon = new RadioButton();
			this.buttonOK = new Button();
			this.buttonCancel = new Button();
			((System.ComponentModel.ISupportInitialize)(this.m_GridModel)).BeginInit();
			this.panelBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// m_GridModel
			// 
			this.m_GridModel.Dock = DockStyle.Fill;
			this.m_GridModel.ExtendLastCol = true;
			this.m_GridModel.GridCaption = "";
			this.m_GridModel.GridName = "GRIDSTATUS_InputModel";
			this.m_GridModel.Name = "m_GridModel";
			this.m_GridModel.ParentGrid = null;
			this.m_GridModel.PrimaryKeyName = "";
			this.m_GridModel.Rows.DefaultSize = 18;
			this.m_GridModel.Size = new Size(560, 364);
			this.m_GridModel.TabIndex = 0;
			this.m_GridModel.DoubleClick += new EventHandler(this.buttonOK_Click);
			// 
			// panelBottom
			// 
			this.panelBottom.Controls.Add(this.rbtnBrother);
			this.panelBottom.Controls.Add(this.rbtnSon);
			this.panelBottom.Controls.Add(this.buttonOK);
			this.panelBottom.Controls.Add(this.buttonCancel);
			this.panelBottom.Dock = DockStyle.Bottom;
			this.panelBottom.Name = "panelBottom";
			this.panelBottom.Size = new Size(560, 36);
			this.panelBottom.TabIndex = 1;
			// 
			// rbtnBrother
			// 
			this.rbtnBrother.Checked = true;
			this.rbtnBrother.Location = new Point(8, 8);
			this.rbtnBrother.Name = "rbtnBrother";
			this.rbtnBrother.Size = new Size(100, 20);
			this.rbtnBrother.TabIndex = 0;
			this.rbtnBrother.TabStop = true;
			this.rbtnBrother.Text = "同级插入";
			// 
			// rbtnSon
			// 
			this.rbtnSon.Location = new Point(112, 8);
			this.rbtnSon.Name = "rbtnSon";
			this.rbtnSon.Size = new Size(100, 20);
			this.rbtnSon.TabIndex = 1;
			this.rbtnSon.Text = "下级插入";
			// 
			// buttonOK
			// 
			this.buttonOK.FlatStyle = FlatStyle.System;
			this.buttonOK.Location = new Point(392, 7);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 2;
			this.buttonOK.Text = "确定";
			this.buttonOK.Click += new EventHandler(this.buttonOK_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = DialogResult.Cancel;
			this.buttonCancel.FlatStyle = FlatStyle.System;
			this.buttonCancel.Location = new Point(473, 7);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 3;
			this.buttonCancel.Text = "取消";
			// 
			// inputModel
			// 
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new Size(560, 400);
			this.Controls.Add(this.m_GridModel);
			this.Controls.Add(this.panelBottom);
			this.MinimizeBox = false;
			this.Name = "inputModel";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "导入模版";
			((System.ComponentModel.ISupportInitialize)(this.m_GridModel)).EndInit();
			this.panelBottom.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// The rows of the template the selected row belongs to: every row whose tree code starts
		/// with the selected row's first four characters, in tree-code order.
		/// </summary>
		protected static DataTable SelectModel(DataTable source, string selectedTreeCode)
		{
			DataTable result = source.Clone();
			if (selectedTreeCode == null || selectedTreeCode.Length < TreeFunction.TreeCodeLength)
				return result;
			string top = selectedTreeCode.Substring(0, TreeFunction.TreeCodeLength);
			DataRow[] rows = source.Select("TreeCode LIKE '" + top.Replace("'", "''") + "%'", "TreeCode");
			foreach (DataRow row in rows)
				result.ImportRow(row);
			return result;
		}

		protected virtual void buttonOK_Click(object sender, EventArgs e)
		{
			BaseGrid grid = m_GridModel;
			if (grid.PrjDataAccess == null || grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
				return;
			string treeCode = Convert.ToString(grid[grid.Row, grid.ColFixed + PrjinputModelCols.TreeCode]).Trim();
			_dt = SelectModel(acc.TheDataTable, treeCode);
			_isOK = true;
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
