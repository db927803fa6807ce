using System;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace LordaTor.ZalbeRex.Dialog.dlgMaterial
{
	/// <summary>
	/// 营改增调整（材料）：the material twin of the machine dialog dlgMachineOnNum. Lists the
	/// project's priced materials with an operator ("/" or "*") and a factor each, 1 to begin with,
	/// and on OK applies every factor other than 1 to the material's price and limit price, e.g.
	/// "/" 1.17 turns a price with 17% VAT into the price without it. Rows with any other
	/// operator or a factor that is not a number are left alone.
	/// </summary>
	public class YZGMaterialChange : System.Windows.Forms.Form
	{
		private Label label1;
		private DataGridView m_GridItems;
		private Panel pnlBottom;
		private Button btnOK;
		private Button btnCancel;
		private System.ComponentModel.Container components = null;

		private global::ZalbeRex.PrjModule _module;
		private DataTable _tList;

		public YZGMaterialChange(global::ZalbeRex.PrjModule module)
		{
			InitializeComponent();
			_module = module;
			this.Load += new EventHandler(YZGMaterialChange_Load);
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
			this.m_GridItems = new DataGridView();
			this.pnlBottom = new Panel();
			this.btnOK = new Button();
			this.btnCancel = new Button();
			((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).BeginInit();
			this.pnlBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Dock = DockStyle.Top;
			this.label1.Name = "label1";
			this.label1.Size = new Size(650, 24);
			this.label1.Text = "材料预算价格调整系数";
			// 
			// m_GridItems
			// 
			this.m_GridItems.AllowUserToAddRows = false;
			this.m_GridItems.AllowUserToDeleteRows = false;
			this.m_GridItems.Dock = DockStyle.Fill;
			this.m_GridItems.Name = "m_GridItems";
			this.m_GridItems.TabIndex = 0;
			// 
			// pnlBottom
			// 
			this.pnlBottom.Controls.Add(this.btnOK);
			this.pnlBottom.Controls.Add(this.btnCancel);
			this.pnlBottom.Dock = DockStyle.Bottom;
			this.pnlBottom.Name = "pnlBottom";
			this.pnlBottom.Size = new Size(650, 36);
			// 
			// btnOK
			// 
			this.btnOK.Location = new Point(482, 7);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 1;
			this.btnOK.Text = "确定";
			this.btnOK.Click += new EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.Location = new Point(563, 7);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "取消";
			// 
			// YZGMaterialChange
			// 
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new Size(650, 420);
			this.Controls.Add(this.m_GridItems);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.pnlBottom);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "YZGMaterialChange";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "营改增调整";
			((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).EndInit();
			this.pnlBottom.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		private void YZGMaterialChange_Load(object sender, EventArgs e)
		{
			_tList = _module.ExecuteDataset(CommandType.Text,
				"select GljCode as 编号, Name as 名称, Unit as 单位, Price as 预算价格, '/' as 符号, cast(1 as decimal(18,4)) as 调整系数 from dbo.PriceMaterial where Price>0 order by GljCode").Tables[0];
			m_GridItems.DataSource = _tList;
			foreach (DataGridViewColumn col in m_GridItems.Columns)
				col.ReadOnly = col.DataPropertyName != "符号" && col.DataPropertyName != "调整系数";
		}

		/// <summary>
		/// The price after the adjustment: price / factor for "/", price * factor for "*". Returns
		/// false, leaving the price as it is, for any other operator, a factor that is not a
		/// number, a factor of 0 with "/", or a factor of 1.
		/// </summary>
		public static bool TryAdjust(string symbol, object factor, out decimal num)
		{
			num = 0;
			if (symbol != "/" && symbol != "*")
				return false;
			if (!decimal.TryParse(Convert.ToString(factor, CultureInfo.InvariantCulture), NumberStyles.Number, CultureInfo.InvariantCulture, out num))
				return false;
			if (num == 1m || (symbol == "/" && num == 0m))
				return false;
			return true;
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			m_GridItems.EndEdit();
			if (MessageBox.Show("此操作将按照列表所示的调整系数调整材料预算价格，是否继续？", "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) != DialogResult.OK)
				return;
			foreach (DataRow row in _tList.Rows)
			{
				string symbol = Convert.ToString(row["符号"]).Trim();
				decimal num;
				if (!TryAdjust(symbol, row["调整系数"], out num))
					continue;
				string sql = symbol == "/"
					? "update dbo.PriceMaterial set Price=Price/@Num, LimitPrice=LimitPrice/@Num where GljCode=@GljCode"
					: "update dbo.PriceMaterial set Price=Price*@Num, LimitPrice=LimitPrice*@Num where GljCode=@GljCode";
				_module.ExecuteNonQuery(CommandType.Text, sql,
					new SqlParameter("@Num", num),
					new SqlParameter("@GljCode", row["编号"]));
			}
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
