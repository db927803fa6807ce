/*
 * Drives a three-level tree grid of price regions whose tree codes grow by four characters per
 * level, so a row's level is its code length divided by four. Grid hooks decide which inserts and
 * edits are allowed and fill defaults into new rows. After price, percentage or by-hand edits,
 * they re-aggregate the whole top-level subtree of the current row. New level-3 nodes can get
 * adjusted rows in PriceMaterialDFSParMain, and paste copies machine and parameter rows from each
 * source material code to a freshly generated one. A rich text box taken from the grid's UserData
 * edits the memo of material C110020 and is shown only on the first data row.
 */
#region

using System;
using System.Windows.Forms;
using ZalbeRex.Function;
using ZalbeRex.Static;
using C1.Win.C1Command;
using C1.Win.C1FlexGrid;
using System.Data;
using ZalbeRex;
using System.Data.SqlClient;
using System.Collections;

#endregion

namespace ZalbeRex.PrjDfShui
{
    /// <summary>
    /// Grid and database behaviour for the tree table, plugged into PrjDataAccess through its
    /// overridable hooks and SQL command builders.
    /// </summary>
    public class PrjFTreeCal : PrjDataAccess
    {
        /// <summary>
        /// The label, rich text box and panel below are taken from TheGrid.UserData in
        /// OnBeforeShowGrid and stay null until then.
        /// </summary>
        private Label lbl = null;
        private RichTextBox rtx = null;
        private Panel pnl = null;
        /// <summary>
        /// Sets 14 pipe-separated captions in PrjFTreeCalCols order, and maps the ID and tree-code
        /// roles to data columns 0 and 1.
        /// </summary>
        public PrjFTreeCal()
        {
            GridCaption =
                "TreeId|TreeCode|MaterialCode|价区名称|Spell|unit|BasepriceNumber|Baseprice|价格|比例(%)|baseAndprice|是否手算|sort|memo";
            m_ColIdex = new ColIdexs();
            m_ColIdex.ID = (short) 0;
            m_ColIdex.TreeCode = 1;
        }


        /// <summary>
        /// Reports the first four data columns, TreeId through the region name in caption order, as
        /// frozen.
        /// </summary>
        public override int DataColFrozen
        {
            get { return 4; }
        }


        /// <summary>
        /// Fills the defaults for a new row: a generated material code, zero price and percentage,
        /// not by hand, and sort 3. When a grid row is given, it also copies its cells into the
        /// DataRow and writes the same defaults into the grid, offset by colFixed.
        /// </summary>
        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow,
            int parentColFixed, object UserData)
        {
            if (dRow == null) return;

            if (_gridRow != null)
                MapC1Row2DataRow(_gridRow, dRow, colFixed);
            dRow[PrjFTreeCalCols.ColMaterialCode] = getAutoGljCode();
            dRow[PrjFTreeCalCols.Colprice] = 0;
            dRow[PrjFTreeCalCols.ColSJPercent] = 0;
            dRow[PrjFTreeCalCols.ColIsByHand] = false;
            dRow[PrjFTreeCalCols.ColSort] = (short) 3;

            if (_gridRow == null) return;
            // getAutoGljCode is called a second time here and queries the database again, so this
            // value is generated separately from the one stored in dRow.
            _gridRow[colFixed + PrjFTreeCalCols.ColMaterialCode] = getAutoGljCode();
            _gridRow[colFixed + PrjFTreeCalCols.Colprice] = 0;
            _gridRow[colFixed + PrjFTreeCalCols.ColSJPercent] = 0;
            _gridRow[colFixed + PrjFTreeCalCols.ColIsByHand] = false;
            _gridRow[colFixed + PrjFTreeCalCols.ColSort] = (short) 3;
        }

        /// <summary>
        /// Blocks adding a sibling to a level-1 row: a 4-character tree code gives 4/4 = 1.
        /// </summary>
        public override void OnBeforeNodeInsertBrother(BaseGrid grid, ClickEventArgs e, ref bool canDo)
        {
            if (grid == null)
                return;
            int iLength = grid[grid.Row, grid.Cols.Fixed + PrjFTreeCalCols.ColTreeCode].ToString().Length;
            int iLevel = iLength/4;
            if (iLevel == 1)
                canDo = false;
        }

        /// <summary>
        /// Blocks adding a child under a level-3 row (12 characters, 12/4 = 3), which keeps the
        /// tree at most three levels deep.
        /// </summary>
        public override void OnBeforeNodeInsertChild(BaseGrid grid, ClickEventArgs e, ref bool canDo)
        {
            if (grid == null)
                return;
            int iLength = grid[grid.Row, grid.Cols.Fixed + PrjFTreeCalCols.ColTreeCode].ToString().Length;
            int iLevel = iLength/4;
            if (iLevel == 3) //三级节点，不能增加子节点
                canDo = false;
        }

        /// <summary>
        /// When the new sibling is a level-3 node, the parameter adjustment for the current ration
        /// sort (85000 or 90017) is applied to the new row's material code. Other sorts and levels
        /// change nothing.
        /// </summary>
        public override void OnAfterNodeInsertBrother(BaseGrid grid, Row row)
        {
            if (grid == null)
                return;
            int iLength = row[grid.Cols.Fixed + PrjSTreeCalCols.ColTreeCode].ToString().Length;
            int iLevel = iLength/4;
            object objTreeCode = row[grid.Cols.Fixed + PrjSTreeCalCols.ColMaterialCode].ToString();
            if (iLevel == 3 && TheGlobalRationSort.ID == 85000)
                Update85000Paras(objTreeCode);
            if (iLevel == 3 && TheGlobalRationSort.ID == 90017)
                Update90017Paras(objTreeCode);
        }

        /// <summary>
        /// Same level-3 parameter adjustment as for siblings, run after the base class handles the
        /// new child.
        /// </summary>
        public override void OnAfterNodeInsertChild(BaseGrid grid, Row row)
        {
            base.OnAfterNodeInsertChild(grid, row);
            int iLength = row[grid.Cols.Fixed + PrjSTreeCalCols.ColTreeCode].ToString().Length;
            int iLevel = iLength/4;
            object objTreeCode = row[grid.Cols.Fixed + PrjSTreeCalCols.ColMaterialCode].ToString();
            if (iLevel == 3 && TheGlobalRationSort.ID == 85000)
                Update85000Paras(objTreeCode);
            if (iLevel == 3 && TheGlobalRationSort.ID == 90017)
                Update90017Paras(objTreeCode);
        }


        /// <summary>
        /// When the sort-3 _K parameter of this material code still has the single-factor text, it
        /// is rewritten to the K1*K2 form with value 0.65. The wind cooling fee is set to 0.007 and
        /// machine repair to 0.005. The parameter grid is then reloaded for that code. Database or
        /// refresh errors are swallowed.
        /// </summary>
        private void Update85000Paras(object gljcode)
        {
            string strSql = @"if exists (select * from PriceMaterialDFSParMain where FldEle_spell ='_K' and sort=3 and FldEle_Para='(2)能量利用系数(K)' and gljcode='{0}') 
                                        begin 
                                        update PriceMaterialDFSParMain set FldEle_Para='(2)时间利用系数(K1)*能量利用系数(K2)',FldEle_Memo='K1(0.7~0.8) K2(0.8~0.85)',FldEle_Num=0.65  where FldEle_spell ='_K' and sort=3 and gljcode='{0}' 
                                        update PriceMaterialDFSParMain set FldEle_Memo='0.007元',FldEle_Num=0.007 where FldEle_spell like'_WindForCoolfee%' and sort=3 and gljcode='{0}' 
                                        update PriceMaterialDFSParMain set FldEle_Memo='0.005元',FldEle_Num=0.005 where FldEle_spell like'_WindmachineRepare%' and sort=3 and gljcode='{0}' 
                                        end ";
            // The material code is inserted as a quoted literal in all four places where {0}
            // appears, with any quotes doubled by SqlLiteral.
            strSql = string.Format(strSql, SqlLiteral(gljcode));
            try
            {
                TheModule.ExecuteNonQuery(CommandType.Text, strSql);
                TheModule.m_PrjFpar.TheGrid.UpdateData(true, gljcode, null);
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Same conditional rewrite as Update85000Paras, with the 90017 values: K set to 0.765,
        /// wind cooling fee 0.005 and machine repair 0.003.
        /// </summary>
        private void Update90017Paras(object gljcode)
        {
            string strSql = @"if exists (select * from PriceMaterialDFSParMain where FldEle_spell ='_K' and sort=3 and FldEle_Para='(2)能量利用系数(K)' and gljcode='{0}') 
                                        begin 
                                        update PriceMaterialDFSParMain set FldEle_Para='(2)时间利用系数(K1)*能量利用系数(K2)',FldEle_Memo='K1(0.8~0.9) K2(0.7~0.85)',FldEle_Num=0.765  where FldEle_spell ='_K' and sort=3 and gljcode='{0}' 
                                        update PriceMaterialDFSParMain set FldEle_Memo='0.005元',FldEle_Num=0.005 where FldEle_spell like'_WindForCoolfee%' and sort=3 and gljcode='{0}' 
                                        update PriceMaterialDFSParMain set FldEle_Memo='0.003元',FldEle_Num=0.003 where FldEle_spell like'_WindmachineRepare%' and sort=3 and gljcode='{0}' 
                                        end ";
            strSql = string.Format(strSql, SqlLiteral(gljcode));
            try
            {
                TheModule.ExecuteNonQuery(CommandType.Text, strSql);
                TheModule.m_PrjFpar.TheGrid.UpdateData(true, gljcode, null);
            }
            catch (Exception ex)
            {
            }
        }

        //把值写成SQL字符串常量的内容（单引号加倍）
        private static string SqlLiteral(object value)
        {
            // A null value becomes an empty literal, so the SQL then compares with ''.
            if (value == null)
                return "";
            return value.ToString().Replace("'", "''");
        }

        /// <summary>
        /// Formats the base price, combined price and price columns to three decimals. It then
        /// takes the panel, rich text box and label from positions 0, 1 and 2 of TheGrid.UserData
        /// and wires up their handlers.
        /// </summary>
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            if (grid == null)
                return;
            grid.Cols[grid.ColFixed + PrjFTreeCalCols.ColBaseprice].Format = "0.000";
            grid.Cols[grid.ColFixed + PrjFTreeCalCols.ColbaseAndPrice].Format = "0.000";
            grid.Cols[grid.ColFixed + PrjFTreeCalCols.Colprice].Format = "0.000";
            Control[] cs = (Control[])TheGrid.UserData;
            lbl = (Label)cs[2];
            rtx = (RichTextBox)cs[1];
            pnl = (Panel)cs[0];
            rtx.TextChanged += new EventHandler(rtx_TextChanged);
            TheGrid.SelChange += new EventHandler(TheGrid_SelChange);
            // rtx_TextChanged is attached before this assignment, so loading the first data row's
            // memo also fires the handler and writes that text back to C110020 whenever the text
            // changes.
            rtx.Text = grid[grid.Rows.Fixed, grid.ColFixed + PrjFTreeCalCols.ColMemo].ToString()+"";
        }

        /// <summary>
        /// Enforces two edit rules: the by-hand flag can be edited only on level-3 rows, and the
        /// price only on rows whose by-hand flag is true.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            try
            {
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count)
                    return;
                int iColBegin = grid.Cols.Fixed;
                if (e.Col == iColBegin + PrjFTreeCalCols.ColIsByHand)
                {
                    int iLength = grid[e.Row, iColBegin + PrjFTreeCalCols.ColTreeCode].ToString().Length;
                    int iLevel = iLength/4;
                    if (iLevel != 3)
                        e.Cancel = true;
                }
                // If the flag cell cannot be cast to bool, the exception is swallowed and any
                // cancel already set stays as it is.
                bool bByhand = (bool) grid[e.Row, iColBegin + PrjFTreeCalCols.ColIsByHand];
                if (!bByhand && (e.Col == iColBegin + PrjFTreeCalCols.Colprice))
                    e.Cancel = true;
            }
            catch (Exception ex)
            {
            }
        }


        /// <summary>
        /// Blanks the displayed text of price and percentage cells whose absolute value is below
        /// 0.000001, so zeros show as empty cells. Cells that fail to parse keep their text.
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count)
                    return;
                decimal iNum = 0;
                if (e.Col == (grid.Cols.Fixed + PrjFTreeCalCols.Colprice) || e.Col == (grid.Cols.Fixed + PrjFTreeCalCols.ColSJPercent))
                {
                    iNum = decimal.Parse(grid[e.Row, e.Col].ToString());
                    if (Math.Abs(iNum) < (decimal)0.000001)
                        e.Text = "";
                }
            }
            catch (Exception ex)
            {
            }
        }


        /// <summary>
        /// Re-aggregates the top-level subtree that contains the current row, using the PercentSum
        /// aggregate.
        /// </summary>
        public void computeEndFee(BaseGrid grid)
        {
            int iColBegin = grid.Cols.Fixed;
            // Despite the variable names, the price column index goes into the first column
            // argument of AggreteNode and the percentage column index into the second.
            int icolSJPercent = iColBegin + PrjFTreeCalCols.Colprice;
            int icolPrice = iColBegin + PrjFTreeCalCols.ColSJPercent;
            Node nodeRoot = ZalbeRex.Function.TreeFunction.GetTopMostParent(grid.Rows[grid.Row].Node);
            ArrayList AlAll = new ArrayList();
            // The list that AlAll collects is not read afterwards; the call's effect on the grid
            // is what matters.
            TreeFunction.AggreteNode(grid, nodeRoot, icolSJPercent, icolPrice, true, AggreteFunctionDefine.PercentSum, ref AlAll);
        }

        //根据spell取相应Grid(parGrid)中spell所对应的行号
        private int getRow(string strSpell, BaseGrid grid)
        {
            // Scans every row, fixed rows included, for a trimmed spell equal to strSpell. It
            // returns the first match, or -1 when none matches.
            int iRet = -1;
            for (int r = 0; r < grid.Rows.Count; r++)
            {
                string spell = grid[r, grid.Cols.Fixed + PrjFParCalCols.ColFldEle_SPell].ToString().Trim();
                if (spell.Equals(strSpell))
                {
                    iRet = r;
                    break;
                }
            }
            return iRet;
        }
        /// <summary>
        /// Editing a price or percentage triggers a re-aggregation. Toggling the by-hand flag on a
        /// level-3 row loads the _WindFee value from the parameter grid into the price and
        /// aggregates again.
        /// </summary>
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            if (e.Col == grid.Cols.Fixed + PrjFTreeCalCols.ColSJPercent || e.Col == grid.Cols.Fixed + PrjFTreeCalCols.Colprice)
                computeEndFee(grid);
            int iLength = grid[e.Row, grid.Cols.Fixed + PrjFTreeCalCols.ColTreeCode].ToString().Length;
            int iLevel = iLength / 4;
            decimal dPrice = 0;
            BaseGrid gridPar = TheModule.m_PrjFpar.TheGrid;
            if (e.Col == grid.Cols.Fixed + PrjFTreeCalCols.ColIsByHand && iLevel ==3)
            {
                try
                {
                    // If _WindFee is missing, getRow returns -1 and the lookup throws; that
                    // exception, like any parse failure, leaves the price at 0.
                    dPrice = decimal.Parse(gridPar[getRow("_WindFee", gridPar), gridPar.Cols.Fixed + PrjFParCalCols.ColFldEle_Num].ToString());
                }
                catch (Exception ex)
                {
                    dPrice = 0;
                }
                // The price is overwritten whether the flag was just checked or unchecked.
                grid[e.Row, grid.Cols.Fixed + PrjFTreeCalCols.Colprice] = dPrice;
                computeEndFee(grid);
            }
        }

        /// <summary>
        /// Moving the current row to -1 and back forces a selection change, so TheGrid_SelChange
        /// runs again for the new row before the totals are recomputed.
        /// </summary>
        public override void OnAfterInsertRow(BaseGrid grid, DataRow row)
        {
            int iRow = grid.Row;
            grid.Row = -1;
            grid.Row = iRow;
            computeEndFee(grid);
        }

        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            computeEndFee(grid);
        }

        /// <summary>
        /// Puts the selected grid rows into a DataSet whose table has the schema of the FTree data
        /// table. Thirteen columns are copied; the memo is not.
        /// </summary>
        public override void CopyTo(ref object copyToData)
        {
            base.CopyTo(ref copyToData);
            DataSet ds = new DataSet();
            DataTable dt = TheModule.m_PrjFTree.TheDataTable.Clone();
            int iColBegin = TheGrid.ColFixed;
            for (int r = TheGrid.Selection.TopRow; r <= TheGrid.Selection.BottomRow; r++)
            {
                DataRow row = dt.NewRow();
                row[PrjFTreeCalCols.ColbaseAndPrice] = TheGrid.Rows[r][iColBegin + PrjFTreeCalCols.ColbaseAndPrice];
                row[PrjFTreeCalCols.ColBaseprice] = TheGrid.Rows[r][iColBegin + PrjFTreeCalCols.ColBaseprice];
                row[PrjFTreeCalCols.ColBasePriceNumber] = TheGrid.Rows[r][iColBegin + PrjFTreeCalCols.ColBasePriceNumber];
                row[PrjFTreeCalCols.ColIsByHand] = TheGrid.Rows[r][iColBegin + PrjFTreeCalCols.ColIsByHand];
                row[PrjFTreeCalCols.ColMaterialCode] = TheGrid.Rows[r][iColBegin + PrjFTreeCalCols.ColMaterialCode];
                row[PrjFTreeCalCols.ColName] = TheGrid.Rows[r][iColBegin + PrjFTreeCalCols.ColName];
                row[PrjFTreeCalCols.Colprice] = TheGrid.Rows[r][iColBegin + PrjFTreeCalCols.Colprice];
                row[PrjFTreeCalCols.ColSJPercent] = TheGrid.Rows[r][iColBegin + PrjFTreeCalCols.ColSJPercent];
                row[PrjFTreeCalCols.ColSort] = TheGrid.Rows[r][iColBegin + PrjFTreeCalCols.ColSort];
                row[PrjFTreeCalCols.ColSpell] = TheGrid.Rows[r][iColBegin + PrjFTreeCalCols.ColSpell];
                row[PrjFTreeCalCols.ColTreeCode] = TheGrid.Rows[r][iColBegin + PrjFTreeCalCols.ColTreeCode];
                row[PrjFTreeCalCols.ColTreeId] = TheGrid.Rows[r][iColBegin + PrjFTreeCalCols.ColTreeId];
                row[PrjFTreeCalCols.ColUnit] = TheGrid.Rows[r][iColBegin + PrjFTreeCalCols.ColUnit];
                dt.Rows.Add(row);
            }
            // When nothing was copied, copyToData keeps whatever base.CopyTo set.
            if (dt.Rows.Count <= 0) return;
            ds.Tables.Add(dt);
            copyToData = ds;
        }

        /// <summary>
        /// Adds the pasted rows under the current row when it is level 2, or next to it when it is
        /// level 3. Each row gets a new material code, the next free tree code, and copies of the
        /// source code's machine and parameter rows.
        /// </summary>
        public override void PasteFrom(DataSet dt)
        {
            base.PasteFrom(dt);
            int iRow = TheGrid.Row;
            string strTreeCode = TheGrid[iRow, TheGrid.ColFixed + PrjFTreeCalCols.ColTreeCode].ToString();
            // Pasting onto a level-1 row adds nothing here; a code of other length, such as 6
            // characters, keeps an empty parent and index 1.
            if (strTreeCode.Trim().Length <= 4)
                return;
            string strParentTreeCode = "";
            int idex = 1;
            if (strTreeCode.Trim().Length == 8)
            {
                strParentTreeCode = strTreeCode;
                Node childNode = TheGrid.Rows[iRow].Node.GetNode(NodeTypeEnum.LastChild);
                if (childNode != null)
                {
                    string strChildTreeCode = childNode.Row[TheGrid.ColFixed + PrjFTreeCalCols.ColTreeCode].ToString();
                    // The new index follows the last child's final four digits: for the last child
                    // 000100020005, "0005" gives 6, so the first pasted code is 000100020006.
                    idex = (int.Parse(strChildTreeCode.Substring(8, 4)) + 1);
                }
            }
            // A level-3 target shares its first eight characters as the parent, and numbering
            // continues after its last sibling.
            if (strTreeCode.Trim().Length == 12)//3级节点数据
            {
                strParentTreeCode = strTreeCode.Substring(0, 8);
                Node brotherNode = TheGrid.Rows[iRow].Node.GetNode(NodeTypeEnum.LastSibling);
                if (brotherNode != null)
                {
                    string strBrotherTreeCode = brotherNode.Row[TheGrid.ColFixed + PrjFTreeCalCols.ColTreeCode].ToString();
                    idex = (int.Parse(strBrotherTreeCode.Substring(8, 4)) + 1);
                }
            }
            foreach (DataRow row in dt.Tables[0].Rows)
            {

                string oldGLJcode = row[PrjFTreeCalCols.ColMaterialCode].ToString().Trim();
                // getAutoGljCode runs once per pasted row and reads the current maximum from the
                // database each time.
                string gljcode = getAutoGljCode();
                // The format "#0000" pads to four digits (6 becomes "0006"), so a level-3 code
                // stays 12 characters while the index is below 10000.
                string treecode = strParentTreeCode + idex.ToString("#0000");//修改treecode--粘贴update_to_FTree
                row[PrjFTreeCalCols.ColMaterialCode] = gljcode;
                row[PrjFTreeCalCols.ColTreeCode] = treecode;
                // The row is saved as Added before its machine and parameter rows are copied under
                // the new code.
                UpdateData(true, row, DataRowState.Added);
                string strSql = "insert into dbo.PriceMaterialDFSMachine (gljcode,machinecode,name,unit,numbergg,price,number,sort)select '{0}' as gljcode,machinecode,name,unit,numbergg,price,number,sort from  dbo.PriceMaterialDFSMachine  where gljcode='{1}'";
                strSql = string.Format(strSql, SqlLiteral(gljcode), SqlLiteral(oldGLJcode));
                TheModule.ExecuteNonQuery(CommandType.Text, strSql);
                // Any parameter rows already stored for the new code are deleted first, so the
                // copy from the source code replaces them rather than adding to them.
                string strSql2 = " delete from PriceMaterialDFSParMain where  GLJCode='{0}' " +
                                 " insert into dbo.PriceMaterialDFSParMain(GLJCode,FldEle_ID,FldEle_Para,FldEle_Unit," +
                                 " FldEle_Num,FldEle_Memo,FldEle_SPell,sort)" +
                                 "select '{1}' as GLJCode,FldEle_ID,FldEle_Para,FldEle_Unit," +
                                 " FldEle_Num,FldEle_Memo,FldEle_SPell,sort from PriceMaterialDFSParMain " +
                                 "where GLJCode='{2}'";
                strSql2 = string.Format(strSql2, SqlLiteral(gljcode), SqlLiteral(gljcode), SqlLiteral(oldGLJcode));
                TheModule.ExecuteNonQuery(CommandType.Text, strSql2);
                idex++;
            }
        }

        /// <summary>
        /// Disables delete on the rows whose material code is C110020, C110020_0001 or
        /// C110020_0002, and enables it on every other row.
        /// </summary>
        public override void UpdateCommandsStatus()
        {
            base.UpdateCommandsStatus();
            if (!TheGrid.IsSelectionValid())
                return;
            string strGLJcode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjSTreeCalCols.ColMaterialCode].ToString().Trim();
            if (strGLJcode.Equals("C110020") || strGLJcode.Equals("C110020_0001") || strGLJcode.Equals("C110020_0002"))
                TheGrid.UIElement.COMM_DELETE.Enabled = false;
            else
                TheGrid.UIElement.COMM_DELETE.Enabled = true;
        }

        /// <summary>
        /// Fires on every change of the text, including each keystroke, and each time stores the
        /// whole text as the memo of material C110020.
        /// </summary>
        private void rtx_TextChanged(object sender, EventArgs e)
        {
            string strSql = "update PriceMaterialDFS set memo='{0}' where gljcode='C110020'";
            strSql = string.Format(strSql, SqlLiteral(rtx.Text));
            TheModule.ExecuteNonQuery(CommandType.Text, strSql);
        }

        /// <summary>
        /// The first data row shows the memo panel and text box with the memo label; any other row
        /// hides both and shows the parameter list label. Errors, such as the controls still being
        /// null, are ignored.
        /// </summary>
        private void TheGrid_SelChange(object sender, EventArgs e)
        {
            if (TheGrid == null) return;
            int iRow = TheGrid.Row;
            try
            {
                if (iRow == TheGrid.Rows.Fixed)
                {
                    lbl.Text = "风价备注";
                    pnl.Visible = true;
                    rtx.Visible = true;
                }
                else
                {
                    lbl.Text = "风价计算参数列表";
                    pnl.Visible = false;
                    rtx.Visible = false;
                }

            }
            catch (Exception ex) { }

        }
      
        #region SQLCommand

        /// <summary>
        /// Like the next three builders, binds a stored procedure on m_Connection and adds the
        /// parameters that ParameterDefine builds from the given row.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_FSTree_Select]";
            cmd.Connection = m_Connection;
            SqlParameter[] DetailParas = ParameterDefine.get_SELECT_FTree(row);
            for (int i = 0; i < DetailParas.Length; i++)
                cmd.Parameters.Add(DetailParas[i]);
            return cmd;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_FSTree_Update]";
            cmd.Connection = m_Connection;
            SqlParameter[] DetailParas = ParameterDefine.get_UPDATE_FTree(row);
            for (int i = 0; i < DetailParas.Length; i++)
                cmd.Parameters.Add(DetailParas[i]);
            return cmd;
        }

        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_FSTree_Insert]";
            cmd.Connection = m_Connection;
            SqlParameter[] DetailParas = ParameterDefine.get_INSERT_FTree(row);
            for (int i = 0; i < DetailParas.Length; i++)
                cmd.Parameters.Add(DetailParas[i]);
            return cmd;
        }

        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_FSTree_Delete]";
            cmd.Connection = m_Connection;
            SqlParameter[] DetailParas = ParameterDefine.get_delete_FTree(row);
            for (int i = 0; i < DetailParas.Length; i++)
                cmd.Parameters.Add(DetailParas[i]);
            return cmd;
        }

        #endregion

        #region 自动生成机械或浪费code方法

        /// <summary>
        /// Generates the next material code from the largest four-digit number in characters 9–12
        /// of the sort-3 codes. The prefix "C110020_" is eight characters, so the new number lands
        /// in exactly those positions.
        /// </summary>
        private string getAutoGljCode()
        {
            object objMaxNum = TheModule.ExecuteScalar(CommandType.Text,
                @"SELECT max(RIGHT(LEFT(gljcode, 12), 4)) AS num 
                                     FROM PriceMaterialDFS 
                                     WHERE RIGHT(LEFT(gljcode, 12),4) BETWEEN '0000' and '9999' AND sort=3");
            int iMaxNum = 0;
            try
            {
               // When there are no matching rows, parsing fails; the error handler is called and
               // the maximum stays 0, which yields C110020_0001.
               iMaxNum = Int32.Parse(objMaxNum.ToString());
            }
            catch(Exception ex)
            {ZalbeRex.Function.ExceptionFinction.HandleOtherExption(ex, null);}
            // "0###" always prints at least four digits: a maximum of 12 gives 13 and
            // C110020_0013.
            return "C110020_" + (iMaxNum + 1).ToString("0###");
        }

        #endregion
    }
}
