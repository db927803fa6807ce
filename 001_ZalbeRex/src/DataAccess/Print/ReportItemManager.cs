using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex.DataAccess.Print
{
	/// <summary>
	/// 引用报表：picks another project whose report order and print marks are copied into this
	/// one. DBName is the database of the chosen project once the dialog closes with OK.
	/// </summary>
	public class ReportItemManager : Form
	{
		private Label label1;
		private ListBox listItems;
		private Button buttonOK;
		private Button buttonCancel;
		private System.ComponentModel.Container components = null;

		private string _dbName = null;
		private VbLibrary.DataLayer.ItemsList _itemList = new VbLibrary.DataLayer.ItemsList();
		private System.Collections.Specialized.StringCollection _dbNames = new System.Collections.Specialized.StringCollection();

		public ReportItemManager()
		{
			InitializeComponent();
			this.Load += new EventHandler(ReportItemManager_Load);
			this.listItems.DoubleClick += new EventHandler(listItems_DoubleClick);
		}

		/// <summary>
		/// 被引用项目的数据库名称
		/// </summary>
		public string DBName
		{
			get { return _dbName; }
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
			this.listItems = new ListBox();
			this.buttonOK = new Button();
			this.buttonCancel = new Button();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new Point(8, 8);
			this.label1.Name = "label1";
			this.label1.Size = new Size(400, 18);
			this.label1.TabIndex = 0;
			this.label1.Text = "引用以下项目的报表顺序：";
			// 
			// listItems
			// 
			this.listItems.ItemHeight = 12;
			this.listItems.Location = new Point(8, 28);
			this.listItems.Name = "listItems";
			this.listItems.Size = new Size(400, 232);
			this.listItems.TabIndex = 1;
			// 
			// buttonOK
			// 
			this.buttonOK.FlatStyle = FlatStyle.System;
			this.buttonOK.Location = new Point(252, 268);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 2;
			this.buttonOK.Text = "确定";
			this.buttonOK.Click += new EventHandler(this.buttonOK_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = DialogResult.Cancel;
			this.buttonCancel.FlatStyle = FlatStyle.System;
			this.buttonCancel.Location = new Point(333, 268);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 3;
			this.buttonCancel.Text = "取消";
			// 
			// ReportItemManager
			// 
			this.AcceptButton = this.buttonOK;
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new Size(416, 300);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonOK);
			this.Controls.Add(this.listItems);
			this.Controls.Add(this.label1);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ReportItemManager";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "引用报表";
			this.ResumeLayout(false);
		}
		#endregion

		private void ReportItemManager_Load(object sender, EventArgs e)
		{
			_itemList.Open(VbLibrary.DataLayer.FoundationConnstr.UserName);
			for (int i = 0; i < _itemList.ItemNameList.Count; i++)
			{
				listItems.Items.Add(_itemList.ItemNameList[i]);
				_dbNames.Add(_itemList.DBNameList[i]);
			}
		}

		private void buttonOK_Click(object sender, EventArgs e)
		{
			if (listItems.SelectedIndex < 0)
				return;
			_dbName = _dbNames[listItems.SelectedIndex];
			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		private void listItems_DoubleClick(object sender, EventArgs e)
		{
			buttonOK_Click(sender, e);
		}
	}
}
