/*
 * Connects a tree of stone price rows to SQL Server stored procedures and handles the C1FlexGrid
 * child grid that shows them, one tree set per gljcode of the parent grid's current row. Leaf rows
 * carry prices, and their totals are computed in SQL from the stored row. Those totals are rolled
 * up to the tree root with percent weighting, and the roots are then summed into the parent grid's
 * price cells. Edits, price picks, deletes and tree moves rerun this chain in the same order: row
 * total, then tree sums, then parent. Rows with a price ID refuse children, and paste copies a
 * subtree in SQL under a new four-digit-segment tree code.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using ZalbeRex.Function;
using ZalbeRex.Static;
using System.Data;
using ZalbeRex.FlexMultiColumnDropDown;

namespace ZalbeRex.PrjStone
{
    public class PrjStoneTreecal : PrjDataAccess
    {
        /// <summary>
        /// The caption has two header rows split by "\n", each with 23 "|"-separated titles. The
        /// first row repeats "项目单价" over three columns and "弃料单价" over two, and the second row
        /// names each of those sub-columns.
        /// </summary>
        public PrjStoneTreecal()
        {
            GridCaption = "treeid|treecode|gljcode|编号|项目名称|单位|amount|priceId|" +
                 "项目单价|项目单价|项目单价|清除率(%)|QLID|弃料单价|弃料单价|弃料率(%)|折算系数|比例(%)|合计|备注|limitprice|limitPriceQL|limitTotal\n" +
                  "treeid|treecode|gljcode|编号|项目名称|单位|amount|priceId|" +
                  "单价    |单位换算系数|编号    |清除率(%)|QLID|单价    |编号    |弃料率(%)|折算系数|比例(%)|合计|备注|limitprice|limitPriceQL|limitTotal";
            // Tells the base class which data columns hold the row id and the tree code used for
            // the tree structure.
            m_ColIdex = new ColIdexs();
            m_ColIdex.ID = PrjStoneTreeCols.ColTreeId;
            m_ColIdex.TreeCode = PrjStoneTreeCols.ColTreeCode;

        }
        /// <summary>
        /// Returns a constant 4 whatever the column layout is.
        /// </summary>
        public override int DataColFrozen
        {
            get { return 4; }
        }
        /// <summary>
        /// Builds the command but does not run it. It uses the shared m_Connection, and its
        /// parameters come from the row through ParameterDefine.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand Command = new SqlCommand();
            Command.Connection = m_Connection;
            Command.CommandType = CommandType.StoredProcedure;
            Command.CommandText = "GS_SSLPriceTree_Select";
            SqlParameter[] arrayParameters = ParameterDefine.get_SELECT_StoneTree(row);
            for (int i = 0; i < arrayParameters.Length; i++)
                Command.Parameters.Add(arrayParameters[i]);
            return Command;
        }
        /// <summary>
        /// Same pattern as the select command, calling the delete procedure with the delete
        /// parameter set.
        /// </summary>
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand Command = new SqlCommand();
            Command.Connection = m_Connection;
            Command.CommandType = CommandType.StoredProcedure;
            Command.CommandText = "GS_SSLPriceTree_Delete";
            SqlParameter[] arrayParameters = ParameterDefine.get_DELETE_StoneTree(row);
            for (int i = 0; i < arrayParameters.Length; i++)
                Command.Parameters.Add(arrayParameters[i]);
            return Command;
        }
        /// <summary>
        /// Same pattern, calling the update procedure with the update parameter set.
        /// </summary>
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand Command = new SqlCommand();
            Command.Connection = m_Connection;
            Command.CommandType = CommandType.StoredProcedure;
            Command.CommandText = "GS_SSLPriceTree_Update";
            SqlParameter[] arrayParameters = ParameterDefine.get_UPDATE_StoneTree(row);
            for (int i = 0; i < arrayParameters.Length; i++)
                Command.Parameters.Add(arrayParameters[i]);
            return Command;
        }
        /// <summary>
        /// Same pattern, calling the insert procedure with the insert parameter set.
        /// </summary>
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand Command = new SqlCommand();
            Command.Connection = m_Connection;
            Command.CommandType = CommandType.StoredProcedure;
            Command.CommandText = "GS_SSLPriceTree_Insert";
            SqlParameter[] arrayParameters = ParameterDefine.get_INSERT_StoneTree(row);
            for (int i = 0; i < arrayParameters.Length; i++)
                Command.Parameters.Add(arrayParameters[i]);
            return Command;
        }
        /// <summary>
        /// Reloads this grid with the tree set of the gljcode on the parent's new current row. The
        /// parent's cell is read at its ColFixed offset, because the parent's data columns start
        /// after its fixed columns.
        /// </summary>
        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            //'grid'为父表格，'theGrid'为子表格.
            //父表格重新定位后，会触发此处
            if (grid == null)
                return;
            // Skips header rows and out-of-range positions, so nothing is loaded while the parent
            // has no data row selected.
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
                return;
            Row row = grid.Rows[grid.Row];
            try
            {
                TheGrid.UpdateData(true, row[grid.ColFixed + PrjStoneMainCols.ColGljCode], null);//所有的树对象（同一个工程）共用一个grid
            }
            catch (Exception ex)
            {
                // Load failures go to the shared handler instead of escaping the selection event.
                ExceptionFinction.HandleOtherExption(ex, null);
            }

        }
        /// <summary>
        /// Grid values are copied into the DataRow first, so the defaults below overwrite whatever
        /// price fields the grid held. With these defaults, getPrice's formula gives
        /// (0*1*(100+0)/100 + 0*0/100)*1 = 0, so a new row adds nothing to any total.
        /// </summary>
        public override void OnBeforeInsertFromUI(DataRow dRow, Row gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
        {
            if (dRow == null)
                return;
            if (gridRow != null)
                MapC1Row2DataRow(gridRow, dRow, colFixed);
            // Links the new row to its parent row through gljcode. parentGridRow is read without a
            // null check, so callers must pass it.
            dRow[PrjStoneTreeCols.ColGljCode] = parentGridRow[parentColFixed + PrjStoneMainCols.ColGljCode];

            // A price ID of -1 marks a row with no picked price. OnBeforeEdit locks prices only
            // when the ID is above 0, and OnBeforeNodeInsertChild blocks children when the ID is 0
            // or more, so -1 keeps both open.
            dRow[PrjStoneTreeCols.ColPriceID] = -1;
            dRow[PrjStoneTreeCols.ColPriceQlID] = -1;
            dRow[PrjStoneTreeCols.ColPriceZSNum] = 1;
            dRow[PrjStoneTreeCols.ColPrice] = 0;
            dRow[PrjStoneTreeCols.ColPricenum] = 1;
            dRow[PrjStoneTreeCols.ColPriceQl] = 0;
            dRow[PrjStoneTreeCols.ColpriceQLNum] = 0;
            dRow[PrjStoneTreeCols.ColQcNum] = 100;
            dRow[PrjStoneTreeCols.ColTotal] = 0;
            dRow[PrjStoneTreeCols.Coltotalpercent] = 100;
            // The grid row, when there is one, is filled as well as the DataRow, so the new row
            // shows the defaults straight away.
            if (gridRow != null)
            {
                gridRow[colFixed + PrjStoneTreeCols.ColPriceID] = -1;
                gridRow[colFixed + PrjStoneTreeCols.ColPriceQlID] = -1;
                gridRow[colFixed + PrjStoneTreeCols.ColPrice] = 0;
                gridRow[colFixed + PrjStoneTreeCols.ColPricenum] = 1;
                gridRow[colFixed + PrjStoneTreeCols.ColPriceQl] = 0;
                gridRow[colFixed + PrjStoneTreeCols.ColpriceQLNum] = 0;
                gridRow[colFixed + PrjStoneTreeCols.ColQcNum] = 100;
                gridRow[colFixed + PrjStoneTreeCols.ColPriceZSNum] = 1;
                gridRow[colFixed + PrjStoneTreeCols.ColTotal] = 0;
                gridRow[colFixed + PrjStoneTreeCols.Coltotalpercent] = 100;
            }
            // The limit prices and limit total are set only on the DataRow, not on the grid row.
            dRow[PrjStoneTreeCols.ColPriceLimit] = 0;
            dRow[PrjStoneTreeCols.ColPriceLimitQL] = 0;
            dRow[PrjStoneTreeCols.ColLimitTotal] = 0;
            // The grid row gets the parent's gljcode as well, so it matches the DataRow.
            if (gridRow != null)
                gridRow[colFixed + PrjStoneTreeCols.ColGljCode] = parentGridRow[parentColFixed + PrjStoneMainCols.ColGljCode];
        }
        /// <summary>
        /// Decides per cell whether editing may start, and sets drop-down lists on leaf rows. Any
        /// exception, such as a price ID cell that does not parse, is swallowed, which leaves the
        /// cell editable.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            try
            {
                // Header rows and positions outside the grid are ignored.
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count)
                    return;
                // col is the data column index, so it can be compared with the PrjStoneTreeCols
                // constants.
                int col = e.Col - grid.ColFixed;
                // Only leaf rows hold prices. Rows that have children are treated as group rows.
                if (TreeFunction.NodeIsLeaf(grid.Rows[e.Row].Node))
                {//叶子节点
                    #region 设置下拉框列表（限定名称和编号的输入范围）

                    if (e.Col == grid.ColFixed + PrjStoneTreeCols.ColName)
                    {
                        // Builds a combo list from the non-blank names in ProjPrice where
                        // PriceSort is 8. For names A and B it gives "|||A|B||". When every name
                        // is blank the result is "||||", which is reset to an empty list below.
                        string tem = "";
                        string sqltext = "SELECT name FROM dbo.ProjPrice WHERE PriceSort = 8 ";
                        DataTable dt = TheModule.ExecuteDataset(System.Data.CommandType.Text, sqltext).Tables[0];
                        if (dt != null && dt.Rows.Count > 0)
                        {
                            for (int i = 0; i < dt.Rows.Count; i++)
                            {
                                if (dt.Rows[i][0].ToString().Trim().Length <= 0)
                                    continue;
                                tem += dt.Rows[i][0].ToString() + "|";
                            }
                            tem = "|||" + tem + "|";
                            if (tem.Equals("||||"))
                                tem = "";
                        }
                        else
                            tem = "";
                        grid.GetCellRange(e.Row, e.Col).StyleNew.ComboList = tem;
                    }
                    if (PrjStoneTreeCols.ColPriceQlcode == col || PrjStoneTreeCols.ColPriceCode == col)
                    {
                        // In C1FlexGrid a ComboList of "..." shows an ellipsis button. Clicking it
                        // reaches OnCellButtonClick, which opens the price drop-down.
                        grid.GetCellRange(e.Row, e.Col).StyleNew.ComboList = "...";
                    }
                    #endregion

                    //如果是套价行，价格项不能修改
                    int tem_priceid = int.Parse(grid[e.Row, grid.ColFixed + PrjStoneTreeCols.ColPriceID].ToString());
                    int tem_priceqlid = int.Parse(grid[e.Row, grid.ColFixed + PrjStoneTreeCols.ColPriceQlID].ToString());
                    // A row whose price was picked from the list (ID above 0) has its unit price
                    // locked, and the same holds for the waste price through its own ID. A value
                    // of 0 keeps the price editable here, but it blocks children in
                    // OnBeforeNodeInsertChild.
                    if (PrjStoneTreeCols.ColPrice == col && tem_priceid > 0)
                        e.Cancel = true;
                    if (PrjStoneTreeCols.ColPriceQl == col && tem_priceqlid > 0)
                        e.Cancel = true;


                }
                else//非子节点行
                {   //主材单价、清除、弃料、弃料数量、编号等不应该修改
                    // Group rows get their values from aggregation, so their price, rate, factor
                    // and code cells cannot be edited.
                    if (PrjStoneTreeCols.ColPrice == col || PrjStoneTreeCols.ColPriceQl == col || PrjStoneTreeCols.ColpriceQLNum == col || PrjStoneTreeCols.ColQcNum == col
         || PrjStoneTreeCols.ColPriceQlcode == col || PrjStoneTreeCols.ColPriceCode == col || PrjStoneTreeCols.ColPricenum == col)
                        e.Cancel = true;
                }
                //合计列不应该修改
                if (PrjStoneTreeCols.ColTotal == col)
                    e.Cancel = true;

            }
            catch (System.Exception)
            {
            }
        }
        /// <summary>
        /// Changes only the displayed text, never the cell value. Neutral values are blanked: 0 in
        /// the price, total and factor columns of leaves, 100 in the clearance rate, 1 in the unit
        /// factor, and 100 in the percent column on every row. If a cell does not parse as a
        /// number, such as an empty one, the outer catch leaves the rest of the cell's text
        /// unchanged.
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                return;
            if (e.Col < 0 || e.Col >= grid.Cols.Count)
                return;
            // The leaf test is done before the try, so a failure here is not caught by it.
            bool isLeaf = TreeFunction.NodeIsLeaf(grid.Rows[e.Row].Node);
            int col = e.Col - grid.ColFixed;
            try
            {
                if (isLeaf)
                {//叶子节点
                    if (PrjStoneTreeCols.ColPrice == col || PrjStoneTreeCols.ColPriceQl == col || PrjStoneTreeCols.ColpriceQLNum == col
                        || PrjStoneTreeCols.ColTotal == col || PrjStoneTreeCols.ColPriceZSNum == col)
                    {//合计、"折算系数"、"项目单价"、"清除弃料单价"、弃料数量"，为0时，显示为空白
                        // The tolerance is 1e-7, so a stored 0.00000005 shows blank while 0.001
                        // still shows.
                        double v = double.Parse(grid[e.Row, e.Col].ToString());
                        if (Math.Abs(v) < 0.0000001)
                            e.Text = "";
                    }
                    if (PrjStoneTreeCols.ColQcNum == col)//"清除率",为100时，显示为空白
                    {
                        double v = double.Parse(grid[e.Row, e.Col].ToString());
                        if (Math.Abs(v - 100) < 0.0000001)
                            e.Text = "";
                    }
                    if (PrjStoneTreeCols.ColPricenum == col)  //"单位换算系数，为1时，显示为空白
                    {
                        double v = double.Parse(grid[e.Row, e.Col].ToString());
                        if (Math.Abs(v - 1) < 0.0000001)
                            e.Text = "";
                    }
                }
                else//非子节点行
                {
                    // Group rows hide all of these columns whatever they hold, because their
                    // values are not used as prices.
                    if (PrjStoneTreeCols.ColPrice == col || PrjStoneTreeCols.ColPriceQl == col || PrjStoneTreeCols.ColpriceQLNum == col || PrjStoneTreeCols.ColQcNum == col ||
                         PrjStoneTreeCols.ColPricenum == col
                        )//"项目单价"、"清除"、"清除弃料单价"、弃料数量"、"清除率(%)"，显示为空白
                    {
                        try
                        {
                            e.Text = "";
                        }
                        catch (System.Exception)
                        { }
                    }
                }
                //比例(%)，为100时,显示为空白
                if (PrjStoneTreeCols.Coltotalpercent == col)
                {
                    // Applies to both leaf and group rows. A row that takes its full share (100)
                    // shows blank.
                    double v = double.Parse(grid[e.Row, e.Col].ToString());
                    if (Math.Abs(v - 100) < 0.0000001)
                        e.Text = "";
                }

            }
            catch (System.Exception)
            { }
        }
        /// <summary>
        /// Opens a multi-column price picker for the two price-code columns. The candidate list is
        /// queried before the column is checked, and an empty result means no picker is shown.
        /// </summary>
        public override void OnCellButtonClick(BaseGrid grid, RowColEventArgs e)
        {
            base.OnCellButtonClick(grid, e);
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                return;
            if (e.Col < 0 || e.Col >= grid.Cols.Count)
                return;
            #region 石材单价多列下拉框


            DataTable theCboDataSource = TheModule.ExecuteDataset(System.Data.CommandType.Text, "dbo.GS_Get_StonePriceInEgineerPrice").Tables[0];
            if (theCboDataSource.Rows.Count <= 0)
                return;
            // The waste price code cell shows the code, and the picker writes its value into the
            // QlID column. BidColumnIndex 0 and the 10 are passed to the drop-down as they are.
            if (e.Col == grid.ColFixed + PrjStoneTreeCols.ColPriceQlcode)
            {
                //设置数据源
                int ValueColumnIndex = grid.ColFixed + PrjStoneTreeCols.ColPriceQlID;
                int DisplayColumnIndex = grid.ColFixed + PrjStoneTreeCols.ColPriceQlcode;
                int BidColumnIndex = 0;
                MultiColumnDropDown m = new MultiColumnDropDown(grid, theCboDataSource, e.Row, DisplayColumnIndex, ValueColumnIndex, BidColumnIndex, 10);
                // ReservePar carries the grid, so the close callback knows which grid to write
                // into.
                m.ReservePar = grid;
                m.TheWhenClosed = new WhenClosed(DoWhenClosed);
                m.Show();
            }
            else
                if (e.Col == grid.ColFixed + PrjStoneTreeCols.ColPriceCode)
                {
                    //设置数据源
                    int ValueColumnIndex = grid.ColFixed + PrjStoneTreeCols.ColPriceID;
                    int DisplayColumnIndex = grid.ColFixed + PrjStoneTreeCols.ColPriceCode;
                    int BidColumnIndex = 0;
                    MultiColumnDropDown m = new MultiColumnDropDown(grid, theCboDataSource, e.Row, DisplayColumnIndex, ValueColumnIndex, BidColumnIndex, 10);
                    m.ReservePar = grid;
                    m.TheWhenClosed = new WhenClosed(DoWhenClosedprice);
                    m.Show();
                }

            #endregion
        }
        /// <summary>
        /// Runs when the waste price picker closes. It writes into grid.Row, the current row at
        /// close time, and does nothing when win.grid is null. The selected entry's base price,
        /// unit price, id and code fill the waste price columns.
        /// </summary>
        private void DoWhenClosed(object par, MultiColumnDropDown win)
        {
            BaseGrid grid = (BaseGrid)par;
            if (win.grid == null)
                return;
            grid[grid.Row, grid.ColFixed + PrjStoneTreeCols.ColPriceLimitQL, true] = win.grid["基价"];
            grid[grid.Row, grid.ColFixed + PrjStoneTreeCols.ColPriceQl, true] = win.grid["单价"];
            grid[grid.Row, grid.ColFixed + PrjStoneTreeCols.ColPriceQlID, true] = win.grid["代号"];
            grid[grid.Row, grid.ColFixed + PrjStoneTreeCols.ColPriceQlcode, true] = win.grid["单价编号"];
            //计算各套价行的总价（合计）
            getPrice(grid);
            getSumpriceNode(grid);
            //更新到主材表
            getSumPriceToMain(grid);
        }
        /// <summary>
        /// Mirrors DoWhenClosed for the main unit price, and also copies the picked entry's unit
        /// into the row.
        /// </summary>
        private void DoWhenClosedprice(object par, MultiColumnDropDown win)
        {
            BaseGrid grid = (BaseGrid)par;
            if (win.grid == null)
                return;
            grid[grid.Row, grid.ColFixed + PrjStoneTreeCols.ColPriceLimit, true] = win.grid["基价"];
            grid[grid.Row, grid.ColFixed + PrjStoneTreeCols.ColPrice, true] = win.grid["单价"];
            grid[grid.Row, grid.ColFixed + PrjStoneTreeCols.ColPriceID, true] = win.grid["代号"];
            grid[grid.Row, grid.ColFixed + PrjStoneTreeCols.ColPriceCode, true] = win.grid["单价编号"];
            grid[grid.Row, grid.ColFixed + PrjStoneTreeCols.ColUnit, true] = win.grid["单位"];
            //计算各套价行的总价（合计）
            getPrice(grid);
            getSumpriceNode(grid);
            //更新到主材表
            getSumPriceToMain(grid);
        }
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            // Shows totals with two decimals. The stored value is not rounded.
            grid.Cols[grid.ColFixed + PrjStoneTreeCols.ColTotal].Format = "0.00";
        }
        /// <summary>
        /// Changes to unit, user code, memo or name do not affect any price, so only edits in other
        /// columns start the recalculation chain.
        /// </summary>
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            if (e.Col != grid.Cols.Fixed + PrjStoneTreeCols.ColUnit
        && e.Col != grid.Cols.Fixed + PrjStoneTreeCols.ColUserCode
        && e.Col != grid.Cols.Fixed + PrjStoneTreeCols.ColMemo
        && e.Col != grid.Cols.Fixed + PrjStoneTreeCols.ColName)
            {
                //计算各套价行的总价（合计）
                getPrice( grid );

                //计算各节点价格总和
                getSumpriceNode(grid);

                //更新到主材表
                getSumPriceToMain(grid);
            }
        }
        /// <summary>
        /// Deleting rows leaves the other row totals as they were, so only the tree sums and the
        /// parent price are redone.
        /// </summary>
        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            getSumpriceNode(grid);
            getSumPriceToMain(grid);
        }
        /// <summary>
        /// The sums are rerun in this before-hook, and canDo is left as it is.
        /// </summary>
        public override void OnBeforeNodeDegrade(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)
        {
            getSumpriceNode(grid);
            getSumPriceToMain(grid);
        }
        /// <summary>
        /// A new row's total is 0 from the defaults, so only the aggregation needs to run.
        /// </summary>
        public override void OnAfterInsertRow(BaseGrid grid, System.Data.DataRow row)
        {
            getSumpriceNode(grid);
            getSumPriceToMain(grid);
        }
        public override void OnBeforeNodeInsertBrother(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)
        {
            getSumpriceNode(grid);
            getSumPriceToMain(grid);
        }
        public override void OnBeforeNodeUpgrade(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)
        {
            getSumpriceNode(grid);
            getSumPriceToMain(grid);
        }
        /// <summary>
        /// Does nothing, so cell changes alone start no recalculation. AfterEdit and the picker
        /// callbacks handle that.
        /// </summary>
        public override void OnCellChanged(BaseGrid grid, int row, int col)
        {
        }
        /// <summary>
        /// Refuses a child under any row holding a price ID or waste price ID of 0 or more. For
        /// example, a row with PriceID 12 is blocked with a message, while a row with both IDs at
        /// the default -1 may take children.
        /// </summary>
        public override void OnBeforeNodeInsertChild(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)
        {
            if (grid.Row > grid.Rows.Count || grid.Row < grid.Rows.Fixed)
                return;
            int tem_priceid = int.Parse(grid[grid.Row, grid.ColFixed + PrjStoneTreeCols.ColPriceID].ToString());
            int tem_priceqlid = int.Parse(grid[grid.Row, grid.ColFixed + PrjStoneTreeCols.ColPriceQlID].ToString());
            if (tem_priceid >= 0 || tem_priceqlid >= 0)
            {
                canDo = false;
                MessageBox.Show("不能在套价节点插入子节点！", "提示！");
                return;
            }
        }
        /// <summary>
        /// Computes the current row's total and limit total from its stored record by treeid. With
        /// price 100, pricenum 1, QcNum 100, priceQlnum 5, priceQl 20 and priceZSNum 1.2, the total
        /// is (100*1*105/100 + 20*5/100)*1.2 = (105+1)*1.2 = 127.2. The limit total uses LimitPrice
        /// and LimitPriceQL in the same formula. If no row comes back, or a value is null and fails
        /// to parse, the exception is swallowed and the grid totals stay as they were.
        /// </summary>
        private void getPrice(BaseGrid grid)
        {
            try
            {
                // Works on grid.Row only, which is why GetAllPrice moves the current row before
                // each call.
                int tem_Id = int.Parse(grid[grid.Row, grid.Cols.Fixed + PrjStoneTreeCols.ColTreeId].ToString());
                string sqltext = "SELECT (([price] * [pricenum] *([QcNum]+[priceQlnum]) / 100+[priceQl] *[priceQlnum] / 100)*[priceZSNum]) AS num , (([LimitPrice] * [pricenum] *([QcNum]+[priceQlnum]) / 100+[LimitPriceQL] *[priceQlnum] / 100)*[priceZSNum]) AS num1 FROM {0} where treeid={1}";
                sqltext = string.Format(sqltext, "dbo.PriceSslTable", tem_Id);
                DataTable dt = TheModule.ExecuteDataset(CommandType.Text, sqltext).Tables[0];
                decimal ItemPriceTotal = decimal.Parse(dt.Rows[0][0].ToString());
                // The true argument is passed to the grid indexer as in the other price writes.
                grid[grid.Row, grid.Cols.Fixed + PrjStoneTreeCols.ColTotal, true] = ItemPriceTotal;

                ItemPriceTotal = decimal.Parse(dt.Rows[0][1].ToString());
                grid[grid.Row, grid.Cols.Fixed + PrjStoneTreeCols.ColLimitTotal, true] = ItemPriceTotal;

            }
            catch (System.Exception)
            {
            }
        }
        /// <summary>
        /// 石材计算各节点总价（从当前行开始填写套价，到遍历整个Treetable）
        /// </summary>
        public void getSumpriceNode(BaseGrid grid)
        {
            // Only the top-level tree that holds the current row is re-aggregated, and other root
            // trees keep their sums. The same list is passed to both PercentSum passes, which roll
            // up the total column and the limit total column weighted by the percent column.
            int limtotalCol = grid.Cols.Fixed + PrjStoneTreeCols.ColLimitTotal;
            int priceCol = grid.Cols.Fixed + PrjStoneTreeCols.ColTotal;
            int percentCol = grid.Cols.Fixed + PrjStoneTreeCols.Coltotalpercent;
            //先获取树的根节点
            Node n = TreeFunction.GetTopMostParent(grid.Rows[grid.Row].Node);
            ArrayList arl = new ArrayList();
            //递归计算整个Treetable的合计总价，总价保存到根节点
            TreeFunction.AggreteNode(grid, n, priceCol, percentCol, true, ZalbeRex.Function.AggreteFunctionDefine.PercentSum, ref arl);
            TreeFunction.AggreteNode(grid, n, limtotalCol, percentCol, true, ZalbeRex.Function.AggreteFunctionDefine.PercentSum, ref arl);
        }

        /// <summary>
        /// Same as the overload above, but for an explicit row rather than grid.Row. GetAllPrice
        /// uses it inside its loop.
        /// </summary>
        public void getSumpriceNode(BaseGrid grid, int Row)
        {
            int limtotalCol = grid.Cols.Fixed + PrjStoneTreeCols.ColLimitTotal;
            int priceCol = grid.Cols.Fixed + PrjStoneTreeCols.ColTotal;
            int percentCol = grid.Cols.Fixed + PrjStoneTreeCols.Coltotalpercent;
            //先获取树的根节点
            Node n = TreeFunction.GetTopMostParent(grid.Rows[Row].Node);
            ArrayList arl = new ArrayList();
            //递归计算整个Treetable的合计总价，总价保存到根节点
            TreeFunction.AggreteNode(grid, n, priceCol, percentCol, true, ZalbeRex.Function.AggreteFunctionDefine.PercentSum, ref arl);
            TreeFunction.AggreteNode(grid, n, limtotalCol, percentCol, true, ZalbeRex.Function.AggreteFunctionDefine.PercentSum, ref arl);
        }
        /// <summary>
        /// Sums every root row's total times its percent / 100. For example, roots of 200 at 100%
        /// and 50 at 40% give 200 + 20 = 220, which is written to the parent grid's current row. A
        /// null root list leaves the parent unchanged, and an empty list writes 0.
        /// </summary>
        public void getSumPriceToMain(BaseGrid grid)
        {
            int limtotalCol = grid.Cols.Fixed + PrjStoneTreeCols.ColLimitTotal;
            int priceCol = grid.Cols.Fixed + PrjStoneTreeCols.ColTotal;
            int percentCol = grid.Cols.Fixed + PrjStoneTreeCols.Coltotalpercent;
            decimal price = 0.0M;
            decimal limitPrice = 0.0M;
            ArrayList arl = TreeFunction.GetAllRootNode(grid);
            if (arl == null)
            {
                return;
            }
            for (int i = 0; i < arl.Count; i++)
            {
                Row row = (Row)arl[i];
                // A root that fails to parse is skipped. If only its limit total fails, its price
                // share has already been added.
                try
                {
                    decimal rowPrice = Decimal.Parse(row[priceCol].ToString());
                    decimal rowPercent = Decimal.Parse(row[percentCol].ToString());
                    price += rowPrice * rowPercent / 100;
                    decimal rowLimitPrice = Decimal.Parse(row[limtotalCol].ToString());
                    limitPrice += rowLimitPrice * rowPercent / 100;

                }
                catch (System.Exception)
                {
                }
            }
            // When TheGlobalRationSort.ID is 100, the two sums go in crosswise: the limit sum goes
            // to ColPrice and the price sum to ColLimitPrice. Otherwise only the price sum is
            // written, to ColPrice.
            if (TheGlobalRationSort.ID == 100)
            {
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjStoneMainCols.ColPrice, true] = limitPrice;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjStoneMainCols.ColLimitPrice, true] = price;


            }
            else
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjStoneMainCols.ColPrice, true] = price;
        }
        /// <summary>
        /// Recomputes every leaf's totals and tree sums, then updates the parent once at the end.
        /// grid.Row is moved to each row because getPrice reads the current row, so the current row
        /// ends on the last row.
        /// </summary>
        public void GetAllPrice(BaseGrid grid)
        {
            for (int i = grid.Rows.Fixed; i < grid.Rows.Count; i++)
            {
                grid.Row = i;
                if (!TreeFunction.NodeIsLeaf(grid.Rows[i].Node))
                    continue;
                getPrice(grid);
                getSumpriceNode(grid, i);
            }
            getSumPriceToMain(grid);
        }
        /// <summary>
        /// Copies the selected rows, from top to bottom, into a DataSet built on the data table's
        /// schema. Of the 23 caption columns, 20 are filled, and the three limit columns stay
        /// empty.
        /// </summary>
        public override void CopyTo(ref object copyToData)
        {
            base.CopyTo(ref copyToData);
            System.Data.DataSet query = new System.Data.DataSet();
            System.Data.DataTable tableCopy = TheDataTable.Clone();
            int Colfixed = TheGrid.ColFixed;
            for (int Row = TheGrid.Selection.TopRow; Row <= TheGrid.Selection.BottomRow; Row++)
            {
                System.Data.DataRow r = tableCopy.NewRow();
                r[PrjStoneTreeCols.ColTreeId] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.ColTreeId];
                r[PrjStoneTreeCols.ColTreeCode] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.ColTreeCode];
                r[PrjStoneTreeCols.ColGljCode] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.ColGljCode];
                r[PrjStoneTreeCols.ColUserCode] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.ColUserCode];
                r[PrjStoneTreeCols.ColName] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.ColName];
                r[PrjStoneTreeCols.ColUnit] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.ColUnit];
                r[PrjStoneTreeCols.ColAmount] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.ColAmount];
                r[PrjStoneTreeCols.ColPriceID] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.ColPriceID];
                r[PrjStoneTreeCols.ColPrice] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.ColPrice];
                r[PrjStoneTreeCols.ColPricenum] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.ColPricenum];
                r[PrjStoneTreeCols.ColPriceCode] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.ColPriceCode];
                r[PrjStoneTreeCols.ColQcNum] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.ColQcNum];
                r[PrjStoneTreeCols.ColPriceQlID] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.ColPriceQlID];
                r[PrjStoneTreeCols.ColPriceQl] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.ColPriceQl];
                r[PrjStoneTreeCols.ColPriceQlcode] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.ColPriceQlcode];
                r[PrjStoneTreeCols.ColpriceQLNum] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.ColpriceQLNum];
                r[PrjStoneTreeCols.ColPriceZSNum] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.ColPriceZSNum];
                r[PrjStoneTreeCols.Coltotalpercent] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.Coltotalpercent];
                r[PrjStoneTreeCols.ColTotal] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.ColTotal];
                r[PrjStoneTreeCols.ColMemo] = TheGrid.Rows[Row][Colfixed + PrjStoneTreeCols.ColMemo];
                tableCopy.Rows.Add(r);
            }
            // An empty selection returns before assigning, so copyToData keeps whatever the base
            // class set.
            if (tableCopy.Rows.Count <= 0) return;
            query.Tables.Add(tableCopy);
            copyToData = query;
        }

        /// <summary>
        /// Pastes the copied subtree under a new tree code. A dialog asks whether to insert it as a
        /// child or as a brother of the current row. The new code is a prefix plus a four-digit
        /// number one past the last child's or last sibling's final four digits, or 0001 when there
        /// is none. Codes shorter than four characters make Substring throw.
        /// </summary>
        public override void PasteFrom(System.Data.DataSet dt)
        {
            base.PasteFrom(dt);
            if (!TheGrid.IsSelectionValid()) return;
            int thisrow = (TheGrid).Row;
            string temCode = ((TheGrid)[thisrow, TheGrid.ColFixed + (PrjStoneTreeCols.ColTreeCode)]).ToString();
            string temgljcode = ((TheGrid)[thisrow, TheGrid.ColFixed + (PrjStoneTreeCols.ColGljCode)]).ToString();

            string insertprefix = "";

            int addnum = 1;
            ZalbeRex.Dialog.DlgChildOrBrother.dlgBrotherOrChild pp = new ZalbeRex.Dialog.DlgChildOrBrother.dlgBrotherOrChild(false);
            pp.CkbWithPrice.Visible = false;
            pp.ShowDialog();
            // A cancelled dialog pastes nothing.
            if (!pp.isSelect) return;

            if (pp.isChild)
            {
                // Applies the same rule as OnBeforeNodeInsertChild: a row holding a price ID of 0
                // or more cannot take children.
                int tem_priceid = int.Parse(((TheGrid)[thisrow, TheGrid.ColFixed + PrjStoneTreeCols.ColPriceID]).ToString());
                int tem_priceqlid = int.Parse(((TheGrid)[thisrow, TheGrid.ColFixed + PrjStoneTreeCols.ColPriceQlID]).ToString());
                if (tem_priceid >= 0 || tem_priceqlid >= 0)
                {
                    MessageBox.Show("不能在套价节点插入子节点！", "提示！");
                    return;
                }
                insertprefix = temCode;
                //寻找最后一个子节点
                Node n = TheGrid.Rows[thisrow].Node.GetNode(NodeTypeEnum.LastChild);
                if (n != null)
                {
                    string tem = n.Row[TheGrid.ColFixed + (PrjStoneTreeCols.ColTreeCode)].ToString();
                    addnum = int.Parse(tem.Substring(tem.Length - 4, 4)) + 1;
                }
            }
            if (pp.isBrother)
            {
                // For a brother, the current row's last four digits are cut off. With current code
                // 00010002 and last sibling 00010005, the new code is 00010006.
                insertprefix = temCode.Substring(0, temCode.Length - 4);
                //寻找最后一个兄弟节点
                Node n = TheGrid.Rows[thisrow].Node.GetNode(NodeTypeEnum.LastSibling);
                if (n != null)
                {
                    string tem = n.Row[TheGrid.ColFixed + (PrjStoneTreeCols.ColTreeCode)].ToString();
                    addnum = int.Parse(tem.Substring(tem.Length - 4, 4)) + 1;
                }
            }
            // Copies every stored row of the copied subtree in one statement. Rows match when
            // their treecode starts with the treecode of the first copied row, and the new
            // treecode is the new prefix plus the old code with that first code's length cut off.
            // Example: source root 00010002 with child 000100020001, pasted as 00030005, gives
            // 00030005 and 000300050001. The copy is taken from what is stored for the source
            // gljcode and written under the target gljcode, not from the in-memory DataSet, and
            // limit prices are not in the column list.
            string sqltext = @"select '{2}','{0}'+right(treecode,len(treecode)-len('{1}')),usercode,name,unit,amount,price,pricenum,PriceID,QcNum,PriceQl,PriceQlID,priceQLNum,PriceZSNum,TotalPercent,Total,Memo,PriceQlCode,PriceCode  from dbo.PriceSslTable where gljcode='{3}' and left(treecode,len('{1}'))='{1}'";
            sqltext = "Insert into PriceSslTable(gljcode,treecode,usercode,name,unit,amount,price,pricenum,PriceID,QcNum,PriceQl,PriceQlID,priceQLNum,PriceZSNum,TotalPercent,Total,Memo,PriceQlCode,PriceCode) " + sqltext;
            // "#0000" pads to four digits, so 6 becomes "0006", while 12345 stays five characters.
            // If neither child nor brother is set, the prefix is empty and the code is "0001".
            string tem_strNo = insertprefix + addnum.ToString("#0000");
            // Single quotes are doubled before the values go into the SQL text. {0} is the new
            // code, {1} the treecode of the first copied row, {2} the target gljcode and {3} the
            // gljcode of the first copied row. Only the first copied row sets the source, and the
            // rest come from the stored table.
            TheModule.ExecuteNonQuery(CommandType.Text, string.Format(sqltext, tem_strNo.Replace("'", "''"), dt.Tables[0].Rows[0][PrjStoneTreeCols.ColTreeCode].ToString().Replace("'", "''"), temgljcode.Replace("'", "''"), dt.Tables[0].Rows[0][PrjStoneTreeCols.ColGljCode].ToString().Replace("'", "''")));

            #region 做货方一样的处理
            // Recalculates for the current row, which is the paste target, and then its tree and
            // the parent.
            getPrice(TheGrid);
            getSumpriceNode(TheGrid);
            getSumPriceToMain(TheGrid);
            #endregion
            
        }
    }
}
