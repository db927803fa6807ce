using System;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

using C1.Win.C1FlexGrid;
using CustomFormula;
using ZalbeRex.Function;
using ZalbeRex.Static;

namespace ZalbeRex.Foundation.PrjManualCal
{
	/// <summary>
	/// Column indexes of the labour calculation tree, relative to the grid's ColFixed. Same layout
	/// as the project tree (ZalbeRex.PrjManualCal.PrjManualCalSLCols), whose rows are copied from
	/// the base book; they must match the order of GridCaption.
	/// </summary>
	public class FPrjManualCalCols
	{
		public static int ColTreeID = 0;
		public static int ColTreeCode = 1;
		public static int ColGLjCode = 2;
		public static int ColUserCode = 3;
		public static int ColName = 4;
		public static int ColUnit = 5;
		public static int ColFormula = 6;
		public static int ColCalBase = 7;
		public static int ColPrice = 8;
		public static int ColIsPrice = 9;
		public static int ColMemo = 10;
	}

	/// <summary>
	/// 定额库维护 → 人工 → 人工计算明细: the calculation tree of the labour item selected in
	/// FPrjManual (its ParentGrid). Foundation twin of ZalbeRex.PrjManualCal.PrjManualCalSL.
	/// The base book keeps the formulas only; their constants (基本工资, 地区系数 …) get values in
	/// each project, so here a formula is checked (syntax, names, cycles) against the other rows
	/// of the tree and the formula constants PR_GljConst_SelectAll, the check the fee page
	/// (PrjFetchFeedetailCal) does for fee formulas, and is not evaluated.
	/// The procedures PR_GljManualCal_SelectAll/Update/Insert/Delete follow the naming of the
	/// other base tables; their names and parameters are not in the sources (the parameters
	/// mirror GS_ManualCal_*, plus the ration sort).
	/// </summary>
	public class FPrjManualCal : PrjDataAccess
	{
		public FPrjManualCal()
		{
			GridCaption = "TreeID|TreeCode|GljCode|编号|名称|单位|计算公式|计算式|单价|是否计价|备注";
			m_ColIdex = new ColIdexs();
			m_ColIdex.ID = FPrjManualCalCols.ColTreeID;
			m_ColIdex.TreeCode = FPrjManualCalCols.ColTreeCode;
			m_ColIdex.Formual = FPrjManualCalCols.ColFormula;
			m_ColIdex.Result = FPrjManualCalCols.ColPrice;
		}

		public override int DataColFrozen
		{
			get { return 4; }
		}

		#region commands
		/// <summary>
		/// The row is a key row of FPrjManual (ration sort and labour code). Without one, the code
		/// "unknown" selects nothing, as in ParameterDefine.get_SELECT_MANUALCAL.
		/// </summary>
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = m_FConnection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText = "[dbo].[PR_GljManualCal_SelectAll]";
			object gljcode = "unknown";
			DataRow key = row as DataRow;
			if (key != null && key[FPrjManualCols.GljCode] != DBNull.Value)
				gljcode = key[FPrjManualCols.GljCode];
			cmd.Parameters.Add(RationSortParameter());
			cmd.Parameters.Add(new SqlParameter("@GLjCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, gljcode));
			return cmd;
		}

		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = m_FConnection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText = "[dbo].[PR_GljManualCal_Update]";
			DataRow rt = (DataRow)row;
			cmd.Parameters.Add(new SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, rt[FPrjManualCalCols.ColTreeID]));
			AddValueParameters(cmd, rt);
			return cmd;
		}

		public override SqlCommand Get_InsertCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = m_FConnection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText = "[dbo].[PR_GljManualCal_Insert]";
			DataRow rt = (DataRow)row;
			// The new key comes back in @TreeID, as with GS_ManualCal_Insert.
			cmd.Parameters.Add(new SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Output, true, 0, 0, "", DataRowVersion.Proposed, null));
			cmd.Parameters.Add(RationSortParameter());
			cmd.Parameters.Add(new SqlParameter("@GLjCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, rt[FPrjManualCalCols.ColGLjCode]));
			AddValueParameters(cmd, rt);
			return cmd;
		}

		public override SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = m_FConnection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText = "[dbo].[PR_GljManualCal_Delete]";
			DataRow rt = (DataRow)row;
			cmd.Parameters.Add(new SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, rt[FPrjManualCalCols.ColTreeID]));
			return cmd;
		}

		private SqlParameter RationSortParameter()
		{
			return new SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, false, 10, 0, "", DataRowVersion.Proposed, TheModuleFoundation.WorldSelectRationsort);
		}

		private static void AddValueParameters(SqlCommand cmd, DataRow rt)
		{
			cmd.Parameters.Add(new SqlParameter("@TreeCode", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, rt[FPrjManualCalCols.ColTreeCode]));
			cmd.Parameters.Add(new SqlParameter("@UserCode", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, rt[FPrjManualCalCols.ColUserCode]));
			cmd.Parameters.Add(new SqlParameter("@Name", SqlDbType.VarChar, 150, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, rt[FPrjManualCalCols.ColName]));
			cmd.Parameters.Add(new SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, rt[FPrjManualCalCols.ColUnit]));
			cmd.Parameters.Add(new SqlParameter("@Formula", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, rt[FPrjManualCalCols.ColFormula]));
			cmd.Parameters.Add(new SqlParameter("@CalBase", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, rt[FPrjManualCalCols.ColCalBase]));
			cmd.Parameters.Add(new SqlParameter("@Price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, rt[FPrjManualCalCols.ColPrice]));
			cmd.Parameters.Add(new SqlParameter("@IsPrice", SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, rt[FPrjManualCalCols.ColIsPrice]));
			cmd.Parameters.Add(new SqlParameter("@Memo", SqlDbType.VarChar, 250, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, rt[FPrjManualCalCols.ColMemo]));
		}
		#endregion

		#region grid notifications
		/// <summary>
		/// Reloads the tree for the labour item selected in the parent grid. Any failure is
		/// ignored, as in the project twin.
		/// </summary>
		public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
		{
			if (grid == null)
				return;
			try
			{
				if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
					return;
				Row r = grid.Rows[grid.Row];
				DataRow key = TheModuleFoundation.Fm_PrjManual.TheDataTable.NewRow();
				key[FPrjManualCols.Rationsort] = r[grid.ColFixed + FPrjManualCols.Rationsort];
				key[FPrjManualCols.GljCode] = r[grid.ColFixed + FPrjManualCols.GljCode];
				TheGrid.UpdateData(true, key, null);
			}
			catch (Exception)
			{
			}
		}

		public override void OnBeforeInsertFromUI(DataRow dRow, Row gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
		{
			if (dRow == null)
				return;
			if (gridRow != null)
			{
				gridRow[colFixed + FPrjManualCalCols.ColUnit] = "元/工日";
				gridRow[colFixed + FPrjManualCalCols.ColIsPrice] = false;
				MapC1Row2DataRow(gridRow, dRow, colFixed);
			}
			// Every row belongs to the labour item selected in the parent grid.
			if (parentGridRow != null)
				dRow[FPrjManualCalCols.ColGLjCode] = parentGridRow[parentColFixed + FPrjManualCols.GljCode];
			dRow[FPrjManualCalCols.ColUnit] = "元/工日";
			dRow[FPrjManualCalCols.ColIsPrice] = false;
			dRow[FPrjManualCalCols.ColPrice] = 0;
		}

		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			base.OnBeforeShowGrid(grid);
			grid.Cols[grid.ColFixed + FPrjManualCalCols.ColPrice].Format = "0.00";
		}

		/// <summary>
		/// The computed columns (计算式, 单价) and the unit are read-only; a non-leaf node's formula
		/// is the sum of its children and is not typed in either.
		/// </summary>
		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			int col = e.Col - grid.ColFixed;
			if (col == FPrjManualCalCols.ColPrice
				|| col == FPrjManualCalCols.ColCalBase
				|| col == FPrjManualCalCols.ColUnit)
			{
				e.Cancel = true;
				return;
			}
			if (col == FPrjManualCalCols.ColFormula && !TreeFunction.NodeIsLeaf(grid.Rows[e.Row].Node))
				e.Cancel = true;
		}

		public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
		{
			int col = e.Col - grid.ColFixed;
			if (col == FPrjManualCalCols.ColFormula || col == FPrjManualCalCols.ColName)
				ValidFormulas(grid);
			if (col == FPrjManualCalCols.ColIsPrice)
				IsPriceChanged(grid, e.Row);
		}

		public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
		{
			try
			{
				if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;
				if (e.Col < 0 || e.Col >= grid.Cols.Count) return;
				if (e.Col - grid.ColFixed != FPrjManualCalCols.ColPrice) return;
				double data = 0;
				try { data = double.Parse(grid[e.Row, e.Col].ToString()); }
				catch { data = 0; }
				// Prices below 0.0001 in absolute value are drawn blank.
				if (Math.Abs(data) < 0.0001)
					e.Text = "";
			}
			catch (Exception)
			{
			}
		}
		#endregion

		#region rules
		/// <summary>
		/// Makes the given row the only priced row (是否计价): it gets true, every other row false.
		/// </summary>
		private void IsPriceChanged(BaseGrid grid, int row)
		{
			int colIsPrice = grid.ColFixed + FPrjManualCalCols.ColIsPrice;
			bool isPrice = false;
			try { isPrice = Convert.ToBoolean(grid[row, colIsPrice]); }
			catch (Exception) { isPrice = false; }
			if (!isPrice)
				return;
			for (int i = grid.Rows.Fixed; i < grid.Rows.Count; i++)
			{
				if (i != row)
					grid[i, colIsPrice, true] = false;
			}
		}

		/// <summary>
		/// Checks the formulas of the tree as one group: every row's name with its formula, plus
		/// the formula constants. Faulty formula cells are painted red and a tip names the error.
		/// </summary>
		public void ValidFormulas(BaseGrid grid)
		{
			try
			{
				FormulaGroup group = new FormulaGroup();
				for (int r = grid.Rows.Fixed; r < grid.Rows.Count; r++)
				{
					group.TheFormulas.Add(new Formula(
						Convert.ToString(grid[r, grid.ColFixed + FPrjManualCalCols.ColName]).Trim(),
						Convert.ToString(grid[r, grid.ColFixed + FPrjManualCalCols.ColFormula]).Trim()));
				}
				DataTable consts = GetFormulaConstants();
				if (consts != null)
					foreach (DataRow c in consts.Rows)
						group.TheConsts.Add(c[ConsntCols.ColName].ToString());

				string errorItem = null;
				FormulaGroupError err = FormulaGroupOp.CheckFormulaGroupIsValid(group, ref errorItem);
				for (int r = grid.Rows.Fixed; r < grid.Rows.Count; r++)
				{
					string formula = Convert.ToString(grid[r, grid.ColFixed + FPrjManualCalCols.ColFormula]);
					bool bad = err != FormulaGroupError.FE_OK && errorItem != null && errorItem.Length > 0
						&& formula.IndexOf(errorItem) >= 0;
					grid.GetCellRange(r, grid.ColFixed + FPrjManualCalCols.ColFormula).StyleNew.BackColor =
						bad ? grid.Colors.CellBackFormulaError : grid.Colors.CellBackNormal;
				}
				if (err != FormulaGroupError.FE_OK)
					BaseForm.ShowGridTip(grid, String.Format("由于{0}项有{1}的错误，导致计算公式有误！", errorItem, err), EnumStatusMode.Warring);
			}
			catch (Exception)
			{
			}
		}

		/// <summary>The formula constants of the base book (sort 10, 公式常量).</summary>
		private DataTable GetFormulaConstants()
		{
			DataSet ds = TheModuleFoundation.ExecuteDataset(CommandType.StoredProcedure, "[dbo].[PR_GljConst_SelectAll]",
				new SqlParameter("@Sort", SqlDbType.Int, 4, ParameterDirection.Input, false, 10, 0, "", DataRowVersion.Proposed, ConstnFormula.ConstFormula));
			if (ds == null || ds.Tables.Count < 1)
				return null;
			return ds.Tables[0];
		}
		#endregion

		#region commands of the page
		/// <summary>
		/// 加载默认明细: after a confirmation, rebuilds the standard labour details of the selected
		/// ration book with the foundation procedure PR_GljManual_Statand_Prepare (the procedure
		/// the version upgrades alter, 009 VerInfoSL), then reloads the tree.
		/// </summary>
		public void setup_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			if (MessageBox.Show("加载默认明细将覆盖当前定额库的人工计算明细，是否继续？", "提示",
				MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
				return;
			Cursor.Current = Cursors.WaitCursor;
			try
			{
				TheModuleFoundation.ExecuteNonQuery(CommandType.StoredProcedure, "[dbo].[PR_GljManual_Statand_Prepare]",
					RationSortParameter());
				if (TheGrid != null && TheGrid.ParentGrid != null)
					OnParentGrid_SelChange(TheGrid.ParentGrid, TheGrid);
			}
			catch (Exception ex)
			{
				ExceptionFinction.HandleOtherExption(ex);
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// 公式常量列表: lists the constants a formula may use (PR_GljConst_SelectAll, sort 10).
		/// Double-clicking a constant appends its name to the formula of the current row when that
		/// formula may be edited.
		/// </summary>
		public void FormulaConstants_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			DataTable consts;
			try
			{
				consts = GetFormulaConstants();
			}
			catch (Exception ex)
			{
				ExceptionFinction.HandleOtherExption(ex);
				return;
			}
			if (consts == null)
				return;

			using (Form f = new Form())
			{
				f.Text = "公式常量列表";
				f.StartPosition = FormStartPosition.CenterParent;
				f.ClientSize = new Size(420, 360);
				f.MinimizeBox = false;
				f.ShowInTaskbar = false;
				ListView list = new ListView();
				list.Dock = DockStyle.Fill;
				list.View = View.Details;
				list.FullRowSelect = true;
				list.Columns.Add("代号", 100, HorizontalAlignment.Left);
				list.Columns.Add("名称", 200, HorizontalAlignment.Left);
				list.Columns.Add("单位", 80, HorizontalAlignment.Left);
				foreach (DataRow c in consts.Rows)
				{
					ListViewItem item = new ListViewItem(c[ConsntCols.ColGljCode].ToString());
					item.SubItems.Add(c[ConsntCols.ColName].ToString());
					item.SubItems.Add(c[ConsntCols.ColUnit].ToString());
					list.Items.Add(item);
				}
				list.DoubleClick += delegate(object s, EventArgs a)
				{
					if (list.SelectedItems.Count < 1)
						return;
					AppendToFormula(list.SelectedItems[0].SubItems[1].Text);
				};
				f.Controls.Add(list);
				f.ShowDialog();
			}
		}

		private void AppendToFormula(string name)
		{
			BaseGrid grid = TheGrid;
			if (grid == null || grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
				return;
			if (!TreeFunction.NodeIsLeaf(grid.Rows[grid.Row].Node))
				return;
			int col = grid.ColFixed + FPrjManualCalCols.ColFormula;
			grid[grid.Row, col, true] = Convert.ToString(grid[grid.Row, col]) + name;
			ValidFormulas(grid);
		}
		#endregion
	}
}
