/*
 * A modal dialog of check boxes, all checked by default, that lets the user pick which labour
 * tables to import. The check boxes are public, so the caller reads their Checked values after
 * ShowDialog returns OK. OK sets that result, while Cancel and Escape close the dialog with
 * Cancel.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace ZalbeRex.Dialog.ManualConst
{
	/// <summary>
	/// ImportPre 的摘要说明。
	/// </summary>
	public class ImportPre : System.Windows.Forms.Form
	{
		public System.Windows.Forms.CheckBox CheckManual;
		public System.Windows.Forms.CheckBox CheckManualBase;
		public System.Windows.Forms.CheckBox CheckManualCal;
		public System.Windows.Forms.CheckBox CheckManualArea;
		public System.Windows.Forms.CheckBox CheckManualAuxiliary;
		private System.Windows.Forms.Button buttonOk;
		private System.Windows.Forms.Button buttonCancel;
		public System.Windows.Forms.CheckBox CheckManualAppend;
		public System.Windows.Forms.CheckBox CheckManualOther;
		public CheckBox CheckTemplate;
		/// <summary>
		/// Holds all eight check boxes under one caption.
		/// </summary>
		private GroupBox groupBox1;
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public ImportPre()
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
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			this.CheckManual = new System.Windows.Forms.CheckBox();
			this.CheckManualBase = new System.Windows.Forms.CheckBox();
			this.CheckManualAuxiliary = new System.Windows.Forms.CheckBox();
			this.CheckManualArea = new System.Windows.Forms.CheckBox();
			this.CheckManualCal = new System.Windows.Forms.CheckBox();
			this.buttonOk = new System.Windows.Forms.Button();
			this.buttonCancel = new System.Windows.Forms.Button();
			this.CheckManualAppend = new System.Windows.Forms.CheckBox();
			this.CheckManualOther = new System.Windows.Forms.CheckBox();
			this.CheckTemplate = new System.Windows.Forms.CheckBox();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.groupBox1.SuspendLayout();
			this.SuspendLayout();
			// 
			// CheckManual
			// 
			this.CheckManual.Checked = true;
			this.CheckManual.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CheckManual.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.CheckManual.Location = new System.Drawing.Point(16, 24);
			this.CheckManual.Name = "CheckManual";
			this.CheckManual.TabIndex = 0;
			this.CheckManual.Text = "人工主表数据";
			// 
			// CheckManualBase
			// 
			this.CheckManualBase.Checked = true;
			this.CheckManualBase.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CheckManualBase.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.CheckManualBase.Location = new System.Drawing.Point(16, 64);
			this.CheckManualBase.Name = "CheckManualBase";
			this.CheckManualBase.TabIndex = 1;
			this.CheckManualBase.Text = "基本工资标准";
			// 
			// CheckManualAuxiliary
			// 
			this.CheckManualAuxiliary.Checked = true;
			this.CheckManualAuxiliary.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CheckManualAuxiliary.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.CheckManualAuxiliary.Location = new System.Drawing.Point(16, 104);
			this.CheckManualAuxiliary.Name = "CheckManualAuxiliary";
			this.CheckManualAuxiliary.TabIndex = 2;
			this.CheckManualAuxiliary.Text = "辅助工资标准";
			// 
			// CheckManualArea
			// 
			this.CheckManualArea.Checked = true;
			this.CheckManualArea.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CheckManualArea.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.CheckManualArea.Location = new System.Drawing.Point(176, 64);
			this.CheckManualArea.Name = "CheckManualArea";
			this.CheckManualArea.TabIndex = 3;
			this.CheckManualArea.Text = "地区工资系数";
			// 
			// CheckManualCal
			// 
			this.CheckManualCal.Checked = true;
			this.CheckManualCal.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CheckManualCal.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.CheckManualCal.Location = new System.Drawing.Point(176, 24);
			this.CheckManualCal.Name = "CheckManualCal";
			this.CheckManualCal.TabIndex = 4;
			this.CheckManualCal.Text = "人工明细数据";
			// 
			// buttonOk
			// 
			this.buttonOk.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonOk.Location = new System.Drawing.Point(120, 208);
			this.buttonOk.Name = "buttonOk";
			this.buttonOk.TabIndex = 5;
			this.buttonOk.Text = "确 定";
			this.buttonOk.Click += new System.EventHandler(this.buttonOk_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonCancel.Location = new System.Drawing.Point(224, 208);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 6;
			this.buttonCancel.Text = "取 消";
			this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
			// 
			// CheckManualAppend
			// 
			this.CheckManualAppend.Checked = true;
			this.CheckManualAppend.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CheckManualAppend.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.CheckManualAppend.Location = new System.Drawing.Point(176, 104);
			this.CheckManualAppend.Name = "CheckManualAppend";
			this.CheckManualAppend.TabIndex = 7;
			this.CheckManualAppend.Text = "工资附加费";
			// 
			// CheckManualOther
			// 
			this.CheckManualOther.Checked = true;
			this.CheckManualOther.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CheckManualOther.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.CheckManualOther.Location = new System.Drawing.Point(16, 144);
			this.CheckManualOther.Name = "CheckManualOther";
			this.CheckManualOther.TabIndex = 8;
			this.CheckManualOther.Text = "其他工资";
			// 
			// CheckTemplate
			// 
			this.CheckTemplate.Checked = true;
			this.CheckTemplate.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CheckTemplate.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.CheckTemplate.Location = new System.Drawing.Point(176, 144);
			this.CheckTemplate.Name = "CheckTemplate";
			this.CheckTemplate.TabIndex = 9;
			this.CheckTemplate.Text = "工资计算模版";
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.CheckManualCal);
			this.groupBox1.Controls.Add(this.CheckManualAppend);
			this.groupBox1.Controls.Add(this.CheckManual);
			this.groupBox1.Controls.Add(this.CheckManualOther);
			this.groupBox1.Controls.Add(this.CheckManualArea);
			this.groupBox1.Controls.Add(this.CheckManualAuxiliary);
			this.groupBox1.Controls.Add(this.CheckManualBase);
			this.groupBox1.Controls.Add(this.CheckTemplate);
			this.groupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox1.Location = new System.Drawing.Point(8, 16);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(288, 176);
			this.groupBox1.TabIndex = 10;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "请选择需要导入的内容";
			// 
			// ImportPre
			// 
			this.AcceptButton = this.buttonOk;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new System.Drawing.Size(330, 240);
			this.Controls.Add(this.groupBox1);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonOk);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Name = "ImportPre";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "请选择需要导入的数据";
			this.groupBox1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private void buttonCancel_Click(object sender, System.EventArgs e)
		{
			// The button's DialogResult is Cancel, so closing here returns Cancel to the caller.
			this.Close();
		}

		private void buttonOk_Click(object sender, System.EventArgs e)
		{
			// Set before Close so ShowDialog returns OK and the caller knows to read the check
			// boxes.
			this.DialogResult=DialogResult.OK;
			this.Close();
		}
	}
}
