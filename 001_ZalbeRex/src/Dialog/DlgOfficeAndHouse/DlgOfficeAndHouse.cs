using System;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace ZalbeRex.Dialog.DlgOfficeAndHouse
{
	/// <summary>
	/// 办公及生活营地投资：edits the parameters kept in the project's office-fee row (PrjOfficeAndouse)
	/// and builds the calculation base of the temporary-works row from them:
	/// I = A × U × P ÷ (N × L) × K1 × K2 × K3, where A is the construction and installation
	/// workload (a calculation base such as {建安工作量}), U the building area per person, P the unit
	/// cost of the buildings, N the construction period in years, L the overall labour productivity
	/// (in A's money unit per person-year), K1 the peak-staff factor, K2 the outdoor-works factor and
	/// K3 the unit-cost factor. After OK the parameters are saved and _formula holds the base; it
	/// stays "" when the dialog is cancelled or the page may not be edited (isCando false).
	/// </summary>
	public class DlgOfficeAndHouse : Form
	{
		private static readonly string[] Captions = {
			"A 建安工作量", "U 人均建筑面积(m²/人)", "P 单位造价(元/m²)", "N 施工年限(年)",
			"L 全员劳动生产率", "K1 施工高峰人数调整系数", "K2 室外工程系数", "K3 单位造价调整系数" };

		private Label[] labels = new Label[8];
		private TextBox[] boxes = new TextBox[8];
		private Label labelFormula;
		private Button buttonOK;
		private Button buttonCancel;
		private System.ComponentModel.Container components = null;

		private PrjOfficeAndouse acc = new PrjOfficeAndouse();
		private PrjModule _module;
		private int _type;
		private bool _isCando = true;
		private bool _loaded = false;
		private string _formulaText = "";

		/// <param name="type">1 水电工程，2 水利工程</param>
		public DlgOfficeAndHouse(int type)
		{
			InitializeComponent();
			_type = type;
		}

		/// <summary>是否允许修改</summary>
		public bool isCando
		{
			get { return _isCando; }
			set
			{
				_isCando = value;
				buttonOK.Enabled = value && _loaded;
			}
		}

		public PrjModule TheModule
		{
			get { return _module; }
			set
			{
				_module = value;
				acc.TheModule = value;
				acc.UpdateData(false, null, null);
				_loaded = acc.TheDataTable != null && acc.TheDataTable.Rows.Count > 0;
				if (_loaded)
				{
					boxes[0].Text = acc.colA;
					boxes[1].Text = acc.colU.ToString();
					boxes[2].Text = acc.colP.ToString();
					boxes[3].Text = acc.colN.ToString();
					boxes[4].Text = acc.colL.ToString();
					boxes[5].Text = acc.colK1.ToString();
					boxes[6].Text = acc.colK2.ToString();
					boxes[7].Text = acc.colK3.ToString();
				}
				buttonOK.Enabled = _isCando && _loaded;
			}
		}

		/// <summary>计算基础，未确定时为 ""</summary>
		public string _formula
		{
			get { return _formulaText; }
		}

		/// <summary>
		/// The calculation base for the given parameters, e.g. "({建安工作量})*8*1500/(4*20)*1*1.1*1".
		/// </summary>
		public static string BuildFormula(string a, decimal u, decimal p, int n, decimal l, decimal k1, decimal k2, decimal k3)
		{
			return string.Format(CultureInfo.InvariantCulture, "({0})*{1}*{2}/({3}*{4})*{5}*{6}*{7}",
				a, u, p, n, l, k1, k2, k3);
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
			this.labelFormula = new Label();
			this.buttonOK = new Button();
			this.buttonCancel = new Button();
			this.SuspendLayout();
			// 
			// labelFormula
			// 
			this.labelFormula.Location = new Point(12, 8);
			this.labelFormula.Name = "labelFormula";
			this.labelFormula.Size = new Size(340, 18);
			this.labelFormula.Text = "I = A × U × P ÷ (N × L) × K1 × K2 × K3";
			this.Controls.Add(this.labelFormula);
			for (int i = 0; i < 8; i++)
			{
				int y = 32 + i * 27;
				this.labels[i] = new Label();
				this.labels[i].Location = new Point(12, y + 3);
				this.labels[i].Size = new Size(170, 18);
				this.labels[i].Text = Captions[i];
				this.boxes[i] = new TextBox();
				this.boxes[i].Location = new Point(184, y);
				this.boxes[i].Size = new Size(168, 21);
				this.boxes[i].TabIndex = i;
				this.Controls.Add(this.labels[i]);
				this.Controls.Add(this.boxes[i]);
			}
			this.boxes[0].Text = "{建安工作量}";
			// 
			// buttonOK
			// 
			this.buttonOK.FlatStyle = FlatStyle.System;
			this.buttonOK.Location = new Point(196, 254);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 8;
			this.buttonOK.Text = "确定";
			this.buttonOK.Click += new EventHandler(this.buttonOK_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = DialogResult.Cancel;
			this.buttonCancel.FlatStyle = FlatStyle.System;
			this.buttonCancel.Location = new Point(277, 254);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 9;
			this.buttonCancel.Text = "取消";
			// 
			// DlgOfficeAndHouse
			// 
			this.AcceptButton = this.buttonOK;
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new Size(364, 288);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonOK);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DlgOfficeAndHouse";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "办公及生活营地投资";
			this.ResumeLayout(false);
		}
		#endregion

		private bool ReadDecimal(int index, out decimal value)
		{
			if (decimal.TryParse(boxes[index].Text.Trim(), NumberStyles.Number, CultureInfo.CurrentCulture, out value))
				return true;
			MessageBox.Show(Captions[index] + " 必须是数值！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
			boxes[index].Focus();
			return false;
		}

		private void buttonOK_Click(object sender, EventArgs e)
		{
			string a = boxes[0].Text.Trim();
			if (a.Length == 0)
			{
				MessageBox.Show("请输入建安工作量 A！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
				boxes[0].Focus();
				return;
			}
			decimal u, p, nValue, l, k1, k2, k3;
			if (!ReadDecimal(1, out u) || !ReadDecimal(2, out p) || !ReadDecimal(3, out nValue)
				|| !ReadDecimal(4, out l) || !ReadDecimal(5, out k1) || !ReadDecimal(6, out k2) || !ReadDecimal(7, out k3))
				return;
			int n = (int)nValue;
			if (n <= 0 || l <= 0)
			{
				MessageBox.Show("施工年限和全员劳动生产率必须大于 0！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			acc.colA = a;
			acc.colU = u;
			acc.colP = p;
			acc.colN = n;
			acc.colL = l;
			acc.colK1 = k1;
			acc.colK2 = k2;
			acc.colK3 = k3;
			acc.UpdateData(true, acc.m_Row, DataRowState.Modified);
			_formulaText = BuildFormula(a, u, p, n, l, k1, k2, k3);
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
