/*
 * Gathers the PriceMaterialCalFormula item names and the three extra items, without repeats, and
 * puts the saved ones first. The user ticks items and moves them up or down. Save joins the ticked
 * names in list order into strSetup and closes with OK. sql and strSetup must be set before
 * loadData, which queries through sql and reads strSetup.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;
using VbLibrary.DataLayer;

namespace ZalbeRex.DataAccess.PrjReport.ReportClass
{
	/// <summary>
	/// 主要材料预算价格表的列设置：chooses and orders the columns the report inserts between the unit
	/// and the price — the project's material calculation items (PriceMaterialCalFormula, each a
	/// PriceMaterial column), 运杂费, and the two extra columns 单位毛重 and 每吨运费. The caller sets
	/// sql and strSetup (the saved list), calls loadData and ShowDialog and reads strSetup back: the
	/// checked items in list order, joined by commas. Cancel leaves strSetup as it came in.
	/// </summary>
	public class MaterialSetUp : Form
	{
		private Label Label1;
		private CheckedListBox chkLst;
		private Button ButtonUp;
		private Button ButtonDown;
		private Button btnConfig;
		private Button btnCancel;
		private System.ComponentModel.Container components = null;

		public SqlConnection sql;
		public string strSetup;

		/// <summary>Columns the report always knows besides the calculation items.</summary>
		private static readonly string[] ExtraItems = { "运杂费", "单位毛重", "每吨运费" };

		public MaterialSetUp()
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
		private void InitializeComponent()
		{
			this.Label1 = new Label();
			this.chkLst = new CheckedListBox();
			this.ButtonUp = new Button();
			this.ButtonDown = new Button();
			this.btnConfig = new Button();
			this.btnCancel = new Button();
			this.SuspendLayout();
			// 
			// Label1
			// 
			this.Label1.Location = new Point(8, 8);
			this.Label1.Name = "Label1";
			this.Label1.Size = new Size(300, 16);
			this.Label1.TabIndex = 0;
			this.Label1.Text = "请选择需要在表中显示的项目：";
			// 
			// chkLst
			// 
			this.chkLst.CheckOnClick = true;
			this.chkLst.Location = new Point(8, 28);
			this.chkLst.Name = "chkLst";
			this.chkLst.Size = new Size(320, 244);
			this.chkLst.TabIndex = 1;
			this.chkLst.SelectedIndexChanged += new EventHandler(this.chkLst_SelectedIndexChanged);
			// 
			// ButtonUp
			// 
			this.ButtonUp.Location = new Point(340, 36);
			this.ButtonUp.Name = "ButtonUp";
			this.ButtonUp.Size = new Size(88, 23);
			this.ButtonUp.TabIndex = 2;
			this.ButtonUp.Text = "上移(&U)";
			this.ButtonUp.Click += new EventHandler(this.ButtonUp_Click);
			// 
			// ButtonDown
			// 
			this.ButtonDown.Location = new Point(340, 72);
			this.ButtonDown.Name = "ButtonDown";
			this.ButtonDown.Size = new Size(88, 23);
			this.ButtonDown.TabIndex = 3;
			this.ButtonDown.Text = "下移(&D)";
			this.ButtonDown.Click += new EventHandler(this.ButtonDown_Click);
			// 
			// btnConfig
			// 
			this.btnConfig.Location = new Point(340, 212);
			this.btnConfig.Name = "btnConfig";
			this.btnConfig.Size = new Size(88, 23);
			this.btnConfig.TabIndex = 4;
			this.btnConfig.Text = "保存(&S)";
			this.btnConfig.Click += new EventHandler(this.btnConfig_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.Location = new Point(340, 248);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new Size(88, 23);
			this.btnCancel.TabIndex = 5;
			this.btnCancel.Text = "取消(&C)";
			// 
			// MaterialSetUp
			// 
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new Size(436, 284);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnConfig);
			this.Controls.Add(this.ButtonDown);
			this.Controls.Add(this.ButtonUp);
			this.Controls.Add(this.chkLst);
			this.Controls.Add(this.Label1);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "MaterialSetUp";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "材料预算价格表设置";
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Lists the saved items first, checked and in their saved order, then the other items
		/// unchecked.
		/// </summary>
		public void loadData()
		{
			DataTable dt = SqlHelper.ExecuteDataset(sql, CommandType.Text,
				"select ItemName from PriceMaterialCalFormula order by SmallOrder").Tables[0];
			System.Collections.ArrayList items = new System.Collections.ArrayList();
			foreach (DataRow row in dt.Rows)
			{
				string name = Convert.ToString(row[0]).Trim();
				// Blank names are dropped and a repeated name keeps its first place, so the list
				// follows SmallOrder.
				if (name.Length > 0 && !items.Contains(name))
					items.Add(name);
			}
			// The extras follow the calculation items; one sharing a calculation item's name is
			// not added twice.
			foreach (string name in ExtraItems)
				if (!items.Contains(name))
					items.Add(name);

			chkLst.Items.Clear();
			// A null strSetup counts as empty, and saved names that are not items, or repeat, are
			// skipped. Items A,B,C with strSetup "C,X,A" give C and A ticked, then B unticked.
			foreach (string saved in (strSetup ?? "").Split(','))
			{
				string name = saved.Trim();
				if (items.Contains(name) && !chkLst.Items.Contains(name))
					chkLst.SetItemChecked(chkLst.Items.Add(name), true);
			}
			foreach (string name in items)
				if (!chkLst.Items.Contains(name))
					chkLst.Items.Add(name);
		}

		private void btnConfig_Click(object sender, EventArgs e)
		{
			string setup = "";
			// With nothing ticked, strSetup becomes an empty string.
			for (int i = 0; i < chkLst.Items.Count; i++)
				if (chkLst.GetItemChecked(i))
					setup += (setup.Length > 0 ? "," : "") + chkLst.Items[i];
			strSetup = setup;
			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		private void chkLst_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Only selection changes update the buttons, and both start enabled, so MoveSelected
			// checks the bounds itself.
			ButtonUp.Enabled = chkLst.SelectedIndex > 0;
			ButtonDown.Enabled = chkLst.SelectedIndex >= 0 && chkLst.SelectedIndex < chkLst.Items.Count - 1;
		}

		private void MoveSelected(int offset)
		{
			int index = chkLst.SelectedIndex;
			int target = index + offset;
			if (index < 0 || target < 0 || target >= chkLst.Items.Count)
				return;
			object item = chkLst.Items[index];
			// The check state is read before RemoveAt drops it, restored at the new index, and the
			// item reselected so repeated clicks keep moving it.
			bool isChecked = chkLst.GetItemChecked(index);
			chkLst.Items.RemoveAt(index);
			chkLst.Items.Insert(target, item);
			chkLst.SetItemChecked(target, isChecked);
			chkLst.SelectedIndex = target;
		}

		private void ButtonUp_Click(object sender, EventArgs e)
		{
			MoveSelected(-1);
		}

		private void ButtonDown_Click(object sender, EventArgs e)
		{
			MoveSelected(1);
		}
	}
}
