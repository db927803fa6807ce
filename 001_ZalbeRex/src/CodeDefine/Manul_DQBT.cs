/*
 * Reads one decimal amount. The constructor takes its title and label from kind. OK parses the
 * trimmed text with the current culture; on success it stores the value in d and closes with OK.
 * On failure it shows a message and keeps the box focused. Cancel closes without touching d, so d
 * stays 0.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace ZalbeRex.CodeDefine
{
	/// <summary>
	/// 地区补贴 / 地区津贴标准：takes the amount for the 辅助工资 row that opened it. kind 0 is the
	/// regional subsidy (地区补贴), 1 the regional allowance standard (地区津贴标准). d holds the amount
	/// after OK and stays 0 otherwise; the caller writes only a positive amount back.
	/// </summary>
	public class Manul_DQBT : Form
	{
		private Label labelMessage;
		private TextBox txtValue;
		private Button buttonOK;
		private Button buttonCancel;
		private System.ComponentModel.Container components = null;

		private PrjModule _module;
		private int _kind;
		private decimal _d = 0m;

		public Manul_DQBT(PrjModule module, int kind)
		{
			InitializeComponent();
			_module = module;
			_kind = kind;
			// Any kind other than 1 gets the 地区补贴 title, so 0 and unexpected values look alike.
			string title = kind == 1 ? "地区津贴标准" : "地区补贴";
			this.Text = title;
			this.labelMessage.Text = title + "：";
		}

		/// <summary>输入的金额，未确定时为 0</summary>
		public decimal d
		{
			get { return _d; }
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
			this.labelMessage = new Label();
			this.txtValue = new TextBox();
			this.buttonOK = new Button();
			this.buttonCancel = new Button();
			this.SuspendLayout();
			// 
			// labelMessage
			// 
			this.labelMessage.Location = new Point(12, 15);
			this.labelMessage.Name = "labelMessage";
			this.labelMessage.Size = new Size(130, 18);
			this.labelMessage.TabIndex = 0;
			// 
			// txtValue
			// 
			this.txtValue.Location = new Point(144, 12);
			this.txtValue.Name = "txtValue";
			this.txtValue.Size = new Size(140, 21);
			this.txtValue.TabIndex = 1;
			this.txtValue.Text = "";
			// 
			// buttonOK
			// 
			this.buttonOK.FlatStyle = FlatStyle.System;
			this.buttonOK.Location = new Point(128, 44);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 2;
			this.buttonOK.Text = "确定";
			this.buttonOK.Click += new EventHandler(this.buttonOK_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = DialogResult.Cancel;
			this.buttonCancel.FlatStyle = FlatStyle.System;
			this.buttonCancel.Location = new Point(209, 44);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 3;
			this.buttonCancel.Text = "取消";
			// 
			// Manul_DQBT
			// 
			this.AcceptButton = this.buttonOK;
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new Size(296, 78);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonOK);
			this.Controls.Add(this.txtValue);
			this.Controls.Add(this.labelMessage);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "Manul_DQBT";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.ResumeLayout(false);
		}
		#endregion

		private void buttonOK_Click(object sender, EventArgs e)
		{
			decimal value;
			// NumberStyles.Number allows a sign, a decimal point and group separators but no
			// exponent, so "1e3" is refused.
			if (!decimal.TryParse(txtValue.Text.Trim(), NumberStyles.Number, CultureInfo.CurrentCulture, out value))
			{
				MessageBox.Show("请输入数值！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
				txtValue.Focus();
				return;
			}
			_d = value;
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
