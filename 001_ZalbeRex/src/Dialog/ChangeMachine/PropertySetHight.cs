/*
 * Edits the labour and machine factors. Setting TheModule fills both boxes with the project's
 * current factors; otherwise they show 1. 计算 only rewrites the boxes from the entered elevation.
 * OK parses both boxes into _numManul and _nummachine, which stay 1 until an OK succeeds.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace ZalbeRex.Dialog.ChangeMachine
{
	/// <summary>
	/// 高程调整系数设置：works out the labour and machine factors of a high-altitude site from its
	/// elevation (高原地区定额调整系数表), and lets the user correct them. After OK the caller reads
	/// _numManul and _nummachine.
	/// </summary>
	public class PropertySetHight : Form
	{
		private Label labelHeight;
		private TextBox txtHeight;
		private Button buttonCompute;
		private Label labelManual;
		private TextBox txtManual;
		private Label labelMachine;
		private TextBox txtMachine;
		private Button buttonOK;
		private Button buttonCancel;
		private System.ComponentModel.Container components = null;

		private PrjModule _module;
		private decimal _manual = 1m;
		private decimal _machine = 1m;

		/// <summary>
		/// Upper elevation (m) of each band of the table; a band runs from the bound before it,
		/// exclusive, to its own bound, inclusive. Up to 2000 m no adjustment is made.
		/// </summary>
		private static readonly double[] HeightBounds = { 2500, 3000, 3500, 4000, 4500, 5000 };
		/// <summary>
		/// Parallel to HeightBounds: index i holds the factors of band i.
		/// </summary>
		private static readonly decimal[] ManualNums = { 1.10m, 1.15m, 1.20m, 1.25m, 1.30m, 1.35m };
		private static readonly decimal[] MachineNums = { 1.25m, 1.35m, 1.45m, 1.55m, 1.65m, 1.75m };
		private const double HeightNoAdjust = 2000;

		public PropertySetHight()
		{
			InitializeComponent();
		}

		/// <summary>
		/// 按海拔高程查调整系数。Elevations up to 2000 m give 1 and 1; above 5000 m, where the table
		/// ends, the last band is used.
		/// </summary>
		private static void GetHeightNum(double height, out decimal manual, out decimal machine)
		{
			manual = 1m;
			machine = 1m;
			if (height <= HeightNoAdjust)
				return;
			// Stops at the first bound not below height, or at the last index. So 2600 m gives i =
			// 1 (1.15, 1.35), 2500 m gives i = 0 (1.10, 1.25), and 6000 m gives i = 5 (1.35,
			// 1.75).
			int i = 0;
			while (i < HeightBounds.Length - 1 && height > HeightBounds[i])
				i++;
			manual = ManualNums[i];
			machine = MachineNums[i];
		}

		public PrjModule TheModule
		{
			get { return _module; }
			set
			{
				_module = value;
				// The boxes start from the factors the project holds now.
				if (value != null && value.m_PrjProperty != null)
				{
					// Written with the current culture, the culture OK parses with.
					txtManual.Text = value.m_PrjProperty.ManualNum.ToString();
					txtMachine.Text = value.m_PrjProperty.MachineNum.ToString();
				}
			}
		}

		/// <summary>人工调整系数</summary>
		public decimal _numManul
		{
			get { return _manual; }
		}

		/// <summary>机械调整系数</summary>
		public decimal _nummachine
		{
			get { return _machine; }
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
			this.labelHeight = new Label();
			this.txtHeight = new TextBox();
			this.buttonCompute = new Button();
			this.labelManual = new Label();
			this.txtManual = new TextBox();
			this.labelMachine = new Label();
			this.txtMachine = new TextBox();
			this.buttonOK = new Button();
			this.buttonCancel = new Button();
			this.SuspendLayout();
			// 
			// labelHeight
			// 
			this.labelHeight.Location = new Point(12, 15);
			this.labelHeight.Name = "labelHeight";
			this.labelHeight.Size = new Size(100, 18);
			this.labelHeight.TabIndex = 0;
			this.labelHeight.Text = "海拔高程(m)";
			// 
			// txtHeight
			// 
			this.txtHeight.Location = new Point(116, 12);
			this.txtHeight.Name = "txtHeight";
			this.txtHeight.Size = new Size(100, 21);
			this.txtHeight.TabIndex = 1;
			this.txtHeight.Text = "";
			// 
			// buttonCompute
			// 
			this.buttonCompute.FlatStyle = FlatStyle.System;
			this.buttonCompute.Location = new Point(224, 11);
			this.buttonCompute.Name = "buttonCompute";
			this.buttonCompute.Size = new Size(64, 23);
			this.buttonCompute.TabIndex = 2;
			this.buttonCompute.Text = "计算";
			this.buttonCompute.Click += new EventHandler(this.buttonCompute_Click);
			// 
			// labelManual
			// 
			this.labelManual.Location = new Point(12, 45);
			this.labelManual.Name = "labelManual";
			this.labelManual.Size = new Size(100, 18);
			this.labelManual.TabIndex = 3;
			this.labelManual.Text = "人工调整系数";
			// 
			// txtManual
			// 
			this.txtManual.Location = new Point(116, 42);
			this.txtManual.Name = "txtManual";
			this.txtManual.Size = new Size(100, 21);
			this.txtManual.TabIndex = 4;
			this.txtManual.Text = "1";
			// 
			// labelMachine
			// 
			this.labelMachine.Location = new Point(12, 75);
			this.labelMachine.Name = "labelMachine";
			this.labelMachine.Size = new Size(100, 18);
			this.labelMachine.TabIndex = 5;
			this.labelMachine.Text = "机械调整系数";
			// 
			// txtMachine
			// 
			this.txtMachine.Location = new Point(116, 72);
			this.txtMachine.Name = "txtMachine";
			this.txtMachine.Size = new Size(100, 21);
			this.txtMachine.TabIndex = 6;
			this.txtMachine.Text = "1";
			// 
			// buttonOK
			// 
			this.buttonOK.FlatStyle = FlatStyle.System;
			this.buttonOK.Location = new Point(132, 106);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 7;
			this.buttonOK.Text = "确定";
			this.buttonOK.Click += new EventHandler(this.buttonOK_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = DialogResult.Cancel;
			this.buttonCancel.FlatStyle = FlatStyle.System;
			this.buttonCancel.Location = new Point(213, 106);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 8;
			this.buttonCancel.Text = "取消";
			// 
			// PropertySetHight
			// 
			this.AcceptButton = this.buttonOK;
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new Size(300, 140);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonOK);
			this.Controls.Add(this.txtMachine);
			this.Controls.Add(this.labelMachine);
			this.Controls.Add(this.txtManual);
			this.Controls.Add(this.labelManual);
			this.Controls.Add(this.buttonCompute);
			this.Controls.Add(this.txtHeight);
			this.Controls.Add(this.labelHeight);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "PropertySetHight";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "高程调整系数";
			this.ResumeLayout(false);
		}
		#endregion

		private void buttonCompute_Click(object sender, EventArgs e)
		{
			double height;
			// NumberStyles.Float allows a sign, a decimal point and an exponent, but no group
			// separators, so "3,200" is refused where the comma groups digits.
			if (!double.TryParse(txtHeight.Text.Trim(), NumberStyles.Float, CultureInfo.CurrentCulture, out height))
			{
				MessageBox.Show("请输入海拔高程！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
				txtHeight.Focus();
				return;
			}
			decimal manual, machine;
			GetHeightNum(height, out manual, out machine);
			txtManual.Text = manual.ToString();
			txtMachine.Text = machine.ToString();
		}

		private void buttonOK_Click(object sender, EventArgs e)
		{
			decimal manual, machine;
			// Both boxes must parse before either factor is stored, so a failed OK changes
			// nothing. There is no range check, so zero or negative factors pass.
			if (!decimal.TryParse(txtManual.Text.Trim(), NumberStyles.Number, CultureInfo.CurrentCulture, out manual)
				|| !decimal.TryParse(txtMachine.Text.Trim(), NumberStyles.Number, CultureInfo.CurrentCulture, out machine))
			{
				MessageBox.Show("调整系数必须是数值！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			_manual = manual;
			_machine = machine;
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
