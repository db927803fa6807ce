/*
 * Loads the project's user rows when the form first shows and lists each user as owner or plain
 * access. The remove button is enabled only for a matching owner or for the user named admin. A
 * removal deletes the selected user's row, except owner rows, and then reloads, which also
 * refreshes the user count read through _Usednumber.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;
using VbLibrary.DataLayer;

namespace ZalbeRex.Dialog.ChangeMachine
{
	/// <summary>
	/// 管理员功能 — 项目访问权限：lists the users who may open this project (its ItemUser rows) and
	/// lets the project's owner (the row whose Ability is Int32.MaxValue) or the user admin take
	/// the access of another user away. _Usednumber is the number of users with access; it starts
	/// as the count the caller kept from the last time.
	/// </summary>
	public class dlgAdmin : Form
	{
		private Label label1;
		private ListView listUsers;
		private ColumnHeader columnUser;
		private ColumnHeader columnRight;
		private Button buttonRemove;
		private Button buttonClose;
		private System.ComponentModel.Container components = null;

		private SqlConnection _conn;
		/// <summary>
		/// Holds the constructor value until LoadUsers runs, then the row count of the latest load,
		/// so reading _Usednumber after the dialog closes gives the count after any removals.
		/// </summary>
		private int _usedNumber;

		public dlgAdmin(int usedNumber, SqlConnection conn)
		{
			InitializeComponent();
			_usedNumber = usedNumber;
			_conn = conn;
			// Users are fetched only when the form is shown, so _conn must still be usable at that
			// point.
			this.Load += new EventHandler(dlgAdmin_Load);
		}

		/// <summary>有权访问本项目的用户数</summary>
		public int _Usednumber
		{
			get { return _usedNumber; }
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
			this.listUsers = new ListView();
			this.columnUser = new ColumnHeader();
			this.columnRight = new ColumnHeader();
			this.buttonRemove = new Button();
			this.buttonClose = new Button();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new Point(8, 8);
			this.label1.Name = "label1";
			this.label1.Size = new Size(360, 18);
			this.label1.TabIndex = 0;
			this.label1.Text = "可以访问本项目的用户：";
			// 
			// listUsers
			// 
			this.listUsers.Columns.AddRange(new ColumnHeader[] { this.columnUser, this.columnRight });
			this.listUsers.FullRowSelect = true;
			this.listUsers.HideSelection = false;
			this.listUsers.Location = new Point(8, 28);
			this.listUsers.MultiSelect = false;
			this.listUsers.Name = "listUsers";
			this.listUsers.Size = new Size(360, 220);
			this.listUsers.TabIndex = 1;
			this.listUsers.View = View.Details;
			// 
			// columnUser
			// 
			this.columnUser.Text = "用户";
			this.columnUser.Width = 200;
			// 
			// columnRight
			// 
			this.columnRight.Text = "权限";
			this.columnRight.Width = 140;
			// 
			// buttonRemove
			// 
			this.buttonRemove.FlatStyle = FlatStyle.System;
			this.buttonRemove.Location = new Point(8, 256);
			this.buttonRemove.Name = "buttonRemove";
			this.buttonRemove.Size = new Size(100, 23);
			this.buttonRemove.TabIndex = 2;
			this.buttonRemove.Text = "取消访问权限";
			this.buttonRemove.Click += new EventHandler(this.buttonRemove_Click);
			// 
			// buttonClose
			// 
			this.buttonClose.DialogResult = DialogResult.OK;
			this.buttonClose.FlatStyle = FlatStyle.System;
			this.buttonClose.Location = new Point(293, 256);
			this.buttonClose.Name = "buttonClose";
			this.buttonClose.TabIndex = 3;
			this.buttonClose.Text = "关闭";
			// 
			// dlgAdmin
			// 
			this.AcceptButton = this.buttonClose;
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.buttonClose;
			this.ClientSize = new Size(376, 288);
			this.Controls.Add(this.buttonClose);
			this.Controls.Add(this.buttonRemove);
			this.Controls.Add(this.listUsers);
			this.Controls.Add(this.label1);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "dlgAdmin";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "项目访问权限";
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Null and DBNull both count as not owner, and any other value is converted to Int32; for
		/// example, Ability 0 gives "访问" and Int32.MaxValue gives "所有者".
		/// </summary>
		private static bool IsOwner(object ability)
		{
			return ability != null && ability != DBNull.Value && Convert.ToInt32(ability) == int.MaxValue;
		}

		private void LoadUsers()
		{
			DataTable dt = SqlHelper.ExecuteDataset(_conn, CommandType.Text,
				"select UserName, Ability from dbo.ItemUser order by UserName").Tables[0];
			// Clearing first keeps a reload after a removal from listing users twice.
			listUsers.Items.Clear();
			bool canManage = false;
			string me = FoundationConnstr.UserName;
			foreach (DataRow row in dt.Rows)
			{
				string user = Convert.ToString(row["UserName"]);
				ListViewItem item = new ListViewItem(user);
				item.SubItems.Add(IsOwner(row["Ability"]) ? "所有者" : "访问");
				// The owner flag is kept as a boxed bool that buttonRemove_Click casts back to
				// refuse removing an owner.
				item.Tag = IsOwner(row["Ability"]);
				listUsers.Items.Add(item);
				// The name match ignores case, so "Zhang" as the current user matches an owner row
				// "ZHANG".
				if (IsOwner(row["Ability"]) && string.Equals(user, me, StringComparison.OrdinalIgnoreCase))
					canManage = true;
			}
			// The user admin, in any case, may manage users even without an owner row.
			if (string.Equals(me, "admin", StringComparison.OrdinalIgnoreCase))
				canManage = true;
			buttonRemove.Enabled = canManage;
			// The count includes owner rows; an empty table gives 0.
			_usedNumber = dt.Rows.Count;
		}

		private void dlgAdmin_Load(object sender, EventArgs e)
		{
			LoadUsers();
		}

		private void buttonRemove_Click(object sender, EventArgs e)
		{
			// MultiSelect is off, so at most one item is selected, and with none the click does
			// nothing.
			if (listUsers.SelectedItems.Count == 0)
				return;
			ListViewItem item = listUsers.SelectedItems[0];
			// The owner keeps the project.
			if ((bool)item.Tag)
			{
				MessageBox.Show("不能取消项目所有者的访问权限！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			if (MessageBox.Show("是否取消用户【" + item.Text + "】访问本项目的权限？", "询问", MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
				return;
			// The Ability<>@Owner test keeps owner rows out of the delete in SQL as well; a row
			// whose Ability is NULL also fails this test and stays.
			SqlHelper.ExecuteNonQuery(_conn, CommandType.Text,
				"delete from dbo.ItemUser where UserName=@UserName and Ability<>@Owner",
				new SqlParameter("@UserName", item.Text),
				new SqlParameter("@Owner", int.MaxValue));
			// Reloading refreshes the list, the button state and the count together.
			LoadUsers();
		}
	}
}
