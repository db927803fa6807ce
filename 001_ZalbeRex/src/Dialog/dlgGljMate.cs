/*
 * Binds the two tables from the caller to read-only grids and hides their key columns once the
 * form loads. A double-click reads the current row's ids from its DataRowView and passes them to
 * the project module held in _module.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex.Dialog
{
	/// <summary>
	/// 查看引用：shows where a resource or a unit price is used — the sub-item rows of the
	/// estimate (ProjTable, columns sortid and TreeId hidden) and the unit prices (ProjPrice,
	/// PriceId and PriceSort hidden). Double-clicking a row goes to it: a unit price through
	/// PrjPrice.SelPrice, a sub-item row through the SelList of the step list its sortid belongs to.
	/// The form is shown modeless.
	/// </summary>
	public class dlgGljMate : Form
	{
		private Label labelList;
		private DataGridView gridList;
		private Splitter splitter1;
		private Label labelPrice;
		private DataGridView gridPrice;
		private Panel panelTop;
		private System.ComponentModel.Container components = null;

		private PrjModule _module;

		/// <param name="listTable">用到的分部工程（PrjStepGys.GetListInPrice / GetListInGlj）</param>
		/// <param name="priceTable">用到的单价（PrjPrice.GetSelPrice）</param>
		/// <param name="module">项目</param>
		/// <param name="name">查看的名称</param>
		public dlgGljMate(DataTable listTable, DataTable priceTable, PrjModule module, string name)
		{
			InitializeComponent();
			_module = module;
			// For a name of 水泥 the caption reads 【水泥】的引用.
			this.Text = "【" + name + "】的引用";
			gridList.DataSource = listTable;
			gridPrice.DataSource = priceTable;
			// Column hiding waits for Load, after both tables are bound, so it acts on the columns
			// that binding produced.
			this.Load += new EventHandler(dlgGljMate_Load);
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
			this.panelTop = new Panel();
			this.labelList = new Label();
			this.gridList = new DataGridView();
			this.splitter1 = new Splitter();
			this.labelPrice = new Label();
			this.gridPrice = new DataGridView();
			((System.ComponentModel.ISupportInitialize)(this.gridList)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.gridPrice)).BeginInit();
			this.panelTop.SuspendLayout();
			this.SuspendLayout();
			// 
			// panelTop
			// 
			this.panelTop.Controls.Add(this.gridList);
			this.panelTop.Controls.Add(this.labelList);
			this.panelTop.Dock = DockStyle.Top;
			this.panelTop.Name = "panelTop";
			this.panelTop.Size = new Size(560, 200);
			this.panelTop.TabIndex = 0;
			// 
			// labelList
			// 
			this.labelList.Dock = DockStyle.Top;
			this.labelList.Name = "labelList";
			this.labelList.Size = new Size(560, 20);
			this.labelList.Text = "引用的分部工程（双击定位）";
			// 
			// gridList
			// 
			this.gridList.AllowUserToAddRows = false;
			this.gridList.AllowUserToDeleteRows = false;
			this.gridList.Dock = DockStyle.Fill;
			this.gridList.Name = "gridList";
			this.gridList.ReadOnly = true;
			this.gridList.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
			this.gridList.TabIndex = 1;
			this.gridList.DoubleClick += new EventHandler(this.gridList_DoubleClick);
			// 
			// splitter1
			// 
			this.splitter1.Dock = DockStyle.Top;
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new Size(560, 3);
			// 
			// labelPrice
			// 
			this.labelPrice.Dock = DockStyle.Top;
			this.labelPrice.Name = "labelPrice";
			this.labelPrice.Size = new Size(560, 20);
			this.labelPrice.Text = "引用的单价（双击定位）";
			// 
			// gridPrice
			// 
			this.gridPrice.AllowUserToAddRows = false;
			this.gridPrice.AllowUserToDeleteRows = false;
			this.gridPrice.Dock = DockStyle.Fill;
			this.gridPrice.Name = "gridPrice";
			this.gridPrice.ReadOnly = true;
			this.gridPrice.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
			this.gridPrice.TabIndex = 2;
			this.gridPrice.DoubleClick += new EventHandler(this.gridPrice_DoubleClick);
			// 
			// dlgGljMate
			// 
			this.AutoScaleBaseSize = new Size(6, 14);
			this.ClientSize = new Size(560, 420);
			this.Controls.Add(this.gridPrice);
			this.Controls.Add(this.labelPrice);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.panelTop);
			this.MinimizeBox = false;
			this.Name = "dlgGljMate";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.TopMost = true;
			((System.ComponentModel.ISupportInitialize)(this.gridList)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.gridPrice)).EndInit();
			this.panelTop.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		private static void HideColumn(DataGridView grid, string name)
		{
			// Skips a name the table has no column for, so a table without the key columns still
			// loads.
			if (grid.Columns.Contains(name))
				grid.Columns[name].Visible = false;
		}

		private void dlgGljMate_Load(object sender, EventArgs e)
		{
			HideColumn(gridList, "sortid");
			HideColumn(gridList, "TreeId");
			HideColumn(gridPrice, "PriceId");
			HideColumn(gridPrice, "PriceSort");
		}

		private static DataRowView CurrentRow(DataGridView grid)
		{
			if (grid.CurrentRow == null)
				return null;
			// Yields null when nothing is current or the row is not backed by a DataRowView; both
			// handlers then do nothing.
			return grid.CurrentRow.DataBoundItem as DataRowView;
		}

		private void gridList_DoubleClick(object sender, EventArgs e)
		{
			DataRowView row = CurrentRow(gridList);
			if (row == null)
				return;
			// Both ids come from the hidden columns, not from anything shown, and must convert to
			// int.
			int treeID = Convert.ToInt32(row["TreeId"]);
			int sortID = Convert.ToInt32(row["sortid"]);
			// Each step list answers only to its own sortid, so every one of them is asked.
			_module.m_PrjStepFundation.SelList(treeID, sortID);
			_module.m_PrjStepMachineFix.SelList(treeID, sortID);
			_module.m_PrjStepStellFix.SelList(treeID, sortID);
			_module.m_PrjStepTempFee.SelList(treeID, sortID);
			_module.m_PrjStepProtectEng.SelList(treeID, sortID);
		}

		private void gridPrice_DoubleClick(object sender, EventArgs e)
		{
			DataRowView row = CurrentRow(gridPrice);
			if (row == null)
				return;
			// Only the foundation price page is asked, with the row's PriceId and PriceSort.
			_module.m_prjPriceFoundation.SelPrice(Convert.ToInt32(row["PriceId"]), Convert.ToInt32(row["PriceSort"]));
		}
	}
}
