/*
 * Backs a three-level tree grid of water-price entries. CRUD goes through stored procedures, and a
 * few direct SQL statements copy or adjust the parameter and machine rows tied to each material
 * code. Each row's depth is its TreeCode length divided by 4, and only level-3 rows carry price
 * figures. Grid events keep each level-3 total equal to price plus base price, aggregate totals
 * into the percentage column, and propagate a row's total to rows that link to it by TreeId
 * through BasePriceNumber. OnBeforeShowGrid must run before selection changes, because it wires
 * the label, memo box and panel taken from the grid's UserData.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using ZalbeRex.Static;
using C1.Win.C1FlexGrid;
using C1.Win.C1Command;
using ZalbeRex.FlexMultiColumnDropDown;
using ZalbeRex.Function;
namespace ZalbeRex.PrjDfShui
{
    /// <summary>
    /// 消耗数据访问类
    /// </summary>
    public class PrjSTreeCal : PrjDataAccess
    {
        /// <summary>
        /// Null until OnBeforeShowGrid fills them from the grid's UserData. TheGrid_SelChange
        /// catches the exception if the selection changes before then.
        /// </summary>
        Label lbl = null;
        RichTextBox rtx = null;
        Panel pnl = null;
        /// <summary>
        /// 
        /// </summary>
        public PrjSTreeCal()
        {

            // Pipe-separated headers, one per data column in PrjSTreeCalCols order: 14 entries,
            // from TreeId through memo.
            base.GridCaption = "TreeId|TreeCode|MaterialCode|价区名称|Spell|unit|BasepriceNumber|取水基价|计算价格|比例(%)|合价|是否手算|sort|memo";

            // Only the ID and TreeCode positions are recorded here: column 0 holds the row key and
            // column 1 holds the tree code used for the hierarchy.
            this.m_ColIdex = new ColIdexs();
            this.m_ColIdex.ID = 0;
            this.m_ColIdex.TreeCode = 1;
        }


        /// <summary>
        /// 冻结列
        /// </summary>
        public override int DataColFrozen
        {
            get
            {
                // The first four data columns stay fixed while the grid scrolls horizontally.
                return 4;

            }
        }


        /// <summary>
        /// 创建查询命令
        /// </summary>
        /// <param name="row">DataRow</param>
        /// <returns>SqlCommand</returns>
        public override SqlCommand Get_SelectCommand(object row)
        {
            // The four command builders share one pattern: a stored-procedure command on the
            // shared m_Connection, with parameters built from the row by the matching
            // ParameterDefine method. The command is returned unexecuted.
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_FSTree_Select]";
            cmd.Connection = m_Connection;
            SqlParameter[] sqlPars = ParameterDefine.get_SELECT_STree(row);
            for (int i = 0; i < sqlPars.Length; i++)
                cmd.Parameters.Add(sqlPars[i]);

            return cmd;
        }

        /// <summary>
        /// 创建插入命令
        /// </summary>
        /// <param name="row">DataRow</param>
        /// <returns>SqlCommand</returns>
        public override SqlCommand Get_InsertCommand(object row)
        {
            // Same pattern as Get_SelectCommand, with the insert procedure and parameter set.
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_FSTree_Insert]";
            cmd.Connection = m_Connection;
            SqlParameter[] sqlPars = ParameterDefine.get_INSERT_STree(row);
            for (int i = 0; i < sqlPars.Length; i++)
                cmd.Parameters.Add(sqlPars[i]);

            return cmd;
        }
        /// <summary>
        /// 
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public override SqlCommand Get_UpdateCommand(object row)
        {
            // Same pattern with the update procedure. The connection is set after the command text
            // instead of first.
            SqlCommand cmd = new SqlCommand();
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_FSTree_Update]";
            cmd.Connection = m_Connection;
            SqlParameter[] sqlPars = ParameterDefine.get_UPDATE_STree(row);
            for (int i = 0; i < sqlPars.Length; i++)
                cmd.Parameters.Add(sqlPars[i]);

            return cmd;
        }

        /// <summary>
        /// 创建删除命令
        /// </summary>
        /// <param name="row">DataRow</param>
        /// <returns>SqlCommand</returns>
        public override SqlCommand Get_DeleteCommand(object row)
        {
            // Same pattern with the delete procedure and parameter set.
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_FSTree_Delete]";
            cmd.Connection = m_Connection;
            SqlParameter[] sqlPars = ParameterDefine.get_delete_STree(row);
            for (int i = 0; i < sqlPars.Length; i++)
                cmd.Parameters.Add(sqlPars[i]);

            return cmd;
        }

        /// <summary>
        /// 转义SQL字符串中的单引号
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        private static string EscapeSql(object value)
        {
            // Doubles each single quote so the value can sit inside a quoted SQL literal, e.g. a'b
            // becomes a''b. Convert.ToString gives an empty string for null.
            return Convert.ToString(value).Replace("'", "''");
        }

        /// <summary>
        /// Builds the next material code from the highest four-digit counter stored in characters 9
        /// to 12 of any sort-2 code in PriceMaterialDFS.
        /// </summary>
        private string getAutoGljCode()
        {
            // LEFT(gljcode,12) then RIGHT(...,4) extracts the four characters after a 12-character
            // prefix. The BETWEEN filter keeps only values that compare as four-digit strings, so
            // MAX is a string maximum.
            object obj = TheModule.ExecuteScalar(CommandType.Text, "SELECT max(RIGHT(LEFT(gljcode, 12), 4)) AS num " +
                                                                          " FROM PriceMaterialDFS " +
                                                                          " WHERE RIGHT(LEFT(gljcode, 12),4) BETWEEN '0000' and '9999' AND sort=2");
            int num = 0;
            try
            {
                // If the query returns null or DBNull, or the text does not parse, the exception
                // is handled and num stays 0, so the first code is counter 1.
                num = int.Parse(obj.ToString());

            }
            catch (Exception e)
            {
                ExceptionFinction.HandleOtherExption(e, null);
            }
            // The format pads to four digits: max 0041 gives 42, printed as 0042. After 9999 the
            // next value, 10000, prints with five digits.
            return "C110030_" + (num + 1).ToString("0###");
        }
        /// <summary>
        /// 插入前对关联表进行检索
        /// </summary>
        /// <param name="dRow">数据库的Row</param>
        /// <param name="_gridRow">在新插入行的情况下，此参数设置为Null；当在PrjSample.uc_OnAfterInsertRow事件中调用此方法的情况下，
        /// 此参数传入新插入的Row</param>
        /// <param name="colFixed">grid中的Fixed列数</param>
        /// <param name="parentGridRow">在新插入行的情况下，此参数设置为Null；当在PrjSample.uc_OnAfterInsertRow事件中调用此方法的情况下，
        /// 此参数传入父类Row</param>
        /// <param name="parentColFixed">grid中的Fixed列数</param>
        /// <param name="UserData">用户自定义数据</param>
        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
        {

            // The base class runs first. A null DataRow then ends the method without setting any
            // defaults.
            base.OnBeforeInsertFromUI(dRow, _gridRow, colFixed, parentGridRow, parentColFixed, UserData);
            if (dRow == null)
                return;
            // A grid row is supplied when this is called after an insert from the grid. Its cell
            // values are copied into the DataRow before the defaults overwrite the fields below.
            if (_gridRow != null)
                MapC1Row2DataRow(_gridRow, dRow, colFixed);

            // Every new row starts as sort 2 with zero prices, not hand-calculated, and no linked
            // base-price row.
            dRow[PrjSTreeCalCols.ColMaterialCode] = getAutoGljCode();
            dRow[PrjSTreeCalCols.Colprice] = 0;
            dRow[PrjSTreeCalCols.ColSJPercent] = 0;
            dRow[PrjSTreeCalCols.ColIsByHand] = false;
            dRow[PrjSTreeCalCols.ColSort] = 2;
            dRow[PrjSTreeCalCols.ColBaseprice] = 0;
            // -1 marks "no base-price link". setDeletelink restores this value, and
            // setLinkBasePriceChange never matches it against a parsed TreeId unless a TreeId is
            // -1.
            dRow[PrjSTreeCalCols.ColBasePriceNumber] = -1;
            dRow[PrjSTreeCalCols.ColbaseAndPrice] = 0;
            // Without a grid row only the DataRow gets defaults. Otherwise the same values are
            // written to the grid cells, shifted by the fixed-column count.
            if (_gridRow == null)
                return;
            // getAutoGljCode queries the database again here instead of reusing the value written
            // to the DataRow above.
            _gridRow[colFixed + PrjSTreeCalCols.ColMaterialCode] = getAutoGljCode();
            _gridRow[colFixed + PrjSTreeCalCols.Colprice] = 0;
            _gridRow[colFixed + PrjSTreeCalCols.ColSJPercent] = 0;
            _gridRow[colFixed + PrjSTreeCalCols.ColIsByHand] = false;
            _gridRow[colFixed + PrjSTreeCalCols.ColSort] = 2;
            _gridRow[colFixed + PrjSTreeCalCols.ColBaseprice] = 0;
            _gridRow[colFixed + PrjSTreeCalCols.ColBasePriceNumber] = -1;
            _gridRow[colFixed + PrjSTreeCalCols.ColbaseAndPrice] = 0;

            
        }
        /// <summary>
        /// 
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        /// <param name="canDo"></param>
        public override void OnBeforeNodeInsertBrother(BaseGrid grid, ClickEventArgs e, ref bool canDo)
        {
            if (grid == null)
                return;
            // Depth comes from tree-code length in four-character steps, e.g. 8 characters gives
            // 2. A sibling of a level-1 row would create a second root, so it is refused.
            int length = grid[grid.Row, grid.Cols.Fixed + PrjSTreeCalCols.ColTreeCode].ToString().Length / 4;

            if (length == 1)
                canDo = false;
        }
        /// <summary>
        /// 
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        /// <param name="canDo"></param>
        public override void OnBeforeNodeInsertChild(BaseGrid grid, ClickEventArgs e, ref bool canDo)
        {
            if (grid == null)
                return;
            // A child of a level-3 row would create a fourth level, so it is refused. Together
            // with the sibling rule, this keeps the tree at one root and at most three levels.
            int length = grid[grid.Row, grid.Cols.Fixed + PrjSTreeCalCols.ColTreeCode].ToString().Length / 4;
            if (length == 3)
                canDo = false;
            
        }
        /// <summary>
        /// 
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="row"></param>
        public override void OnAfterNodeInsertBrother(BaseGrid grid, Row row)
        {
            if (grid == null)
                return;
            // Only new level-3 rows trigger the parameter rewrite, and only when the global ration
            // sort ID is 85000 or 90017.
            int length = row[grid.Cols.Fixed + PrjSTreeCalCols.ColTreeCode].ToString().Length / 4;
            string gljcode = row[grid.Cols.Fixed + PrjSTreeCalCols.ColMaterialCode].ToString();
            if (length == 3 && TheGlobalRationSort.ID == 85000)
                Update85000Paras(gljcode);
            if (length == 3 && TheGlobalRationSort.ID == 90017)
                Update90017Paras(gljcode);

           

        }

        public override void OnAfterNodeInsertChild(BaseGrid grid, Row row)
        {
            // Same handling as OnAfterNodeInsertBrother. This override also calls the base class
            // first and has no null check on grid.
            base.OnAfterNodeInsertChild(grid, row);
            int length = row[grid.Cols.Fixed + PrjSTreeCalCols.ColTreeCode].ToString().Length / 4;
            string gljcode = row[grid.Cols.Fixed + PrjSTreeCalCols.ColMaterialCode].ToString();
            if (length == 3 && TheGlobalRationSort.ID == 85000)
                Update85000Paras(gljcode);
            if (length == 3 && TheGlobalRationSort.ID == 90017)
                Update90017Paras(gljcode);
        }
        void Update85000Paras(object gljcode)
        {
            // The update runs only when the _K parameter row for this code still has its original
            // description. It then replaces the description, memo and number together in one
            // batch.
            string str = " if exists (select * from PriceMaterialDFSParMain where FldEle_spell ='_K' and sort=2 and FldEle_Para='(1)能量利用系数(K)' and gljcode='{0}' ) "+
                         " begin  update PriceMaterialDFSParMain set FldEle_Para='(1)时间利用系数(K1)*能量利用系数(K2)',FldEle_Memo='K1(0.7~0.8) K2(0.8~0.85)',FldEle_Num=0.65  where FldEle_spell ='_K' and sort=2 and gljcode='{0}'  end ";
            // The code is escaped before it is placed into both {0} slots of the batch.
            str=string.Format(str,EscapeSql(gljcode));
            try
            {
                TheModule.ExecuteNonQuery(CommandType.Text, str);
                // After the database change, the parameter grid reloads its data for this code.
                // Any failure in either step is swallowed, leaving the new row as inserted.
                TheModule.m_PrjSpar.TheGrid.UpdateData(true,gljcode,null);
            }
            catch (Exception) { }


        }
        void Update90017Paras(object gljcode)
        {
            // Same guard as Update85000Paras but with different K1/K2 ranges and number. Inside
            // the same begin/end block, it also sets every _MachineRepareFee row of this code to
            // 0.003, so that second update runs only when the _K row matched.
            string str = " if exists (select * from PriceMaterialDFSParMain where FldEle_spell ='_K' and sort=2 and FldEle_Para='(1)能量利用系数(K)' and gljcode='{0}' ) "+
                         " begin  update PriceMaterialDFSParMain set FldEle_Para='(1)时间利用系数(K1)*能量利用系数(K2)',FldEle_Memo='K1(0.8~0.9) K2(0.75~0.85)',FldEle_Num=0.765  where FldEle_spell ='_K' and sort=2 and gljcode='{0}' "+
                         " update PriceMaterialDFSParMain set FldEle_Memo='0.003元',FldEle_Num=0.003 where FldEle_spell like'_MachineRepareFee%' and sort=2 and FldEle_Num<>0.003 and gljcode='{0}' "+
                         " end ";
            str = string.Format(str, EscapeSql(gljcode));
            try
            {
                TheModule.ExecuteNonQuery(CommandType.Text, str);
                TheModule.m_PrjSpar.TheGrid.UpdateData(true,gljcode, null);
            }
            catch (Exception) { }

        }
        /// <summary>
        /// 编辑前触发,如果不允许编辑，则将参数cancel设置为true
        /// </summary>
        /// <param name="grid">BaseGrid</param>
        /// <param name="e"></param>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            try
            {
                // Out-of-range row or column indexes return without cancelling the edit.
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)  //20081103
                    return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count)
                    return;
                if (grid == null)
                    return;
               int  colFixed = grid.Cols.Fixed;
               int colBasePrice = colFixed + PrjSTreeCalCols.ColBaseprice;
               int colIsByHand = colFixed + PrjSTreeCalCols.ColIsByHand;
                // Base price and the hand-calculation flag can be edited only on level-3 rows.
                if (e.Col == colBasePrice || e.Col == colIsByHand)
                {
                    int level = grid[e.Row, colFixed + PrjSTreeCalCols.ColTreeCode].ToString().Length / 4;
                    if (level != 3)
                        e.Cancel = true;
                }
                // If the flag cell does not hold a bool, the cast throws and the catch below
                // leaves the remaining checks unapplied.
                bool bAutoCauclate = (bool)grid[e.Row, colIsByHand];

                // When the flag is false, both the total and the price are locked. When it is
                // true, only the total is locked, so the total is read-only in both cases and the
                // price is editable only while the flag is set.
                if (!bAutoCauclate)
                {
                    if (e.Col == colFixed + PrjSTreeCalCols.ColbaseAndPrice || e.Col == colFixed + PrjSTreeCalCols.Colprice )
                        e.Cancel = true;
                }

                if(bAutoCauclate && e.Col == colFixed + PrjSTreeCalCols.ColbaseAndPrice )//合价
                    e.Cancel = true;

            }
            catch (Exception)
            {
            }

        }
        /// <summary>
        /// 
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)  //20081103
                    return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count)
                    return;
                decimal dNum = 0;
                // Only the four numeric price columns are affected. A value within 0.000001 of
                // zero is drawn as an empty cell, so zeroes show blank.
                if (e.Col == grid.Cols.Fixed + PrjSTreeCalCols.Colprice || e.Col == grid.Cols.Fixed + PrjSTreeCalCols.ColSJPercent || e.Col == grid.Cols.Fixed + PrjSTreeCalCols.ColBaseprice || e.Col == grid.Cols.Fixed + PrjSTreeCalCols.ColbaseAndPrice)
                {
                    dNum = decimal.Parse(grid[e.Row, e.Col].ToString());
                    // A value that does not parse throws and is caught, so the cell keeps its
                    // normal text.
                    if (Math.Abs(dNum) < 0.000001m)
                        e.Text = "";
                    
                }



            }
            catch (Exception )
            {

            }
        }

        /// <summary>
        /// 计算水价
        /// </summary>
        /// <param name="grid"></param>
        private void computeEndFee(BaseGrid grid)
        {
            // Column indexes are data-column constants offset by the grid's fixed-column count, as
            // everywhere in this class.
            int colTotal = grid.Cols.Fixed + PrjSTreeCalCols.ColbaseAndPrice;
            int colBasePrice = grid.Cols.Fixed + PrjSTreeCalCols.ColBaseprice;
            int colPercent = grid.Cols.Fixed + PrjSTreeCalCols.ColSJPercent;
            int colPrice = grid.Cols.Fixed + PrjSTreeCalCols.Colprice;
            int level = 0;
            decimal price = 0;
            decimal basePrice = 0;
            decimal total = 0;

            // Rows are scanned from index 0. Only rows whose tree code is 12 characters long, i.e.
            // level 3, are recalculated.
            for (int i = 0; i < grid.Rows.Count; i++)
            {
                level = grid[i, grid.Cols.Fixed + PrjSTreeCalCols.ColTreeCode].ToString().Length / 4;
                if (level == 3)
                {
                    try
                    {
                        // An empty or non-numeric cell counts as 0, so the total still gets
                        // written, e.g. price 1.2 with an empty base price gives 1.2.
                        price = decimal.Parse(grid[i, colPrice].ToString());

                    }
                    catch (Exception)
                    {
                        price = 0;
                    }

                    try
                    {
                        basePrice = decimal.Parse(grid[i, colBasePrice].ToString());

                    }
                    catch (Exception)
                    {
                        basePrice = 0;
                    }

                    // Total is the sum of the two parts, e.g. price 1.2 plus base price 0.3 gives
                    // 1.5.
                    total = price + basePrice;
                    grid[i, colTotal, true] = total;
                }
            }

            // Aggregation starts from the root above the current row. It therefore depends on
            // grid.Row pointing at a valid data row, and throws otherwise.
            Node node_toppest = TreeFunction.GetTopMostParent(grid.Rows[grid.Row].Node);

            System.Collections.ArrayList dt = new System.Collections.ArrayList();

            // PercentSum aggregation over the total column fills the percentage column below that
            // root. The ArrayList is only the required ref argument.
            TreeFunction.AggreteNode(grid, node_toppest, colTotal, colPercent, true, AggreteFunctionDefine.PercentSum, ref dt);


        }
        /// <summary>
        /// 根据水名获取所在的行数
        /// </summary>
        /// <param name="strSpell"></param>
        /// <param name="grid"></param>
        /// <returns></returns>
        private int getRow(string strSpell, BaseGrid grid)
        {
            // Returns -1 when no row matches. The spell column index comes from PrjSParCalCols, so
            // this is meant for the parameter grid passed in.
            int rr = -1;
            for (int i = 0; i < grid.Rows.Count; i++)
            {
                // Cell text is trimmed before an exact, case-sensitive comparison.
                string strValue = grid[i, grid.Cols.Fixed + PrjSParCalCols.ColFldEle_SPell].ToString().Trim();
                if (strValue.Equals(strSpell))
                {
                    rr = i;
                    break;
                }
            }
            return rr;
        }
        /// <summary>
        /// 删除价格的链接
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="row"></param>
        private void setDeletelink(BaseGrid grid, int row)
        {
            if (grid == null)
                return;
            int nCompar = -1;
            int basePriceNum = -1;
            try
            {
                // The deleted row's TreeId is the value that other rows store as BasePriceNumber.
                // If it does not parse, no rows are unlinked.
                basePriceNum = int.Parse(grid[row, grid.Cols.Fixed + PrjSTreeCalCols.ColTreeId].ToString());
            }
            catch (Exception)
            {
                return;
            }

            // Each row whose link number equals that TreeId is reset to base price 0 and link -1,
            // the same state a freshly inserted row has.
            for (int i = 0; i < grid.Rows.Count; i++)
            {
                try
                {
                    nCompar = int.Parse(grid[i, grid.Cols.Fixed + PrjSTreeCalCols.ColBasePriceNumber].ToString());

                }
                catch (Exception)
                {

                    nCompar = -1;
                }
                if (nCompar == basePriceNum)
                {
                    grid[i, grid.Cols.Fixed + PrjSTreeCalCols.ColBaseprice, true] = 0; 
                    grid[i, grid.Cols.Fixed + PrjSTreeCalCols.ColBasePriceNumber, true] = -1; 
                }
            }

        }

        /// <summary>
        /// 基价所在行的合价变化时，更新引用该基价的行
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="level"></param>
        /// <param name="row"></param>
        private void setLinkBasePriceChange(BaseGrid grid, int level, int row)
        {
            if (grid == null)
                return;
            // The level argument is not read in this method.
            decimal price = 0;
            int nCompar = -1;
            int basePriceNum = -1;
            try
            {
                // If the TreeId does not parse, no linked row is updated.
                basePriceNum = int.Parse(grid[row, grid.Cols.Fixed + PrjSTreeCalCols.ColTreeId].ToString());
            }
            catch (Exception)
            {

                return;
            }

            try
            {
                // The referenced row's total becomes the base price of each row linked to it. If
                // the total does not parse, 0 is pushed instead.
                price = decimal.Parse(grid[row, grid.Cols.Fixed + PrjSTreeCalCols.ColbaseAndPrice].ToString());
            }
            catch (Exception)
            {

                price = 0;
            }

            for (int i = 0; i < grid.Rows.Count; i++)
            {
                try
                {
                    nCompar = int.Parse(grid[i, grid.Cols.Fixed + PrjSTreeCalCols.ColBasePriceNumber].ToString());

                }
                catch (Exception)
                {

                    nCompar = -1;
                }
                // Rows with an unparsable link number count as -1 and are skipped, as are unlinked
                // rows unless a TreeId is -1.
                if (nCompar == basePriceNum)
                {
                    grid[i, grid.Cols.Fixed + PrjSTreeCalCols.ColBaseprice, true] = price; 
                }
            }

        }
        /// <summary>
        /// 
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            // Any edit in one of the four price columns recalculates totals and percentages for
            // the whole tree.
            if (e.Col == grid.Cols.Fixed + PrjSTreeCalCols.Colprice || e.Col == grid.Cols.Fixed + PrjSTreeCalCols.ColSJPercent || e.Col == grid.Cols.Fixed + PrjSTreeCalCols.ColBaseprice || e.Col == grid.Cols.Fixed + PrjSTreeCalCols.ColbaseAndPrice)
                computeEndFee(grid);
            int level = grid[e.Row, grid.Cols.Fixed + PrjSTreeCalCols.ColTreeCode].ToString().Length / 4;
            decimal cost=0;
            BaseGrid gridPar = TheModule.m_PrjSpar.TheGrid;
            // Toggling the hand-calculation flag on a level-3 row, in either direction, reloads
            // the price from the parameter grid's _WaterFee row.
            if (e.Col == grid.Cols.Fixed + PrjSTreeCalCols.ColIsByHand && level == 3)
            {
                try
                {
                    // Any exception while reading that value, including a -1 row from getRow when
                    // _WaterFee is absent, leaves the cost at 0.
                    cost = decimal.Parse(gridPar[getRow("_WaterFee", gridPar), gridPar.Cols.Fixed + PrjSParCalCols.ColFldEle_Num].ToString());
                }
                catch (Exception) { cost = 0; }
                // The price is written before recalculating, so the new total and percentages
                // include it.
                grid[e.Row, grid.Cols.Fixed + PrjSTreeCalCols.Colprice] = cost;
                computeEndFee(grid);
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="row"></param>
        public override void OnAfterInsertRow(BaseGrid grid, DataRow row)
        {
            // Setting Row to -1 and then back makes the grid register a change of current row
            // without moving the cursor, before the totals are recalculated.
            int index = grid.Row;
            grid.Row = -1;
            grid.Row = index;
            computeEndFee(grid);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="row"></param>
        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            // Totals and percentages are recomputed after a delete so the removed row's amounts
            // drop out of the aggregates.
            computeEndFee(grid);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="row"></param>
        /// <param name="col"></param>
        public override void OnCellChanged(BaseGrid grid, int row, int col)
        {
            if (grid == null)
                return;

            try
            {
                // Only level-3 rows react. Exceptions such as a null tree-code cell are swallowed.
                int nLevel = grid[row, grid.Cols.Fixed + PrjSTreeCalCols.ColTreeCode].ToString().Length / 4;
                if (nLevel == 3 && col == grid.Cols.Fixed + PrjSTreeCalCols.Colprice)
                    computeEndFee(grid);
                // A changed total on a level-3 row is pushed into the base price of every row that
                // links to it.
                if (nLevel == 3 && col == grid.Cols.Fixed + PrjSTreeCalCols.ColbaseAndPrice )
                    setLinkBasePriceChange(grid, nLevel, row);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="row"></param>
        /// <param name="canDelete"></param>
        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            // Links are cleared before the row goes, while its TreeId can still be read. canDelete
            // is never changed here.
            setDeletelink(grid, row);
        }
        /// <summary>
        /// 
        /// </summary>
        /// <param name="grid"></param>
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            if (grid == null)
                return;
            // The "..." combo list gives the base-price cell an ellipsis button, which raises
            // OnCellButtonClick.
            grid.Cols[grid.Cols.Fixed + PrjSTreeCalCols.ColBaseprice].ComboList = "...";
            grid.Cols[grid.ColFixed + PrjSTreeCalCols.ColBaseprice].Format = "0.000";
            grid.Cols[grid.ColFixed + PrjSTreeCalCols.ColbaseAndPrice].Format = "0.000";
            grid.Cols[grid.ColFixed + PrjSTreeCalCols.Colprice].Format = "0.000";
            // UserData must hold a Control array with the panel at index 0, the rich text box at 1
            // and the label at 2.
            Control[] ctrls = (Control[])TheGrid.UserData;
            lbl = (Label)ctrls[2];
            rtx = (RichTextBox)ctrls[1];
            pnl = (Panel)ctrls[0];
            // Handlers are attached each time this method runs.
            rtx.TextChanged += new EventHandler(rtx_TextChanged);
            TheGrid.SelChange += new EventHandler(TheGrid_SelChange);
            // The memo box is filled from the first data row's memo column. Because TextChanged is
            // already wired, a changed value raises rtx_TextChanged and writes it straight back to
            // the database.
            rtx.Text = grid[grid.Rows.Fixed, grid.ColFixed+PrjSTreeCalCols.ColMemo]+"";

        }
        /// <summary>
        /// 
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public override void OnCellButtonClick(BaseGrid grid, RowColEventArgs e)
        {
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)   //20081103
                return;
            if (e.Col < 0 || e.Col >= grid.Cols.Count)
                return;
            string gljcode = grid[e.Row, grid.Cols.Fixed + PrjSTreeCalCols.ColMaterialCode].ToString();
            int nTreeId = -1;
            try
            {
                // An unparsable TreeId stays -1 and is still passed to the lookup procedure.
                nTreeId = int.Parse(grid[e.Row, grid.Cols.Fixed + PrjSTreeCalCols.ColTreeId].ToString());

            }
            catch (Exception)
            {
            }
            SqlParameter[] sqls = new SqlParameter[2];
            // The material code and tree id are sent to the stored procedure that returns
            // candidate base prices. Only the first result table is used.
            sqls[0] = new SqlParameter("@gljcode", System.Data.SqlDbType.NVarChar, 20, ParameterDirection.Input, false, 10, 0, "", DataRowVersion.Proposed, gljcode);
            sqls[1] = new SqlParameter("@treeid", System.Data.SqlDbType.Int, 4, ParameterDirection.Input, false, 10, 0, "", DataRowVersion.Proposed, nTreeId);
            DataTable data = TheModule.ExecuteDataset(CommandType.StoredProcedure, "dbo.GS_WaterFee_SelectTOBasePrice", sqls).Tables[0];
            // With no candidates the button does nothing and no dropdown opens.
            if (data.Rows.Count <= 0)
                return;
            int inReturnCol = grid.ColFixed + PrjSTreeCalCols.ColBasePriceNumber;
            int showcolumn = grid.ColFixed + PrjSTreeCalCols.ColBaseprice;
            int resultcolumn = 0;
            // The dropdown is positioned on the base-price column, with the link-number column as
            // its return column.
            MultiColumnDropDown win = new MultiColumnDropDown(grid, data, e.Row, showcolumn, inReturnCol, resultcolumn, 10);
            win.ReservePar = grid;
            // Results are applied in DoWhenClosed after the dropdown closes, not here. The grid
            // travels along as ReservePar.
            win.TheWhenClosed = new WhenClosed(DoWhenClosed);
            win.Show();
        }

        void DoWhenClosed(object par, ZalbeRex.FlexMultiColumnDropDown.MultiColumnDropDown win)
        {
            // par is the grid stored in ReservePar. A null dropdown grid means nothing was chosen
            // and nothing is written.
            BaseGrid grid = (BaseGrid)par;
            if (win.grid == null)
                return;
            // Writes go to grid.Row, the current row, instead of the row that opened the dropdown.
            // The price and link number come from the dropdown grid's named columns.
            grid[grid.Row, grid.ColFixed + PrjSTreeCalCols.ColBaseprice, true] = win.grid["基价"];
            grid[grid.Row, grid.ColFixed + PrjSTreeCalCols.ColBasePriceNumber, true] = win.grid["标示"];
            // Recalculation makes the new base price show up in the total and in the percentages.
            computeEndFee(grid);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="copyToData"></param>
        public override void CopyTo(ref object copyToData)
        {
            // The base class may already set copyToData. It is replaced only when at least one row
            // qualifies below.
            base.CopyTo(ref copyToData);
            DataSet dt = new DataSet();
            DataTable dtNew = TheModule.m_PrjSTree.TheDataTable.Clone();
            int fix = TheGrid.ColFixed;
            DataRow r;
            // Only rows inside the current selection range are considered, from top row to bottom
            // row.
            for (int i = TheGrid.Selection.TopRow; i <= TheGrid.Selection.BottomRow; i++)
            {
                // Rows with tree codes of 8 characters or fewer, i.e. levels 1 and 2, are skipped,
                // so only level-3 entries are copied.
                if (TheGrid.Rows[i][fix + PrjSTreeCalCols.ColTreeCode].ToString().Trim().Length <= 8)
                    continue ;
                r= dtNew.NewRow();
                r[PrjSTreeCalCols.ColbaseAndPrice]=TheGrid.Rows[i][fix + PrjSTreeCalCols.ColbaseAndPrice];
                r[PrjSTreeCalCols.ColBaseprice]=TheGrid.Rows[i][fix + PrjSTreeCalCols.ColBaseprice];
                r[PrjSTreeCalCols.ColBasePriceNumber]=TheGrid.Rows[i][fix + PrjSTreeCalCols.ColBasePriceNumber];
                r[PrjSTreeCalCols.ColIsByHand]=TheGrid.Rows[i][fix + PrjSTreeCalCols.ColIsByHand];
                r[PrjSTreeCalCols.ColMaterialCode]=TheGrid.Rows[i][fix + PrjSTreeCalCols.ColMaterialCode];
                r[PrjSTreeCalCols.ColName]=TheGrid.Rows[i][fix + PrjSTreeCalCols.ColName];
                r[PrjSTreeCalCols.Colprice]=TheGrid.Rows[i][fix + PrjSTreeCalCols.Colprice];
                r[PrjSTreeCalCols.ColSJPercent]=TheGrid.Rows[i][fix + PrjSTreeCalCols.ColSJPercent];
                r[PrjSTreeCalCols.ColSort]=TheGrid.Rows[i][fix + PrjSTreeCalCols.ColSort];
                r[PrjSTreeCalCols.ColSpell]=TheGrid.Rows[i][fix + PrjSTreeCalCols.ColSpell];
                r[PrjSTreeCalCols.ColTreeCode]=TheGrid.Rows[i][fix + PrjSTreeCalCols.ColTreeCode];
                r[PrjSTreeCalCols.ColTreeId]=TheGrid.Rows[i][fix + PrjSTreeCalCols.ColTreeId];
                r[PrjSTreeCalCols.ColUnit]=TheGrid.Rows[i][fix + PrjSTreeCalCols.ColUnit];
                dtNew.Rows.Add(r);
            }
            // With no level-3 rows selected, the method returns and copyToData keeps whatever the
            // base class left.
            if (dtNew.Rows.Count <= 0)
                return;
            dt.Tables.Add(dtNew);
            copyToData = dt;
            return;  
        }

        public override void PasteFrom(DataSet dt)
        {
            base.PasteFrom(dt);

            // Pasted rows are attached relative to the current row. Pasting on the root row, with
            // a 4-character code, does nothing.
            int currRow=TheGrid.Row;
            string treecode_curr=TheGrid[currRow,TheGrid.ColFixed + PrjSTreeCalCols.ColTreeCode].ToString();
            int Num=1;
           
           
            // The length checks use the trimmed code, but the parent prefix below is taken from
            // the untrimmed value.
            if (treecode_curr.Trim().Length <= 4)
                return;
            string c_tree_Par = "";

            // On a level-2 row the pasted rows become its children, numbered after its last child.
            if (treecode_curr.Trim().Length == 8)
            {
                c_tree_Par = treecode_curr;
                Node node1 = TheGrid.Rows[currRow].Node.GetNode(NodeTypeEnum.LastChild);
                if (node1 != null)
                {

                    string bb = node1.Row[TheGrid.ColFixed + PrjSTreeCalCols.ColTreeCode].ToString();
                    // Characters 9 to 12 hold the level-3 counter, e.g. last child 000100020005
                    // gives 5, so Num starts at 6.
                    Num = int.Parse(bb.Substring(8, 4)) + 1;
                }
            }
            if (treecode_curr.Trim().Length == 12)
            {
                // On a level-3 row the pasted rows become siblings under the same 8-character
                // parent, numbered after the last sibling. For any other code length the prefix
                // stays empty and Num stays 1.
                c_tree_Par = treecode_curr.Substring(0, 8);
                Node node1 = TheGrid.Rows[currRow].Node.GetNode(NodeTypeEnum.LastSibling);
                if (node1 != null)
                {
                    string b = node1.Row[TheGrid.ColFixed + PrjSTreeCalCols.ColTreeCode].ToString();                      
                    // Same counter extraction as the level-2 case. A non-numeric counter throws
                    // out of PasteFrom.
                    Num = int.Parse(b.Substring(8, 4)) + 1;
                }
            }
            // Each pasted row gets a fresh material code and tree code, is saved as an added row,
            // and then receives copies of the old code's machine and parameter rows.
            foreach (DataRow dr in dt.Tables[0].Rows)
            {
                string c_gljcode_old = dr[PrjSTreeCalCols.ColMaterialCode].ToString().Trim();
                string c_gljcode_new = getAutoGljCode();
                // The counter is padded to four digits, e.g. parent 00010002 with Num 6 gives
                // 000100020006.
                string c_treecode_new = c_tree_Par + Num.ToString("#0000");
                dr[PrjSTreeCalCols.ColMaterialCode] = c_gljcode_new;
                dr[PrjSTreeCalCols.ColTreeCode] = c_treecode_new;
                // The row is saved first so that the new material code exists before dependent
                // rows copy data to it.
                UpdateData(true, dr, DataRowState.Added);

                // Every machine row of the old code is duplicated under the new code.
                string c_gljcode_machine = "insert into dbo.PriceMaterialDFSMachine (gljcode,machinecode,name,unit,numbergg,price,number,sort)" +
                                          "select '{0}' as gljcode,machinecode,name,unit,numbergg,price,number,sort from  dbo.PriceMaterialDFSMachine " +
                                          " where gljcode='{1}'";
                c_gljcode_machine = string.Format(c_gljcode_machine, EscapeSql(c_gljcode_new), EscapeSql(c_gljcode_old));
                TheModule.ExecuteNonQuery(CommandType.Text, c_gljcode_machine);
                //参数添加                
                string sParF = " delete from PriceMaterialDFSParMain where  GLJCode='{0}' " +
                "  insert into dbo.PriceMaterialDFSParMain(GLJCode,FldEle_ID,FldEle_Para,FldEle_Unit, FldEle_Num,FldEle_Memo,FldEle_SPell,sort)"
                + "select '{1}' as GLJCode,FldEle_ID,FldEle_Para,FldEle_Unit, FldEle_Num,FldEle_Memo,FldEle_SPell,sort from PriceMaterialDFSParMain where GLJCode='{2}'";
                // Parameter rows already stored under the new code are deleted, then all of the
                // old code's parameter rows are copied. This prevents duplicates when the new code
                // already had entries.
                sParF = string.Format(sParF, EscapeSql(c_gljcode_new), EscapeSql(c_gljcode_new), EscapeSql(c_gljcode_old));
                TheModule.ExecuteNonQuery(CommandType.Text, sParF);
                // Num advances per pasted row, so the rows take consecutive tree codes in the
                // order of the source table.
                Num++;
            }

        }

        public override void UpdateCommandsStatus()
        {
            base.UpdateCommandsStatus();
            if (!TheGrid.IsSelectionValid())
                return;
            // Delete stays disabled for three fixed material codes, so those rows cannot be
            // removed from the toolbar.
            string c_gljcode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjSTreeCalCols.ColMaterialCode].ToString().Trim();
            if (c_gljcode.Equals("C110030") || c_gljcode.Equals("C110030_0001") || c_gljcode.Equals("C110030_0002"))
                TheGrid.UIElement.COMM_DELETE.Enabled = false;
            else
                TheGrid.UIElement.COMM_DELETE.Enabled = true;
        }

        void rtx_TextChanged(object sender, EventArgs e)
        {
            // Every text change, one per keystroke, rewrites the memo of the row with code
            // C110030.
            string strSql = "update PriceMaterialDFS set memo='{0}' where gljcode='C110030'";
            strSql=string.Format(strSql,EscapeSql(rtx.Text));
            TheModule.ExecuteNonQuery(CommandType.Text, strSql);
        }

        void TheGrid_SelChange(object sender, EventArgs e)
        {
            if (TheGrid == null)
                return;
            int row = TheGrid.Row;
            try
            {
                // Only the first data row shows the memo panel and text box with its caption.
                // Every other row hides them and shows the parameter-list caption.
                if (row == TheGrid.Rows.Fixed)
                {
                    lbl.Text = "水价备注";
                    pnl.Visible = true;
                    rtx.Visible = true;
                }
                else
                {
                    lbl.Text = "水价计算参数列表";
                    pnl.Visible = false;
                    rtx.Visible = false; 
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
