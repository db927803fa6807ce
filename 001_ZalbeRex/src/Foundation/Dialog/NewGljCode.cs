using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex.Foundation.Dialog
{
	/// <summary>
	/// 新增工料机(定额库)：asks for the code, name and unit of a new base entry of the selected
	/// ration book. The kind follows the bits the callers pass: 1 人工, 2 材料, 4 机械, 16 配合比, 64 其他项.
	/// isCanAdd is true only after OK with a code and a name; _gljcode, _name and _unit then hold
	/// the entry. A code already in the ration book is refused by the insert procedure.
	/// </summary>
	public class NewGljCode : Form
	{
		private Label labelCode;
		private Label labelName;
		private Label labelUnit;
		private TextBox txtCode;
		private TextBox txtName;
		private ComboBox cmbUnit;
		private Button buttonOK;
		private Button buttonCancel;
		private System.ComponentModel.Container components = null;

		private PrjModuleFoundation _module;
		private int _type;
		private bool _isCanAdd = false;

		public NewGljCode(PrjModuleFoundation module, int type)
		{
			InitializeComponent();
			_module = module;
			_type = type;
			string units = "";
			switch (type)
			{
				case 1: this.Text = "新增人工"; units = "工日|工时|组班|组日|%|元|元/人年"; break;
				case 2: this.Text = "新增材料"; units = "元|%|根|吨|t|kg|m|m\uE001|m\uE000|个|套|条"; break;
				case 4: this.Text = "新增机械"; units = "台时|台班|组时|组班|元|%"; break;
				case 16: this.Text = "新增配合比"; units = "m\uE000|m\uE001|t"; break;
				case 64: this.Text = "新增其他项"; units = "元|%"; break;
				default: this.Text = "新增"; break;
			}
			foreach (string unit in units.Split('|'))
				if (unit.Length > 0)
					cmbUnit.Items.Add(unit);
		}

		public object _gljcode
		{
			get { return txtCode.Text.Trim(); }
		}

		public object _name
		{
			get { return txtName.Text.Trim(); }
		}

		public object _unit
		{
			get { return cmbUnit.Text.Trim(); }
		}

		/// <summary>确定且填写了代号和名称</summary>
		public bool isCanAdd
		{
			get { return _isCanAdd; }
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
			this.labelCode = new Label();
			this.labelName = new Label();
			this.labelUnit = new Label();
			this.txtCode = new TextBox();
			this.txtName = new TextBox();
			this.cmbUnit = new ComboBox();
			this.buttonOK = new Button();
			this.buttonCancel = new Button();
			this.SuspendLayout();
			// 
			// labelCode
			// 
			this.labelCode.Location = new Point(12, 15);
			this.labelCode.Name = "labelCode";
			this.labelCode.Size = new Size(64, 18);
			this.labelCode.TabIndex = 0;
			this.labelCode.Text = "代号";
			// 
			// txtCode
			// 
			this.txtCode.Location = new Point(80, 12);
			this.txtCode.Name = "txtCode";
			this.txtCode.Size = new Size(220, 21);
			this.txtCode.TabIndex = 1;
			this.txtCode.Text = "";
			// 
			// labelName
			// 
			this.labelName.Location = new Point(12, 43);
			this.labelName.Name = "labelName";
			this.labelName.Size = new Size(64, 18);
			this.labelName.TabIndex = 2;
			this.labelName.Text = "名称";
			// 
			// txtName
			// 
			this.txtName.Location = new Point(80, 40);
			this.txtName.Name = "txtName";
			this.txtName.Size = new Size(220, 21);
			this.txtName.TabIndex = 3;
			this.txtName.Text = "";
			// 
			// labelUnit
			// 
			this.labelUnit.Location = new Point(12, 71);
			this.labelUnit.Name = "labelUnit";
			this.labelUnit.Size = new Size(64, 18);
			this.labelUnit.TabIndex = 4;
			this.labelUnit.Text = "单位";
			// 
			// cmbUnit
			// 
			this.cmbUnit.Location = new Point(80, 68);
			this.cmbUnit.Name = "cmbUnit";
			this.cmbUnit.Size = new Size(220, 20);
			this.cmbUnit.TabIndex = 5;
			// 
			// buttonOK
			// 
			this.buttonOK.FlatStyle = FlatStyle.System;
			this.buttonOK.Location = new Point(144, 100);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 6;
			this.buttonOK.Text = "确定";
			this.buttonOK.Click += new EventHandler(this.buttonOK_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = DialogResult.Cancel;
			this.buttonCancel.FlatStyle = FlatStyle.System;
			this.buttonCancel.Location = new Point(225, 100);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 7;
			this.buttonCancel.Text = "取消";
			// 
			// NewGljCode
			// 
			this.AcceptButton = this.buttonOK;
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new Size(312, 134);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonOK);
			this.Controls.Add(this.cmbUnit);
			this.Controls.Add(this.labelUnit);
			this.Controls.Add(this.txtName);
			this.Controls.Add(this.labelName);
			this.Controls.Add(this.txtCode);
			this.Controls.Add(this.labelCode);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "NewGljCode";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.ResumeLayout(false);
		}
		#endregion

		private void buttonOK_Click(object sender, EventArgs e)
		{
			if (txtCode.Text.Trim().Length == 0)
			{
				MessageBox.Show("请输入代号！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
				txtCode.Focus();
				return;
			}
			if (txtName.Text.Trim().Length == 0)
			{
				MessageBox.Show("请输入名称！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
				txtName.Focus();
				return;
			}
			_isCanAdd = true;
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
