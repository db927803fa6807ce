using System;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;
using VbLibrary.DataLayer;

namespace ZalbeRex.Dialog.EngineePrice
{
	/// <summary>
	/// 费用设置：chooses and orders the fee columns of the unit-price summary reports. The twin of
	/// the report plug-in's frmReportSubentrySum. The caller sets sql, strSetup (",项目,项目,…,_True,_UsedFalse"
	/// as saved last time) and intLx, calls loadData and ShowDialog, and reads strSetup back: the
	/// checked fees in list order, then the two flags 按概算清单打印 and 仅打印被引用单价. Cancel leaves
	/// strSetup as it came in.
	/// </summary>
	public class frmReportSubentrySum : Form
	{
		private CheckedListBox chkLst;
		private Label Label1;
		private Button btnCancel;
		private Button btnConfig;
		private Button ButtonDown;
		private Button ButtonUp;
		private CheckBox ckbRepeat;
		private CheckBox CkbShowUsed;
		private System.ComponentModel.Container components = null;

		public SqlConnection sql;
		public string strSetup;
		/// <summary>1 lists 小计 among the default fees; 100 lists only the fees below the direct cost.</summary>
		public int intLx;

		public frmReportSubentrySum()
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
			this.chkLst = new CheckedListBox();
			this.Label1 = new Label();
			this.btnCancel = new Button();
			this.btnConfig = new Button();
			this.ButtonDown = new Button();
			this.ButtonUp = new Button();
			this.ckbRepeat = new CheckBox();
			this.CkbShowUsed = new CheckBox();
			this.SuspendLayout();
			// 
			// chkLst
			// 
			this.chkLst.CheckOnClick = true;
			this.chkLst.Location = new Point(8, 28);
			this.chkLst.Name = "chkLst";
			this.chkLst.Size = new Size(320, 244);
			this.chkLst.TabIndex = 0;
			this.chkLst.SelectedIndexChanged += new EventHandler(this.chkLst_SelectedIndexChanged);
			// 
			// Label1
			// 
			this.Label1.Location = new Point(8, 8);
			this.Label1.Name = "Label1";
			this.Label1.Size = new Size(256, 16);
			this.Label1.TabIndex = 1;
			this.Label1.Text = "请选择需要在汇总表中显示的费用项目：";
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.Location = new Point(336, 296);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new Size(88, 23);
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "取消(&C)";
			// 
			// btnConfig
			// 
			this.btnConfig.Location = new Point(336, 260);
			this.btnConfig.Name = "btnConfig";
			this.btnConfig.Size = new Size(88, 23);
			this.btnConfig.TabIndex = 3;
			this.btnConfig.Text = "保存(&S)";
			this.btnConfig.Click += new EventHandler(this.btnConfig_Click);
			// 
			// ButtonDown
			// 
			this.ButtonDown.Location = new Point(340, 72);
			this.ButtonDown.Name = "ButtonDown";
			this.ButtonDown.Size = new Size(88, 23);
			this.ButtonDown.TabIndex = 4;
			this.ButtonDown.Text = "下移(&D)";
			this.ButtonDown.Click += new EventHandler(this.ButtonDown_Click);
			// 
			// ButtonUp
			// 
			this.ButtonUp.Location = new Point(340, 36);
			this.ButtonUp.Name = "ButtonUp";
			this.ButtonUp.Size = new Size(88, 23);
			this.ButtonUp.TabIndex = 5;
			this.ButtonUp.Text = "上移(&U)";
			this.ButtonUp.Click += new EventHandler(this.ButtonUp_Click);
			// 
			// ckbRepeat
			// 
			this.ckbRepeat.Location = new Point(20, 288);
			this.ckbRepeat.Name = "ckbRepeat";
			this.ckbRepeat.Size = new Size(124, 24);
			this.ckbRepeat.TabIndex = 6;
			this.ckbRepeat.Text = "按概算清单打印";
			// 
			// CkbShowUsed
			// 
			this.CkbShowUsed.Location = new Point(148, 288);
			this.CkbShowUsed.Name = "CkbShowUsed";
			this.CkbShowUsed.Size = new Size(128, 24);
			this.CkbShowUsed.TabIndex = 7;
			this.CkbShowUsed.Text = "仅打印被引用单价";
			// 
			// frmReportSubentrySum
			// 
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new Size(434, 328);
			this.Controls.Add(this.CkbShowUsed);
			this.Controls.Add(this.ckbRepeat);
			this.Controls.Add(this.ButtonUp);
			this.Controls.Add(this.ButtonDown);
			this.Controls.Add(this.btnConfig);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.Label1);
			this.Controls.Add(this.chkLst);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmReportSubentrySum";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "费用设置";
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Fills the list with the fees shown in the project's fee categories (合计 listed as 单价) and
		/// checks those in strSetup; an empty setup, or one holding only the flags, checks the
		/// default fees.
		/// </summary>
		public void loadData()
		{
			string sqlText = "select A.treecode,case A.name when '合计' then '单价'else A.name end as name ,A.calBase,case A.name when '合计' then 0 else 1 end as orderId from ( select distinct treecode, name,calbase from ItemFetchFee    where isShow=1 and feesortid in(select distinct feesortid from projprice ) )A  order by orderId, A.treecode ";
			if (intLx == 100)
				sqlText = "select A.treecode, A.name ,A.calBase from ( select distinct treecode, name,calbase from ItemFetchFee    where isShow=1 and feesortid in(select distinct feesortid from projprice ) )A  order by  A.treecode ";
			string defaults = intLx == 1
				? ",单价,人工费,材料费,机械使用费,其他直接费,现场经费,间接费,企业利润,利润,税金,小计"
				: ",单价,人工费,材料费,机械使用费,其他直接费,现场经费,间接费,企业利润,利润,税金";
			// A setup holding only the two flags is given the default fees; the flags are kept.
			if (strSetup == null)
				strSetup = "_False,_UsedFalse";
			if (strSetup.TrimStart(',').StartsWith("_"))
				strSetup = defaults + "," + strSetup.TrimStart(',');
			if (intLx == 100)
			{
				strSetup = ",其他直接费,现场经费,间接费,企业利润,利润,税金,合计";
				ckbRepeat.Visible = false;
				CkbShowUsed.Visible = false;
			}

			DataTable dt = SqlHelper.ExecuteDataset(sql, CommandType.Text, sqlText).Tables[0];
			string[] arrFields = strSetup.Split(',');
			// A flag that is not in the setup leaves its box checked.
			ckbRepeat.Checked = Array.IndexOf(arrFields, "_False") < 0;
			CkbShowUsed.Checked = Array.IndexOf(arrFields, "_UsedFalse") < 0;
			chkLst.Items.Clear();
			foreach (DataRow row in dt.Rows)
			{
				string name = Convert.ToString(row["name"]).Trim();
				// One name can come back in several rows (distinct runs over treecode, name and
				// calbase); only the first is listed.
				if (chkLst.Items.Contains(name))
					continue;
				AddItem(name, arrFields);
				// A machine-cost fee is followed by its two classes.
				if (Convert.ToString(row["calbase"]) == "{机械使用费}")
				{
					AddItem("一类费", arrFields);
					AddItem("二类费", arrFields);
				}
			}
		}

		private void AddItem(string name, string[] arrFields)
		{
			int index = chkLst.Items.Add(name);
			if (Array.IndexOf(arrFields, name) >= 0)
				chkLst.SetItemChecked(index, true);
		}

		private void btnConfig_Click(object sender, EventArgs e)
		{
			// Checked items are saved in list order, which is the column order of the report.
			string setup = "";
			for (int i = 0; i < chkLst.Items.Count; i++)
				if (chkLst.GetItemChecked(i))
					setup += "," + chkLst.Items[i];
			if (intLx != 100)
				setup += ",_" + ckbRepeat.Checked.ToString() + ",_Used" + CkbShowUsed.Checked.ToString();
			strSetup = setup;
			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		private void chkLst_SelectedIndexChanged(object sender, EventArgs e)
		{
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
