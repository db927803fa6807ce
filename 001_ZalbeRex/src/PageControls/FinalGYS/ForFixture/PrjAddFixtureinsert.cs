/*
 * Maintains a tree grid of yearly fixture-investment rows for one sortid, and fills it from a
 * second "source" grid that is reached through TheGrid.UserData. Reads, updates, inserts and
 * deletes go through stored procedures built from the current row. Copy-in rows from the source
 * grid are inserted with direct SQL instead. Flag columns (show, link, other) and the tree ids
 * -300 and -200 decide which rows may be edited, linked, moved, given children or deleted. After a
 * structural change, GS_MoneyYear_Fixture_computePrepare runs for the sortid, and then UpdateData
 * reloads the grid, with the current row index saved and restored around the reload.
 */
using System;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;

using C1.Win.C1FlexGrid;

using ZalbeRex.Function;

using ZalbeRex.Static;


namespace ZalbeRex.PageControls.FinalGYS.ForFixture
{
    public class PrjAddFixtureinsert : PrjDataAccess  
    {
        public int _sortid;
        public PrjAddFixtureinsert(int sortid)
        {
            // Pipe-separated headers, twelve entries in column order. The replace order for sortid
            // 4 matters: "投资合计" is first renamed to FixtureT, and only then is "total" renamed to
            // "投资合计". The result is "…|投资合计|FixtureT|…", which swaps the two labels; doing "total"
            // first would let the second Replace rename both.
            GridCaption = "treeid|id|treecode|编号|项目名称|total|投资合计|其他设备|sortid|show|链接|isSpecial";
            if (sortid == 4)
            {
                GridCaption = GridCaption.Replace("isSpecial", "(不显示)特殊处理");
                GridCaption = GridCaption.Replace("投资合计", "FixtureT");
                GridCaption = GridCaption.Replace("total", "投资合计");
            }
            // Positions in the caption list: 0 is the treeid column and 2 is the treecode column.
            m_ColIdex = new ColIdexs();
            m_ColIdex.ID = 0;
            m_ColIdex.TreeCode = 2;
            _sortid = sortid;
        }
        public override SqlCommand Get_SelectCommand(Object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = @"dbo.GS_MoneyYear_FixtureInsert ";
            // The row argument is not used. The select is filtered only by this instance's sortid,
            // passed as a 4-byte int.
            SqlParameter p = new SqlParameter("@sortid", SqlDbType.Int, 4, ParameterDirection.Input, false, 0, 0, "", DataRowVersion.Proposed, _sortid);
            cmd.Parameters.Add(p);
            return cmd;
        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = @"GS_MoneyYear_FixtureInsert_update";

            // ParameterDefine builds the parameter list from the row being saved, and each
            // parameter is copied onto the command in order.
            SqlParameter[] pList = ParameterDefine.get_UPDATE_MoneyYearinsert(row);
            for (int i = 0; i < pList.Length; i++)
                cmd.Parameters.Add(pList[i]);
            return cmd;
        }
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = @"GS_MoneyYear_FixtureInsert_Insert";
            SqlParameter[] pList = ParameterDefine.get_INSERT_MoneyYearinsert(row);
            for (int i = 0; i < pList.Length; i++)
                cmd.Parameters.Add(pList[i]);
            return cmd;
        }
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = @"GS_MoneyYear_FixtureInsert_delete";
            SqlParameter[] pList = ParameterDefine.get_DELETE_MoneyYearinsert(row);
            for (int i = 0; i < pList.Length; i++)
                cmd.Parameters.Add(pList[i]);
            return cmd;
        }
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);
            // The checks run in order, and later ones override earlier ones. The link column is
            // editable only on rows that are already linked, so it can be cleared but not set
            // here; linking goes through btnlink. Both totals columns are always read-only, and
            // top rows are fully read-only. The name column is re-enabled last, so its name stays
            // editable even on a top row.
            if (e.Col == grid.ColFixed + PrjAddFixtureinsertCol.Calislink && !IslinkRow(grid.Rows[e.Row]))
                e.Cancel = true;
            if (e.Col == grid.ColFixed + PrjAddFixtureinsertCol.CalFixtotal || e.Col == grid.ColFixed + PrjAddFixtureinsertCol.Caltotal)
                e.Cancel = true;
            if (IstopRow(grid.Rows[e.Row]))
                e.Cancel = true;
            if (e.Col == grid.ColFixed + PrjAddFixtureinsertCol.Calname)
                e.Cancel = false;
        }
        public void btnAdd_Click(object sender, EventArgs e)
        {
            // The conditions are tested in this order and the first failure shows its message.
            // Copied-in rows, "other" rows, rows whose ancestors are not linked and linked rows
            // cannot receive children.
            if (!IsShowRow(TheGrid.Rows[TheGrid.Row]))
                showMsg("添加的行不能添加子项！");
            else if (IsotherRow(TheGrid.Rows[TheGrid.Row]))
                showMsg("“其他行”不能添加子项！");
            else if (!isLinked())
                showMsg("上级节点以上某节点尚未“链接”，不能添加子项！");
            else if (IslinkRow(TheGrid.Rows[TheGrid.Row]))
                showMsg("链接的行不能添加子项！");
            else
            {
                // New child records are written straight to the table, so computePrepare must run
                // before UpdateData for the reload to show recomputed values.
                InsertMainRows();
                TheModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyYear_Fixture_computePrepare] " + _sortid.ToString());
                int curRow = TheGrid.Row;
                TheGrid.UpdateData(true, null, null);
                TheGrid.Row = curRow;
            }
        }
        public void btnlink_Click(object sender, EventArgs e)
        {
            // Top rows are ignored silently. Other refusals show a message.
            if (IstopRow(TheGrid.Rows[TheGrid.Row]))
                return;
            if (IsotherRow(TheGrid.Rows[TheGrid.Row]))
                showMsg("“其他行”不能链接！");
            else if (!IsShowRow(TheGrid.Rows[TheGrid.Row]))
                showMsg("添加的行不能链接！");
            else
                linkMainRow();
        }
        public void btnSameToInstall_Click(object sender, EventArgs e)
        {
        }
        /// <summary>
        /// Walks every sibling from the first one and sets isother to 0 on each flagged sibling
        /// except the given row. This leaves the given row as the only sibling still flagged
        /// "other", whatever its own value is.
        /// </summary>
        private void setOtherRowsOther(Row Row)
        {
            Node curNode = Row.Node.GetNode(NodeTypeEnum.FirstSibling);
            while (true)
            {
                if (curNode == null)
                    return;
                bool isOtherRow = false;
                if (curNode.Row.Equals(Row))
                    isOtherRow = true;
                if (!IsotherRow(curNode.Row))
                    isOtherRow = true;
                if (isOtherRow)
                {
                    curNode = curNode.GetNode(NodeTypeEnum.NextSibling);
                    continue;
                }
                else
                {
                    TheGrid[curNode.Row.Index, TheGrid.ColFixed + PrjAddFixtureinsertCol.Calisother, true] = 0;
                    curNode = curNode.GetNode(NodeTypeEnum.NextSibling);
                }
            }
        }
        public void btnAddName_Click(object sender, EventArgs e)
        {
            linkName();
        }
        public void cmd_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            if (!ISNodeLeaf(TheGrid.Rows[TheGrid.Row]))
                return;
            if (!IsShowRow(TheGrid.Rows[TheGrid.Row]))
            {

            }
        }
        /// <summary>
        /// Copies only the name of the selected source row into the current target row. The id,
        /// link flag and totals are left unchanged.
        /// </summary>
        private void linkName()
        {
            if (TheGrid == null)
                return;
            // The target selection must be a data row: at or above Rows.Fixed and below
            // Rows.Count. The same check is then applied to the source grid.
            if (TheGrid.Row < TheGrid.Rows.Fixed || TheGrid.Row >= TheGrid.Rows.Count)
            {
                showMsg("右侧表没有选择！");
                return;
            }
            BaseGrid sourceGrid = (BaseGrid)TheGrid.UserData;
            if (sourceGrid == null)
                return;
            if (sourceGrid.Row < sourceGrid.Rows.Fixed || sourceGrid.Row >= sourceGrid.Rows.Count)
            {
                showMsg("左侧表没有选择！");
                return;
            }
            TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjAddFixtureinsertCol.Calname, true] = sourceGrid[sourceGrid.Row, sourceGrid.ColFixed + PrjAddFixtureMainCol.Calname];
        }
        private void InsertMainRows()
        {
            if (TheGrid == null)
                return;
            if (TheGrid.Row < TheGrid.Rows.Fixed || TheGrid.Row >= TheGrid.Rows.Count)
            {
                showMsg("右侧表没有选择！");
                return;
            }
            BaseGrid sourceGrid = (BaseGrid)TheGrid.UserData;
            if (sourceGrid == null)
                return;
            if (sourceGrid.Row < sourceGrid.Rows.Fixed || sourceGrid.Row >= sourceGrid.Rows.Count)
            {
                showMsg("左侧表没有选择！");
                return;
            }
            // TopRow can be below BottomRow when the user selects upward, so the range is
            // normalised with Min and Max.
            CellRange rr = sourceGrid.Selection;
            int rb = Math.Min(rr.TopRow, rr.BottomRow);
            int re = Math.Max(rr.TopRow, rr.BottomRow);
            //判断选择级别
            int colTreecode = sourceGrid.ColFixed + PrjAddFixtureMainCol.Caltreecode;
            // Finds the shortest treecode in the selection, starting from a ceiling of 100. Only
            // rows at that shallowest level are inserted, and deeper rows in the selection are
            // skipped. For example, with codes of length 8 and 12 selected, only the 8-character
            // rows are copied.
            int curTreeCodeLen = 100;
            for (int i = rb; i <= re; i++)
            {                
                string curTreeCode = sourceGrid[i, colTreecode].ToString().Trim();
                if (curTreeCodeLen > curTreeCode.Length)
                    curTreeCodeLen = curTreeCode.Length;
            }
            string insertSql = "";
            string parentCode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjAddFixtureinsertCol.Caltreecode].ToString().Trim();
            for (int i = rb; i <= re; i++)
            {
                string c1 = sourceGrid[i, colTreecode].ToString().Trim();
                if (c1.Length == curTreeCodeLen)
                {
                    // Copied rows get isother 0, isshow 0 and isSpecial 0. Because show is 0,
                    // IsShowRow treats them as "added" rows, which then cannot be linked, given
                    // children or siblings, or moved up or down a level.
                    insertSql = "insert into DBO.ProjTableYearfixture  ( treeid,treecode,code,name,totalmoney,fixtureMoney ,isother,sortid,isshow,isSpecial )"
                      + "values(@treeid,@treecode,@code,@name,@totalmoney,@fixtureMoney,0,@sortid,0,0)";
                    using (SqlCommand cmd = new SqlCommand(insertSql, m_Connection))
                    {
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.AddWithValue("@treeid", DbValue(sourceGrid[i, sourceGrid.ColFixed + PrjAddFixtureMainCol.CalID]));
                        // c1 has exactly curTreeCodeLen characters, so this takes its last four
                        // characters and appends them to the target row's code. For example, a
                        // parent "00010002" with a source code ending "0005" gives "000100020005".
                        cmd.Parameters.AddWithValue("@treecode", SqlText(parentCode + c1.Substring(curTreeCodeLen - 4, 4)));
                        cmd.Parameters.AddWithValue("@code", SqlText(sourceGrid[i, sourceGrid.ColFixed + PrjAddFixtureMainCol.Calcode]));
                        cmd.Parameters.AddWithValue("@name", SqlText(sourceGrid[i, sourceGrid.ColFixed + PrjAddFixtureMainCol.Calname]));
                        cmd.Parameters.AddWithValue("@totalmoney", DbValue(sourceGrid[i, sourceGrid.ColFixed + PrjAddFixtureMainCol.Caltotal]));
                        cmd.Parameters.AddWithValue("@fixtureMoney", DbValue(sourceGrid[i, sourceGrid.ColFixed + PrjAddFixtureMainCol.CalFixturetotal]));
                        cmd.Parameters.Add("@sortid", SqlDbType.Int).Value = _sortid;

                        // The connection is opened only if it is closed, and closed only if it was
                        // opened here, so a connection the caller already has open stays open.
                        bool opened = false;
                        if (cmd.Connection.State == ConnectionState.Closed)
                        {
                            cmd.Connection.Open();
                            opened = true;
                        }
                        try
                        {
                            cmd.ExecuteNonQuery();
                        }
                        finally
                        {
                            if (opened)
                                cmd.Connection.Close();
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Turns null into an empty string so that AddWithValue never receives null for a text
        /// parameter.
        /// </summary>
        private static string SqlText(object value)
        {
            return value == null ? "" : value.ToString();
        }
        /// <summary>
        /// Turns null into DBNull.Value, because AddWithValue needs DBNull to send SQL NULL.
        /// </summary>
        private static object DbValue(object value)
        {
            return value ?? DBNull.Value;
        }
        /// <summary>
        /// Walks up (treecode length / 4) - 2 parents and requires each one to be linked, stopping
        /// early as success at a node whose code is 4 characters long. For a 16-character code, the
        /// parents with 12- and 8-character codes are checked. For an 8-character code the loop
        /// does not run, and the result is true.
        /// </summary>
        private bool isLinked()
        {
            bool isLink = true;
            string curTreecode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjAddFixtureinsertCol.Caltreecode].ToString().Trim();
            Node curNode = TheGrid.Rows[TheGrid.Row].Node;
            for (int i = 0; i < (curTreecode.Length / 4) - 2; i++)
            {
                curNode = curNode.GetNode(NodeTypeEnum.Parent);
                Row curRow = curNode.Row;
                if (curRow[TheGrid.ColFixed + PrjAddFixtureinsertCol.Caltreecode].ToString().Trim().Length == 4)//验证根节点
                {
                    break;
                }
                else
                    if (!IslinkRow(curRow))
                    {
                        isLink = false;
                        break;
                    }
            }
            return isLink;
        }

        /// <summary>
        /// Linking writes the source row's ID into treeID, sets the link flag to 1 and copies the
        /// name. It then copies both totals and rebalances the "other" sibling.
        /// </summary>
        private void linkMainRow()
        {
            if (TheGrid == null)
                return;
            if (TheGrid.Row < TheGrid.Rows.Fixed || TheGrid.Row >= TheGrid.Rows.Count)
            {
                showMsg("右侧表没有选择！");
                return;
            }
            BaseGrid sourceGrid = (BaseGrid)TheGrid.UserData;
            if (sourceGrid == null)
                return;
            if (sourceGrid.Row < sourceGrid.Rows.Fixed || sourceGrid.Row >= sourceGrid.Rows.Count)
            {
                showMsg("左侧表没有选择！");
                return;
            }
            try
            {
                TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjAddFixtureinsertCol.CaltreeID, true] = sourceGrid[sourceGrid.Row, sourceGrid.ColFixed + PrjAddFixtureMainCol.CalID];
                TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjAddFixtureinsertCol.Calislink, true] = 1;
                TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjAddFixtureinsertCol.Calname, true] = sourceGrid[sourceGrid.Row, sourceGrid.ColFixed + PrjAddFixtureMainCol.Calname];

            }
            catch (System.Exception)
            {                
                // If any of the first three assignments throws, the method returns before the
                // totals are copied and before CalculateOtherFee runs.
                return;
            }
            TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjAddFixtureinsertCol.Caltotal, true] = sourceGrid[sourceGrid.Row, sourceGrid.ColFixed + PrjAddFixtureMainCol.Caltotal];
            TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjAddFixtureinsertCol.CalFixtotal, true] = sourceGrid[sourceGrid.Row, sourceGrid.ColFixed + PrjAddFixtureMainCol.CalFixturetotal];
            CalculateOtherFee(TheGrid.Rows[TheGrid.Row].Node);
        }
        //调整“其他”的工程费、其他费
        private void CalculateOtherFee(Node selfNode)
        {
            Node parentNode = selfNode.GetNode(NodeTypeEnum.Parent);
            double parentFixMoney = CommonCSharp.Function.ToDouble(parentNode.Row[TheGrid.ColFixed + PrjAddFixtureinsertCol.CalFixtotal], 0, false);
            double parentTotalMoney = CommonCSharp.Function.ToDouble(parentNode.Row[TheGrid.ColFixed + PrjAddFixtureinsertCol.Caltotal], 0, false);
            Node child = parentNode.GetNode(NodeTypeEnum.FirstChild);
            double fixtotalMoney = 0, totalMoney = 0;
            Node notherNode = null;
            while (true)
            {
                if (IsotherRow(child.Row))//“其他”行
                    notherNode = child;
                else
                {
                    fixtotalMoney += CommonCSharp.Function.ToDouble(child.Row[TheGrid.ColFixed + PrjAddFixtureinsertCol.CalFixtotal], 0, false);
                    totalMoney += CommonCSharp.Function.ToDouble(child.Row[TheGrid.ColFixed + PrjAddFixtureinsertCol.Caltotal], 0, false);
                }
                child = child.GetNode(NodeTypeEnum.NextSibling);
                if (child == null)
                {
                    break;
                }
            }
            if (notherNode == null)
                return;
            TheGrid[notherNode.Row.Index, TheGrid.ColFixed + PrjAddFixtureinsertCol.CalFixtotal, true] = parentFixMoney - fixtotalMoney;
            TheGrid[notherNode.Row.Index, TheGrid.ColFixed + PrjAddFixtureinsertCol.Caltotal, true] = parentTotalMoney - totalMoney;
        }
        /// <summary>
        /// Takes MIN(TreeID) - 1 over the whole table, not only the current sortid, so each new id
        /// sits below every existing one. The second argument, -1, is the fallback passed to ToInt.
        /// </summary>
        private int getAutoID()
        {
            string getMaxTreeIDSql = " SELECT MIN(TreeID)-1 FROM ProjTableYearFixture ";
            return CommonCSharp.Function.ToInt(TheModule.ExecuteScalar(CommandType.Text, getMaxTreeIDSql), -1, false);
        }
        /// <summary>
        /// Rows added through the grid UI get a fresh treeID, the current sortid and zero flags and
        /// fixture total, with show set to 1. They are therefore ordinary rows, unlike rows copied
        /// in by InsertMainRows. The DataRow is indexed without the fixed-column offset; the grid
        /// row uses colFixed. Code is cleared only on the DataRow.
        /// </summary>
        public override void OnBeforeInsertFromUI(System.Data.DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
        {
            int nextId = getAutoID();
            if (dRow != null)
            {
                dRow[PrjAddFixtureinsertCol.CaltreeID] = nextId;//树ID
                
                dRow[PrjAddFixtureinsertCol.Calsortid] = _sortid;
                dRow[PrjAddFixtureinsertCol.Calcode] = "";
                dRow[PrjAddFixtureinsertCol.CalFixtotal] = 0;
                dRow[PrjAddFixtureinsertCol.Calislink] = 0;
                dRow[PrjAddFixtureinsertCol.Calisother] = 0;
                dRow[PrjAddFixtureinsertCol.CalisSpecial] = 0;
                dRow[PrjAddFixtureinsertCol.Calshow] = 1;
            }
            if (_gridRow != null)
            {
                _gridRow[colFixed + PrjAddFixtureinsertCol.CaltreeID] = nextId;               
                _gridRow[colFixed + PrjAddFixtureinsertCol.Calsortid] = _sortid;
                _gridRow[colFixed + PrjAddFixtureinsertCol.CalFixtotal] = 0;
                _gridRow[colFixed + PrjAddFixtureinsertCol.Calislink] = 0;
                _gridRow[colFixed + PrjAddFixtureinsertCol.Calisother] = 0;
                _gridRow[colFixed + PrjAddFixtureinsertCol.CalisSpecial] = 0;
                _gridRow[colFixed + PrjAddFixtureinsertCol.Calshow] = 1;
            }
        }
        //区分 “其他行”
        public bool IsotherRow(Row Row)
        {
            // ToBool is given false as its fallback, so an empty or unreadable flag counts as not
            // set. The same holds for the link and show checks below.
            return CommonCSharp.Function.ToBool(Row[TheGrid.ColFixed + PrjAddFixtureinsertCol.Calisother], false, false);
        }
        //区分 “链接”行
        public bool IslinkRow(Row Row)
        {
            return CommonCSharp.Function.ToBool(Row[TheGrid.ColFixed + PrjAddFixtureinsertCol.Calislink], false, false);
        }
        //区分 “添加行”行
        public bool IsShowRow(Row Row)
        {
            return CommonCSharp.Function.ToBool(Row[TheGrid.ColFixed + PrjAddFixtureinsertCol.Calshow], false, false);
        }
        public bool IstopRow(Row Row)
        {
            // If the value can't be read as an int, the fallback is -1, which is not a top-row id,
            // so such rows count as ordinary.
            int treeid = CommonCSharp.Function.ToInt(Row[TheGrid.ColFixed + PrjAddFixtureinsertCol.CaltreeID],-1,false);
            return (treeid == -300 || treeid == -200);
        }
        /// <summary>
        /// Only the first child is checked. The result is true when that child has show = 0,
        /// meaning it was copied in from the source grid.
        /// </summary>
        public bool IsHaveNotShowRow(Row Row)
        {
            Node selfNode = Row.Node;
            Node child = selfNode.GetNode(NodeTypeEnum.FirstChild);
            if (child == null)
                return false;
            return
                !CommonCSharp.Function.ToBool(child.Row[TheGrid.ColFixed + PrjAddFixtureinsertCol.Calshow], false, false);
        }
        public bool ISNodeLeaf(Row Row)
        {
            return TreeFunction.NodeIsLeaf(Row.Node);
        }
        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            base.OnBeforeDelete(grid, row, ref canDelete);
            // Top rows can never be deleted, whatever the base class decided.
            if (IstopRow(grid.Rows[row]))
                canDelete = false;
        }
        public override void OnBeforeNodeInsertBrother(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)
        {
            base.OnBeforeNodeInsertBrother(grid, e, ref canDo);
            // This check sets canDo to false without a message and without returning, so the show
            // check still runs afterwards.
            if (IstopRow(grid.Rows[grid.Row]))
                canDo = false;
            if (!IsShowRow(grid.Rows[grid.Row]))
            {
                showMsg("添加的行不能添加同级节点！");
                canDo = false;
                return;
            }
        }
        public override void OnBeforeNodeInsertChild(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)
        {
            base.OnBeforeNodeInsertChild(grid, e, ref canDo);
            // Both checks always run, and each one that fails shows its own message.
            if (!IsShowRow(grid.Rows[grid.Row]))
            {
                showMsg("添加的行不能添加子节点！");
                canDo = false;
            }
            if (IsotherRow(grid.Rows[grid.Row]))
            {
                showMsg("“其他”行不能添加子节点！");
                canDo = false;
                return;
            }
        }
        public override void OnBeforeNodeDegrade(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)
        {
            base.OnBeforeNodeDegrade(grid, e, ref canDo);
            if (!IsShowRow(grid.Rows[grid.Row]))
            {
                showMsg("添加的行不能降级！");
                canDo = false;
            }
            if (IsotherRow(grid.Rows[grid.Row]))
            {
                showMsg("“其他”行不能降级！");
                canDo = false;
            }
            // A row whose first child was copied in from the source grid cannot be demoted,
            // because moving it would shift the copied subtree with it.
            if (IsHaveNotShowRow(grid.Rows[grid.Row]))
            {
                showMsg("该行已经添加了子项，不能降级！");
                canDo = false;
                return;
            }     
        }

        public override void OnBeforeNodeUpgrade(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)
        {
            base.OnBeforeNodeUpgrade(grid, e, ref canDo);
            if (!IsShowRow(grid.Rows[grid.Row]))
            {
                showMsg("添加的行不能升级！");
                canDo = false;
            }
            if (IsotherRow(grid.Rows[grid.Row]))
            {
                showMsg("“其他”行不能升级！");
                canDo = false;
            }
            // This is the same rule as for demotion: a row with copied-in children stays at its
            // level.
            if (IsHaveNotShowRow(grid.Rows[grid.Row]))
            {
                showMsg("该行已经添加了子项，不能升级！");
                canDo = false;
                return;
            }
        }
        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            base.OnAfterDeleteRows(grid, row);
            // Deleted rows change the parents' sums, so the totals are recomputed before the
            // reload, with the current row index kept across it.
            TheModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyYear_Fixture_computePrepare] " + _sortid.ToString());
            int curRow = TheGrid.Row;
            TheGrid.UpdateData(true, null, null);
            TheGrid.Row = curRow;
        }
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.AfterEdit(grid, e);
            // Setting or clearing the "other" flag on a row first clears the flag on its other
            // siblings. Totals are then recomputed for the sortid, and the grid is reloaded with
            // the edited row reselected.
            if (e.Col == grid.ColFixed + PrjAddFixtureinsertCol.Calisother)
            {
                setOtherRowsOther(grid.Rows[e.Row]);
                TheModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyYear_Fixture_computePrepare] " + _sortid.ToString());
                grid.UpdateData(true, null, null);
                grid.Row = e.Row;
            }
            // When the link is cleared, the row gets a fresh negative treeID from getAutoID, so it
            // no longer carries the source row's ID.
            if (e.Col == grid.ColFixed + PrjAddFixtureinsertCol.Calislink && !IslinkRow(grid.Rows[e.Row]))
                grid[e.Row, grid.ColFixed + PrjAddFixtureinsertCol.CaltreeID, true] = getAutoID();
        }
        private void showMsg(string Str)
        {
            // All validation messages go through this method as modal message boxes.
            MessageBox.Show(Str);
        }
    }
}
