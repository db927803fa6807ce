/*
 * Lists the divisional-estimate templates of a ration book other than the current one, and copies
 * the template the user picks into ProjTable for the current ration book. TheModule must be set
 * after construction: until then _module is null and the handlers return early. Setting it binds
 * the grid to acc and fills the ration book combo, and selecting the combo's first item loads that
 * book's templates through cmbRationSort_SelectedIndexChanged. On OK, the selected row's tree code
 * picks the template rows through SelectModel, and NextChildIndex finds a free code under the
 * chosen parent. Each template row is then inserted with its code moved under that new top code.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;
using ZalbeRex.Foundation.PrjStepGys;
using ZalbeRex.Function;

namespace ZalbeRex.Foundation.Dialog.StepGys
{
	/// <summary>
	/// 导入其他定额分项：shows the divisional-estimate templates of another ration book (the same
	/// step class, two levels deep) and copies the template the user picks into the current ration
	/// book, under the current row or beside it. The project's ZalbeRex.Dialog.StepGys.inputModel
	/// with a ration book choice above the list, working on the foundation database.
	/// </summary>
	public class inputModel : ZalbeRex.Dialog.StepGys.inputModel
	{
		private Panel panelTop;
		private Label labelRationSort;
		private ComboBox cmbRationSort;

		/// <summary>
		/// Data source of the template grid. TheModule hands it the module, and buttonOK_Click
		/// reads the loaded templates from its TheDataTable.
		/// </summary>
		private PrjinputModel acc = new PrjinputModel();
		private PrjModuleFoundation _module;
		/// <summary>
		/// Trimmed tree code of the caller's current row. It is the parent when rbtnSon is checked;
		/// otherwise its last segment is dropped to get the parent.
		/// </summary>
		private string _treeCode;

		/// <param name="treeCode">当前行的分类编码</param>
		/// <param name="sortID">分部工程类别</param>
		/// <param name="totalRows">分部工程的行数</param>
		public inputModel(string treeCode, int sortID, int totalRows)
			: base((treeCode ?? "").Trim(), sortID, totalRows)
		{
			// Runs after the base constructor has built m_GridModel and panelBottom, which
			// InitializeTop resizes and gives new tab indexes.
			InitializeTop();
			_treeCode = (treeCode ?? "").Trim();
		}

		/// <summary>
		/// Setting the module lists the other ration books and loads the templates of the first.
		/// </summary>
		public new PrjModuleFoundation TheModule
		{
			get { return _module; }
			set
			{
				_module = value;
				acc.TheModuleFoundation = value;
				m_GridModel.InitialBaseTree(null, acc);
				// Replaces the name InitializeTop set, because this setter runs after the
				// constructor.
				m_GridModel.GridName = "FStepGys_InputModel";
				m_GridModel.AllowEditing = false;

				DataTable sorts = _module.ExecuteDataset(CommandType.Text,
					"SELECT Rationsort, name FROM foundationRationSort ORDER BY sortindex").Tables[0];
				cmbRationSort.Items.Clear();
				foreach (DataRow r in sorts.Rows)
				{
					int id = Convert.ToInt32(r[0]);
					// The current ration book is left out, so the templates always come from
					// another book.
					if (id == _module.WorldSelectRationsort)
						continue;
					cmbRationSort.Items.Add(new RationSortItem(id, Convert.ToString(r[1])));
				}
				// Selecting the first item raises SelectedIndexChanged, which loads that book's
				// templates. _module is already set above, so the handler does not return early.
				// With no other book the list stays empty.
				if (cmbRationSort.Items.Count > 0)
					cmbRationSort.SelectedIndex = 0;
			}
		}

		private class RationSortItem
		{
			public int ID;
			public string Name;
			public RationSortItem(int id, string name)
			{
				ID = id;
				Name = name;
			}
			public override string ToString()
			{
				return Name;
			}
		}

		/// <summary>The ration book choice above the template list.</summary>
		private void InitializeTop()
		{
			this.panelTop = new Panel();
			this.labelRationSort = new Label();
			this.cmbRationSort = new ComboBox();
			this.panelTop.SuspendLayout();
			this.SuspendLayout();
			this.panelTop.Controls.Add(this.labelRationSort);
			this.panelTop.Controls.Add(this.cmbRationSort);
			this.panelTop.Dock = DockStyle.Top;
			this.panelTop.Name = "panelTop";
			this.panelTop.Size = new Size(560, 32);
			this.panelTop.TabIndex = 0;
			this.labelRationSort.Location = new Point(8, 9);
			this.labelRationSort.Name = "labelRationSort";
			this.labelRationSort.Size = new Size(64, 18);
			this.labelRationSort.Text = "定额";
			this.cmbRationSort.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cmbRationSort.Location = new Point(76, 6);
			this.cmbRationSort.Name = "cmbRationSort";
			this.cmbRationSort.Size = new Size(300, 20);
			this.cmbRationSort.TabIndex = 0;
			this.cmbRationSort.SelectedIndexChanged += new EventHandler(this.cmbRationSort_SelectedIndexChanged);
			this.m_GridModel.GridName = "GRIDSTATUS_FInputModel";
			this.m_GridModel.Size = new Size(560, 332);
			this.m_GridModel.TabIndex = 1;
			this.panelBottom.TabIndex = 2;
			this.Controls.Add(this.panelTop);
			this.Text = "导入其他定额分项";
			this.panelTop.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		private void cmbRationSort_SelectedIndexChanged(object sender, EventArgs e)
		{
			RationSortItem item = cmbRationSort.SelectedItem as RationSortItem;
			if (item == null || _module == null)
				return;
			// Reloads the list with the template level, the step class given to the constructor
			// and the chosen ration book's ID.
			m_GridModel.UpdateData(true, new object[] { ModelLevel, _sortID, item.ID }, null);
		}

		protected override void buttonOK_Click(object sender, EventArgs e)
		{
			BaseGrid grid = m_GridModel;
			// Returns without closing when no data row is current, so the user can pick again.
			if (_module == null || grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
				return;
			try
			{
				string treeCode = Convert.ToString(grid[grid.Row, grid.ColFixed + PrjinputModelCols.TreeCode]).Trim();
				DataTable model = SelectModel(acc.TheDataTable, treeCode);
				// An empty template also leaves the dialog open.
				if (model.Rows.Count <= 0)
					return;

				// The template keeps its own shape: its first row takes the new code and the rows
				// under it keep their code tails.
				string parentCode = rbtnSon.Checked ? _treeCode : (_treeCode.Length > TreeFunction.TreeCodeLength ? _treeCode.Substring(0, _treeCode.Length - TreeFunction.TreeCodeLength) : "");
				// For example, with parent "0001" whose children end at 0003, the new top code is
				// "00010004".
				string newTop = parentCode + NextChildIndex(parentCode).ToString("0000");
				string oldTop = Convert.ToString(model.Rows[0][PrjinputModelCols.TreeCode]).Trim();

				// Columns c0 to colMemo exist so that every PrjStepGysCols index used below is in
				// range for the parameter builder.
				DataTable step = new DataTable();
				for (int i = 0; i <= PrjStepGysCols.colMemo; i++)
					step.Columns.Add("c" + i, typeof(object));
				foreach (DataRow m in model.Rows)
				{
					string code = Convert.ToString(m[PrjinputModelCols.TreeCode]).Trim();
					DataRow dr = step.NewRow();
					dr[PrjStepGysCols.colSortID] = _sortID;
					dr[PrjStepGysCols.colTreeID] = DBNull.Value;
					// Swaps the template's top prefix for newTop. With oldTop "0002" and newTop
					// "00010004", row "00020001" becomes "000100040001", and the top row itself
					// becomes newTop.
					dr[PrjStepGysCols.colTreeCode] = newTop + (code.Length > oldTop.Length ? code.Substring(oldTop.Length) : "");
					dr[PrjStepGysCols.colCode] = m[PrjinputModelCols.Code];
					dr[PrjStepGysCols.colName] = m[PrjinputModelCols.Name];
					dr[PrjStepGysCols.colUnit] = m[PrjinputModelCols.Unit];
					dr[PrjStepGysCols.colCalBase] = m[PrjinputModelCols.calbase];
					dr[PrjStepGysCols.colPrice] = m[PrjinputModelCols.price];
					dr[PrjStepGysCols.colMemo] = m[PrjinputModelCols.memo];
					// Each template row is inserted into the current ration book by its own stored
					// procedure call.
					_module.ExecuteNonQuery(CommandType.StoredProcedure, "[DBO].[PR_projtable_Insert]",
						ZalbeRex.Static.ParameterDefine.get_INSERT_SetpGys_Foundation(dr, _module.WorldSelectRationsort));
				}
				// OK is set only after every row has been inserted.
				this.DialogResult = DialogResult.OK;
				this.Close();
			}
			catch (Exception ex)
			{
				ZalbeRex.Function.ExceptionFinction.HandleOtherExption(ex, this);
			}
		}

		/// <summary>
		/// 1 + the largest 4-digit sequence among the existing children of parentCode in the
		/// current ration book and step class.
		/// </summary>
		private int NextChildIndex(string parentCode)
		{
			// Matches codes exactly one level below parentCode. With an empty parent,
			// LEFT(TreeCode,0) is empty, so every top-level code of the book and step class
			// matches.
			string sql = "SELECT TreeCode FROM ProjTable WHERE rationsort=@RationSort AND sortid=@SortID AND LEN(TreeCode)=@Len AND LEFT(TreeCode,@ParentLen)=@Parent";
			DataTable dt = _module.ExecuteDataset(CommandType.Text, sql,
				new SqlParameter("@RationSort", _module.WorldSelectRationsort),
				new SqlParameter("@SortID", _sortID),
				new SqlParameter("@Len", parentCode.Length + TreeFunction.TreeCodeLength),
				new SqlParameter("@ParentLen", parentCode.Length),
				new SqlParameter("@Parent", parentCode)).Tables[0];
			int max = 0;
			foreach (DataRow r in dt.Rows)
			{
				string code = Convert.ToString(r[0]).Trim();
				int n;
				// Tails that are not numbers are skipped, and with no children the result is 1.
				if (code.Length >= TreeFunction.TreeCodeLength && int.TryParse(code.Substring(code.Length - TreeFunction.TreeCodeLength), out n) && n > max)
					max = n;
			}
			return max + 1;
		}
	}
}
