using System;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex.Dialog.Common
{
	/// <summary>
	/// 新增工料机（或补充定额）：asks for the code, name and unit of a new entry. The kind follows
	/// the GljType bits the callers pass: 1 人工, 2 材料, 4 机械, 8 砂石料, 32 补充定额. isCanAdd is true
	/// only after OK with a code that is not used yet in the project; _gljcode, _name and _unit
	/// then hold the entry.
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

		private PrjModule _module;
		private int _type;
		private bool _isCanAdd = false;

		public NewGljCode(PrjModule module, int type)
			: this(type)
		{
			_module = module;
			// The unit lists are the ones the grids of each kind offer.
			string units = "";
			switch (type)
			{
				case 1: this.Text = "新增人工"; units = "工日|工时|组班|组日|%|元|元/人年"; break;
				case 2: this.Text = "新增材料"; units = "元|%|根|吨|t|tkm|m³|条"; break;
				case 4: this.Text = "新增机械"; units = "台时|台班|组时|组班|元|%"; break;
				case 8: this.Text = "新增砂石料"; units = module.m_PrjProperty.MaterialUnit; break;
				case 32: this.Text = "新增补充定额"; labelCode.Text = "定额编号"; break;
				default: this.Text = "新增"; break;
			}
			AddUnits(units);
		}

		/// <summary>
		/// The form for a kind (the bits above); the caller names it and offers its units.
		/// </summary>
		protected NewGljCode(int type)
		{
			InitializeComponent();
			_type = type;
		}

		/// <summary>Offers the units of a "|"-separated list (none for null).</summary>
		protected void AddUnits(string units)
		{
			foreach (string unit in (units ?? "").Split('|'))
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

		/// <summary>确定且编号可用</summary>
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

		/// <summary>
		/// True when the code is already taken: supplementary rations are looked up among the
		/// project's supplementary rations, every other kind among all its labour, material and
		/// machine codes, since those share one code space.
		/// </summary>
		protected virtual bool CodeExists(string code)
		{
			string sql;
			if (_type == 32)
				sql = "select count(*) from dbo.AppendRation where AppendRationCode=@Code";
			else
				sql = "select count(*) from (select GljCode from dbo.PriceManual union all select GljCode from dbo.PriceMaterial union all select GljCode from dbo.PriceMachine) A where A.GljCode=@Code";
			object o = _module.ExecuteScalar(CommandType.Text, sql, new SqlParameter("@Code", code));
			return Convert.ToInt32(o) > 0;
		}

		private void buttonOK_Click(object sender, EventArgs e)
		{
			string code = txtCode.Text.Trim();
			if (code.Length == 0)
			{
				MessageBox.Show("请输入" + labelCode.Text + "！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
				txtCode.Focus();
				return;
			}
			if (txtName.Text.Trim().Length == 0)
			{
				MessageBox.Show("请输入名称！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
				txtName.Focus();
				return;
			}
			if (CodeExists(code))
			{
				MessageBox.Show("【" + code + "】已经存在，请重新输入！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				txtCode.Focus();
				txtCode.SelectAll();
				return;
			}
			_isCanAdd = true;
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
