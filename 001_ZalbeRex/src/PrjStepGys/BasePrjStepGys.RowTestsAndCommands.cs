/*
 * Provides the cell tests that classify a step-grid row (sum, freight, priced, tax, or by the base
 * text it is calculated from) and the command handlers that use them. The import handlers first
 * check these tests so that new child rows are not added under restricted rows. They then number
 * the new rows from the parent's tree code and reload the grid. The price-difference methods total
 * material quantities into a temporary table and price each material by price minus limitprice.
 * SetPriceDiff writes one "材料价差" row per material and puts the rounded sum into the "税金" row.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using ZalbeRex.Function;
using C1.Win.C1Command;
using ZalbeRex.Static;
using System.Windows.Forms;
using ZalbeRex.Dialog.StepGys;
using VbLibrary.DataLayer;
using ZalbeRex.EngineePrice;
using ZalbeRex.PageControls.StepGYS.dialog;

namespace ZalbeRex.PrjStepGys
{
    public partial class BasePrjStepGys : PrjDataAccess
    {
        #region 重载的虚函数。应该作为所有派生类的实现功能。
        /// <summary>
        /// Sums the total and fixture-total cells of the siblings from startNode up to, but not
        /// including, thisNode. Rows that are sum rows or freight rows are left out. Both outputs
        /// are reset to 0 first, so a null startNode or a startNode equal to thisNode yields 0 and
        /// 0. Example: siblings at rows 5, 7 and 9 with thisNode at row 9 and startNode at row 5
        /// add up rows 5 and 7 only.
        /// </summary>
        private void getAllAboveBrotherFee(Node thisNode, Node startNode, ref double PriceTotal, ref double FixtureTotal)
        {
            int fixedColNum = TheGrid.ColFixed;
            PriceTotal = 0;
            FixtureTotal = 0;
            double subtotal = 0, subPriceTotal = 0;
            int priceTotalIndex = fixedColNum + PrjStepGysCols.colTotal;
            int FixtureFeeIndex = fixedColNum + PrjStepGysCols.colFixtureTotal;
            int driveFeeIndex = fixedColNum + PrjStepGysCols.colDriveFeeID;

            bool isSubDrivefee = false;
            isSubDrivefee = IsDriveFee(thisNode.Row);

            Node cur = startNode;
            // The loop stops on a null sibling or on reaching thisNode. The check after the step
            // also ends the walk once the next sibling sits at or below thisNode's row index.
            while (cur != null && (cur.Row.Index != thisNode.Row.Index))
            {
                subPriceTotal = CommonCSharp.Function.ToDouble(cur.Row[priceTotalIndex], false);
                subtotal = CommonCSharp.Function.ToDouble(cur.Row[FixtureFeeIndex], false);
                if (!Issum(cur.Row) && !IsDriveFee(cur.Row))
                {
                    FixtureTotal = FixtureTotal + subtotal;
                    PriceTotal = PriceTotal + subPriceTotal;
                }
                cur = cur.GetNode(NodeTypeEnum.NextSibling);
                if (cur != null && (cur.Row.Index >= thisNode.Row.Index))                
                    return;                
            }
        }

        /// <summary>
        /// Virtual hook that by default just hands the data row to SelectDriveFee; a derived step
        /// can override it to pick the freight fee its own way.
        /// </summary>
        public virtual void SuitDriveFee(DataRow row)
        {
            SelectDriveFee(row);
        }

        /// <summary>
        /// A row counts as a sum row when its IsSum cell converts to true.
        /// </summary>
        private bool Issum(Row row)
        {
            bool isSum = false;
            isSum = CommonCSharp.Function.ToBool(row[TheGrid.ColFixed + PrjStepGysCols.colIsSum], false);
            return isSum;
        }

        /// <summary>
        /// A row has no children when its tree node is a leaf; NewPriceExcel_Click uses this to
        /// refuse new unit prices on parent nodes.
        /// </summary>
        private bool IshaveNoSon(Row row)
        {
            return TreeFunction.NodeIsLeaf(row.Node);
            
        }

        /// <summary>
        /// True when the PriceID cell holds a number of 0 or more; a missing or unconvertible value
        /// defaults to -1 and so counts as no price. The foundation step always answers false here.
        /// </summary>
        private bool IshaveSelectprice(Row row)
        {
            if (this is PrjStepFundation)
                return false;
            int isnull = -1;
            isnull = CommonCSharp.Function.ToInt(row[TheGrid.Cols.Fixed + PrjStepGysCols.colPriceID], -1, false);
            return isnull > -1;
        }

        /// <summary>
        /// Same PriceID test as IshaveSelectprice but without the foundation-step exception; the
        /// import handlers use this variant to block child rows under priced nodes.
        /// </summary>
        private bool IshaveSelectprice_HXJ(Row row)
        {
            int isnull = -1;
            isnull = CommonCSharp.Function.ToInt(row[TheGrid.Cols.Fixed + PrjStepGysCols.colPriceID], -1, false);
            return isnull > -1;

        }


        /// <summary>
        /// True when the trimmed assort-code cell text is not empty.
        /// </summary>
        private bool IshaveSelectAssort(Row row)
        {
            string isnull = "";
            isnull = row[TheGrid.Cols.Fixed + PrjStepGysCols.colAssortcode].ToString().Trim();
            return isnull != "";
        }

        /// <summary>
        /// A row is a hand-priced installation fee only when both cells exist, the trimmed unit is
        /// "%" and the trimmed name is "安装费"; a null cell ends the test with false.
        /// </summary>
        private bool IsInstPriceByHand(Row row)
        {
            object objUnit = row[TheGrid.Cols.Fixed + PrjStepGysCols.colUnit];
            object objName = row[TheGrid.Cols.Fixed + PrjStepGysCols.colName];
            if (objUnit == null)
                return false;
            if (objName == null)
                return false;
            if (!"%".Equals(objUnit.ToString().Trim()))
                return false;
            if (!"安装费".Equals(objName.ToString().Trim()))
                return false;
            else
                return true;
        }

        /// <summary>
        /// When the item form's _type is 4, no row is treated as freight. Otherwise a row is
        /// freight if its DriveFeeID cell is 0 or more. It also counts when the name cell is
        /// exactly "运杂费" and the unit cell is exactly "%", compared as objects and without
        /// trimming.
        /// </summary>
        private bool IsDriveFee(Row row)
        {
            if (TheItemForm._type == 4)
                return false;
            int isDrive = -1;
            isDrive = CommonCSharp.Function.ToInt(row[TheGrid.ColFixed + PrjStepGysCols.colDriveFeeID], -1, false);

            bool isDriveFlag = "运杂费".Equals(row[TheGrid.ColFixed + PrjStepGysCols.colName])
                               && "%".Equals(row[TheGrid.ColFixed + PrjStepGysCols.colUnit]);
            return isDrive > -1 ? true : isDriveFlag;
        }

        /// <summary>
        /// True only when the CalBase cell text parses as a double, e.g. "1500" or "0.5". Text such
        /// as "{设备费}" fails to parse, and a null cell throws on ToString; both end in the catch and
        /// give false.
        /// </summary>
        private bool IsConstAmount(Row row)
        {
            try
            {
                double b = double.Parse(row[TheGrid.ColFixed + PrjStepGysCols.colCalBase].ToString());
                return true;
            }
            catch (Exception e)
            {
                return false;
            }
        }

        /// <summary>
        /// True when the trimmed CalBase text is exactly "{建安工作量}"; any exception, such as a null
        /// cell, is turned into false.
        /// </summary>
        private bool IsFoundationSetupFee(Row row)
        {
            try
            {
                object calbase = row[TheGrid.Cols.Fixed + PrjStepGysCols.colCalBase];
                calbase = calbase.ToString().Trim();
                if ("{建安工作量}".Equals(calbase))
                    return true;
                return false;
            }
            catch (Exception e)
            {
                return false;
            }
        }

        /// <summary>
        /// Same pattern as IsFoundationSetupFee, matching the CalBase text "{设备费}".
        /// </summary>
        private bool IsSBFee(Row row)
        {
            try
            {
                object calbase = row[TheGrid.Cols.Fixed + PrjStepGysCols.colCalBase];
                calbase = calbase.ToString().Trim();
                if ("{设备费}".Equals(calbase))
                    return true;
                return false;
            }
            catch (Exception e)
            {
                return false;
            }
        }

        /// <summary>
        /// Same pattern again, matching the CalBase text "{投资合计}".
        /// </summary>
        private bool IsAllFee(Row row)
        {
            try
            {
                object calbase = row[TheGrid.Cols.Fixed + PrjStepGysCols.colCalBase];
                calbase = calbase.ToString().Trim();
                if ("{投资合计}".Equals(calbase))
                    return true;
                return false;
            }
            catch (Exception e)
            {
                return false;
            }
        }

        /// <summary>
        /// Keeps the price list in step with the grid: the PriceID of the newly current row is
        /// passed on whenever the selection is valid.
        /// </summary>
        private void TheGrid_SelChange(object sender, EventArgs e)
        {
            if (TheGrid.IsSelectionValid() == false)
                return;
            object objPriceID;
            objPriceID = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjStepGysCols.colPriceID];
            TheModule.m_PrjLstPrice.OnPriceGridSelChanged(objPriceID);
        }
        #endregion
        #region 事件函数。在这里调用上面的虚函数。

        /// <summary>
        /// The tree code of the first data row is the parent prefix when the grid has one data row,
        /// otherwise the code of the selected row. Tree codes grow by four digits per level, and
        /// the next child number comes from the last child's final four digits. For example, a last
        /// child "00010003" gives 4. The import dialog receives the prefix and that number.
        /// Afterwards the grid is reloaded and StartAggrate(true) runs.
        /// </summary>
        internal void ImportExcel_Click(object sender, ClickEventArgs e)
        {
            int totalrows = TheGrid.Rows.Count - TheGrid.Rows.Fixed;
            int row = TheGrid.Row;
            string codepre = "";
            int treecodei = 1;
            string newcode = TheGrid[TheGrid.Rows.Fixed, TheGrid.ColFixed + PrjStepGysCols.colTreeCode].ToString().Trim();
            if (totalrows > 1)
                newcode = TheGrid[TheGrid.RowSel, TheGrid.ColFixed + PrjStepGysCols.colTreeCode].ToString().Trim();
            // New children are refused under priced, freight, sum, and price-difference or tax
            // rows, each with its own warning.
            if (IshaveSelectprice_HXJ(TheGrid.Rows[row]))
            {
                MessageBox.Show("套价节点不能插入子节点！", "警告！", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            if (IsDriveFee(TheGrid.Rows[row]))
            {
                MessageBox.Show("运杂费行不能插入子节点！", "警告！", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            if (Issum(TheGrid.Rows[row]))
            {
                MessageBox.Show("合计行不能插入子节点！", "警告！", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            if (istaxrow())
            {
                MessageBox.Show("价差、税金行不能插入子节点！", "警告！", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            codepre = newcode;
            Node thisNode = TheGrid.Rows[row].Node.GetNode(NodeTypeEnum.LastChild);
            if (thisNode != null)
            {
                string lastCode = thisNode.Row[TheGrid.ColFixed + PrjStepGysCols.colTreeCode].ToString();
                // Only the last four characters are parsed; with no children the numbering starts
                // at 1.
                treecodei = int.Parse(lastCode.Substring(lastCode.Length - 4, 4)) + 1;
            }

            OpenFileDialog ofd = new OpenFileDialog();
            ofd.Filter = "Excel表格(*.xls)|*.xls";
            ofd.Multiselect = false;
            DialogResult dr = ofd.ShowDialog();
            if (dr != DialogResult.OK)
                return;            
            ImportExcelDlg dlg = new ImportExcelDlg();
            dlg.ImportFile = ofd.FileName;
            dlg.TheStepGys = this;
            dlg.TreecodePre = codepre;
            dlg.Treeint = treecodei;
            dlg.ShowDialog();

            TheGrid.UpdateData();

            StartAggrate(true);
        }
        /// <summary>
        /// treeType is chosen by which of the module's step instances this object is. Unmatched
        /// steps keep 1. The value is passed to the model dialog and written as Sortid on each
        /// inserted row. The dialog's IsSon flag selects the insert mode. As a child, the selected
        /// row's code is the prefix. As a sibling, the prefix is that code minus its last four
        /// digits.
        /// </summary>
        internal void ImportModel_Click(object sender, ClickEventArgs e)
        {
            int totalrows = TheGrid.Rows.Count - TheGrid.Rows.Fixed;
            
            // The selection is only required to be valid when there is more than one data row;
            // with a single row the first row's code is used directly.
            if (totalrows > 1)
            {
                if (!TheGrid.IsSelectionValid())
                    return;
            }
            string newcode = TheGrid[TheGrid.Rows.Fixed, TheGrid.ColFixed + PrjStepGysCols.colTreeCode].ToString().Trim();
            if (totalrows > 1)
                newcode = TheGrid[TheGrid.RowSel, TheGrid.ColFixed + PrjStepGysCols.colTreeCode].ToString().Trim();

            int treeType = 1;

            int row = TheGrid.Row;
            
            if (this == TheModule.m_PrjStepFundation)
                treeType = 1;
            else if (this == TheModule.m_PrjStepMachineFix)
                treeType = 2;
            else if (this == TheModule.m_PrjStepProtectEng)
                treeType = 6;
            else if (this == TheModule.m_PrjStepTempFee)
                treeType = 4;
            else if(this == TheModule.m_PrjStepStellFix)
                treeType = 3;
            inputModel model = new inputModel(newcode, treeType, totalrows);
            model.TheModule = TheModule;
            model.ShowDialog();
            if (model.IsOK)
            {
                if (model.dt != null && model.dt.Rows.Count > 0)
                {
                    string tmp = "";
                    int treecodei = 1;
                    // Child insertion runs the same restricted-row checks as the Excel import
                    // before numbering after the selected row's last child.
                    if (model.IsSon)
                    {
                        if (IshaveSelectprice_HXJ(TheGrid.Rows[row]))
                        {
                            MessageBox.Show("套价节点不能插入子节点！", "警告！", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            return;
                        }
                        if (IsDriveFee(TheGrid.Rows[row]))
                        {
                            MessageBox.Show("运杂费行不能插入子节点！", "警告！", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            return;
                        }
                        if (Issum(TheGrid.Rows[row]))
                        {
                            MessageBox.Show("合计行不能插入子节点！", "警告！", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            return;
                        }

                        if (istaxrow())
                        {
                            MessageBox.Show("价差、税金行不能插入子节点！", "警告！", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            return;
                        }
                        tmp = newcode;
                        Node thisNode = TheGrid.Rows[row].Node.GetNode(NodeTypeEnum.LastChild);
                        if (thisNode != null)
                        {
                            string[] strs = new string[] { thisNode.Row[TheGrid.ColFixed + PrjStepGysCols.colTreeCode].ToString() };
                            treecodei = int.Parse(strs[0].Substring(strs[0].Length - 4, 4)) + 1;
                        }
                    }
                    else
                    {
                        // A four-character code is a top-level row with no parent prefix, so
                        // sibling insertion quietly does nothing.
                        if (newcode.Length == 4)
                        {
                            return;
                        }
                        if (istaxrow())
                        {
                            MessageBox.Show("价差、税金行不能同级插入！", "警告！", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            return;
                        }
                        // Sibling numbering continues after the last sibling. For example, the
                        // selected row "00020005" with last sibling "00020009" gives prefix "0002"
                        // and starts at 10.
                        tmp = newcode.Substring(0, newcode.Length - 4);
                        Node thisNode = TheGrid.Rows[row].Node.GetNode(NodeTypeEnum.LastSibling);
                        if (thisNode != null)
                        {
                            string[] strs = new string[] { thisNode.Row[TheGrid.ColFixed + PrjStepGysCols.colTreeCode].ToString() };
                            treecodei = int.Parse(strs[0].Substring(strs[0].Length - 4, 4)) + 1;
                        }
                    }

                    // Template rows whose own Treecode is four characters long are skipped. Every
                    // other row is inserted flat under the same prefix with consecutive numbers,
                    // e.g. "0002" + "0010", then "0002" + "0011".
                    foreach (DataRow dr in model.dt.Rows)
                    {
                        string c = dr["Treecode"].ToString();
                        if (c.Length == 4)
                        {
                            continue;
                        }
                        string s_newcode = tmp + treecodei.ToString("#0000");
                        treecodei++;
                        string sql = " insert into ProjTable (Sortid,treecode,code,Unit,name) values(@p0,@p1,@p2,@p3,@p4)";
                        ExecuteParameterizedSql(sql, treeType, s_newcode, dr["Code"], dr["Unit"], dr["Name"]);
                    }
                }

                // The grid is reloaded from the database and the cursor goes back to the row index
                // that was current before the dialog.
                TheGrid.UpdateData();
                TheGrid.Row = row;
            }
        }

        /// <summary>
        /// Builds the next unit-price code: "C" for foundation and temporary-fee steps, "I" for
        /// machine and steel installation steps, and no prefix otherwise. The query reads the four
        /// characters after a prefix of that length from every PriceCode and takes the largest
        /// numeric one. Example: a largest "C0012" gives "C0013". A null or unparsable result is
        /// reported through the exception handler and numbering starts again at 1.
        /// </summary>
        private string getPriceCode()
        {
            string codepre = "";
            if (SortID == ZalbeRex.Static.EngineeListType.Foundation)
                codepre = "C";                
            if (SortID == ZalbeRex.Static.EngineeListType.MachineFix)
                codepre = "I";                
            if (SortID == ZalbeRex.Static.EngineeListType.SteelFix)
                codepre = "I";                
            if (SortID == ZalbeRex.Static.EngineeListType.TempFee)
                codepre = "C";                
            string sql = "SELECT MAX(RIGHT(LEFT(PriceCode, {0}), 4)) AS num FROM ProjPrice WHERE (RIGHT(LEFT(PriceCode, {0}), 4) BETWEEN '0000' AND '9999')";
            sql = string.Format(sql, 4 + codepre.Length);

            object objret = TheModule.ExecuteScalar(CommandType.Text, sql);
            int num = 0;
            try
            {
                num = int.Parse(objret.ToString());
            }
            catch (Exception e)
            {
                ExceptionFinction.HandleOtherExption(e);
            }
            // The "0###" format pads the number to four digits, so 13 becomes "0013".
            return codepre + (num + 1).ToString("0###");
        }

        /// <summary>
        /// Only a valid selection on a leaf row gets a new unit price. The stored procedure inserts
        /// a price with the row's name, the current user, an empty unit, zero price and the
        /// SortID-dependent price type. The database returns the new PriceID, which is written into
        /// the row together with the generated code.
        /// </summary>
        internal void NewPriceExcel_Click(object sender, ClickEventArgs e)
        {
            if (TheGrid.IsSelectionValid() == false)
                return;
            if (!IshaveNoSon(TheGrid.Rows[TheGrid.Row]))
            {
                MessageBox.Show("父节点不允许直接新建单价");
                return;
            }
            string name = CommonCSharp.Function.ToString(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjStepGysCols.colName], false);
            string username = FoundationConnstr.UserName.Trim();
            string priceCode = getPriceCode();

            int nSortID = -1;
            if (SortID == ZalbeRex.Static.EngineeListType.Foundation)
                nSortID = ZalbeRex.Static.PriceType.IntConstruct;
            if (SortID == ZalbeRex.Static.EngineeListType.MachineFix)
                nSortID = ZalbeRex.Static.PriceType.IntInsatll;
            if (SortID == ZalbeRex.Static.EngineeListType.SteelFix)
                nSortID = ZalbeRex.Static.PriceType.IntInsatll;
            if (SortID == ZalbeRex.Static.EngineeListType.TempFee)
                nSortID = ZalbeRex.Static.PriceType.IntConstruct;

            // The array order matters: the output PriceID is read back by position as paras[7]
            // after execution.
            SqlParameter[] paras = new SqlParameter[]
            {
                new SqlParameter("@UserName",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,username),
                new SqlParameter("@PriceCode",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,priceCode),
                new SqlParameter("@Name",SqlDbType.VarChar,200,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,name),
                new SqlParameter("@Unit",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,""),
                new SqlParameter("@Price",SqlDbType.Decimal,19,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,0),
                new SqlParameter("@FeeSortID",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,-1),
                new SqlParameter("@ConstructPlan",SqlDbType.VarChar,500,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,""),
                new SqlParameter("@PriceID",SqlDbType.Int,9,ParameterDirection.Output,true,0,0,"",DataRowVersion.Proposed,DBNull.Value),
                new SqlParameter("@PriceSort",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,nSortID),
            };

            SqlCommand cmdInsert = new SqlCommand();
            cmdInsert.CommandType = CommandType.StoredProcedure;
            cmdInsert.CommandText = "GS_ProjPrice_Insert";
            cmdInsert.Connection = TheModule.Connection;
            foreach (SqlParameter para in paras)
            {
                cmdInsert.Parameters.Add(para);
            }
            cmdInsert.ExecuteScalar();

            object objPriceID = paras[7].Value;
            TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjStepGysCols.colPriceID,true] = objPriceID; 

            TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjStepGysCols.colPriceCode,true] = priceCode;
        }
        #endregion

        private void ExecuteParameterizedSql(string sql, params object[] values)
        {
            SqlCommand cmd = new SqlCommand(sql, TheModule.Connection);
            cmd.CommandType = CommandType.Text;
            for (int i = 0; i < values.Length; i++)
            {
                cmd.Parameters.AddWithValue("@p" + i, values[i] ?? DBNull.Value);
            }
            cmd.ExecuteNonQuery();
        }

        //一次调价用
        public System.Data.DataTable getsummaterial(int sortid)
        {
            bool created = false;
            try
            {
                string sql = "SELECT treeid FROM dbo.ProjTable WHERE sortid={0} AND priceid<>-1";
                sql = string.Format(sql, sortid);
                System.Data.DataTable tb = TheModule.ExecuteDataset(System.Data.CommandType.Text, sql).Tables[0];
                if (tb.Rows.Count <= 0)
                {
                    return null;
                }
                sql = @"CREATE TABLE #CreatTableMygodddTTT (gljcode varchar(20),unit varchar(20),price decimal(18,2),amount decimal(18,2),name varchar(50))";
                TheModule.ExecuteNonQuery(System.Data.CommandType.Text, sql);
                // Set only after creation succeeds, so the finally block drops the table only when
                // this call made it.
                created = true;
                for (int i = 0; i < tb.Rows.Count; i++)
                {
                    System.Data.DataTable monthrecord = TheModule.ExecuteDataset(System.Data.CommandType.Text, "exec PR_Report_TableSumGLj " + tb.Rows[i][0].ToString()).Tables[0];
                    for (int j = 0; j < monthrecord.Rows.Count; j++)
                    {
                        // Only codes starting with "C" are kept, except those starting with
                        // "CHNT". Units "%" and "元" are excluded as well.
                        if (!monthrecord.Rows[j][0].ToString().Trim().StartsWith("C"))
                        {
                            continue;
                        }
                        if (monthrecord.Rows[j][0].ToString().Trim().StartsWith("CHNT"))
                        {
                            continue;
                        }
                        if (monthrecord.Rows[j][1].ToString().Trim().Equals("%"))
                        {
                            continue;
                        }
                        if (monthrecord.Rows[j][1].ToString().Trim().Equals("元"))
                        {
                            continue;
                        }
                        sql = "insert into #CreatTableMygodddTTT (gljcode,unit,price,amount,name)values(@p0,@p1,@p2,@p3,@p4)";
                        // The procedure's first five columns are taken by position as code, unit,
                        // price, amount and name.
                        ExecuteParameterizedSql(sql, monthrecord.Rows[j][0],
                                                     monthrecord.Rows[j][1],
                                                     monthrecord.Rows[j][2],
                                                     monthrecord.Rows[j][3],
                                                     monthrecord.Rows[j][4]);
                    }
                }
                // Only materials with both price and limitprice above zero appear, and their price
                // column is price minus limitprice; codes with no such match drop out of the inner
                // join.
                sql = "SELECT a.gljcode ,a.name,sum(a.amount) as amount,b.price,b.unit,b.price*sum(a.amount) as total from #CreatTableMygodddTTT a,(select gljcode,unit,price-limitprice  as price  from dbo.PriceMaterial where price>0 and limitprice>0) b where a.gljcode =b.gljcode group by a.gljcode,a.name,b.price,b.unit";
                System.Data.DataTable tb_ret = TheModule.ExecuteDataset(System.Data.CommandType.Text, sql).Tables[0];
                return tb_ret;
            }
            catch (Exception e)
            {
                return null;
            }
            finally
            {
                // Only a table this call created is dropped; ExecuteNonQuery passes a failed drop on.
                if (created)
                    TheModule.ExecuteNonQuery(System.Data.CommandType.Text, "drop table #CreatTableMygodddTTT");
            }
        }
        /// <summary>
        /// Rebuilds the material price-difference rows for a sort. After the base-row procedure,
        /// all old "材料价差" rows are deleted. Each summarized material is inserted as a child of the
        /// "价差" row, and the "税金" row's amount and CalBase are set to the accumulated difference. A
        /// null summary leaves everything unchanged. Errors are shown in a message box with no
        /// rollback of earlier statements.
        /// </summary>
        public void SetPriceDiff(int sortid)
        {
            try
            {                
                System.Data.DataTable tb = getsummaterial(sortid);
                if (tb == null)
                    return;
                TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "[DBO].[GS_000TableWithPriceDiff_creatBaseRows]");
                string sql = "SELECT treecode from dbo.ProjTable where sortid={0} and pricecode='价差'";
                sql = string.Format(sql, sortid);
                System.Data.DataTable curdatatable = TheModule.ExecuteDataset(System.Data.CommandType.Text, sql).Tables[0];
                // Throws if no "价差" row exists for this sort; the catch below then reports it and
                // abandons the update after the base-row procedure has already run.
                string curtreecode = curdatatable.Rows[0][0].ToString();
                sql = "Delete from  dbo.ProjTable where sortid={0} and pricecode='材料价差'";
                sql = string.Format(sql, sortid);
                TheModule.ExecuteNonQuery(System.Data.CommandType.Text, sql);
                double alldiff = 0;
                for (int i = 0; i < tb.Rows.Count; i++)
                {
                    // Children are numbered from 1 under the "价差" code; under "0003" the first
                    // material becomes "00030001".
                    int j = i + 1;
                    sql = "INSERT INTO DBO.ProjTable (sortid,treecode,name,unit,amount,calbase,price,total,pricecode)VALUES (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8)";
                    double amounttemp = CommonCSharp.Function.ToDouble(tb.Rows[i]["amount"], 0, false);
                    // Amounts in kg are multiplied by 1000 before being stored and priced.
                    if (tb.Rows[i]["unit"].ToString().Trim().ToLower().Equals("kg"))
                        amounttemp = amounttemp * 1000;                    
                    ExecuteParameterizedSql(sql, sortid,
                                             curtreecode + j.ToString("0###"),
                                             tb.Rows[i]["name"],
                                             tb.Rows[i]["unit"],
                                             amounttemp,
                                             amounttemp.ToString(),
                                             tb.Rows[i]["price"],
                                             CommonCSharp.Function.Multi(CommonCSharp.Function.ToDouble(tb.Rows[i]["price"], 0, false), amounttemp),
                                             "材料价差");
                    // Each line's total is rounded to two decimals in PriceBase units and scaled
                    // back. For example, with PriceBase 100, price 3.456 and amount 2: 3.46 × 2 =
                    // 6.92, then 0.0692 rounds to 0.07 and adds 7. The stored row total uses the
                    // unrounded price.
                    double price = Math.Round(CommonCSharp.Function.ToDouble(tb.Rows[i]["price"], 0, false), 2);
                    double total = Math.Round(CommonCSharp.Function.Multi(price, amounttemp) / PriceBase, 2);
                    alldiff = alldiff + (total * PriceBase);
                }
                string sqltax = "UPDATE DBO.ProjTable set amount ={0},calbase='{1}'  where sortid={2} and pricecode='税金'";
                sqltax = string.Format(sqltax, alldiff, alldiff.ToString(), sortid);
                TheModule.ExecuteNonQuery(System.Data.CommandType.Text, sqltax);
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message);
            }
        }
        /// <summary>
        /// Tests the current grid row, giving false when there is no valid selection.
        /// </summary>
        public bool istaxrow()
        {
            if (TheGrid.IsSelectionValid() == false)
                return false;
            return istaxrow(TheGrid.Row);
        }
        /// <summary>
        /// A row is a price-difference or tax row when its trimmed PriceCode is "价差和税金", "价差", "税金"
        /// or "材料价差"; a cell that fails to read gives false.
        /// </summary>
        public bool istaxrow(int r)
        {
            try
            {
                string pricecode = TheGrid[r, TheGrid.ColFixed + PrjStepGysCols.colPriceCode].ToString();
                if (pricecode.Trim().Equals("价差和税金") || pricecode.Trim().Equals("价差") || pricecode.Trim().Equals("税金") || pricecode.Trim().Equals("材料价差"))
                    return true;
            }
            catch (Exception e)
            {
                return false;
            }
            return false;
        }

        /// <summary>
        /// Computes the same sum as SetPriceDiff, with the kg scaling and PriceBase rounding,
        /// without writing anything. It returns 0 when there is nothing to summarize or on any
        /// error.
        /// </summary>
        public double GetAllPriceDiff(int sortid)
        {
            try
            {
                System.Data.DataTable tb = getsummaterial(sortid);
                if (tb == null)
                    return 0;
                double alldiff = 0;
                for (int i = 0; i < tb.Rows.Count; i++)
                {                   
                    double amounttemp = CommonCSharp.Function.ToDouble(tb.Rows[i]["amount"], 0, false);
                    if (tb.Rows[i]["unit"].ToString().Trim().ToLower().Equals("kg"))
                        amounttemp = amounttemp * 1000;
                    double price = Math.Round(CommonCSharp.Function.ToDouble(tb.Rows[i]["price"], 0, false), 2);
                    double total = Math.Round(CommonCSharp.Function.Multi(price, amounttemp) / PriceBase, 2);
                    alldiff = alldiff + (total * PriceBase);
                }
                return alldiff;
            }
            catch (Exception e)
            {
                return 0;
            }
        }

        /// <summary>
        /// Jumps from a priced row to its unit price. It switches to the third tab, picks the
        /// foundation or installation price page by the code's leading "C" or "I", the same
        /// prefixes getPriceCode assigns, and selects the row whose PriceCode matches. A negative
        /// PriceID stops before the tab changes. A code with neither prefix changes the tab but
        /// selects no grid row.
        /// </summary>
        public override void OnAfterGotoDetailClicked()
        {
            base.OnAfterGotoDetailClicked();
            if (!TheGrid.IsSelectionValid())
                return;
            int priceid = int.Parse(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjStepGysCols.colPriceID].ToString());
            if (priceid < 0)
                return;
            string code = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjStepGysCols.colPriceCode].ToString().Trim();
            BaseGrid goTo = null;
            TheItemForm.tabControl.SelectedIndex = 2;
            if (code.StartsWith("C"))
            {
                TheItemForm.ctrlPrjEngineerMain.CrownEngineerMain.SelectedIndex = 0;                
                goTo = TheModule.m_prjPriceFoundation.TheGrid;
            }
            else if (code.StartsWith("I"))
            {
                TheItemForm.ctrlPrjEngineerMain.CrownEngineerMain.SelectedIndex = 1;
                goTo = TheModule.m_prjPriceSetup.TheGrid;
            }
            if (goTo != null)
                goTo.Row = goTo.FindRow(code, goTo.Rows.Fixed, goTo.ColFixed + PrjPriceCols.PriceCode, true, true, false);
            
        }
        /// <summary>
        /// Runs setComputeHouseFee with mode 1.
        /// </summary>
        public void btnComputeHouseFee_Click(object sender, EventArgs e)
        {
            setComputeHouseFee(1);            
        }
        /// <summary>
        /// Runs setComputeHouseFee with mode 2.
        /// </summary>
        public void btnComputeHouseFeeSL_Click(object sender, EventArgs e)
        {
            setComputeHouseFee(2);
        }
    }
}
