/*
 * A fixed-size dialog with a drop-down list of four choices for records that already exist. The
 * caller reads comboAction.SelectedIndex after OK, and the index stays 0 unless the user picks
 * another item.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex.Dialog.Special
{
	/// <summary>
	/// 导入选项：how a record that already exists is handled. comboAction.SelectedIndex is passed
	/// as the ImportOption of ImportExportFunction.ImportRecord, so the items follow its values:
	/// 0 skip, ImportAction.Replace (1) ask each time, ImportAction.New (2) import as new,
	/// ImportAction.Insert (3) replace without asking.
	/// </summary>
	public class ImportActionOption : Form
	{
		public ComboBox comboAction;
		private Label label1;
		private Button buttonOK;
		private Button buttonCancel;
		private System.ComponentModel.Container components = null;

		public ImportActionOption()
		{
			InitializeComponent();
			// Set after InitializeComponent because the items are added there; without it the
			// index would start at -1.
			comboAction.SelectedIndex = 0;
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
			this.label1 = new Label();
			this.comboAction = new ComboBox();
			this.buttonOK = new Button();
			this.buttonCancel = new Button();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new Point(12, 12);
			this.label1.Name = "label1";
			this.label1.Size = new Size(300, 20);
			this.label1.TabIndex = 0;
			this.label1.Text = "导入的记录已经存在时：";
			// 
			// comboAction
			// 
			this.comboAction.DropDownStyle = ComboBoxStyle.DropDownList;
			this.comboAction.Items.AddRange(new object[] {
				"跳过已存在的记录",
				"逐条询问",
				"作为新记录导入",
				"全部替换"});
			this.comboAction.Location = new Point(12, 36);
			this.comboAction.Name = "comboAction";
			this.comboAction.Size = new Size(300, 20);
			this.comboAction.TabIndex = 1;
			// 
			// buttonOK
			// 
			this.buttonOK.DialogResult = DialogResult.OK;
			this.buttonOK.FlatStyle = FlatStyle.System;
			this.buttonOK.Location = new Point(156, 72);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 2;
			this.buttonOK.Text = "确定";
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = DialogResult.Cancel;
			this.buttonCancel.FlatStyle = FlatStyle.System;
			this.buttonCancel.Location = new Point(237, 72);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 3;
			this.buttonCancel.Text = "取消";
			// 
			// ImportActionOption
			// 
			this.AcceptButton = this.buttonOK;
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new Size(324, 106);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonOK);
			this.Controls.Add(this.comboAction);
			this.Controls.Add(this.label1);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ImportActionOption";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "导入选项";
			this.ResumeLayout(false);
		}
		#endregion
	}
}
