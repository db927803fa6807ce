/*
 * Implements the grid event handlers for a tree of step fees: which cells may be edited, what is
 * recalculated after an edit, how cells are painted, which toolbar commands are enabled, the
 * summary-row toggle and the freight-fee fill. OnBeforeShowGrid must run before the other
 * handlers, because it caches the absolute column indexes (colPrice, colUnit, colPriceCode and the
 * rest) that AfterEdit, OnBeforeEdit and OnCellButtonClick compare against. It also attaches the
 * row-change, summary-command and selection handlers only once, guarded by Advised. A price ID of
 * -1 marks a row with no bound price; setting it unlocks price editing and the price command.
 * Edits to amount, price and total columns, the summary toggle and the freight fill all end in
 * StartAggrate, which recomputes totals only when the current form's real-time checkbox allows it.
 */
using System;
using System.Windows.Forms;
using System.Data;
using System.Drawing;

using C1.Win.C1FlexGrid;
using C1.Win.C1Command;
using UI;
using VersionControl;
using ZalbeRex.Dialog;
using ZalbeRex.Dialog.DlgDic;
using ZalbeRex.Function;
using ZalbeRex.Static;
using ZalbeRex.SBDriveFee;
using ZalbeRex.FlexMultiColumnDropDown;

namespace ZalbeRex.PrjStepGys
{
    /// <summary>
    /// 业务数据访问基类
    /// </summary>
    public partial class BasePrjStepGys : PrjDataAccess
    {
        /// <summary>
        /// Handles the ellipsis buttons that OnBeforeShowGrid adds through the "..." ComboList. The
        /// two checks are independent. The first clears a price binding and the second opens the
        /// assortment picker.
        /// </summary>
        public override void OnCellButtonClick(BaseGrid grid, RowColEventArgs e)
        {
            // colPriceCode is the absolute index cached in OnBeforeShowGrid. The reset below
            // targets grid.Row, the current row, and writes without the third indexer argument
            // used elsewhere in this class.
            if ((e.Col == colPriceCode) && DialogResult.OK == MessageBox.Show("是否确定要取消单价绑定？", "提示！", MessageBoxButtons.OKCancel))
            {
                // Setting the ID back to -1 makes OnBeforeEdit allow direct price edits again and
                // lets UpdateCommandsStatus re-enable the price command.
                grid[grid.Row, grid.Cols.Fixed + PrjStepGysCols.colPriceID] = -1;
                grid[grid.Row, grid.Cols.Fixed + PrjStepGysCols.colPrice] = ((object)0);
                grid[grid.Row, grid.Cols.Fixed + PrjStepGysCols.colPriceCode] = "";
            }

            //只有一种情况才弹出来！！！
            if (e.Col == grid.ColFixed + PrjStepGysCols.colAssortcode)  //弹出分摊费用构成组成
            {
                // Header rows and out-of-range indexes are ignored before any database call is
                // made.
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count) return;

                // The stored procedure is called with no parameters and only its first table is
                // used. An empty result means no dropdown appears.
                DataTable dtXmFZR = TheModule.ExecuteDataset(System.Data.CommandType.StoredProcedure, "dbo.GS_Get_AssortAmount").Tables[0];
                if (dtXmFZR.Rows.Count <= 0) return;

                // The picked value is returned to the clicked assortment column, while PGCtrlCol
                // is passed as the drawing column named in the inline note.
                int valueCol = e.Col;

                int PGCtrlCol = grid.ColFixed + PrjStepGysCols.colAmount;  //默认进行绘图的地方   
                int rMax = 10;

                //启动查询画面
                MultiColumnDropDown DropDownImage = new MultiColumnDropDown(grid, dtXmFZR, e.Row, PGCtrlCol, valueCol, 0, rMax);
                // ReservePar carries the grid to the dropdown, and DoWhenClosed is registered to
                // run when the dropdown closes.
                DropDownImage.ReservePar = grid;
                DropDownImage.TheWhenClosed = new WhenClosed(DoWhenClosed);
                DropDownImage.Show();


            }
        }

        /// <summary>
        /// 单元格编辑完成后的处理
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            // The wait cursor is restored in finally, so it resets even when the shared handler
            // below receives an exception.
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                // colPriceType is the cached absolute index of the type-name column.
                if (e.Col == colPriceType)
                {
                    try
                    {
                        // The cell holds an integer type code. A blank or non-integer value throws
                        // here and is swallowed by the inner catch, leaving the cell as edited.
                        int value = int.Parse(grid[e.Row, e.Col].ToString());
                        // -999 opens the PriceType dictionary dialog. Whatever value the dialog
                        // leaves in tsmdx, starting from -1, is written back into the cell. The
                        // column DataMap is then rebuilt from a fresh EngineePriceType so that
                        // entries added in the dialog display.
                        if (value == -999)
                        {
                            //业务中没有绑定单价
                            object tsmdx = -1;
                            CommDialogDic.ShowDialog(TheModule, "PriceType", "PriceType", "TypeName", "SmallOrder", ref tsmdx);
                            grid[e.Row, e.Col, true] = tsmdx;

                            //调整合计下拉单
                            EngineePriceType priceclass = new EngineePriceType(TheModule);
                            ((RowCol)grid.Cols[grid.ColFixed + PrjStepGysCols.colTypeName]).DataMap = priceclass.dic;
                        }
                        // -2 is written back as itself and the DataMap is rebuilt in the same way
                        // as the -999 branch.
                        if (value == -2)
                        {
                            grid[e.Row, e.Col, true] = -2;

                            //调整合计下拉单
                            EngineePriceType priceclass = new EngineePriceType(TheModule);
                            ((RowCol)grid.Cols[grid.ColFixed + PrjStepGysCols.colTypeName]).DataMap = priceclass.dic;
                        }
                    }
                    catch (Exception exp)
                    {

                    }
                }

                //begin 计算单位是百分比的时候，触发200%——>2
                if (grid[e.Row, colUnit] != null && grid[e.Row, colUnit].ToString().Equals("%"))
                    if (e.Col == colFixPrice || e.Col == colPrice)
                    {
                        try
                        {
                            double value = double.Parse(grid[e.Row, e.Col].ToString());
                            if (value > 1)
                                value = value / 100;                           
                        }
                        catch (Exception exp)
                        {

                        }

                    }
                //end
                //begin 变更费用计算式物理量计算
                if (e.Col == colAmount || e.Col == colCalBase || e.Col == colFixPrice ||
                    e.Col == colFixTotal || e.Col == colIsSum || e.Col == colPrice || e.Col == colTotal)
                {
                    // When the calculation base is a plain number, it is copied into amount, so
                    // "12.5" gives 12.5. A null base or a formula such as "{设备费}" makes the parse
                    // throw, and AggrateNotConstRow then recomputes that row instead.
                    try
                    {
                        grid[e.Row, colAmount, true] = double.Parse(grid[e.Row, colCalBase].ToString());
                    }
                    catch (Exception exp)
                    {
                        AggrateNotConstRow(grid.Rows[e.Row]);
                    }
                    // Runs after either path, so any of the seven listed columns triggers a full
                    // re-aggregation when real-time mode allows it.
                    StartAggrate(true);
                }
                //end
            }
            catch (Exception exp)
            {
                // Exceptions not caught by the inner blocks go to the shared handler with this
                // object as context.
                ZalbeRex.Function.ExceptionFinction.HandleOtherExption(exp, this);
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }

        }

        /// <summary>
        /// Form type 1 checks ctrlStepGYS, and types 2 and 4 check ctrlStepGYSSL. Any other type
        /// always proceeds. For example, type 2 with its box unchecked returns at once. With delay
        /// false, nothing happens even when the box is checked.
        /// </summary>
        public void StartAggrate(bool delay)
        {            
            if (TheItemForm._type == 1 && !TheItemForm.ctrlStepGYS.checkBoxRealTime.Checked) return;
            if (TheItemForm._type == 2 && !TheItemForm.ctrlStepGYSSL.checkBoxRealTime.Checked) return;
            if (TheItemForm._type == 4 && !TheItemForm.ctrlStepGYSSL.checkBoxRealTime.Checked) return;

            if (delay)
                AggreteAllTotalNode();
        }

        /// <summary>
        /// Toggles the summary flag of the current row. It proceeds only when IshaveNoSon is true
        /// and the row is not a freight-fee row. Both branches clear the same unit, calculation,
        /// amount, price, binding and total cells; only the colIsSum value written differs. Any
        /// exception is swallowed.
        /// </summary>
        private void COMM_SUM_Click(object sender, ClickEventArgs e)
        {
            try
            {
                BaseGrid grid = TheGrid;
                int row = grid.Row;
                int fixcolnum = grid.ColFixed;
                //如果不存在下级节点,就不允许选择不合计
                if (!IshaveNoSon(grid.Rows[grid.Row]))
                    return;
                //如果是运杂费就不允许
                if (IsDriveFee(grid.Rows[grid.Row]))
                    return;
                //如果是汇总的行
                if (!Issum(grid.Rows[grid.Row]))
                {
                    //取消合计
                    grid[row, fixcolnum + PrjStepGysCols.colUnit, true] = ""; //单位
                    // Clearing the calculation base together with amount keeps AfterEdit's parse
                    // from copying a stale number back into amount.
                    grid[row, fixcolnum + PrjStepGysCols.colCalBase, true] = "";            //计算式
                    grid[row, fixcolnum + PrjStepGysCols.colAmount, true] = ((object)0);            //工程量
                    grid[row, fixcolnum + PrjStepGysCols.colPrice, true] = ((object)0);             //除税单价
                    // -1 leaves the row unbound, consistent with new rows created in
                    // OnBeforeInsertFromUI.
                    grid[row, fixcolnum + PrjStepGysCols.colPriceID, true] = ((object)(-1));          //绑定单价号
                    grid[row, fixcolnum + PrjStepGysCols.colFixturePrice, true] = ((object)0);      //除税费用
                    grid[row, fixcolnum + PrjStepGysCols.colFixtureTotal, true] = ((object)0);      //除税合计
                    grid[row, fixcolnum + PrjStepGysCols.colTotal, true] = ((object)0);             //含税合计
                    grid[row, fixcolnum + PrjStepGysCols.colIsMainFixture, true] = ((object)0);     //合计显示
                    grid[row, fixcolnum + PrjStepGysCols.colPriceCode, true] = ((object)"");		//绑定单价号
                    // A row that was not a summary row becomes one (1). The else branch writes 0
                    // to turn it back.
                    grid[row, fixcolnum + PrjStepGysCols.colIsSum, true] = ((object)1);				//合计

                }
                else
                {
                    //合计绑定费用号
                    grid[row, fixcolnum + PrjStepGysCols.colUnit, true] = "";
                    grid[row, fixcolnum + PrjStepGysCols.colCalBase, true] = "";
                    grid[row, fixcolnum + PrjStepGysCols.colAmount, true] = ((object)0);
                    grid[row, fixcolnum + PrjStepGysCols.colPrice, true] = ((object)0);
                    grid[row, fixcolnum + PrjStepGysCols.colPriceID, true] = ((object)(-1));
                    grid[row, fixcolnum + PrjStepGysCols.colFixturePrice, true] = ((object)0);
                    grid[row, fixcolnum + PrjStepGysCols.colFixtureTotal, true] = ((object)0);
                    grid[row, fixcolnum + PrjStepGysCols.colTotal, true] = ((object)0);
                    grid[row, fixcolnum + PrjStepGysCols.colIsMainFixture, true] = ((object)0);
                    grid[row, fixcolnum + PrjStepGysCols.colPriceCode, true] = ((object)"");
                    // Turning summary off ends with the same cleared fields as turning it on, so
                    // the row starts empty either way.
                    grid[row, fixcolnum + PrjStepGysCols.colIsSum, true] = ((object)0);
                }

                //使用，切换成不使用状态，需要重新汇总
                StartAggrate(true);
                ((RowCol)grid.Cols[fixcolnum + PrjStepGysCols.colCode]).Invalidate();
            }
            catch (Exception exp)
            { }
        }



        public override void OnCellChanged(BaseGrid grid, int row, int col)
        {
           
            try
            {
            }
            catch (Exception exp)
            { }
        }



        /// <summary>
        /// Paints only the price, fixture price, calculation, code, total, fixture total and amount
        /// columns. It blanks zero values, sets the summary icon and marks unpriced leaf rows in
        /// red.
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            // Indexes are computed from grid.ColFixed on each paint rather than taken from the
            // cached fields.
            int fixedcol = grid.ColFixed;
            int priceCol = fixedcol + PrjStepGysCols.colPrice;
            int fixturePriceCol = fixedcol + PrjStepGysCols.colFixturePrice;
            int calCol = fixedcol + PrjStepGysCols.colCalBase;
            int codeCol = fixedcol + PrjStepGysCols.colCode;
            int totalcol = fixedcol + PrjStepGysCols.colTotal;
            int fixturetotalcol = fixedcol + PrjStepGysCols.colFixtureTotal;
            int colIssumFee = fixedcol + PrjStepGysCols.colIsSum;
            int colamount = fixedcol + PrjStepGysCols.colAmount;

            try
            {
                // Any other column keeps the grid's default painting.
                if (e.Col != priceCol && e.Col != fixturePriceCol && e.Col != calCol && e.Col != codeCol &&
                   e.Col != totalcol && e.Col != fixturetotalcol &&
                    e.Col != colamount)
                    return;

                int colDriveFee = fixedcol + PrjStepGysCols.colUnit;

              
                object DriveFee = grid[e.Row, colDriveFee];
                object priceCell = grid[e.Row, priceCol];
                object fixturePriceCell = grid[e.Row, fixturePriceCol];
                object totalcell = grid[e.Row, totalcol];
                object fixturecell = grid[e.Row, fixturetotalcol];
                object issumfee = grid[e.Row, colIssumFee];//合计
                object amountColCell = grid[e.Row, colamount];

                // Only the displayed text is blanked; the cell value stays 0. A price of 0
                // therefore shows as an empty cell but still sums as zero.
                if (
                    (e.Col == priceCol && "0".Equals(priceCell.ToString().Trim())) ||
                    (e.Col == fixturePriceCol && "0".Equals(fixturePriceCell.ToString().Trim())) ||
                    (e.Col == totalcol && "0".Equals(totalcell.ToString().Trim())) ||
                    (e.Col == fixturetotalcol && "0".Equals(fixturecell.ToString().Trim())) ||
                    (e.Col == colamount && "0".Equals(amountColCell.ToString().Trim()))
                    )
                    e.Text = "";

                // A boolean true in colIsSum puts the zz_icon7 image on the code cell.
                if (e.Col == codeCol || e.Col == colIssumFee) //自动变更当前项图标
                    if (true.Equals(issumfee))
                        e.Image = UIResource.ImageList.Images[UIResourceIndex.zz_icon7];

                // Example: a leaf row with amount 5 and both prices 0 gets a red background in
                // both price cells. A null value reached by ToString throws into the shared
                // handler and skips the remaining painting for that cell.
                if (IshaveNoSon(grid.Rows[e.Row]) && !"0".Equals(amountColCell.ToString().Trim()))
                    if ((e.Col == priceCol || e.Col == fixturePriceCol))
                        if ("0".Equals(priceCell.ToString().Trim()) && "0".Equals(fixturePriceCell.ToString().Trim()))
                            grid.GetCellRange(e.Row, e.Col).StyleNew.BackColor = Color.Red;
            }
            catch (Exception exp)
            {
                ZalbeRex.Function.ExceptionFinction.HandleOtherExption(exp, this);
            }
        }






        /// <summary>
        /// Rules apply cumulatively. Once any rule sets Cancel, no later check clears it.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            //begin 增加了“主要施工工序编号”上不能进行修改。
            if (e.Row == grid.Rows.Fixed &&
                e.Col != grid.Cols.Fixed + PrjStepGysCols.colCode &&
                e.Col != grid.Cols.Fixed + PrjStepGysCols.colName &&
                e.Col != grid.ColFixed + PrjStepGysCols.colMemo &&
                e.Col != grid.ColFixed + PrjStepGysCols.colTypeName)
            {
                // On the first data row, the top-level step, only code, name, memo and type name
                // can be edited.
                e.Cancel = true;
            }
            else
            {
                if (e.Col == grid.ColFixed + PrjStepGysCols.colFixtureTotal ||
                    e.Col == grid.ColFixed + PrjStepGysCols.colTotal)
                {
                    // Totals are always computed by aggregation and are never typed in.
                    e.Cancel = true;
                }

                if (e.Col == grid.Cols.Fixed + PrjStepGysCols.colAmount)
                {
                    // Amount can be edited only when the calculation base ends with "单价". For
                    // example, "材料单价" allows the edit, while an empty base or "{设备费}" blocks it.
                    String calFormular = (String)grid[e.Row, grid.Cols.Fixed + PrjStepGysCols.colCalBase];
                    if (calFormular == null || !calFormular.EndsWith( "单价"))
                        e.Cancel = true;
                }


                // Summary rows cannot edit their price code, price, calculation base or fixture
                // price, which COMM_SUM_Click has cleared.
                if (Issum(grid.Rows[e.Row]))
                    if (e.Col == grid.ColFixed + PrjStepGysCols.colPriceCode ||
                        e.Col == grid.ColFixed + PrjStepGysCols.colPrice ||
                        e.Col == grid.ColFixed + PrjStepGysCols.colCalBase ||
                        e.Col == grid.ColFixed + PrjStepGysCols.colFixturePrice)
                        e.Cancel = true;

                //没有指定单价记录，获其下级单价 ，将不允许修改
                if (
                    (!IshaveSelectprice_HXJ(grid.Rows[e.Row]))
                    &&
                    (e.Col == grid.ColFixed + PrjStepGysCols.colPriceCode)
                    )
                    e.Cancel = true;

                //运杂费只允许修改单价和单位
                if (IsDriveFee(grid.Rows[e.Row]) && e.Col != colPrice && e.Col != colFixPrice && e.Col != colUnit)
                    e.Cancel = true;

                // (-1).Equals(o) is true only for a boxed int -1. A bound ID such as 37, a null,
                // or a -1 stored as another numeric type all lock the price.
                if (e.Col == grid.ColFixed + PrjStepGysCols.colPrice)
                {
                    object o = grid[e.Row, grid.ColFixed + PrjStepGysCols.colPriceID];
                    if (!(-1).Equals(o))
                        e.Cancel = true;
                }

                // Rows with an assortment selected, as judged by IshaveSelectAssort, keep their
                // calculation base read-only.
                if (e.Col == grid.ColFixed + PrjStepGysCols.colCalBase)
                {
                    if (IshaveSelectAssort(grid.Rows[e.Row]))
                        e.Cancel = true;
                }
                //end
            }
        }



        /// <summary>
        /// 添加新的记录后的初始化
        /// </summary>
        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
        {
            // The base initialisation runs first, and these defaults then overwrite it. DataRow
            // columns use the relative PrjStepGysCols index, while grid cells add colFixed. Either
            // argument may be null and is then skipped.
            base.OnBeforeInsertFromUI(dRow, _gridRow, colFixed, parentGridRow, parentColFixed, UserData);
            if (dRow != null)
            {
                dRow[PrjStepGysCols.colAmount] = 0;
                dRow[PrjStepGysCols.colPrice] = 0;
                // A new row starts unbound (-1), so its price is editable and the price command
                // can be enabled for it.
                dRow[PrjStepGysCols.colPriceID] = -1;
                dRow[PrjStepGysCols.colFixturePrice] = 0;
                dRow[PrjStepGysCols.colFixtureTotal] = 0;
                dRow[PrjStepGysCols.colTotal] = 0;
                dRow[PrjStepGysCols.colIsMainFixture] = 0;
                dRow[PrjStepGysCols.colAssortcode]="";
            }
            if (_gridRow != null)
            {
                _gridRow[colFixed + (PrjStepGysCols.colAmount)] = 0;
                _gridRow[colFixed + (PrjStepGysCols.colPrice)] = 0;
                _gridRow[colFixed + (PrjStepGysCols.colPriceID)] = -1;
                _gridRow[colFixed + (PrjStepGysCols.colFixturePrice)] = 0;
                _gridRow[colFixed + (PrjStepGysCols.colFixtureTotal)] = 0;
                _gridRow[colFixed + (PrjStepGysCols.colTotal)] = 0;
                _gridRow[colFixed + (PrjStepGysCols.colIsMainFixture)] = 0;
                _gridRow[colFixed + (PrjStepGysCols.colAssortcode)] ="";
            }
        }

        /// <summary>
        /// Prepares the column editors, formats and cached indexes before the grid is shown. Any
        /// exception is swallowed.
        /// </summary>
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            try
            {
                ((RowCol)grid.Cols[grid.ColFixed + PrjStepGysCols.colUnit]).ComboList = "|m2|m3|t|m|项|根|个|面|组|台|km|%";

                if (grid == null) return;
                // The same EngineePriceType dictionary rebuilt in AfterEdit supplies the type-name
                // DataMap here.
                EngineePriceType priceclass = new EngineePriceType(TheModule);
                ((RowCol)grid.Cols[grid.ColFixed + PrjStepGysCols.colPriceCode]).ComboList = "...";
                ((RowCol)grid.Cols[grid.ColFixed + PrjStepGysCols.colAssortcode]).ComboList ="...";

                ((RowCol)grid.Cols[grid.ColFixed + PrjStepGysCols.colTypeName]).DataMap = priceclass.dic;
                ((RowCol)grid.Cols[grid.Cols.Fixed + PrjStepGysCols.colTypeName]).TextAlign = TextAlignEnum.LeftCenter;

                // Cached from TheGrid's fixed column count. AfterEdit, OnBeforeEdit and
                // OnCellButtonClick compare e.Col against these fields, so they depend on this
                // method running first.
                this.colIsSum = TheGrid.ColFixed + PrjStepGysCols.colIsSum;
                this.colUnit = TheGrid.ColFixed + PrjStepGysCols.colUnit;
                this.colPrice = TheGrid.ColFixed + PrjStepGysCols.colPrice;
                this.colFixPrice = TheGrid.ColFixed + PrjStepGysCols.colFixturePrice;
                this.colTotal = TheGrid.ColFixed + PrjStepGysCols.colTotal;
                this.colFixTotal = TheGrid.ColFixed + PrjStepGysCols.colFixtureTotal;
                this.colAmount = TheGrid.ColFixed + PrjStepGysCols.colAmount;
                this.colCalBase = TheGrid.ColFixed + PrjStepGysCols.colCalBase;
                this.colPriceID = TheGrid.ColFixed + PrjStepGysCols.colPriceID;
                this.colPriceCode = TheGrid.ColFixed + PrjStepGysCols.colPriceCode;
                // colPriceType maps to the type-name column, which is the column AfterEdit treats
                // as a price-type code.
                this.colPriceType = TheGrid.ColFixed + PrjStepGysCols.colTypeName;

                ((RowCol)grid.Cols[colTotal]).Format = "0.00";
                ((RowCol)grid.Cols[colFixTotal]).Format = "0.00";
                ((RowCol)grid.Cols[colCalBase]).Format = "0.00";
                ((RowCol)grid.Cols[colPrice]).Format = "0.000";
                ((RowCol)grid.Cols[colFixPrice]).Format = "0.00";
                ((RowCol)TheGrid.Cols[PrjStepGysCols.colAmount]).Format = "0.00";
                ((RowCol)TheGrid.Cols[colCalBase]).ComboList = "|{投资合计}|{建安工作量}|{设备费}|{建安工作量}+{设备费}";

                // Advised keeps repeated calls from attaching the same handlers again, which would
                // otherwise run each click or row change several times.
                if (!Advised)
                {
                    grid.RowColChange += new EventHandler(grid_RowColChange);
                    grid.UIElement.COMM_SUM.Click += new ClickEventHandler(COMM_SUM_Click);
                    TheGrid.SelChange += new System.EventHandler(TheGrid_SelChange);
                    Advised = true;
                }
                ((RowCol)grid.Cols[colAmount]).Style.BackColor = System.Drawing.SystemColors.Info;
            }
            catch (Exception exp)
            { }
        }

        /// <summary>
        /// Mirrors the current row's calculation base into the TextBox held in UserData of the
        /// m_PrjStepFundation module's grid. Out-of-range positions are ignored, and a null cell
        /// throws and is swallowed, leaving the box unchanged.
        /// </summary>
        private void grid_RowColChange(object sender, EventArgs e)
        {
            try
            {
                if (TheGrid.Row < TheGrid.Rows.Fixed || TheGrid.Row >= TheGrid.Rows.Count || TheGrid.Col < TheGrid.Cols.Fixed || TheGrid.Col >= TheGrid.Cols.Count)
                    return;
                TextBox t = (TextBox)TheModule.m_PrjStepFundation.TheGrid.UserData;
                t.Text = TheGrid[TheGrid.Row, TheGrid.Cols.Fixed + PrjStepGysCols.colCalBase].ToString();
            }
            catch(Exception exp)
            {}
            
        }

        /// <summary>
        /// The base command state is set first and then overridden. A tax row disables every
        /// command listed, including the price command, and returns. Other rows are re-enabled,
        /// then restricted again if the row is a tree root.
        /// </summary>
        public override void UpdateCommandsStatus()
        {
            base.UpdateCommandsStatus();
            try
            {
                // The price command is stored in the grid's UserData4 and may be null; the null
                // check further down guards its final update.
                C1Command ctrlCOMM_PRICE = ((C1Command)TheGrid.UserData4);
                //禁止修改主要施工工序编号。
                Node topNode = TreeFunction.GetTopMostParent(TheGrid.Rows[TheGrid.Row].Node);
                //begin 2014-04-12 将含有可抵扣行设定为不可编辑。
                if (istaxrow())
                {
                    TheGrid.UIElement.COMM_DELETE.Enabled = false;//删除节点
                    TheGrid.UIElement.COMM_TREE_INSERTBROTHER.Enabled = false; //插入同级节点
                    TheGrid.UIElement.COMM_SUM.Enabled = false; 
                    ((C1Command)TheGrid.UIElement.COMM_DRIVE_FEE).Enabled = false;
                    TheGrid.UIElement.COMM_INSTFEE.Enabled = false;
                    TheGrid.UIElement.COMM_TREE_UPGRADE.Enabled = false;//节点升级
                    TheGrid.UIElement.COMM_TREE_INSERTSUBST.Enabled = false; //插入下级节点
                    TheGrid.UIElement.COMM_TREE_DEGRADE.Enabled = false;//节点降级
                    ctrlCOMM_PRICE.Enabled = false;
                    return;
                }
                else 
                {
                    //非含有可抵扣行可以进行修改。
                    TheGrid.UIElement.COMM_DELETE.Enabled = true;
                    TheGrid.UIElement.COMM_TREE_INSERTBROTHER.Enabled = true;
                    TheGrid.UIElement.COMM_SUM.Enabled = true;
                    ((C1Command)TheGrid.UIElement.COMM_DRIVE_FEE).Enabled = true;
                    TheGrid.UIElement.COMM_INSTFEE.Enabled = true;
                    TheGrid.UIElement.COMM_TREE_UPGRADE.Enabled = true;
                    TheGrid.UIElement.COMM_TREE_INSERTSUBST.Enabled = true;
                    TheGrid.UIElement.COMM_TREE_DEGRADE.Enabled = true;
                }
                //end
                if (((RowCol)topNode.Row).Index == ((RowCol)TheGrid.Rows[TheGrid.Row]).Index)
                {
                    TheGrid.UIElement.COMM_DELETE.Enabled = false;//删除节点
                    TheGrid.UIElement.COMM_TREE_INSERTBROTHER.Enabled = false; //插入同级节点
                    TheGrid.UIElement.COMM_SUM.Enabled = false; 
                    ((C1Command)TheGrid.UIElement.COMM_DRIVE_FEE).Enabled = false;
                    TheGrid.UIElement.COMM_INSTFEE.Enabled = false;
                }


                // Repeats the root check and, for non-root rows, re-enables the same five
                // commands.
                if (((RowCol)topNode.Row).Index == ((RowCol)TheGrid.Rows[TheGrid.Row]).Index)
                {
                    TheGrid.UIElement.COMM_DELETE.Enabled = false;//删除节点
                    TheGrid.UIElement.COMM_TREE_INSERTBROTHER.Enabled = false; //插入同级节点
                    TheGrid.UIElement.COMM_SUM.Enabled = false; 
                    ((C1Command)TheGrid.UIElement.COMM_DRIVE_FEE).Enabled = false;
                    TheGrid.UIElement.COMM_INSTFEE.Enabled = false;
                }
                else
                {
                    TheGrid.UIElement.COMM_DELETE.Enabled = true;//删除节点
                    TheGrid.UIElement.COMM_TREE_INSERTBROTHER.Enabled = true; //插入同级节点
                    TheGrid.UIElement.COMM_SUM.Enabled = true;
                    ((C1Command)TheGrid.UIElement.COMM_DRIVE_FEE).Enabled = true;
                    TheGrid.UIElement.COMM_INSTFEE.Enabled = true;
                }


                //取消业务绑定
                if (ctrlCOMM_PRICE != null)
                {
                    // The price command is enabled only for a valid selection whose price ID is a
                    // boxed -1, and is never enabled on the first data row.
                    if (TheGrid.IsSelectionValid())
                        if ((-1).Equals(TheGrid[TheGrid.Row, TheGrid.Cols.Fixed + PrjStepGysCols.colPriceID]))
                            ctrlCOMM_PRICE.Enabled = true;
                        else
                            ctrlCOMM_PRICE.Enabled = false;
                    else
                        ctrlCOMM_PRICE.Enabled = false;
                    if (TheGrid.Row == TheGrid.Rows.Fixed)
                        ctrlCOMM_PRICE.Enabled = false;
                }
            }
            catch (Exception exp)
            {
            }
        }


        /// <summary>
        /// Fills the current row as a freight-fee line from the chosen fee record. It applies only
        /// when the row is not a summary row, IshaveNoSon is true, and IshaveSelectprice_HXJ is
        /// false. A null record does nothing.
        /// </summary>
        protected void SelectDriveFee(DataRow row)
        {
            if (row == null) return;
            BaseGrid grid = TheGrid;

            //如果是合计行,就不允许
            if (Issum(grid.Rows[grid.Row]))
                return;


            if (!IshaveNoSon(grid.Rows[grid.Row]))
                return;

            //如果存在费用与不合计的节点,则不允许
            if (IshaveSelectprice_HXJ(grid.Rows[grid.Row]))
                return;

            //修改当前行的值

            grid[grid.Row, grid.ColFixed + PrjStepGysCols.colDriveFeeID, true] = row[PrjSBDriveFeeCols.colSBDriveID];

            // The fee record's total fee becomes the fixture price. The unit is set to "%", which
            // is the unit that OnBeforeEdit leaves editable on freight rows.
            grid[grid.Row, grid.ColFixed + PrjStepGysCols.colFixturePrice, true] = row[PrjSBDriveFeeCols.colSBAllFee];

            grid[grid.Row, grid.ColFixed + PrjStepGysCols.colName, true] = "运杂费";

            grid[grid.Row, grid.ColFixed + PrjStepGysCols.colUnit, true] = "%";

            Node node = grid.Rows[grid.Row].Node;
            int fixcol = (int)grid.ColFixed;

            double PriceTotal = 0;
            double FixtureTotal = 0;
            // Both accumulators start at zero and are filled by the overload below.
            getAllAboveBrotherFee(node, ref PriceTotal, ref FixtureTotal);

            // Amount and calculation base both receive FixtureTotal; for example, 350.0 becomes
            // amount 350 and base "350". Because the base is numeric, a later AfterEdit on this
            // row copies it back into amount instead of calling AggrateNotConstRow.
            grid[grid.Row, grid.ColFixed + PrjStepGysCols.colAmount, true] = FixtureTotal;

            grid[grid.Row, grid.ColFixed + PrjStepGysCols.colCalBase, true] = FixtureTotal.ToString();

            StartAggrate(true);
        }


        /// <summary>
        /// Finds the first sibling of the node and passes it, together with the node itself, to the
        /// four-argument overload that does the accumulation.
        /// </summary>
        private void getAllAboveBrotherFee(Node thisNode, ref double PriceTotal, ref double FixtureTotal)
        {
            Node topNode = thisNode.GetNode(NodeTypeEnum.FirstSibling);
            getAllAboveBrotherFee(thisNode, topNode, ref PriceTotal, ref FixtureTotal);
        }

       
    }
}
