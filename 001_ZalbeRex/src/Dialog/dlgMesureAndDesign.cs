/*
 * Every base and factor box runs Compute on each text change, so the row fees and the total follow
 * the user's typing. Compute rereads all six boxes each time and keeps the sum in _total, and OK
 * recomputes once more before closing.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace ZalbeRex.Dialog
{
	/// <summary>
	/// 勘察设计费计算：takes the base fees the caller works out from the project's equipment and
	/// installation investment (勘察费 and 设计费 from the fee table, and the 前期工作费), lets the user
	/// set an adjustment factor for each (default 1), and adds up base × factor. All amounts are in
	/// 万元. After OK, IsOk is true and _VV38 holds the total.
	/// </summary>
	public class dlgMesureAndDesign : Form
	{
		private Label labelHead1;
		private Label labelHead2;
		private Label labelHead3;
		private Label[] labelNames = new Label[3];
		private TextBox[] txtBases = new TextBox[3];
		private TextBox[] txtNums = new TextBox[3];
		private TextBox[] txtFees = new TextBox[3];
		private Label labelTotal;
		private TextBox txtTotal;
		private Button buttonOK;
		private Button buttonCancel;
		private System.ComponentModel.Container components = null;

		private PrjModule _module;
		private bool _isOk = false;
		private double _total = 0;

		public dlgMesureAndDesign(PrjModule module, double measureBaseFee, double designBaseFee, double preFee)
		{
			InitializeComponent();
			_module = module;
			double[] bases = { measureBaseFee, designBaseFee, preFee };
			for (int i = 0; i < 3; i++)
			{
				// The base is shown rounded to four places, so 12.345678 becomes 12.3457, and
				// Compute reads that rounded text; the total therefore uses the rounded bases.
				txtBases[i].Text = Math.Round(bases[i], 4).ToString();
				txtNums[i].Text = "1";
			}
			// Filling the boxes already fires Compute, but an empty factor box reads as 0 then;
			// this call runs once every row is filled.
			Compute();
		}

		/// <summary>确定关闭</summary>
		public bool IsOk
		{
			get { return _isOk; }
		}

		/// <summary>勘察设计费合计（万元）</summary>
		public double _VV38
		{
			get { return _total; }
		}

		/// <summary>
		/// 合计 = Σ 基价 × 调整系数. A box that does not hold a number counts as 0.
		/// </summary>
		public static double Total(double[] bases, double[] nums)
		{
			double sum = 0;
			// Stops at the shorter array. For bases {10, 20, 5} and factors {1, 1.2, 0} the sum is
			// 10 + 24 + 0 = 34.
			for (int i = 0; i < bases.Length && i < nums.Length; i++)
				sum += bases[i] * nums[i];
			return sum;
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
			string[] names = { "勘察费", "设计费", "前期工作费" };
			this.labelHead1 = new Label();
			this.labelHead2 = new Label();
			this.labelHead3 = new Label();
			this.labelTotal = new Label();
			this.txtTotal = new TextBox();
			this.buttonOK = new Button();
			this.buttonCancel = new Button();
			this.SuspendLayout();
			this.labelHead1.Location = new Point(100, 8);
			this.labelHead1.Size = new Size(100, 18);
			this.labelHead1.Text = "基价(万元)";
			this.labelHead2.Location = new Point(208, 8);
			this.labelHead2.Size = new Size(80, 18);
			this.labelHead2.Text = "调整系数";
			this.labelHead3.Location = new Point(296, 8);
			this.labelHead3.Size = new Size(100, 18);
			this.labelHead3.Text = "费用(万元)";
			this.Controls.Add(this.labelHead1);
			this.Controls.Add(this.labelHead2);
			this.Controls.Add(this.labelHead3);
			for (int i = 0; i < 3; i++)
			{
				int y = 32 + i * 28;
				this.labelNames[i] = new Label();
				this.labelNames[i].Location = new Point(8, y + 3);
				this.labelNames[i].Size = new Size(88, 18);
				this.labelNames[i].Text = names[i];
				this.txtBases[i] = new TextBox();
				this.txtBases[i].Location = new Point(100, y);
				this.txtBases[i].Size = new Size(100, 21);
				this.txtBases[i].TextChanged += new EventHandler(this.Value_TextChanged);
				this.txtNums[i] = new TextBox();
				this.txtNums[i].Location = new Point(208, y);
				this.txtNums[i].Size = new Size(80, 21);
				this.txtNums[i].TextChanged += new EventHandler(this.Value_TextChanged);
				this.txtFees[i] = new TextBox();
				this.txtFees[i].Location = new Point(296, y);
				this.txtFees[i].ReadOnly = true;
				this.txtFees[i].Size = new Size(100, 21);
				this.Controls.Add(this.labelNames[i]);
				this.Controls.Add(this.txtBases[i]);
				this.Controls.Add(this.txtNums[i]);
				this.Controls.Add(this.txtFees[i]);
			}
			// 
			// labelTotal
			// 
			this.labelTotal.Location = new Point(208, 123);
			this.labelTotal.Name = "labelTotal";
			this.labelTotal.Size = new Size(80, 18);
			this.labelTotal.Text = "合计";
			// 
			// txtTotal
			// 
			this.txtTotal.Location = new Point(296, 120);
			this.txtTotal.Name = "txtTotal";
			this.txtTotal.ReadOnly = true;
			this.txtTotal.Size = new Size(100, 21);
			// 
			// buttonOK
			// 
			this.buttonOK.FlatStyle = FlatStyle.System;
			this.buttonOK.Location = new Point(240, 152);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.Text = "确定";
			this.buttonOK.Click += new EventHandler(this.buttonOK_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = DialogResult.Cancel;
			this.buttonCancel.FlatStyle = FlatStyle.System;
			this.buttonCancel.Location = new Point(321, 152);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.Text = "取消";
			// 
			// dlgMesureAndDesign
			// 
			this.AcceptButton = this.buttonOK;
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new Size(408, 186);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonOK);
			this.Controls.Add(this.txtTotal);
			this.Controls.Add(this.labelTotal);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "dlgMesureAndDesign";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "勘察设计费计算";
			this.ResumeLayout(false);
		}
		#endregion

		private static double ReadNumber(TextBox box)
		{
			double value;
			// NumberStyles.Float allows a sign, decimals and an exponent but no group separators,
			// so 1,000 reads as 0 where the comma groups digits.
			if (double.TryParse(box.Text.Trim(), NumberStyles.Float, CultureInfo.CurrentCulture, out value))
				return value;
			return 0;
		}

		private void Compute()
		{
			double[] bases = new double[3];
			double[] nums = new double[3];
			for (int i = 0; i < 3; i++)
			{
				bases[i] = ReadNumber(txtBases[i]);
				nums[i] = ReadNumber(txtNums[i]);
				// Row fees are rounded only for display; the total sums the unrounded products.
				txtFees[i].Text = Math.Round(bases[i] * nums[i], 4).ToString();
			}
			_total = Total(bases, nums);
			txtTotal.Text = Math.Round(_total, 4).ToString();
		}

		private void Value_TextChanged(object sender, EventArgs e)
		{
			Compute();
		}

		private void buttonOK_Click(object sender, EventArgs e)
		{
			Compute();
			// Cancel leaves _isOk false while _VV38 still returns the last computed total, so only
			// IsOk tells an accepted total apart.
			_isOk = true;
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
