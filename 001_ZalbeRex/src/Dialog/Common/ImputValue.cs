/*
 * A plain modal input box whose OK and Cancel buttons set DialogResult directly, with Enter and
 * Esc mapped to them; nothing is checked, so the text comes back as typed, possibly empty.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex.Dialog.Common
{
	/// <summary>
	/// 输入数值：the caller puts the column name into labelMessage, shows or hides checkBoxOption,
	/// and after OK reads textBoxValue.Text and checkBoxOption.Checked.
	/// </summary>
	public class ImputValue : Form
	{
		public Label labelMessage;
		public TextBox textBoxValue;
		/// <summary>
		/// Starts visible and unchecked.
		/// </summary>
		public CheckBox checkBoxOption;
		private Button buttonOK;
		private Button buttonCancel;
		private System.ComponentModel.Container components = null;

		public ImputValue()
		{
			InitializeComponent();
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
			this.textBoxValue = new TextBox();
			this.checkBoxOption = new CheckBox();
			this.buttonOK = new Button();
			this.buttonCancel = new Button();
			this.SuspendLayout();
			// 
			// labelMessage
			// 
			this.labelMessage.Location = new Point(12, 12);
			this.labelMessage.Name = "labelMessage";
			this.labelMessage.Size = new Size(280, 20);
			this.labelMessage.TabIndex = 0;
			// 
			// textBoxValue
			// 
			this.textBoxValue.Location = new Point(12, 36);
			this.textBoxValue.Name = "textBoxValue";
			this.textBoxValue.Size = new Size(280, 21);
			this.textBoxValue.TabIndex = 1;
			this.textBoxValue.Text = "";
			// 
			// checkBoxOption
			// 
			this.checkBoxOption.Location = new Point(12, 64);
			this.checkBoxOption.Name = "checkBoxOption";
			this.checkBoxOption.Size = new Size(280, 20);
			this.checkBoxOption.TabIndex = 2;
			this.checkBoxOption.Text = "应用到全部";
			// 
			// buttonOK
			// 
			this.buttonOK.DialogResult = DialogResult.OK;
			this.buttonOK.FlatStyle = FlatStyle.System;
			this.buttonOK.Location = new Point(136, 92);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 3;
			this.buttonOK.Text = "确定";
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = DialogResult.Cancel;
			this.buttonCancel.FlatStyle = FlatStyle.System;
			this.buttonCancel.Location = new Point(217, 92);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 4;
			this.buttonCancel.Text = "取消";
			// 
			// ImputValue
			// 
			this.AcceptButton = this.buttonOK;
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new Size(304, 124);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonOK);
			this.Controls.Add(this.checkBoxOption);
			this.Controls.Add(this.textBoxValue);
			this.Controls.Add(this.labelMessage);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ImputValue";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "输入数值";
			this.ResumeLayout(false);
		}
		#endregion
	}
}
