/*
 * On Load, the dialog opens the project list for the current user and adds each project that
 * passes both filters to the list box. At the same index it adds that project's database name to
 * _dbNames. OK, or a double-click, maps the selected index back through _dbNames into ImportDb and
 * closes with OK; with no selection nothing happens.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex.Dialog.Special
{
	/// <summary>
	/// 选择其他项目：lists the user's other projects and returns the database of the chosen one in
	/// ImportDb. The current project is left out; with sameRationSort only projects of the given
	/// ration sort are offered (项目比选 needs them to match, importing from another project does
	/// not).
	/// </summary>
	public class OtemItemDlg : Form
	{
		protected Label label1;
		private ListBox listItems;
		private Button buttonOK;
		private Button buttonCancel;
		private System.ComponentModel.Container components = null;

		private string _currentDb;
		private int _rationSort;
		private bool _sameRationSort;
		private string _importDb = null;
		private VbLibrary.DataLayer.ItemsList _itemList = new VbLibrary.DataLayer.ItemsList();
		/// <summary>
		/// One database name per list-box item, in the same order, so the list box's selected index
		/// finds the database directly.
		/// </summary>
		private System.Collections.Specialized.StringCollection _dbNames = new System.Collections.Specialized.StringCollection();

		/// <param name="currentDb">本项目的数据库，不在列表中</param>
		/// <param name="rationSort">本项目的定额类别</param>
		/// <param name="sameRationSort">是否只列出同一定额类别的项目</param>
		public OtemItemDlg(string currentDb, int rationSort, bool sameRationSort)
		{
			InitializeComponent();
			_currentDb = currentDb ?? "";
			_rationSort = rationSort;
			_sameRationSort = sameRationSort;
			this.Load += new EventHandler(OtemItemDlg_Load);
			this.listItems.DoubleClick += new EventHandler(listItems_DoubleClick);
		}

		/// <summary>
		/// 所选项目的数据库名称；null until OK is pressed with a project selected.
		/// </summary>
		public string ImportDb
		{
			get { return _importDb; }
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
			this.label1.Text = "请选择项目：";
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
			// OtemItemDlg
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
			this.Name = "OtemItemDlg";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "选择项目";
			this.ResumeLayout(false);
		}
		#endregion

		private void OtemItemDlg_Load(object sender, EventArgs e)
		{
			_itemList.Open(VbLibrary.DataLayer.FoundationConnstr.UserName);
			// ItemNameList and DBNameList are parallel lists, read with the same index.
			for (int i = 0; i < _itemList.ItemNameList.Count; i++)
			{
				string dbName = _itemList.DBNameList[i];
				// The comparison ignores case, so a database name differing from currentDb only in
				// letter case is still left out.
				if (string.Equals(dbName, _currentDb, StringComparison.OrdinalIgnoreCase))
					continue;
				string itemName = _itemList.ItemNameList[i];
				// Because && short-circuits, the ration sort is looked up, by item name, only when
				// the same-sort filter is on.
				if (_sameRationSort && _itemList.get_RationSort(itemName) != _rationSort)
					continue;
				// The item name and its database name are added together so that list index i and
				// _dbNames[i] always stay paired.
				listItems.Items.Add(itemName);
				_dbNames.Add(dbName);
			}
		}

		private void buttonOK_Click(object sender, EventArgs e)
		{
			// Nothing selected keeps the dialog open.
			if (listItems.SelectedIndex < 0)
				return;
			_importDb = _dbNames[listItems.SelectedIndex];
			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		private void listItems_DoubleClick(object sender, EventArgs e)
		{
			// Goes through the same check as OK, so a double-click does nothing while no item is
			// selected.
			buttonOK_Click(sender, e);
		}
	}
}
