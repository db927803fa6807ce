/*
 * Structure editing and totalling helpers for a tree grid whose hierarchy is held only by row
 * order plus each row's Node.Level, with a TreeCode that grows by four digits per level. Every
 * structure operation first checks the row through BeginOperate, then adds, removes, swaps or
 * re-levels rows. It then renumbers the sibling groups it touched through RecodeChildren, which
 * records each existing node whose code changed in changedList, and finally notifies the grid
 * through AfterStructChanged. The totalling overloads all funnel into the multi-column
 * AggreteNode, which walks children through the grid's Node links and writes parents only through
 * SetCellValue. The row-position helpers scan the rows linearly from Rows.Fixed and assume that
 * the levels agree with the row order.
 */
using System;
using System.Collections;
using System.Globalization;
using C1.Win.C1FlexGrid;

namespace ZalbeRex.Function
{
    /// <summary>
    /// 树形表格(BaseTree)的结构操作与汇总计算。
    /// 树的层次由行的先后顺序与 Node.Level(从0开始)决定；TreeCode 每级4位，
    /// 同一父节点下的子节点按顺序从 0001 起编号(0001、00010001、00010002 …)。
    /// 结构操作返回新节点或被操作的节点(失败返回 null)，编码发生变化的已有节点放入 changedList，
    /// 由调用者(BaseGrid)写回数据行并保存。
    /// </summary>
    public class TreeFunction
    {
        /// <summary>
        /// 每一级树编码的长度
        /// </summary>
        public const int TreeCodeLength = 4;

        /// <summary>
        /// The constructor is private because every member is static.
        /// </summary>
        private TreeFunction()
        {
        }

        #region 节点查询

        /// <summary>
        /// 节点没有子节点时为叶子
        /// </summary>
        public static bool NodeIsLeaf(Node node)
        {
            // Null is rejected with an exception here, while GetTopMostParent answers null input
            // with null.
            if (node == null)
                throw new ArgumentNullException("node");
            // The check reads the grid's current outline, so it reflects structure changes made
            // earlier in the same call chain.
            return node.GetNode(NodeTypeEnum.FirstChild) == null;
        }

        /// <summary>
        /// 取节点所在树的最顶层节点(节点本身在顶层时返回它自己)
        /// </summary>
        public static Node GetTopMostParent(Node node)
        {
            if (node == null)
                return null;
            Node top = node;
            // The loop climbs Parent links until there is none; the last node reached is the root.
            Node parent = top.GetNode(NodeTypeEnum.Parent);
            while (parent != null)
            {
                top = parent;
                parent = top.GetNode(NodeTypeEnum.Parent);
            }
            return top;
        }

        /// <summary>
        /// 表格中所有顶层节点所在的行(Row)，按表格顺序
        /// </summary>
        public static ArrayList GetAllRootNode(ZalbeRex.BaseGrid grid)
        {
            ArrayList roots = new ArrayList();
            if (grid == null)
                return roots;
            for (int i = grid.Rows.Fixed; i < grid.Rows.Count; i++)
            {
                // LevelOf treats a row that is not a node as level 0, so such a row is also
                // returned as a root.
                if (LevelOf(grid, i) == 0)
                    roots.Add(grid.Rows[i]);
            }
            return roots;
        }

        #endregion

        #region 汇总

        /// <summary>
        /// 用内置算法从子节点汇总到 node(及其所有非叶子后代，当 recursive 为 true)
        /// </summary>
        public static void AggreteNode(ZalbeRex.BaseGrid grid, Node node, int col, int colPercent, bool recursive,
            AggreteFunctionDefine funcDefine, ref ArrayList affected)
        {
            AggreteFunction func;
            // Any value other than PercentSum, including an undefined enum value, selects Sum.
            if (funcDefine == AggreteFunctionDefine.PercentSum)
                func = new AggreteFunction(PercentSum);
            else
                func = new AggreteFunction(Sum);
            AggreteNode(grid, node, col, colPercent, recursive, func, ref affected);
        }

        /// <summary>
        /// 父节点的 col 列 = func(子节点列表, col, colPercent)。
        /// recursive 为 true 时先自下而上汇总各非叶子子节点。被汇总的父节点依次放入 affected。
        /// 叶子节点的值是输入，不被改写。
        /// </summary>
        public static void AggreteNode(ZalbeRex.BaseGrid grid, Node node, int col, int colPercent, bool recursive,
            AggreteFunction func, ref ArrayList affected)
        {
            // This wrapper's lambda always returns a one-element array, so no parent is skipped
            // here.
            if (grid == null || node == null || func == null)
                return;
            // The one-column sum is the many-column one with a single column.
            AggreteNode(grid, node, new int[] { col }, colPercent, recursive,
                (rows, cols, percent) => new double[] { func(rows, cols[0], percent) }, ref affected);
        }

        /// <summary>
        /// 多列汇总：结果数组的第 k 项写入 cols[k] 列。汇总函数返回 null 表示该父节点不汇总。
        /// </summary>
        public static void AggreteNode(ZalbeRex.BaseGrid grid, Node node, int[] cols, int colPercent, bool recursive,
            AggreteMultiColsFunction func, ref ArrayList affected)
        {
            if (grid == null || node == null || func == null || cols == null)
                return;
            // The list is created on demand, so callers may pass null and read the result
            // afterwards.
            if (affected == null)
                affected = new ArrayList();

            ArrayList children = GetChildren(node);
            // A leaf ends the recursion without being written or added to affected, so leaf values
            // stay as typed.
            if (children.Count == 0)
                return;

            // Children are totalled first (post-order), so each parent adds up values already
            // refreshed. With recursive false, only this node is written and any deeper parents
            // keep their old values.
            if (recursive)
            {
                foreach (Node child in children)
                    AggreteNode(grid, child, cols, colPercent, true, func, ref affected);
            }

            // The function sees only the direct children. Returning null skips this node, but
            // descendants already written during recursion stay written and listed.
            double[] values = func(children, cols, colPercent);
            if (values == null)
                return;
            // The column indexes here are absolute grid columns, with no ColFixed offset. Only
            // min(cols.Length, values.Length) columns are written, so extra result values are
            // ignored.
            for (int k = 0; k < cols.Length && k < values.Length; k++)
                SetCellValue(grid, node.Row.Index, cols[k], values[k]);
            // Because a node is added after its descendants, affected ends up in bottom-up order.
            affected.Add(node);
        }

        /// <summary>
        /// 子节点该列之和
        /// </summary>
        public static double Sum(ArrayList _rows, int col, int colPercent)
        {
            double sum = 0;
            if (_rows == null)
                return sum;
            foreach (Node node in _rows)
                sum += CommonCSharp.Function.ToDouble(node.Row[col]);
            return sum;
        }

        /// <summary>
        /// Σ(子节点该列 × 子节点比例列 / 100)，例如 200×100% + 80×50% = 240
        /// </summary>
        public static double PercentSum(ArrayList _rows, int col, int colPercent)
        {
            double sum = 0;
            if (_rows == null)
                return sum;
            foreach (Node node in _rows)
                sum += CommonCSharp.Function.ToDouble(node.Row[col]) * CommonCSharp.Function.ToDouble(node.Row[colPercent]) / 100;
            return sum;
        }

        #endregion

        #region 结构操作

        /// <summary>
        /// 在表格末尾新增一个顶层节点，编码接在最后一个顶层节点之后
        /// </summary>
        public static Node NewRow(ZalbeRex.BaseGrid grid, int treeCodeCol, ref IList changedList)
        {
            if (grid == null)
                return null;
            if (changedList == null)
                changedList = new ArrayList();

            // Rows.Add appends the row at the end of the grid, and level 0 makes it a new root
            // after every existing tree.
            Row row = grid.Rows.Add();
            row.IsNode = true;
            Node newNode = row.Node;
            newNode.Level = 0;

            // The whole top level is renumbered; with roots 0001 and 0002, the new row gets 0003.
            // The new row is excluded from changedList because it is returned as newNode.
            RecodeChildren(grid, -1, "", treeCodeCol, changedList, row.Index);
            AfterStructChanged(grid, newNode, EnumTreeOperate.NewRow);
            return newNode;
        }

        /// <summary>
        /// 在 row 所在节点之后(其子树之后)插入同级节点，其后的兄弟节点顺延编码
        /// </summary>
        public static Node InsertBrotherRow(ZalbeRex.BaseGrid grid, int row, int treeCodeCol, ref IList changedList)
        {
            if (!BeginOperate(grid, row, ref changedList))
                return null;

            Node node = grid.Rows[row].Node;
            // A null result from AddNode ends the call before any code is rewritten.
            Node newNode = node.AddNode(NodeTypeEnum.NextSibling, null);
            if (newNode == null)
                return null;

            // The whole sibling group of the new node is renumbered. For example, inserting after
            // 0002 among 0001–0003 makes the new node 0003 and pushes the old 0003 (and its
            // descendants) to 0004, all recorded in changedList.
            RecodeSiblingsOf(grid, newNode.Row.Index, treeCodeCol, changedList, newNode.Row.Index);
            AfterStructChanged(grid, newNode, EnumTreeOperate.InsertBrother);
            return newNode;
        }

        /// <summary>
        /// 在 row 所在节点下插入最后一个子节点
        /// </summary>
        public static Node InsertChildRow(ZalbeRex.BaseGrid grid, int row, int treeCodeCol, ref IList changedList)
        {
            if (!BeginOperate(grid, row, ref changedList))
                return null;

            Node node = grid.Rows[row].Node;
            Node newNode = node.AddNode(NodeTypeEnum.LastChild, null);
            if (newNode == null)
                return null;

            // The parent's code as currently shown in the grid becomes the prefix, and the new
            // last child takes the next sequence number under it.
            RecodeChildren(grid, node.Row.Index, CodeOf(grid, node.Row.Index, treeCodeCol), treeCodeCol, changedList, newNode.Row.Index);
            AfterStructChanged(grid, newNode, EnumTreeOperate.InsertChild);
            return newNode;
        }

        /// <summary>
        /// 删除 row 所在节点及其全部子节点，返回这些行绑定的数据行(子节点在前)，
        /// 其后的兄弟节点前移编码
        /// </summary>
        public static IList DeleteRow(ZalbeRex.BaseGrid grid, int row, int treeCodeCol, ref IList changedList)
        {
            if (!BeginOperate(grid, row, ref changedList))
                return null;

            // The subtree end and the parent are found before removal; the parent index stays
            // valid because the parent lies above the removed rows.
            int end = SubtreeEnd(grid, row);
            int parent = ParentRowOf(grid, row);

            ArrayList deleted = new ArrayList();
            // The bound rows are collected from the end backwards, so descendants come before the
            // node itself.
            for (int i = end; i >= row; i--)
                deleted.Add(grid.Rows[i].UserData);

            grid.Rows.RemoveRange(row, end - row + 1);

            // excludeRow -1 means every sibling whose code moves down is recorded.
            RecodeChildrenOf(grid, parent, treeCodeCol, changedList, -1);
            Node parentNode = parent >= 0 ? grid.Rows[parent].Node : null;

            // Deleting a top-level node passes a null root to the notification.
            AfterStructChanged(grid, parentNode == null ? null : GetTopMostParent(parentNode), EnumTreeOperate.DeleteRow);
            return deleted;
        }

        /// <summary>
        /// 与前一个兄弟节点交换位置(连同子树)
        /// </summary>
        public static Node MoveUpRow(ZalbeRex.BaseGrid grid, int row, int treeCodeCol, ref IList changedList)
        {
            if (!BeginOperate(grid, row, ref changedList))
                return null;

            // Because row directly follows its previous sibling's subtree, that subtree fills
            // prev..row-1.
            int prev = PreviousSiblingRow(grid, row);
            if (prev < 0)
                return null;
            int end = SubtreeEnd(grid, row);
            // [prev..row-1] 与 [row..end] 两段互换
            int newIndex = SwapBlocks(grid, prev, row, end);

            // Renumbering the sibling group gives the two swapped nodes, and their descendants,
            // each other's codes.
            RecodeSiblingsOf(grid, newIndex, treeCodeCol, changedList, -1);
            Node moved = grid.Rows[newIndex].Node;
            // Selection follows the moved node to its new row.
            SelectRow(grid, newIndex);
            AfterStructChanged(grid, GetTopMostParent(moved), EnumTreeOperate.MoveUp);
            return moved;
        }

        /// <summary>
        /// 与后一个兄弟节点交换位置(连同子树)
        /// </summary>
        public static Node MoveDownRow(ZalbeRex.BaseGrid grid, int row, int treeCodeCol, ref IList changedList)
        {
            if (!BeginOperate(grid, row, ref changedList))
                return null;

            int end = SubtreeEnd(grid, row);
            int next = end + 1;
            // The next row must be a sibling: a lower level means row is the last child, and a row
            // past the end means there is nothing below it.
            if (next >= grid.Rows.Count || LevelOf(grid, next) != LevelOf(grid, row))
                return null;
            int nextEnd = SubtreeEnd(grid, next);
            // [row..end] 与 [next..nextEnd] 两段互换，被移动的节点落在 row + (nextEnd - end)
            SwapBlocks(grid, row, next, nextEnd);
            // For example, with row=3, end=4, next=5 and nextEnd=7, the three-row next block moves
            // up and the moved node lands at 6.
            int newIndex = row + (nextEnd - end);

            RecodeSiblingsOf(grid, newIndex, treeCodeCol, changedList, -1);
            Node moved = grid.Rows[newIndex].Node;
            SelectRow(grid, newIndex);
            AfterStructChanged(grid, GetTopMostParent(moved), EnumTreeOperate.MoveDown);
            return moved;
        }

        /// <summary>
        /// 升级：节点(连同子树)成为原父节点之后的同级节点；原来排在它后面的兄弟仍留在原父节点下
        /// </summary>
        public static Node UpgradeRow(ZalbeRex.BaseGrid grid, int row, int treeCodeCol, ref IList changedList)
        {
            if (!BeginOperate(grid, row, ref changedList))
                return null;

            int parent = ParentRowOf(grid, row);
            // A top-level node has no parent and cannot be upgraded.
            if (parent < 0)
                return null;

            int end = SubtreeEnd(grid, row);
            int parentEnd = SubtreeEnd(grid, parent);
            int count = end - row + 1;

            // 节点子树降一级层次
            for (int i = row; i <= end; i++)
                grid.Rows[i].Node.Level = LevelOf(grid, i) - 1;
            // 移到原父节点子树的最后：[row..end] 与 [end+1..parentEnd] 互换
            if (parentEnd > end)
                SwapBlocks(grid, row, end + 1, parentEnd);
            // For example, with parent=2, row=4, end=5 and parentEnd=8, count is 2 and the moved
            // node lands at 7.
            int newIndex = parentEnd - count + 1;

            // 原父节点下的子节点与新的同级节点都要重新编码
            RecodeChildren(grid, parent, CodeOf(grid, parent, treeCodeCol), treeCodeCol, changedList, -1);
            RecodeSiblingsOf(grid, newIndex, treeCodeCol, changedList, -1);

            Node moved = grid.Rows[newIndex].Node;
            AfterStructChanged(grid, GetTopMostParent(moved), EnumTreeOperate.Upgrade);
            return moved;
        }

        /// <summary>
        /// 降级：节点(连同子树)成为前一个兄弟节点的最后一个子节点
        /// </summary>
        public static Node DegradeRow(ZalbeRex.BaseGrid grid, int row, int treeCodeCol, ref IList changedList)
        {
            if (!BeginOperate(grid, row, ref changedList))
                return null;

            int prev = PreviousSiblingRow(grid, row);
            if (prev < 0)
                return null;
            int parent = ParentRowOf(grid, row);
            int end = SubtreeEnd(grid, row);

            // 前一个兄弟的子树正好结束在 row 之前，只需升一级层次
            for (int i = row; i <= end; i++)
                grid.Rows[i].Node.Level = LevelOf(grid, i) + 1;

            // The moved node takes the next number under prev.
            RecodeChildren(grid, prev, CodeOf(grid, prev, treeCodeCol), treeCodeCol, changedList, -1);
            // The old sibling group is renumbered next, so the siblings that followed the moved
            // node shift up by one.
            RecodeChildrenOf(grid, parent, treeCodeCol, changedList, -1);

            Node moved = grid.Rows[row].Node;
            AfterStructChanged(grid, GetTopMostParent(moved), EnumTreeOperate.Degrade);
            return moved;
        }

        #endregion

        #region 树编码

        /// <summary>
        /// 父编码 + 序号(4位，从1开始)，例如 ("0001", 3) → "00010003"
        /// </summary>
        public static string ChildCode(string parentCode, int index)
        {
            // The index is formatted as four digits in the invariant culture; an index of 10000 or
            // more yields five digits.
            return (parentCode == null ? "" : parentCode.Trim()) + index.ToString("0000", CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// 编码的层次，从1开始："0001" → 1，"00010002" → 2
        /// </summary>
        public static int CodeLevel(string treeCode)
        {
            if (treeCode == null)
                return 0;
            // Integer division drops any remainder: a 10-character code gives level 2, and an
            // empty code gives 0.
            return treeCode.Trim().Length / TreeCodeLength;
        }

        /// <summary>
        /// 按表格顺序重排 parentRow 的所有子节点的编码(parentRow 为 -1 时为顶层节点)，并递归到后代。
        /// 编码改变的节点放入 changedList(行号为 excludeRow 的新节点除外)。
        /// </summary>
        private static void RecodeChildren(ZalbeRex.BaseGrid grid, int parentRow, string parentCode, int treeCodeCol,
            IList changedList, int excludeRow)
        {
            // A negative code column switches renumbering off entirely, which is why CodeOf
            // returns an empty code for it.
            if (treeCodeCol < 0)
                return;
            // The top level is scanned from the first data row, and a node's children from the row
            // right after it.
            int start = parentRow < 0 ? grid.Rows.Fixed : parentRow + 1;
            int childLevel = parentRow < 0 ? 0 : LevelOf(grid, parentRow) + 1;
            int seq = 1;
            for (int i = start; i < grid.Rows.Count; i++)
            {
                int level = LevelOf(grid, i);
                // A shallower row ends the parent's subtree, while deeper rows are grandchildren
                // left to the recursive call. At the top level, no level is below 0, so the whole
                // grid is scanned.
                if (level < childLevel)
                    break;
                if (level != childLevel)
                    continue;
                string code = ChildCode(parentCode, seq++);
                // Children are numbered in row order starting at 1, regardless of their previous
                // codes.
                SetCode(grid, i, treeCodeCol, code, changedList, excludeRow);
                RecodeChildren(grid, i, code, treeCodeCol, changedList, excludeRow);
            }
        }

        /// <summary>
        /// 重排 row 所在层(row 及其兄弟)的编码
        /// </summary>
        private static void RecodeSiblingsOf(ZalbeRex.BaseGrid grid, int row, int treeCodeCol, IList changedList, int excludeRow)
        {
            RecodeChildrenOf(grid, ParentRowOf(grid, row), treeCodeCol, changedList, excludeRow);
        }

        /// <summary>
        /// RecodeChildren of the node in parentRow with its own code, or of the top level for -1
        /// </summary>
        private static void RecodeChildrenOf(ZalbeRex.BaseGrid grid, int parentRow, int treeCodeCol, IList changedList, int excludeRow)
        {
            if (parentRow < 0)
                RecodeChildren(grid, -1, "", treeCodeCol, changedList, excludeRow);
            else
                RecodeChildren(grid, parentRow, CodeOf(grid, parentRow, treeCodeCol), treeCodeCol, changedList, excludeRow);
        }

        private static void SetCode(ZalbeRex.BaseGrid grid, int row, int treeCodeCol, string code, IList changedList, int excludeRow)
        {
            Row r = grid.Rows[row];
            int col = grid.ColFixed + treeCodeCol;
            object old = r[col];
            // The old value is trimmed before comparing, so padded codes that match are neither
            // rewritten nor recorded.
            string oldCode = old == null ? "" : old.ToString().Trim();
            if (oldCode == code)
                return;
            r[col] = code;
            // The Contains check keeps a node from being listed twice when several passes recode
            // it.
            if (row != excludeRow && changedList != null && !changedList.Contains(r.Node))
                changedList.Add(r.Node);
        }

        private static string CodeOf(ZalbeRex.BaseGrid grid, int row, int treeCodeCol)
        {
            if (treeCodeCol < 0)
                return "";
            // treeCodeCol is relative to ColFixed, unlike the absolute columns used for totalling.
            object o = grid.Rows[row][grid.ColFixed + treeCodeCol];
            return o == null ? "" : o.ToString().Trim();
        }

        #endregion

        #region 行位置计算

        private static bool IsDataRow(ZalbeRex.BaseGrid grid, int row)
        {
            return grid != null && row >= grid.Rows.Fixed && row < grid.Rows.Count;
        }

        /// <summary>
        /// A structure operation on row goes ahead only on a data row; it gets a changedList
        /// </summary>
        private static bool BeginOperate(ZalbeRex.BaseGrid grid, int row, ref IList changedList)
        {
            if (!IsDataRow(grid, row))
                return false;
            if (changedList == null)
                changedList = new ArrayList();
            return true;
        }

        private static int LevelOf(ZalbeRex.BaseGrid grid, int row)
        {
            Row r = grid.Rows[row];
            // A row without a node counts as level 0.
            if (!r.IsNode || r.Node == null)
                return 0;
            return r.Node.Level;
        }

        /// <summary>
        /// 节点子树的最后一行
        /// </summary>
        private static int SubtreeEnd(ZalbeRex.BaseGrid grid, int row)
        {
            int level = LevelOf(grid, row);
            int end = row;
            // The subtree is the run of following rows that are deeper than the start row; for
            // levels 1,2,2,1 starting at the first row, it ends at the third.
            while (end + 1 < grid.Rows.Count && LevelOf(grid, end + 1) > level)
                end++;
            return end;
        }

        /// <summary>
        /// 父节点所在行，顶层节点返回 -1
        /// </summary>
        private static int ParentRowOf(ZalbeRex.BaseGrid grid, int row)
        {
            int level = LevelOf(grid, row);
            // The parent is the nearest earlier row with a smaller level, so a level-0 row always
            // gets -1.
            for (int i = row - 1; i >= grid.Rows.Fixed; i--)
            {
                if (LevelOf(grid, i) < level)
                    return i;
            }
            return -1;
        }

        /// <summary>
        /// 前一个兄弟节点所在行，没有时返回 -1
        /// </summary>
        private static int PreviousSiblingRow(ZalbeRex.BaseGrid grid, int row)
        {
            int level = LevelOf(grid, row);
            for (int i = row - 1; i >= grid.Rows.Fixed; i--)
            {
                int l = LevelOf(grid, i);
                if (l == level)
                    return i;
                // Meeting a shallower row first means the search has reached the parent, so there
                // is no previous sibling.
                if (l < level)
                    return -1;
            }
            return -1;
        }

        private static ArrayList GetChildren(Node node)
        {
            ArrayList children = new ArrayList();
            Node child = node.GetNode(NodeTypeEnum.FirstChild);
            while (child != null)
            {
                children.Add(child);
                child = child.GetNode(NodeTypeEnum.NextSibling);
            }
            return children;
        }

        /// <summary>
        /// 相邻两段行 [first..second-1] 与 [second..secondEnd] 互换位置(单元格、绑定数据行与层次一起移动)，
        /// 返回原第二段第一行的新位置(即 first)
        /// </summary>
        private static int SwapBlocks(ZalbeRex.BaseGrid grid, int first, int second, int secondEnd)
        {
            int cols = grid.Cols.Count;
            // The snapshot spans both blocks and every column, fixed ones included, because the
            // writes overwrite the rows being read.
            int total = secondEnd - first + 1;
            object[][] cells = new object[total][];
            object[] userData = new object[total];
            int[] levels = new int[total];
            for (int k = 0; k < total; k++)
            {
                Row r = grid.Rows[first + k];
                cells[k] = new object[cols];
                for (int c = 0; c < cols; c++)
                    cells[k][c] = r[c];
                userData[k] = r.UserData;
                levels[k] = LevelOf(grid, first + k);
            }

            int target = first;
            // 先放第二段，再放第一段
            for (int k = second - first; k < total; k++)
                WriteRow(grid, target++, cells[k], userData[k], levels[k]);
            for (int k = 0; k < second - first; k++)
                WriteRow(grid, target++, cells[k], userData[k], levels[k]);
            return first;
        }

        private static void WriteRow(ZalbeRex.BaseGrid grid, int index, object[] cells, object userData, int level)
        {
            Row r = grid.Rows[index];
            for (int c = 0; c < cells.Length; c++)
                r[c] = cells[c];
            r.UserData = userData;
            // The row is made a node before its level is set, so copied rows keep their depth.
            if (!r.IsNode)
                r.IsNode = true;
            r.Node.Level = level;
        }

        private static void SelectRow(ZalbeRex.BaseGrid grid, int row)
        {
            try
            {
                // The row is set only when it differs, and any exception goes to
                // ExceptionFinction.HandleBaseGridExption instead of propagating.
                if (grid.Row != row)
                    grid.Row = row;
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleBaseGridExption(grid, ex);
            }
        }

        /// <summary>
        /// 树形结构改变后通知表格(重新标记非叶子节点)
        /// </summary>
        private static void AfterStructChanged(ZalbeRex.BaseGrid grid, Node root, EnumTreeOperate op)
        {
            ZalbeRex.BaseTree tree = grid as ZalbeRex.BaseTree;
            // Only a BaseTree is notified; a plain BaseGrid receives no notice of the change.
            if (tree != null)
                tree.OnAfterTreeStructChanged(root, op);
        }

        #endregion

        #region 数值

        /// <summary>
        /// 值有变化时才通过表格的保存入口写回
        /// </summary>
        private static void SetCellValue(ZalbeRex.BaseGrid grid, int row, int col, double value)
        {
            // Out-of-range rows or columns are ignored without raising an error.
            if (row < grid.Rows.Fixed || row >= grid.Rows.Count || col < 0 || col >= grid.Cols.Count)
                return;
            object old = grid.Rows[row][col];
            // A value within 1e-9 of the stored one is not rewritten, while a null or DBNull cell
            // is always written.
            if (old != null && !(old is DBNull) && Math.Abs(CommonCSharp.Function.ToDouble(old) - value) < 1e-9)
                return;
            // Totals go through the grid's three-argument indexer, whereas code rewrites and block
            // swaps assign Row cells directly.
            grid[row, col, true] = value;
        }

        #endregion
    }
}
