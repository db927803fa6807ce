/*
 * The constructor hides the controls that do not apply: both radio buttons for an import, and the
 * quantity box for a paste. Callers read the public check boxes directly, and the isBrother and
 * isChild properties, which are false unless OK was pressed.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex.Dialog.DlgChildOrBrother
{
	/// <summary>
	/// 粘贴/导入方式：for a paste the user chooses whether the rows go in as siblings (同级) or as
	/// children (下级) of the current row; for an import (isImport) only the two options are shown:
	/// keep the linked prices (CkbWithPrice) and keep the quantities (ckbAmount).
	/// isSelect tells that the dialog was closed with OK.
	/// </summary>
	public class dlgBrotherOrChild : Form
	{
		private RadioButton rbtnBrother;
		private RadioButton rbtnChild;
		public CheckBox CkbWithPrice;
		public CheckBox ckbAmount;
		private Button buttonOK;
		private Button buttonCancel;
		private System.ComponentModel.Container components = null;

		private bool _isSelect = false;

		/// <param name="isImport">true 导入（只选保留内容）；false 粘贴（选同级或下级）</param>
		public dlgBrotherOrChild(bool isImport)
		{
			InitializeComponent();
			if (isImport)
			{
				// With the radio buttons hidden, isBrother and isChild both stay false, because
				// each requires its button to be visible; an import caller relies on the check
				// boxes alone.
				rbtnBrother.Visible = false;
				rbtnChild.Visible = false;
				this.Text = "导入选项";
			}
			else
			{
				// A paste copies the quantities as they are, so the quantity option is not offered.
				ckbAmount.Visible = false;
			}
		}

		/// <summary>确定关闭</summary>
		public bool isSelect
		{
			get { return _isSelect; }
		}

		/// <summary>作为同级插入</summary>
		public bool isBrother
		{
			// The two radio buttons share one container, so they exclude each other and at most
			// one of isBrother and isChild is true.
			get { return _isSelect && rbtnBrother.Visible && rbtnBrother.Checked; }
		}

		/// <summary>作为下级插入</summary>
		public bool isChild
		{
			get { return _isSelect && rbtnChild.Visible && rbtnChild.Checked; }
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
			this.rbtnBrother = new RadioButton();
			this.rbtnChild = new RadioButton();
			this.CkbWithPrice = new CheckBox();
			this.ckbAmount = new CheckBox();
			this.buttonOK = new Button();
			this.buttonCancel = new Button();
			this.SuspendLayout();
			// 
			// rbtnBrother
			// 
			this.rbtnBrother.Checked = true;
			this.rbtnBrother.Location = new Point(16, 12);
			this.rbtnBrother.Name = "rbtnBrother";
			this.rbtnBrother.Size = new Size(120, 20);
			this.rbtnBrother.TabIndex = 0;
			this.rbtnBrother.TabStop = true;
			this.rbtnBrother.Text = "同级插入";
			// 
			// rbtnChild
			// 
			this.rbtnChild.Location = new Point(144, 12);
			this.rbtnChild.Name = "rbtnChild";
			this.rbtnChild.Size = new Size(120, 20);
			this.rbtnChild.TabIndex = 1;
			this.rbtnChild.Text = "下级插入";
			// 
			// CkbWithPrice
			// 
			this.CkbWithPrice.Checked = true;
			this.CkbWithPrice.CheckState = CheckState.Checked;
			this.CkbWithPrice.Location = new Point(16, 40);
			this.CkbWithPrice.Name = "CkbWithPrice";
			this.CkbWithPrice.Size = new Size(120, 20);
			this.CkbWithPrice.TabIndex = 2;
			this.CkbWithPrice.Text = "保留套价";
			// 
			// ckbAmount
			// 
			this.ckbAmount.Checked = true;
			this.ckbAmount.CheckState = CheckState.Checked;
			this.ckbAmount.Location = new Point(144, 40);
			this.ckbAmount.Name = "ckbAmount";
			this.ckbAmount.Size = new Size(120, 20);
			this.ckbAmount.TabIndex = 3;
			this.ckbAmount.Text = "保留工程量";
			// 
			// buttonOK
			// 
			this.buttonOK.FlatStyle = FlatStyle.System;
			this.buttonOK.Location = new Point(112, 72);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 4;
			this.buttonOK.Text = "确定";
			this.buttonOK.Click += new EventHandler(this.buttonOK_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = DialogResult.Cancel;
			this.buttonCancel.FlatStyle = FlatStyle.System;
			this.buttonCancel.Location = new Point(193, 72);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 5;
			this.buttonCancel.Text = "取消";
			// 
			// dlgBrotherOrChild
			// 
			this.AcceptButton = this.buttonOK;
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new Size(280, 104);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonOK);
			this.Controls.Add(this.ckbAmount);
			this.Controls.Add(this.CkbWithPrice);
			this.Controls.Add(this.rbtnChild);
			this.Controls.Add(this.rbtnBrother);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "dlgBrotherOrChild";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "粘贴方式";
			this.ResumeLayout(false);
		}
		#endregion

		private void buttonOK_Click(object sender, EventArgs e)
		{
			// The flag is set before Close so reading isSelect after ShowDialog reports OK; Cancel
			// or Esc leave it false.
			_isSelect = true;
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
