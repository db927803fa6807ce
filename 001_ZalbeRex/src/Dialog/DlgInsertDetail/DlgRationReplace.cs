/*
 * Designer-built modal dialog: the label docks at the top, the button panel at the bottom and the
 * grid fills the rest. The caller fills the public grid and reads the public checkbox, and each
 * button closes the form through its DialogResult.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// 定额替换：lists the resources of the inserted rations that do not belong to the project's
	/// ration book, in m_GridMain (loaded by the caller with PrjRationReplace), so that a
	/// replacement can be chosen for each. checkBoxSave asks to keep the chosen replacements in the
	/// foundation database for next time. The caller applies the replacements after OK.
	/// </summary>
	public class DlgRationReplace : Form
	{
		public BaseGrid m_GridMain;
		private Label labelMessage;
		private Panel panelBottom;
		/// <summary>
		/// Starts checked, so replacements are kept unless the user clears it.
		/// </summary>
		public CheckBox checkBoxSave;
		private Button buttonOK;
		private Button buttonCancel;
		private System.ComponentModel.Container components = null;

		public DlgRationReplace()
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
		/// <summary>
		/// m_GridMain is added first so it docks last and fills only the space the label and panel
		/// leave.
		/// </summary>
		private void InitializeComponent()
		{
			this.labelMessage = new Label();
			this.m_GridMain = new ZalbeRex.BaseGrid();
			this.panelBottom = new Panel();
			this.checkBoxSave = new CheckBox();
			this.buttonOK = new Button();
			this.buttonCancel = new Button();
			((System.ComponentModel.ISupportInitialize)(this.m_GridMain)).BeginInit();
			this.panelBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// labelMessage
			// 
			this.labelMessage.Dock = DockStyle.Top;
			this.labelMessage.Name = "labelMessage";
			this.labelMessage.Size = new Size(720, 24);
			this.labelMessage.TabIndex = 0;
			this.labelMessage.Text = "以下人材机不属于本项目的定额，请选择替换的人材机：";
			// 
			// m_GridMain
			// 
			this.m_GridMain.Dock = DockStyle.Fill;
			this.m_GridMain.ExtendLastCol = true;
			this.m_GridMain.GridCaption = "";
			this.m_GridMain.GridName = "GRIDSTATUS_RationReplace";
			this.m_GridMain.Name = "m_GridMain";
			this.m_GridMain.ParentGrid = null;
			this.m_GridMain.PrimaryKeyName = "";
			this.m_GridMain.Rows.DefaultSize = 18;
			this.m_GridMain.Size = new Size(720, 340);
			this.m_GridMain.TabIndex = 1;
			// 
			// panelBottom
			// 
			this.panelBottom.Controls.Add(this.checkBoxSave);
			this.panelBottom.Controls.Add(this.buttonOK);
			this.panelBottom.Controls.Add(this.buttonCancel);
			this.panelBottom.Dock = DockStyle.Bottom;
			this.panelBottom.Name = "panelBottom";
			this.panelBottom.Size = new Size(720, 36);
			this.panelBottom.TabIndex = 2;
			// 
			// checkBoxSave
			// 
			this.checkBoxSave.Checked = true;
			this.checkBoxSave.CheckState = CheckState.Checked;
			this.checkBoxSave.Location = new Point(8, 8);
			this.checkBoxSave.Name = "checkBoxSave";
			this.checkBoxSave.Size = new Size(240, 20);
			this.checkBoxSave.TabIndex = 0;
			this.checkBoxSave.Text = "保存替换关系，以后自动替换";
			// 
			// buttonOK
			// 
			this.buttonOK.DialogResult = DialogResult.OK;
			this.buttonOK.FlatStyle = FlatStyle.System;
			this.buttonOK.Location = new Point(552, 7);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 1;
			this.buttonOK.Text = "确定";
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = DialogResult.Cancel;
			this.buttonCancel.FlatStyle = FlatStyle.System;
			this.buttonCancel.Location = new Point(633, 7);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 2;
			this.buttonCancel.Text = "取消";
			// 
			// DlgRationReplace
			// 
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new Size(720, 400);
			this.Controls.Add(this.m_GridMain);
			this.Controls.Add(this.labelMessage);
			this.Controls.Add(this.panelBottom);
			this.MinimizeBox = false;
			this.Name = "DlgRationReplace";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "定额替换";
			((System.ComponentModel.ISupportInitialize)(this.m_GridMain)).EndInit();
			this.panelBottom.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
