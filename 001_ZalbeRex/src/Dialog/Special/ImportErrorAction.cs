/*
 * Each of the three buttons calls Choose with its code, which stores it, sets DialogResult to OK
 * and closes the form, while Always reads the check box at the moment it is asked. The form has no
 * Cancel button, so closing it from the title bar leaves Result at -1 and the dialog result not
 * OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex.Dialog.Special
{
	/// <summary>
	/// 导入的记录已存在：asks what to do with it. Result is 1 skip, 2 replace, 3 import as new, and
	/// stays -1 when the dialog is closed without a choice; Always asks for the same choice on the
	/// following records.
	/// </summary>
	public class ImportErrorAction : Form
	{
		private Label labelMessage;
		private Button buttonSkip;
		private Button buttonReplace;
		private Button buttonNew;
		private CheckBox checkBoxAlways;
		private System.ComponentModel.Container components = null;

		private int _result = -1;

		public ImportErrorAction()
		{
			InitializeComponent();
		}

		/// <summary>1 跳过，2 替换，3 新建，-1 未选择</summary>
		public int Result
		{
			get { return _result; }
		}

		/// <summary>以后遇到同样情况都执行此操作</summary>
		public bool Always
		{
			get { return checkBoxAlways.Checked; }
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
			this.buttonSkip = new Button();
			this.buttonReplace = new Button();
			this.buttonNew = new Button();
			this.checkBoxAlways = new CheckBox();
			this.SuspendLayout();
			// 
			// labelMessage
			// 
			this.labelMessage.Location = new Point(12, 12);
			this.labelMessage.Name = "labelMessage";
			this.labelMessage.Size = new Size(300, 36);
			this.labelMessage.TabIndex = 0;
			this.labelMessage.Text = "要导入的记录已经存在，请选择处理方式：";
			// 
			// buttonSkip
			// 
			this.buttonSkip.FlatStyle = FlatStyle.System;
			this.buttonSkip.Location = new Point(12, 80);
			this.buttonSkip.Name = "buttonSkip";
			this.buttonSkip.Size = new Size(90, 23);
			this.buttonSkip.TabIndex = 2;
			this.buttonSkip.Text = "跳过";
			this.buttonSkip.Click += new EventHandler(this.buttonSkip_Click);
			// 
			// buttonReplace
			// 
			this.buttonReplace.FlatStyle = FlatStyle.System;
			this.buttonReplace.Location = new Point(117, 80);
			this.buttonReplace.Name = "buttonReplace";
			this.buttonReplace.Size = new Size(90, 23);
			this.buttonReplace.TabIndex = 3;
			this.buttonReplace.Text = "替换";
			this.buttonReplace.Click += new EventHandler(this.buttonReplace_Click);
			// 
			// buttonNew
			// 
			this.buttonNew.FlatStyle = FlatStyle.System;
			this.buttonNew.Location = new Point(222, 80);
			this.buttonNew.Name = "buttonNew";
			this.buttonNew.Size = new Size(90, 23);
			this.buttonNew.TabIndex = 4;
			this.buttonNew.Text = "作为新记录";
			this.buttonNew.Click += new EventHandler(this.buttonNew_Click);
			// 
			// checkBoxAlways
			// 
			this.checkBoxAlways.Location = new Point(12, 52);
			this.checkBoxAlways.Name = "checkBoxAlways";
			this.checkBoxAlways.Size = new Size(300, 20);
			this.checkBoxAlways.TabIndex = 1;
			this.checkBoxAlways.Text = "以后都执行此操作";
			// 
			// ImportErrorAction
			// 
			this.AutoScaleBaseSize = new Size(6, 14);
			this.ClientSize = new Size(324, 114);
			this.Controls.Add(this.checkBoxAlways);
			this.Controls.Add(this.buttonNew);
			this.Controls.Add(this.buttonReplace);
			this.Controls.Add(this.buttonSkip);
			this.Controls.Add(this.labelMessage);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ImportErrorAction";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterScreen;
			this.Text = "记录已存在";
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Shared by the three button handlers, so the code and the OK result are always set
		/// together.
		/// </summary>
		private void Choose(int result)
		{
			_result = result;
			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		private void buttonSkip_Click(object sender, EventArgs e)
		{
			Choose(1);
		}

		private void buttonReplace_Click(object sender, EventArgs e)
		{
			Choose(2);
		}

		private void buttonNew_Click(object sender, EventArgs e)
		{
			Choose(3);
		}
	}
}
