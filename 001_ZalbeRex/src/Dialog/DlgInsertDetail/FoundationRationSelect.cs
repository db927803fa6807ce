using System;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using VbLibrary;

namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// 基础定额选择页：the chapter tree of the ration books on the left (m_TreeChapter,
	/// PrjRationChapter) and the rations of the selected chapter on the right (m_GridDetail,
	/// PrjRation). The owner loads both grids, sets RationSort to show only the chapters of the
	/// project's ration book and TxtContent to the box that shows the chapter's range and work
	/// content. A double click on a ration is handed to funcGridDetail_DoubleClick.
	/// </summary>
	public class FoundationRationSelect : PageBaseWithFilter
	{
		public BaseTree m_TreeChapter;
		public BaseGrid m_GridDetail;
		private Splitter splitter1;
		private System.ComponentModel.Container components = null;

		private CRationSort _rationSort = null;
		private StringBuilder m_Filter = new StringBuilder();

		/// <summary>显示章节说明的文本框</summary>
		public TextBox TxtContent = null;

		/// <summary>双击定额时调用</summary>
		public FuncGridDetail_DoubleClick funcGridDetail_DoubleClick = null;

		public FoundationRationSelect()
		{
			InitializeComponent();
			this.m_TreeChapter.SelChange += new EventHandler(m_TreeChapter_SelChange);
			this.m_GridDetail.DoubleClick += new EventHandler(m_GridDetail_DoubleClick);
		}

		/// <summary>
		/// 定额类别：only the chapters of this ration book are shown.
		/// </summary>
		public CRationSort RationSort
		{
			get { return _rationSort; }
			set
			{
				_rationSort = value;
				DataTable dt = m_TreeChapter.DataSource as DataTable;
				if (dt == null && m_TreeChapter.PrjDataAccess != null)
					dt = m_TreeChapter.PrjDataAccess.TheDataTable;
				if (dt != null && value != null && dt.Columns.Contains("RationSort"))
					dt.DefaultView.RowFilter = "RationSort=" + value.ID;
				m_TreeChapter_SelChange(null, null);
			}
		}

		#region 释放资源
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
		#endregion

		#region 组件设计器
		private void InitializeComponent()
		{
			this.m_TreeChapter = new BaseTree();
			this.splitter1 = new Splitter();
			this.m_GridDetail = new BaseGrid();
			((System.ComponentModel.ISupportInitialize)(this.m_TreeChapter)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.m_GridDetail)).BeginInit();
			this.SuspendLayout();
			// 
			// m_TreeChapter
			// 
			this.m_TreeChapter.AllowEditing = false;
			this.m_TreeChapter.Dock = DockStyle.Left;
			this.m_TreeChapter.GridCaption = "";
			this.m_TreeChapter.GridName = "GRIDSTATUS_插入定额_定额章节";
			this.m_TreeChapter.Location = new Point(0, 0);
			this.m_TreeChapter.Name = "m_TreeChapter";
			this.m_TreeChapter.ParentGrid = null;
			this.m_TreeChapter.PrimaryKeyName = "";
			this.m_TreeChapter.Rows.DefaultSize = 18;
			this.m_TreeChapter.Size = new Size(240, 432);
			this.m_TreeChapter.TabIndex = 0;
			// 
			// splitter1
			// 
			this.splitter1.Location = new Point(240, 0);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new Size(3, 432);
			this.splitter1.TabIndex = 1;
			this.splitter1.TabStop = false;
			// 
			// m_GridDetail
			// 
			this.m_GridDetail.AllowEditing = false;
			this.m_GridDetail.Dock = DockStyle.Fill;
			this.m_GridDetail.ExtendLastCol = true;
			this.m_GridDetail.GridCaption = "";
			this.m_GridDetail.GridName = "GRIDSTATUS_插入定额_基础定额";
			this.m_GridDetail.Location = new Point(243, 0);
			this.m_GridDetail.Name = "m_GridDetail";
			this.m_GridDetail.ParentGrid = null;
			this.m_GridDetail.PrimaryKeyName = "";
			this.m_GridDetail.Rows.DefaultSize = 18;
			this.m_GridDetail.Size = new Size(453, 432);
			this.m_GridDetail.TabIndex = 2;
			// 
			// FoundationRationSelect
			// 
			this.Controls.Add(this.m_GridDetail);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.m_TreeChapter);
			this.Name = "FoundationRationSelect";
			this.Size = new Size(696, 432);
			((System.ComponentModel.ISupportInitialize)(this.m_TreeChapter)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.m_GridDetail)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion

		#region 章节选择
		/// <summary>
		/// Loads the rations of the selected chapter (its ration book and tree code) and shows the
		/// chapter's range and work content.
		/// </summary>
		private void m_TreeChapter_SelChange(object sender, EventArgs e)
		{
			BaseGrid tree = m_TreeChapter;
			if (tree.PrjDataAccess == null || m_GridDetail.PrjDataAccess == null)
				return;
			if (tree.Row < tree.Rows.Fixed || tree.Row >= tree.Rows.Count)
				return;
			object rationSort = tree[tree.Row, tree.ColFixed + PrjRationChapterCols.RationSort];
			object treeCode = tree[tree.Row, tree.ColFixed + PrjRationChapterCols.TreeCode];
			if (rationSort == null || treeCode == null)
				return;
			m_GridDetail.UpdateData(true, new object[] { rationSort, treeCode }, null);

			if (TxtContent != null)
			{
				string range = Convert.ToString(tree[tree.Row, tree.ColFixed + PrjRationChapterCols.Range]).Trim();
				string content = Convert.ToString(tree[tree.Row, tree.ColFixed + PrjRationChapterCols.Content]).Trim();
				StringBuilder text = new StringBuilder();
				if (range.Length > 0)
					text.Append("适用范围：").Append(range).Append(Environment.NewLine);
				if (content.Length > 0)
					text.Append("工作内容：").Append(content);
				TxtContent.Text = text.ToString();
			}
		}
		#endregion

		private void m_GridDetail_DoubleClick(object sender, EventArgs e)
		{
			if (funcGridDetail_DoubleClick != null)
				funcGridDetail_DoubleClick(sender, e);
		}

		#region 过滤
		public override void FilterGrid(string keyWord, bool ShowBig0, bool SoSoFind)
		{
			base.FilterGrid(keyWord, ShowBig0, SoSoFind);
			DataTable dt = m_GridDetail.DataSource as DataTable;
			if (dt == null)
				return;
			m_Filter.Length = 0;
			if (keyWord.Trim().Length > 0)
			{
				// Percent and quote characters are dropped so the keyword stays inside the quoted
				// LIKE literal.
				string spares = keyWord.Trim().Replace("%", "").Replace("'", "");
				spares = spares.Replace("[", "[[]").Replace("*", "[*]");
				if (SoSoFind)
					spares = "%" + spares + "%";
				m_Filter.Append(" ( RationCode LIKE '" + spares + "' OR Name LIKE '" + spares + "'");
				if (dt.Columns.Contains("Spell"))
					m_Filter.Append(" OR Spell LIKE '" + spares + "'");
				m_Filter.Append(")");
			}
			dt.DefaultView.RowFilter = m_Filter.ToString();
		}
		#endregion
	}
}
