using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex.Dialog.Special
{
	/// <summary>
	/// 进度条：导入记录时显示已处理的条数。The caller sets the total, shows the form, calls
	/// IncreasePos once per record and closes it.
	/// </summary>
	public class ProgressBar : Form
	{
		private System.Windows.Forms.ProgressBar progressBar1;
		private Label labelMessage;
		private System.ComponentModel.Container components = null;

		public ProgressBar()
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
			this.progressBar1 = new System.Windows.Forms.ProgressBar();
			this.labelMessage = new Label();
			this.SuspendLayout();
			// 
			// labelMessage
			// 
			this.labelMessage.Location = new Point(12, 9);
			this.labelMessage.Name = "labelMessage";
			this.labelMessage.Size = new Size(360, 20);
			this.labelMessage.TabIndex = 0;
			this.labelMessage.Text = "正在处理，请稍候……";
			// 
			// progressBar1
			// 
			this.progressBar1.Location = new Point(12, 34);
			this.progressBar1.Name = "progressBar1";
			this.progressBar1.Size = new Size(360, 20);
			this.progressBar1.TabIndex = 1;
			// 
			// ProgressBar
			// 
			this.AutoScaleBaseSize = new Size(6, 14);
			this.ClientSize = new Size(384, 66);
			this.ControlBox = false;
			this.Controls.Add(this.progressBar1);
			this.Controls.Add(this.labelMessage);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ProgressBar";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterScreen;
			this.Text = "进度";
			this.TopMost = true;
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Sets the number of steps and starts again from 0.
		/// </summary>
		public void SetTotal(int total)
		{
			progressBar1.Minimum = 0;
			progressBar1.Maximum = Math.Max(total, 0);
			progressBar1.Value = 0;
		}

		/// <summary>
		/// Moves the bar on by step, never past the total, and lets the form repaint.
		/// </summary>
		public void IncreasePos(int step)
		{
			progressBar1.Value = Math.Max(progressBar1.Minimum, Math.Min(progressBar1.Maximum, progressBar1.Value + step));
			labelMessage.Text = string.Format("正在处理 {0}/{1} ……", progressBar1.Value, progressBar1.Maximum);
			Application.DoEvents();
		}
	}
}
