/*
 * Shows an always-on-top progress window with no control box. MainBarMax resets the bar's range,
 * and MainBarStepGo advances it by one. Both call Application.DoEvents so the window repaints
 * while the calculation runs on the same thread.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex.Dialog
{
	/// <summary>
	/// 计算进度：全部计算时显示正在计算的项目和已完成的步数。The caller shows the form, sets
	/// MainBarMax and hands MainBarStepGo to the calculation as its StepFunc.
	/// </summary>
	public class CalculateProcess : Form
	{
		private Label labelItem;
		private System.Windows.Forms.ProgressBar mainBar;
		private System.ComponentModel.Container components = null;

		/// <param name="itemName">项目名称，显示在进度条上方</param>
		public CalculateProcess(string itemName)
		{
			InitializeComponent();
			this.labelItem.Text = "正在计算：" + itemName;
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
			this.labelItem = new Label();
			this.mainBar = new System.Windows.Forms.ProgressBar();
			this.SuspendLayout();
			// 
			// labelItem
			// 
			this.labelItem.Location = new Point(12, 9);
			this.labelItem.Name = "labelItem";
			this.labelItem.Size = new Size(400, 20);
			this.labelItem.TabIndex = 0;
			// 
			// mainBar
			// 
			this.mainBar.Location = new Point(12, 34);
			this.mainBar.Name = "mainBar";
			this.mainBar.Size = new Size(400, 20);
			this.mainBar.TabIndex = 1;
			// 
			// CalculateProcess
			// 
			this.AutoScaleBaseSize = new Size(6, 14);
			this.ClientSize = new Size(424, 66);
			this.ControlBox = false;
			this.Controls.Add(this.mainBar);
			this.Controls.Add(this.labelItem);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "CalculateProcess";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterScreen;
			this.Text = "计算";
			this.TopMost = true;
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// 总步数。Setting it starts the bar again from 0.
		/// </summary>
		public int MainBarMax
		{
			set
			{
				mainBar.Minimum = 0;
				// A negative count is clamped to 0, leaving a bar that never moves.
				mainBar.Maximum = Math.Max(value, 0);
				mainBar.Value = 0;
				Application.DoEvents();
			}
		}

		/// <summary>
		/// 完成一步。Steps past the maximum leave the bar full.
		/// </summary>
		public void MainBarStepGo()
		{
			if (mainBar.Value < mainBar.Maximum)
				mainBar.Value++;
			// DoEvents also processes other queued messages, not just the repaint.
			Application.DoEvents();
		}
	}
}
