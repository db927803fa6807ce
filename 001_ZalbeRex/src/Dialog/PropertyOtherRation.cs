/*
 * Shows a read-only list of other rating references, with one button that opens a download page in
 * the default browser and one that closes the form.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data.Odbc;

namespace ZalbeRex.Dialog
{
	/// <summary>
	/// PropertyOtherRation 的摘要说明。
	/// </summary>
	public class PropertyOtherRation : ZalbeRex.BaseForm
	{
		private System.Windows.Forms.Button BtnCancel;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.RichTextBox richTextBox1;
		private System.Windows.Forms.Button BtnOK;
	
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		public PropertyOtherRation()
		{
			//
			// Windows 窗体设计器支持所必需的
			//
			InitializeComponent();
		}

		/// <summary>
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器 
		/// 修改此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(PropertyOtherRation));
			this.BtnCancel = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.richTextBox1 = new System.Windows.Forms.RichTextBox();
			this.BtnOK = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// BtnCancel
			// 
			this.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.BtnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.BtnCancel.Location = new System.Drawing.Point(544, 336);
			this.BtnCancel.Name = "BtnCancel";
			this.BtnCancel.TabIndex = 15;
			this.BtnCancel.Text = "关闭窗体";
			this.BtnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 16);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(184, 16);
			this.label1.TabIndex = 16;
			this.label1.Text = "可供参考的其他定额列表：";
			// 
			// richTextBox1
			// 
			this.richTextBox1.Location = new System.Drawing.Point(24, 40);
			this.richTextBox1.Name = "richTextBox1";
			this.richTextBox1.ReadOnly = true;
			this.richTextBox1.Size = new System.Drawing.Size(592, 280);
			this.richTextBox1.TabIndex = 17;
			this.richTextBox1.Text = "";
			// 
			// BtnOK
			// 
			this.BtnOK.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.BtnOK.Location = new System.Drawing.Point(448, 336);
			this.BtnOK.Name = "BtnOK";
			this.BtnOK.TabIndex = 14;
			this.BtnOK.Text = "下载地址";
			this.BtnOK.Click += new System.EventHandler(this.m_GridHightNum_DoubleClick);
			// 
			// PropertyOtherRation
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(634, 376);
			this.Controls.Add(this.richTextBox1);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.BtnCancel);
			this.Controls.Add(this.BtnOK);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "PropertyOtherRation";
			this.ShowInTaskbar = false;
			this.Text = "定额列表";
			this.ResumeLayout(false);

		}
		#endregion
        
		/// <summary>
		/// Wired to BtnOK's Click. Process.Start hands a web address to the shell's default
		/// handler, and any launch failure is swallowed, so the dialog stays open without a
		/// message.
		/// </summary>
		private void m_GridHightNum_DoubleClick(object sender, System.EventArgs e)
		{
			try
			{
                System.Diagnostics.Process.Start("http://www.downloads.example/down_slqd.aspx");
			}
			catch(System.Exception )
			{
			}
		}		

        private void BtnCancel_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}
	}
}
