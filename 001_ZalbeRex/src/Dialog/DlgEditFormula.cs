using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex.Dialog
{
	/// <summary>
	/// 材料预算价格计算公式：edits the project's MaterialCalFormula. The text is a comma-separated
	/// list: the first entry is the expression of the budget price, each further entry
	/// "项目=表达式" the expression of one calculated item; the expressions are evaluated by SQL
	/// against PriceMaterial, whose item columns are named after the items. Double-clicking an item
	/// puts "[项目]" at the cursor. Formula is read back after OK.
	/// </summary>
	public class DlgEditFormula : Form
	{
		private Label labelItems;
		private ListBox listItems;
		private Label labelFormula;
		private TextBox txtFormula;
		private Button buttonOK;
		private Button buttonCancel;
		private System.ComponentModel.Container components = null;

		private PrjModule _module;

		public DlgEditFormula()
		{
			InitializeComponent();
		}

		/// <summary>
		/// The module the item list is read from.
		/// </summary>
		public PrjModule TheMudule
		{
			get { return _module; }
			set
			{
				_module = value;
				LoadItems();
			}
		}

		/// <summary>计算公式</summary>
		public string Formula
		{
			get { return txtFormula.Text.Trim(); }
			set { txtFormula.Text = value ?? ""; }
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
			this.labelItems = new Label();
			this.listItems = new ListBox();
			this.labelFormula = new Label();
			this.txtFormula = new TextBox();
			this.buttonOK = new Button();
			this.buttonCancel = new Button();
			this.SuspendLayout();
			// 
			// labelItems
			// 
			this.labelItems.Location = new Point(8, 8);
			this.labelItems.Name = "labelItems";
			this.labelItems.Size = new Size(140, 18);
			this.labelItems.TabIndex = 0;
			this.labelItems.Text = "计算项目（双击插入）";
			// 
			// listItems
			// 
			this.listItems.ItemHeight = 12;
			this.listItems.Location = new Point(8, 28);
			this.listItems.Name = "listItems";
			this.listItems.Size = new Size(140, 184);
			this.listItems.TabIndex = 1;
			this.listItems.DoubleClick += new EventHandler(this.listItems_DoubleClick);
			// 
			// labelFormula
			// 
			this.labelFormula.Location = new Point(156, 8);
			this.labelFormula.Name = "labelFormula";
			this.labelFormula.Size = new Size(300, 18);
			this.labelFormula.TabIndex = 2;
			this.labelFormula.Text = "计算公式";
			// 
			// txtFormula
			// 
			this.txtFormula.Location = new Point(156, 28);
			this.txtFormula.Multiline = true;
			this.txtFormula.Name = "txtFormula";
			this.txtFormula.ScrollBars = ScrollBars.Vertical;
			this.txtFormula.Size = new Size(320, 184);
			this.txtFormula.TabIndex = 3;
			this.txtFormula.Text = "";
			// 
			// buttonOK
			// 
			this.buttonOK.DialogResult = DialogResult.OK;
			this.buttonOK.FlatStyle = FlatStyle.System;
			this.buttonOK.Location = new Point(320, 222);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 4;
			this.buttonOK.Text = "确定";
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = DialogResult.Cancel;
			this.buttonCancel.FlatStyle = FlatStyle.System;
			this.buttonCancel.Location = new Point(401, 222);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 5;
			this.buttonCancel.Text = "取消";
			// 
			// DlgEditFormula
			// 
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new Size(484, 254);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonOK);
			this.Controls.Add(this.txtFormula);
			this.Controls.Add(this.labelFormula);
			this.Controls.Add(this.listItems);
			this.Controls.Add(this.labelItems);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DlgEditFormula";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "材料预算价格计算公式";
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// The items are the project's material calculation items in their order, and 运杂费,
		/// which the formula may always name.
		/// </summary>
		private void LoadItems()
		{
			listItems.Items.Clear();
			if (_module == null)
				return;
			DataTable dt = _module.ExecuteDataset(CommandType.Text,
				"select ItemName from PriceMaterialCalFormula order by SmallOrder").Tables[0];
			foreach (DataRow row in dt.Rows)
				listItems.Items.Add(row[0].ToString().Trim());
			if (!listItems.Items.Contains("运杂费"))
				listItems.Items.Add("运杂费");
		}

		private void listItems_DoubleClick(object sender, EventArgs e)
		{
			if (listItems.SelectedItem == null)
				return;
			string text = "[" + listItems.SelectedItem.ToString() + "]";
			int pos = txtFormula.SelectionStart;
			txtFormula.Text = txtFormula.Text.Remove(pos, txtFormula.SelectionLength).Insert(pos, text);
			txtFormula.SelectionStart = pos + text.Length;
			txtFormula.Focus();
		}
	}
}
