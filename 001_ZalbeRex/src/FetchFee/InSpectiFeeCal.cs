/*
 * Manages fee groups and their fee items for a master-detail pair of grids whose rows are read and
 * written through SQL Server stored procedures. PrjFetchFeeCal serves the group table: it builds
 * its commands, hides adjustment coefficients equal to 1, and copies, pastes, imports and exports
 * groups together with their items. PrjFetchFeedetailCal serves the item table: it reloads items
 * when the selected group changes, fills defaults on insert, and shows and allows editing of the
 * rate only on rows whose unit is "%". Edits, deletes, showing the grid and the formula dialog
 * rerun a check of the calculation-base formulas that paints failing cells red. Edits also start a
 * tree-wide sum of rates. The two Cols classes give the data-column indices both classes rely on.
 */
using System;
using System.Drawing;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using C1.Win.C1FlexGrid;
using System.Collections.Specialized;
using System.Globalization;
using System.Windows.Forms;
using ZalbeRex.Function;

namespace ZalbeRex.FetchFee
{
	/// <summary>
	/// 规费计算机制类
	/// </summary>
	public class PrjFetchFeeCols
	{
		/// <summary>
		/// 取费组ID
		/// </summary>
		public static readonly int ColFeeSortID = 0;
		/// <summary>
		/// 取费组名称
		/// </summary>
		public static readonly int ColFeeSort = 1;
		/// <summary>
		/// 组成计算公式
		/// </summary>
		public static readonly int ColCalFormula = 2;
        /// <summary>
        /// 人工系数
        /// </summary>
        public static readonly int ColManualNum = 3;
        /// <summary>
        /// 材料系数
        /// </summary>
        public static readonly int ColMaterialNum = 4;
        /// <summary>
        /// 机械系数
        /// </summary>
        public static readonly int ColMachineNum = 5;
		//规费计算机制cols
	}
    /// <summary>
	/// 取费组操作
	/// </summary>
	public class PrjFetchFeeCal : PrjDataAccess
	{
        /// <summary>
        /// The caption holds two header lines separated by a newline. The three coefficient columns
        /// share one title on the first line and get their own labels on the second: labour,
        /// material and machinery.
        /// </summary>
        public PrjFetchFeeCal()
            : base()
        {
            //设置字段标题的形式。
            GridCaption = "FeeSortID|取费类别|CalFormula|调整系数|调整系数|调整系数\nFeeSortID|取费类别|CalFormula|人工|材料|机械";
            //使用的列定义
            m_ColIdex = new ColIdexs();

            // Marks data column 0, FeeSortID, as the key column for the base class.
            m_ColIdex.ID = 0;
        }
        /// <summary>
        /// Reports 2 as the frozen count, which covers FeeSortID and the fee category at data
        /// indices 0 and 1.
        /// </summary>
        public override int DataColFrozen { get { return 2; } }

		/// <summary>
		/// Ignores the row and adds no parameters, so the command lists every fee group. It is
		/// returned unexecuted, bound to m_Connection.
		/// </summary>
		public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
		{
			System.Data.SqlClient.SqlCommand cmd=(System.Data.SqlClient.SqlCommand)new System.Data.SqlClient.SqlCommand();
			cmd.Connection =m_Connection;
			cmd.CommandType = System.Data.CommandType.StoredProcedure;
			cmd.CommandText = "GS_ItemFetchFeeSort_SelectAll";

			return cmd;
		}

		/// <summary>
		/// Parameters for this command and for the insert and update commands come from
		/// ParameterDefine for the given row. They are added one by one, and the command is
		/// returned unexecuted.
		/// </summary>
		public override System.Data.SqlClient.SqlCommand Get_DeleteCommand(object row)
		{
			System.Data.SqlClient.SqlCommand cmd=(System.Data.SqlClient.SqlCommand)new System.Data.SqlClient.SqlCommand();
			cmd.Connection = this.m_Connection;
			cmd.CommandType = System.Data.CommandType.StoredProcedure;
			cmd.CommandText = "GS_ItemFetchFeeSort_Delete";
			System.Data.SqlClient.SqlParameter[] prams= ZalbeRex.Static.ParameterDefine.get_Delete_FeeMain(row);
			for(int i=0;i<prams.Length;i++)
				cmd.Parameters.Add(prams[i]);
			return cmd;
		}

		public override System.Data.SqlClient.SqlCommand Get_InsertCommand(object row)
		{
			System.Data.SqlClient.SqlCommand cmd=(System.Data.SqlClient.SqlCommand)new System.Data.SqlClient.SqlCommand();
			cmd.Connection = this.m_Connection;
			cmd.CommandType = System.Data.CommandType.StoredProcedure;
			cmd.CommandText = "GS_ItemFetchFeeSort_Insert";
			System.Data.SqlClient.SqlParameter[] prams= ZalbeRex.Static.ParameterDefine.get_Insert_FeeMain(row);
			for(int i=0;i<prams.Length;i++)
				cmd.Parameters.Add(prams[i]);
			return cmd;
		}

		public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row)
		{
			System.Data.SqlClient.SqlCommand cmd=(System.Data.SqlClient.SqlCommand)new System.Data.SqlClient.SqlCommand();
			cmd.Connection =m_Connection;
			cmd.CommandType = System.Data.CommandType.StoredProcedure;
			cmd.CommandText = "GS_ItemFetchFeeSort_Update";
			System.Data.SqlClient.SqlParameter[] prams= ZalbeRex.Static.ParameterDefine.get_Update_FeeMain(row);
			for(int i=0;i<prams.Length;i++)
				cmd.Parameters.Add(prams[i]);
			return cmd;
		}
        /// <summary>
        /// Blanks the displayed text of any adjustment coefficient whose value is 1, so only
        /// coefficients that change the fee stay visible. The stored value is untouched.
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                //表尾不处理
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count)
                    return;

                // Grid column numbers include the fixed columns, so they are shifted to data
                // indices. With one fixed column, grid column 4 becomes data column 3, the labour
                // coefficient.
                int CalDetailsCols = e.Col - grid.ColFixed;
                //取费计费基数
                if ( CalDetailsCols == PrjFetchFeeCols.ColMachineNum||
                    CalDetailsCols== PrjFetchFeeCols.ColManualNum ||
                    CalDetailsCols== PrjFetchFeeCols.ColMaterialNum 
                    )
                {
                    double dt=0;
                    try
                    {
                       // A null or non-numeric cell throws here and leaves dt at 0, so such a cell
                       // keeps its text.
                       dt =double.Parse( grid[e.Row, e.Col].ToString());
                    }
                    catch (Exception)
                    {

                    }
                     

                    // The comparison uses a tolerance of 1e-7 rather than strict equality, so a
                    // value read back as 0.99999999 is also blanked. A value of 1.05 is drawn
                    // normally.
                    if (Math.Abs(dt - 1.0) < 1e-07)
                        e.Text = "";
                }
            }
            catch (System.Exception ex)
            {
                // Exceptions from the checks or from cell access go to the shared grid exception
                // handler instead of interrupting painting.
                ExceptionFinction.HandleBaseGridExption(grid, ex);
            }
        }
        #region 打包复制相关 for handle nodes
        /// <summary>
        /// 将控件中已经加载的数据拷贝进粘贴板
        /// </summary>
        /// <param name="copyToData">粘贴板的内存</param>
        public override void CopyTo(ref object copyToData)
        {
            // The base copy runs first. The selected rows then replace copyToData only if at least
            // one row was found.
            base.CopyTo(ref copyToData);
            System.Data.DataSet ds = new DataSet();
            // Clone copies only the schema, so the copy table has the group table's columns, and
            // ImportRow then brings in each row's values.
            System.Data.DataTable tblCopyTo = TheDataTable.Clone();

            ArrayList nodeArray = new ArrayList();

            //SourceRow在用户选择的最上层行
            for (int SourceRow = ((C1.Win.C1FlexGrid.C1FlexGridBase)TheGrid).Selection.TopRow; SourceRow <= ((C1.Win.C1FlexGrid.C1FlexGridBase)TheGrid).Selection.BottomRow; ++SourceRow)
            {
                // Each grid row in the selection is bound to a DataRowView, whose underlying
                // DataRow is imported. The loop runs from the top to the bottom selected row
                // inclusive.
                System.Data.DataRowView view = (System.Data.DataRowView)((C1.Win.C1FlexGrid.C1FlexGridBase)TheGrid).Rows[SourceRow].DataSource;

                tblCopyTo.ImportRow(view.Row);
            }
            // With an empty selection, copyToData keeps whatever the base class set.
            if (tblCopyTo.Rows.Count <= 0)
                return;
            ds.Tables.Add(tblCopyTo);
            copyToData = ds;
        }

        /// <summary>
        /// 将复制的内存复制到控件中
        /// </summary>
        /// <param name="dt">内存</param>
        public override void PasteFrom(System.Data.DataSet dt)
        {
            // For every pasted group, a new fee category code is derived and the group is
            // inserted. Its fee items are then copied in the database from the source group to the
            // new one.
            base.PasteFrom(dt);
            foreach (System.Data.DataRow dr in dt.Tables[0].Rows)
            {
                try
                {
                    //生成新的 FeeSortCode //码 
                    string feesort = dr[PrjFetchFeeCols.ColFeeSort].ToString().Trim();
                    string newFeeSortString = "";
                    // A category with a dot after the first character is treated as a child code
                    // whose last two characters are a numeric suffix. A dot at position 0, or no
                    // dot at all, falls to the else branch.
                    if (feesort.IndexOf(".", 0) > 0)
                    {
                        // Searches categories starting with the code minus its last two characters
                        // and takes the largest two-character suffix, with spaces removed. For
                        // example, pasting "A.03" searches 'A.%'; if the largest suffix is "05",
                        // the new code is "A.06". Single quotes are doubled to keep the SQL
                        // literal valid.
                        string sql_seedrootCodeString = "select max(right(replace(FeeSort,' ',''),2)) from dbo.ItemFetchFeeSort where FeeSort like '" +
                                                            feesort.Remove(feesort.Length - 2, 2).Replace("'", "''") + "%'";
                        object o = TheModule.ExecuteScalar(CommandType.Text, sql_seedrootCodeString);
                        int nMaxSeedRootCode = CommonCSharp.Function.ToInt(o, -1, false);
                        nMaxSeedRootCode++;
                        // The "0#" format pads to at least two digits: 6 becomes "06", while 12
                        // stays "12".
                        newFeeSortString = feesort.Remove(feesort.Length - 2, 2) + nMaxSeedRootCode.ToString("0#");
                    }
                    else
                    {
                        // A code without a dot gets a new child of itself. For example, "A"
                        // searches 'A.%' and, with "05" as the largest suffix, becomes "A.06".
                        string sql_seedrootCodeString = "select max(right(replace(FeeSort,' ',''),2)) from dbo.ItemFetchFeeSort where FeeSort like '" + feesort.Replace("'", "''") + ".%'";
                        object o = TheModule.ExecuteScalar(CommandType.Text, sql_seedrootCodeString);
                        int nMaxSeedRootCode = CommonCSharp.Function.ToInt(o, -1, false);
                        nMaxSeedRootCode++;
                        newFeeSortString = feesort + "." + nMaxSeedRootCode.ToString("0#");

                    }

                    dr[PrjFetchFeeCols.ColFeeSort] = newFeeSortString;



                    // The row is inserted through UpdateData as an added row. The first returned
                    // parameter carries the new FeeSortID, which must be known before the items
                    // can be copied.
                    ArrayList @params = (ArrayList)UpdateData(true, dr, DataRowState.Added);
                    SqlParameter VarParam = (SqlParameter)@params[0];
                    long newFeeSortID = Convert.ToInt64(VarParam.Value, CultureInfo.InvariantCulture);
                    // The pasted row still holds the source group's ID in column 0, and that ID
                    // selects the items to duplicate.
                    long sourceFeeSortID = Convert.ToInt64(dr[PrjFetchFeeCols.ColFeeSortID], CultureInfo.InvariantCulture);
                    // Copies every item of the source group into the new group with one INSERT ...
                    // SELECT. Both IDs are integers formatted with the invariant culture, so they
                    // need no quoting.
                    string sqlstr = "INSERT INTO ItemFetchFee (FeeSortID, TreeCode, UserCode, Name, Unit, CalBase, Fee, IsShow) " +
                        " SELECT " + newFeeSortID.ToString(CultureInfo.InvariantCulture) + " AS Expr1, TreeCode, UserCode, Name, Unit, CalBase, Fee, IsShow FROM ItemFetchFee " +
                        " WHERE (FeeSortID = " + sourceFeeSortID.ToString(CultureInfo.InvariantCulture) + ")";
                    TheModule.ExecuteNonQuery(CommandType.Text, sqlstr);
                 


                }
                catch (System.Exception ex)
                {
                    // A failure on one row is shown in a message box, and the loop continues with
                    // the next pasted row.
                    MessageBox.Show(ex.Message);

                }
            }
        }
        #endregion
        /// <summary>
        /// 导入模数据库数据.适应导入模数文件。
        /// </summary>
        /// <param name="dt">导入的数据</param>
        /// <param name="ImportOption">导入选项.-1覆盖全部，1跳过全部，0询问</param>
        /// <returns>导入文件是否成功</returns>
        public override bool ImportFile(int RationSort, int VerInfo, DataSet dt, int ImportOption)
        {
            // Expects table 0 to hold groups and table 1 their items, the layout ExportFile
            // produces. Each group is inserted before its items so the items can take its new ID.
            foreach (DataRow row in dt.Tables[0].Rows)
            {
                // The copy is made with NewRow but never added to the table; it only carries
                // values into the insert command.
                DataRow data = dt.Tables[0].NewRow();
                for (int i = 0; i < row.ItemArray.Length; i++)
                    data[i] = row[i];
                SqlCommand cmd = Get_InsertCommand(data);
                object seed = null;
                // ImportOption is passed by reference, so a choice made while importing one record
                // (overwrite all, skip all or ask) can carry over to the following groups and
                // items.
                int result = ImportExportFunction.ImportRecord(cmd, null, null, ref ImportOption, ref seed);
                
                // Item rows are matched to the group by its source FeeSortID, compared as a string
                // in the filter expression.
                DataRow[] feedetails = dt.Tables[1].Select("FeeSortID='" + row[PrjFetchFeeCols.ColFeeSortID].ToString() + "'");
                foreach (DataRow feedetail in feedetails)
                {
                    // Reads the @FeeSortID parameter of the group's insert command after the
                    // import and writes that value into each item before the item insert is built.
                    feedetail[PrjFetchFeedetailCols.ColFeeSortID] = cmd.Parameters["@FeeSortID"].Value;
                    
                    SqlCommand feedetailcmd = TheModule.m_PrjFetchFeeDetail.Get_InsertCommand(feedetail);
                    int retfee = ImportExportFunction.ImportRecord(feedetailcmd, null, null, ref ImportOption, ref seed);

                }

                // Matched items are removed from table 1, so each item is inserted at most once,
                // even if its rewritten FeeSortID equals the source ID of a later group.
                foreach (DataRow feedetail in feedetails)
                    dt.Tables[1].Rows.Remove(feedetail);
            }

            // Returns true whatever the individual import results were.
            return true;
        }

        /// <summary>
        /// 将草图软件数据库中定额库数据导出。
        /// </summary>
        /// <param name="exportDb">导出的数据库，为空时使用当前数据库</param>
        /// <returns>导出</returns>
        public override DataSet ExportFile(string exportDb)
        {
            string DBNAME = TheModule.Connection.Database;
            try
            {
                // Builds a two-statement batch: the group procedure, which can be named without
                // EXEC because it opens the batch, followed by an item query. Items whose unit is
                // not "%" are exported with a rate of 100.
                string CommandString = "{0}.Dbo.GS_ItemFetchFeeSort_SelectAll;" +
                                        "SELECT [TreeID],[TreeCode],[UserCode],[Name],[Unit],[CalBase],Fee=CASE WHEN Unit='%' THEN [Fee] ELSE 100 END," +
                                        "[IsShow],[FeeSortID] FROM {0}.[dbo].[ItemFetchFee]";

                string ExportDb = "";
                if (exportDb != null && exportDb.Trim().Length > 0)
                    ExportDb = exportDb;
                else
                    ExportDb = TheModule.Connection.Database;

                // The target database name is wrapped in square brackets with any closing bracket
                // doubled, so it works as a quoted identifier in both statements.
                CommandString = string.Format(CommandString, "[" + ExportDb.Replace("]", "]]") + "]");

                // The result sets arrive as table 0 (groups) and table 1 (items), the order
                // ImportFile reads them in.
                DataSet dt = TheModule.ExecuteDataset(CommandType.Text, CommandString);

                return dt;
            }
            finally
            {
            }
        }

    }
    /// <summary>
    /// 定额规费费用计算机制类关联表
    /// </summary>
    public class PrjFetchFeedetailCols
    {
        /// <summary>
        /// These indices follow the column order of the item query in ExportFile and of the nine
        /// captions in PrjFetchFeedetailCal.
        /// </summary>
        public static readonly int ColTreeID = 0;
        public static readonly int ColTreeCode = 1;
        public static readonly int ColUserCode = 2;
        public static readonly int ColName = 3;
        public static readonly int ColUnit = 4;
        /// <summary>
        /// Holds a formula over other items' names. ValidFetchFee checks it, and the formula dialog
        /// edits it.
        /// </summary>
        public static readonly int ColCalBase = 5;
        /// <summary>
        /// The rate, in percent. It is shown and editable only on rows whose unit is "%".
        /// </summary>
        public static readonly int ColFee = 6;
        public static readonly int ColIsShow = 7;
        public static readonly int ColFeeSortID = 8;
    }
    
    /// <summary>
	/// 取费组关联操作
	/// </summary>
	public class PrjFetchFeedetailCal : PrjDataAccess
	{
        public PrjFetchFeedetailCal()
            : base()
		{
			//设置字段标题的形式。
			GridCaption = @"TreeId|TreeCode|编号|名称|单位|计算基数|费率(%)|是否打印|FeeSortID";
			//使用的列定义
			m_ColIdex = new ColIdexs();

			m_ColIdex.ID = 0;
            // Besides key column 0, column 1 is registered as the tree code column for the base
            // class.
            m_ColIdex.TreeCode = 1;
		}
        /// <summary>
        /// Reports 3 as the frozen count, covering TreeID, TreeCode and the user code.
        /// </summary>
        public override int DataColFrozen { get { return 3; } }


        /// <summary>
        /// Parameters come from the given row. OnParentGrid_SelChange reloads this grid by passing
        /// the selected group's FeeSortID to UpdateData.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = this.m_Connection;
            cmd.CommandType = System.Data.CommandType.StoredProcedure;
            cmd.CommandText = "GS_ItemFetchFee_SelectAllWFeeSortIDLogic";
            SqlParameter[] prams = ZalbeRex.Static.ParameterDefine.get_SELECT_FeeDetail(row);
            for (int i = 0; i < prams.Length; i++)
                cmd.Parameters.Add(prams[i]);
            return cmd;
        }

        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = this.m_Connection;
            cmd.CommandType = System.Data.CommandType.StoredProcedure;
            cmd.CommandText = "GS_ItemFetchFee_Delete";
            SqlParameter[] prams = ZalbeRex.Static.ParameterDefine.get_Delete_FeeDetail(row);
            for (int i = 0; i < prams.Length; i++)
                cmd.Parameters.Add(prams[i]);
            return cmd;
        }

        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = this.m_Connection;
            cmd.CommandType = System.Data.CommandType.StoredProcedure;
            cmd.CommandText = "GS_ItemFetchFee_Insert";
            SqlParameter[] prams = ZalbeRex.Static.ParameterDefine.get_Insert_FeeDetail(row);
            for (int i = 0; i < prams.Length; i++)
                cmd.Parameters.Add(prams[i]);
            return cmd;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = this.m_Connection;
            cmd.CommandType = System.Data.CommandType.StoredProcedure;
            cmd.CommandText = "GS_ItemFetchFee_Update";
            SqlParameter[] prams = ZalbeRex.Static.ParameterDefine.get_Update_FeeDetail(row);
            for (int i = 0; i < prams.Length; i++)
                cmd.Parameters.Add(prams[i]);
            return cmd;
        }

        /// <summary>
        /// Keeps the item grid in step with the group grid. Header and out-of-range rows are
        /// ignored; otherwise the selected group's items are loaded and its formula is shown.
        /// </summary>
        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            if (grid == null)
                return;
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
                return;
            Row r = grid.Rows[grid.Row];
            try
            {
                // The parent's fixed column count is added to the data index before reading
                // FeeSortID, because grid cells include fixed columns.
                TheGrid.UpdateData(true, r[grid.Cols.Fixed + PrjFetchFeeCols.ColFeeSortID], null);

                // TheGrid.UserData is expected to hold the control that displays the group
                // formula. A failing cast or an empty cell ends in the shared exception handler.
                Control user = (Control)TheGrid.UserData;
                user.Text = r[grid.Cols.Fixed + PrjFetchFeeCols.ColCalFormula].ToString();//更新计算公式
            }
            catch (System.Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, null);
            }
        }

        /// <summary>
        /// Empty fee, unit and name cells get defaults of 100, "元" and "未命名"; filled cells keep
        /// their values. IsShow is always set to 1.
        /// </summary>
        public override void OnBeforeInsertFromUI(DataRow dRow, Row gridRow, int colFixed, Row parentGridRow, int parentColFixed, Object UserData)
        {
            if (dRow == null)
                return;
            if (gridRow != null)
            {

                if (gridRow[colFixed + PrjFetchFeedetailCols.ColFee] == null)
                    gridRow[colFixed + PrjFetchFeedetailCols.ColFee] = 100;
                if (gridRow[colFixed + PrjFetchFeedetailCols.ColUnit] == null)
                    gridRow[colFixed + PrjFetchFeedetailCols.ColUnit] = "元";
                if (gridRow[colFixed + PrjFetchFeedetailCols.ColName] == null)
                    gridRow[colFixed + PrjFetchFeedetailCols.ColName] = "未命名";
                gridRow[PrjFetchFeedetailCols.ColIsShow + colFixed] = 1;
                // Defaults are written to the grid row first so that this mapping copies them into
                // the data row.
                MapC1Row2DataRow(gridRow, dRow, colFixed);
            }
            // Set after the mapping, and even when there is no grid row, so the item always points
            // to the parent group's FeeSortID.
            dRow[PrjFetchFeedetailCols.ColFeeSortID] = parentGridRow[parentColFixed + PrjFetchFeeCols.ColFeeSortID];
        }
        /// <summary>
        /// 删除行后重新检查取费公式
        /// </summary>
        /// <param name="grid">数据表格</param>
        /// <param name="row">行索引</param>
        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            // A deleted item may be a name that other formulas refer to, so the formulas are
            // checked again.
            base.OnAfterDeleteRows(grid, row);
            ValidFetchFee(grid);
        }

        /// <summary>
        /// Cancels editing of the rate unless the row's unit cell is exactly "%". For example, a
        /// row in "元" cannot be given a rate.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            if (grid == null)
                return ;
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
                return ;
            int CalDetailsCols = e.Col - grid.Cols.Fixed;
            if (CalDetailsCols == PrjFetchFeedetailCols.ColFee)
                e.Cancel = grid[e.Row, grid.Cols.Fixed + PrjFetchFeedetailCols.ColUnit].Equals("%") == false ;
        }

        /// <summary>
        /// Sets the unit choices to empty, "元" or "%" before the grid is shown, then checks all
        /// formulas once so that errors are marked from the start.
        /// </summary>
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            //定义百分比输入格式
            grid.Cols[grid.Cols.Fixed + PrjFetchFeedetailCols.ColUnit].ComboList = "|元|%";
            // The "..." combo list gives calculation-base cells a button that raises
            // OnCellButtonClick and opens the formula dialog.
            grid.Cols[grid.Cols.Fixed + PrjFetchFeedetailCols.ColCalBase].ComboList = "...";

            ValidFetchFee(grid);
        }
        /// <summary>
        /// Mirrors OnBeforeEdit: the rate cell is drawn empty unless the unit is "%", and the
        /// stored value is left as it is.
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                base.OnDrawOwnerCell(grid,e);

                //表尾不处理
                if (grid == null)
                    return ;
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return ;

                int CalDetailsCols = e.Col - grid.Cols.Fixed;
                //取费计费基数
                if (CalDetailsCols == PrjFetchFeedetailCols.ColFee && e.Row >= grid.Rows.Fixed)
                {

                    if (grid[e.Row, grid.Cols.Fixed+PrjFetchFeedetailCols .ColUnit].Equals("%") == false)
                        e.Text = "";
                }
            }
            catch (System.Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        /// <summary>
        /// Collects each item's name and calculation base as a formula, adds named constants from
        /// the foundation database, runs the group check and paints calculation-base cells red on
        /// error. Any exception ends the check without a message.
        /// </summary>
        void ValidFetchFee(BaseGrid grid)
        {
            try
            {
                //取费公式检查
                CustomFormula.FormulaGroup TheFormulas = new CustomFormula.FormulaGroup();

                // Empty name or base cells become empty strings, so every data row yields one
                // formula, in grid order.
                for (int i = grid.Rows.Fixed; i < grid.Rows.Count; ++i)
                {
                    string calname = "";
                    string calbase = "";
                    if (grid[i, grid.ColFixed + PrjFetchFeedetailCols.ColName] != null)
                        calname =  grid[i, grid.ColFixed + PrjFetchFeedetailCols.ColName].ToString();
                    if (grid[i, grid.ColFixed + PrjFetchFeedetailCols.ColCalBase] != null)
                        calbase = grid[i,  grid.ColFixed +PrjFetchFeedetailCols.ColCalBase].ToString();

                    TheFormulas.TheFormulas.Add(new CustomFormula.Formula(calname, calbase));
                }



                #region 自定义系数

                SqlParameter[] para=new SqlParameter[1];
                // Declares one input integer parameter, @Sort, with ConstnFormula.ConstFormula as
                // its value.
                para[0]=new SqlParameter("@Sort",SqlDbType.Int,4,ParameterDirection.Input,false,10,0,"",DataRowVersion.Proposed,ZalbeRex.Static.ConstnFormula.ConstFormula);

               

                // Uses the connection string from FoundationConnstr rather than this grid's
                // connection, so the constants are read from that database.
                DataSet tt1 = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(VbLibrary.DataLayer.FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljConst_SelectAll]",para);
                int nRowCount1 = tt1.Tables [0].Rows.Count ;

                if (nRowCount1 > 0)
                {
                    for (int ii = 0; ii <= nRowCount1-1; ++ii)
                        TheFormulas.TheConsts.Add(tt1.Tables[0].Rows[ii][ZalbeRex.Static.ConsntCols.ColName].ToString());

                }
                
                #endregion

                string sErrorStrings = null;
                // All base cells are reset to the normal colour before the check, so red marks
                // from an earlier run disappear once the error is gone.
                for (int i = grid.Rows.Fixed; i < grid.Rows.Count; ++i)
                    grid.GetCellRange(i, grid.ColFixed + PrjFetchFeedetailCols.ColCalBase).StyleNew.BackColor = grid.Colors.CellBackNormal;

                CustomFormula.FormulaGroupError checkResult = CustomFormula.FormulaGroupOp.CheckFormulaGroupIsValid(TheFormulas, ref sErrorStrings);

                if (checkResult != CustomFormula.FormulaGroupError.Ok)
                {
                    //结合提示到表格中
                    string gTEMP = "由于{0}项有{1}的错误，导致取费公式有误！";
                    // The tip names the failing item from sErrorStrings and the error kind from
                    // checkResult.
                    gTEMP = string.Format(gTEMP, sErrorStrings, checkResult);
                    BaseForm.ShowGridTip(grid, gTEMP, EnumStatusMode.Warring);
                    //将有错误的条件变色
                    for (int iRow = grid.Rows.Fixed; iRow < grid.Rows.Count; ++iRow)
                    {
                        // The red marking is a substring test: every row whose base contains the
                        // error text anywhere, including inside a longer name, is painted.
                        string s = grid[iRow, grid.ColFixed + PrjFetchFeedetailCols.ColCalBase].ToString();
                        //比较条件是否包含错误项目
                        if (s.Trim().IndexOf(sErrorStrings) >= 0)
                            grid.GetCellRange(iRow, grid.ColFixed + PrjFetchFeedetailCols.ColCalBase).StyleNew.BackColor = Color.Red;
                        else
                            grid.GetCellRange(iRow, grid.ColFixed + PrjFetchFeedetailCols.ColCalBase).StyleNew.BackColor = grid.Colors.CellBackNormal;
                    }
                }
            }
            catch (System.Exception)
            {
                
                
            }

        }

        /// <summary>
        /// Opens the formula dialog on the clicked cell with the current names and cell text. On OK
        /// the formula is written back, and the check reruns either way.
        /// </summary>
        public override void OnCellButtonClick(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            base.OnCellButtonClick(grid, e);
            ZalbeRex.Dialog.DlgFormula.DlgFormula df = new Dialog.DlgFormula.DlgFormula();
            string temp = "";
            if (grid[e.Row, e.Col] != null)
                temp = grid[e.Row, e.Col].ToString();
            if (df.ShowDialog(getNamelist(grid), temp, true, false) == DialogResult.OK)
                grid[e.Row, e.Col, true] = df.m_Formula;

            ValidFetchFee(grid);
        }
        /// <summary>
        /// 获取当前命名列表
        /// </summary>
        /// <value>当前命名列表</value>
        public System.Collections.Specialized.StringCollection getNamelist(BaseGrid grid)
        {
            // Builds the list of non-empty item names in grid order without duplicates, including
            // the name of the row being edited.
            System.Collections.Specialized.StringCollection nl = new System.Collections.Specialized.StringCollection();
            for (int i = grid.Rows.Fixed; i <= grid.Rows.Count - 1; i++)
            {
                string NewCol = "";
                if (grid[i, grid.Cols.Fixed + PrjFetchFeedetailCols.ColName] != null)
                    NewCol = grid[i, grid.Cols.Fixed + PrjFetchFeedetailCols.ColName].ToString();
                if (NewCol.Length > 0)
                {
                    if (nl.Contains(NewCol) == false)
                        nl.Add(NewCol);
                }
            }
            return nl;
        }



        /// <summary>
        /// After an edit the formulas are checked. Rates are then summed over the tree from the
        /// root of the edited row's node, with AggreteFunction deciding how child rows combine.
        /// </summary>
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            ValidFetchFee(grid);
            //求和
            AggreteMultiColsFunction aggrefunc = new AggreteMultiColsFunction(AggreteFunction);
            try
            {
                Node node = grid.Rows[e.Row].Node;
                Node RootNode = node.GetNode(NodeTypeEnum.Root);
                if (RootNode == null)
                    return;
                ArrayList allNode = new ArrayList();
                // Only the rate column is passed, offset by TheGrid's fixed columns.
                TreeFunction.AggreteNode(grid, RootNode, new int[] { this.TheGrid.ColFixed + PrjFetchFeedetailCols.ColFee }, 0, true, aggrefunc, ref allNode);
            }
            catch (Exception ex)
            {
                throw ex;
            }

        }

        /// <summary>
        /// Sums the rate column over the given rows only when all of them are in "%" and share the
        /// first row's calculation base; otherwise it returns null. For example, rows with 10 and
        /// 5, both in "%" with the same base, give {15}, while any row in "元" gives null.
        /// </summary>
        private double[] AggreteFunction(ArrayList _rows, int[] cols, int colPercent)
        {
            double res = 0;
            object tb = ((Node)_rows[0]).Row[this.TheGrid.ColFixed + PrjFetchFeedetailCols.ColCalBase];
            for (int i = 0; i < _rows.Count; ++i)
            {
                Row rw = ((Node)_rows[i]).Row;
                object unit = rw[this.TheGrid.ColFixed + PrjFetchFeedetailCols.ColUnit];
                if ("%".Equals(unit) == false)
                    return null;
                object tbResolve = rw[this.TheGrid.ColFixed + PrjFetchFeedetailCols.ColCalBase];
                // A null base on the first row also yields null, because the first row then fails
                // this test.
                if (tbResolve == null || tbResolve.Equals(tb) == false)
                    return null;
                object val = rw[cols[0]];
                res = CommonCSharp.Function.Add(res, val);
            }
            return new double[] { res };
        }

    }
}
