/*
 * Base for the construction and equipment budget grids: it turns grid rows into ProjTableSort and
 * ProjTable reads and writes, and rolls the fee tree up into totals. Select, insert and update use
 * stored procedures whose parameters come from ParameterDefine; delete is inline SQL keyed on the
 * row's TreeID. The fee properties sum stored sort totals and scale them by PriceBase.
 * AggreteAllTotalNode aggregates the current row's top-level node, then saves the first data row's
 * totals through a StepFee for this SortID. The private row helpers fill amount, price and total
 * cells, and pass running fee bases by ref from one row to the next.
 */
using System;
using System.Data;
using System.Collections;

using System.Data.SqlClient;

using ZalbeRex.Function;

using C1.Win.C1FlexGrid;
using CommonCSharp;

namespace ZalbeRex.PrjStepGys
{
    /// <summary>
    /// 市政施工预算表、施工图预算表（工艺）基类
    /// </summary>
	public partial class BasePrjStepGys : PrjDataAccess
	{

        protected StepFee TheStepFee = null;
        //获取插入列索引

        protected int colIsSum = 0;
       
        /// <summary>
        /// Grid column indexes used by the fee and row-calculation code; each starts at 0 until
        /// something assigns it.
        /// </summary>
        protected int colUnit = 0;
        protected int colPrice = 0;
        protected int colFixPrice = 0;
        protected int colTotal = 0;
        protected int colFixTotal = 0;
        protected int colAmount = 0;
        protected int colCalBase = 0;
        protected int colPriceID = 0;
        protected int colPriceCode = 0;
        protected int colPriceType = 0;

        #region 费用存储
        protected Hashtable PricesFee = new Hashtable();
        protected Hashtable FixtureFee = new Hashtable();
        protected Hashtable FeeForAmount = new Hashtable();
        #endregion

        private bool Advised = false;

        public BasePrjStepGys()
        {
            // Two caption rows separated by a newline: the first names every column, the second
            // gives letter labels A–L to the visible ones while the technical columns repeat their
            // names.
            GridCaption =
                "SortID|TreeID|TreeCode|编号|名称|selfnumber|单位|计算式|数量|设备费|PriceID|单价|设备合计|合计|工程类别|备注|IsMainFixture|单价编号|colDriveFeeID|混凝土编号"
                               + "\nSortID|TreeID|TreeCode|\tA|   B|selfnumber|   C|   D|       E|     F|PriceID|   G|       H|   I|工程类别|   J|IsMainFixture|K|colDriveFeeID|L";

            // Tells the base class which columns hold the tree node ID and the tree code, so rows
            // can be handled as tree nodes.
            m_ColIdex = new ColIdexs();
            m_ColIdex.ID = PrjStepGysCols.colTreeID;
            m_ColIdex.TreeCode = PrjStepGysCols.colTreeCode;
        }
        #region

        public override int DataColFrozen
        {
            // Keeps the first five columns frozen while the grid scrolls sideways.
            get { return 5; }
        }

        #endregion
        #region sql

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();

            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_StepGys_Select";

            // Parameters are built from the row by ParameterDefine and copied one by one into the
            // command.
            SqlParameter[] parr = ZalbeRex.Static.ParameterDefine.get_SELECT_SetpGys(row);
            for (int i = 0; i < parr.Length; i++) cmd.Parameters.Add(parr[i]);

            return cmd;

        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_StepGys_Update]".Trim();
            SqlParameter[] parr = ZalbeRex.Static.ParameterDefine.get_UPDATE_StepGys(row);
            for (int i = 0; i < parr.Length; i++) cmd.Parameters.Add(parr[i]);
            return cmd;
        }
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.Text;
            // Deletes the row's records unless the tree code is 4 characters long (top-level
            // nodes). In sort 7 it also keeps the two codes 00010001 and 00010002.
            string commandText = @"delete dbo.ProjTable where (TreeID=@TreeID and len(treecode)<>4  and sortid<>7) or(TreeID=@TreeID  and len(treecode)<>4 and treecode not in ('00010002','00010001') and sortid=7)";
            DataRow arow = (DataRow)row;
            cmd.CommandText = commandText;
            cmd.Parameters.AddWithValue("@TreeID", arow[PrjStepGysCols.colTreeID]);
            return cmd;

        }
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_StepGys_Insert]";
            SqlParameter[] parr = ZalbeRex.Static.ParameterDefine.get_INSERT_SetpGys(row);
            for (int i = 0; i < parr.Length; i++) cmd.Parameters.Add(parr[i]);
            return cmd;

        }
        #endregion

        public double PriceBase
        {
            // Scale between stored values and grid values: 1 when the project's calculation unit
            // is 1 (decimal compare within 0.00001), otherwise 10000. For example, a stored sum of
            // 3.5 reads as 35000 under the second case.
            get { if (Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - 1) < 0.00001m) return 1.0; else return 10000.0; }
        }

        #region 费用项

        #region 设备安装工程费
        public virtual double FoundationSetupFee
        {
            get
            {
                // ISNULL makes an empty sort return 0 instead of NULL, so double.Parse always gets
                // a number.
                string commandText = "SELECT ISNULL(SUM(SortTotal), 0) AS total FROM ProjTableSort WHERE (SortID ={0})";
                commandText = string.Format(commandText, this.SortID);
                object val = TheModule.ExecuteScalar(CommandType.Text, commandText);
                return double.Parse(val.ToString()) * PriceBase;
            }
        }
        #endregion

        #region 设备费

        public virtual double SbFee
       {
           get
           {
               // Same query as FoundationSetupFee but summing the equipment column
               // SortFixtureTotal.
               string commandText = "SELECT ISNULL(SUM(SortFixtureTotal), 0) AS total FROM ProjTableSort WHERE (SortID ={0})";
               commandText = string.Format(commandText, this.SortID);
               object val = TheModule.ExecuteScalar(CommandType.Text, commandText);
               return double.Parse(val.ToString()) * PriceBase;
           }
       }

        #endregion

        #region 设备安装工程费

        public virtual double FoundationSetupFee_First
        {
            get
            {
                // Always reads sort 1, whatever this instance's SortID is.
                string commandText = "SELECT ISNULL(SUM(SortTotal), 0) AS total FROM ProjTableSort WHERE (SortID =1)";
                object val = TheModule.ExecuteScalar(CommandType.Text, commandText);
                return double.Parse(val.ToString()) * PriceBase;
            }
        }

        #endregion

        #region 设备永久工程造价合计

        public virtual double AllFee
        {
            get
            {
                // Adds equipment and setup totals across the sorts filled in below. Five
                // placeholders get four EngineeListType values plus -1.
                string commandText = "SELECT ISNULL(SUM(SortFixtureTotal), 0) + ISNULL(SUM(SortTotal), 0) AS AllFee FROM ProjTableSort where SortID in ({0},{1},{2},{3},{4})";
                commandText = string.Format(commandText, ZalbeRex.Static.EngineeListType.Foundation, ZalbeRex.Static.EngineeListType.MachineFix, ZalbeRex.Static.EngineeListType.SteelFix, ZalbeRex.Static.EngineeListType.TempFee, -1);
                object val = TheModule.ExecuteScalar(CommandType.Text, commandText);
                return double.Parse(val.ToString()) * PriceBase;
            }
        }

        #endregion

        #endregion

        #region 取当前费用

        /// <summary>
        /// Sums the totals of the leaf rows above the given row, skipping summary rows, and returns
        /// them scaled by PriceBase through the ref parameters, which are reset to 0 first.
        /// </summary>
        protected virtual void GetCurrentFoundationSbFee(int row, ref double selfSbFee, ref double selfInstFee,ref double selfInstFeeAZ)
        {
            BaseGrid grid = TheGrid;
            selfSbFee = 0.0;
            selfInstFee = 0.0;
            selfInstFeeAZ = 0.0;
            // Starts after the first data row, which holds the grand total that
            // AggreteAllTotalNode reads. It stops at the requested row or at the end of the grid,
            // whichever comes first.
            for (int crow = grid.Rows.Fixed + 1; crow < row && crow < grid.Rows.Count; crow++)
            {
                if (TreeFunction.NodeIsLeaf(grid.Rows[crow].Node))
                {
                    if (Issum(grid.Rows[crow]))
                    { continue; }
                    double sbfee = grid[crow, colTotal].ToDouble(0, false);
                    double installfee = grid[crow, colFixTotal].ToDouble(0, false);
                    // Each cell is rounded to cents before adding. For example, 1.234 and 2.0 add
                    // up to 3.23, which becomes 32300 when PriceBase is 10000.
                    sbfee = Math.Round(sbfee, 2);
                    installfee = Math.Round(installfee, 2);

                    // selfSbFee collects the colFixTotal values and selfInstFee the colTotal
                    // values. In sorts 2 and 3, selfInstFeeAZ also collects colTotal.
                    selfSbFee = selfSbFee.Add(installfee);
                    selfInstFee = selfInstFee.Add(sbfee);
                    //取得需要计算仪表配管费用，管道配件费用
                    if (this.SortID == 2 || this.SortID == 3)
                        selfInstFeeAZ = selfInstFeeAZ.Add(sbfee); 
                }
            }
            selfSbFee = selfSbFee * PriceBase;
            selfInstFee = selfInstFee * PriceBase;
            selfInstFeeAZ = selfInstFeeAZ * PriceBase;
        }
        #endregion

        #region 费用项

        /// <summary>
        /// Re-aggregates the tree containing the selected row, then stores its totals as this
        /// sort's setup and equipment fees.
        /// </summary>
        public void AggreteAllTotalNode()
        {


            try
            {


                {
                    DateTime early = DateTime.Now;
                        BaseGrid grid = TheGrid;
                        // The aggregation columns are offset by the grid's fixed columns. The fee
                        // values below are read through the colTotal and colFixTotal fields
                        // instead.
                        int totalFieldCol = grid.Cols.Fixed + PrjStepGysCols.colTotal;
                        int totalFieldCol2 = grid.Cols.Fixed + PrjStepGysCols.colFixtureTotal;

                        // Only the top-level node that holds the current row is re-aggregated, not
                        // the whole grid.
                        Node topNode = TreeFunction.GetTopMostParent(grid.Rows[grid.Row].Node);

                        System.Collections.ArrayList rows = new System.Collections.ArrayList();
                        AggreteMultiColsFunction af = new AggreteMultiColsFunction(AggreteFunction);
                        // Runs AggreteFunction over the equipment-total and total columns for
                        // every row under topNode, in that column order.
                        TreeFunction.AggreteNode(grid, topNode, new int[2] { totalFieldCol2, totalFieldCol, }, 0, true, af, ref rows);

                        StepFee fee = new StepFee(TheModule, this.SortID, this.PriceBase);
                        // The first data row carries the grand totals after aggregation. They are
                        // converted through Multi(1.0) before saving.
                        fee.SetupFee = TheGrid.Rows[grid.Rows.Fixed][colTotal].Multi(1.0);
                        fee.SbFee = TheGrid.Rows[grid.Rows.Fixed][colFixTotal].Multi(1.0);
                        fee.Save();

                        // Repaints the grid so the new totals show.
                        grid.Invalidate();


                        DateTime late = DateTime.Now;


                        TimeSpan time = early - late;


                    }
            }
                    catch (Exception ex)
                    {
                        // A ThreadAbortException ends the method quietly. Any other error is
                        // passed to the grid's exception handler.
                        if (ex is System.Threading.ThreadAbortException)
                            return;
                        ExceptionFinction.HandleBaseGridExption(TheGrid, ex);

                    }

        }

        
        /// <summary>
        /// Sort this grid belongs to; it drives the SQL filters and StepFee. Derived grids override
        /// it.
        /// </summary>
        public virtual int SortID
        { get { return 1; } }


        /// <summary>
        /// Writes the group's accumulated sums into a summary row (result[0] to equipment total,
        /// result[1] to total) and clears its price, unit, amount and base. Zeroing result
        /// afterwards lets the next group start from nothing.
        /// </summary>
        private void AggrateSumRow(C1.Win.C1FlexGrid.Row row, double[] result)
        {
            //汇总插入
            TheGrid[row.Index, colFixTotal, true] = result[0];
            TheGrid[row.Index, colTotal, true] = result[1];
            TheGrid[row.Index, colPrice, true] = 0;
            TheGrid[row.Index, colFixPrice, true] = 0;

            TheGrid[row.Index, colUnit, true] = "";
            TheGrid[row.Index, colAmount, true] = 0;
            TheGrid[row.Index, colCalBase, true] = "";
            result[0] = 0;
            result[1] = 0;
        }

        /// <summary>
        /// Parent rows keep their aggregated totals but lose unit, price, amount and base, since
        /// those only make sense on leaves.
        /// </summary>
        private void AggrateNotLeafRow(C1.Win.C1FlexGrid.Row row, double[] result)
        {
            //非叶子结点
            TheGrid[row.Index, colPrice, true] = 0;
            TheGrid[row.Index, colFixPrice, true] = 0;
            TheGrid[row.Index, colUnit, true] = "";
            TheGrid[row.Index, colAmount, true] = 0;
            TheGrid[row.Index, colCalBase, true] = "";

        }

        /// <summary>
        /// Turns the row into a percentage item based on sbFeeNotDriveFee and works out its
        /// equipment total. That rounded amount is then taken off both running bases, so later rows
        /// use bases that leave it out.
        /// </summary>
        private void AggrateDriveFeeRow(C1.Win.C1FlexGrid.Row row, ref double sbFeeNotDriveFee, ref double sbFeeNotInstall)
        {
            //驱动费插入
            TheGrid[row.Index, colUnit, true] = "%";
            TheGrid[row.Index, colAmount, true] = sbFeeNotDriveFee * PriceBase;
            TheGrid[row.Index, colCalBase, true] = (sbFeeNotDriveFee * PriceBase).ToString();
            CalcuteRowSel(row);
            object result = TheGrid[row.Index,colFixTotal];
            result = Math.Round(double.Parse(result.ToString()), 2);
            sbFeeNotDriveFee = sbFeeNotDriveFee.Sub(result);
            sbFeeNotInstall = sbFeeNotInstall.Sub(result);

        }


        /// <summary>
        /// Fills the amount from sbFeeNotInstall only for a "%" row whose base has no "{"
        /// expression; other rows keep their own amount before totals are recomputed.
        /// </summary>
        private void AggrateInstFeeRow(C1.Win.C1FlexGrid.Row row, ref double sbFeeNotDriveFee, ref double sbFeeNotInstall)
        {
            //插入安装费（主管架安装费）
            BaseGrid grid = TheGrid;
            if (row[colCalBase].ToString().IndexOf("{") < 0 && "%".Equals(row[colUnit]))
            {
                grid[row.Index, colAmount, true] = (sbFeeNotInstall * PriceBase);
                grid[row.Index, colCalBase, true] = (sbFeeNotInstall * PriceBase).ToString();
            }
            CalcuteRowSel(row);
            object result = grid[row.Index, colFixTotal];
            result = Math.Round(double.Parse(result.ToString()), 2);

        }

        /// <summary>
        /// CalcluteCalBaseForRow evaluates the row's base. When flag is set, the value becomes the
        /// unit price, but only for rows whose PriceID is negative. Otherwise it becomes the
        /// amount, and a failed evaluation sets the amount to 0.
        /// </summary>
        private void AggrateNotConstRow(C1.Win.C1FlexGrid.Row row)
        {
            //计算行数据
            BaseGrid grid = TheGrid;
            double rowCal = 0;
            bool flag = false;
            //解析colCalBase计算
            if (CalcluteCalBaseForRow(row, ref rowCal, ref flag))
            {
                if (flag)
                {
                    if ((int)grid[row.Index, colPriceID] < 0)
                        grid[row.Index, colPrice, true] = rowCal;
                }
                else grid[row.Index, colAmount, true] = rowCal;
            }
            else grid[row.Index, colAmount, true] = (double)0;
        }

        /// <summary>
        /// Recomputes both totals for a leaf row that is not a summary row: amount times price
        /// divided by PriceBase, rounded to cents.
        /// </summary>
        private void CalcuteRowSel(C1.Win.C1FlexGrid.Row row)
        {
            if (Issum(row))//是否是汇总行
                return;
            if (!IshaveNoSon(row))
                return;

            BaseGrid grid = TheGrid;


         
            {
                object num = row[colAmount];
                object price = row[colPrice];
                object fixprice = row[colFixPrice];
                double millPercentBase = 1.0;
                // Percent rows hold prices like 2 meaning 2%. For example, amount 5,000,000 (500
                // scaled by 10000) at fix price 2 gives 5,000,000×2/10000×0.01 = 10.
                if ("%".Equals(grid[row.Index, colUnit]))
                    millPercentBase = 0.01;//如果是百分比项目 价格形式为1% 乘以0.01
                grid[row.Index, colFixTotal, true] = Math.Round(num.Multi(fixprice).Div(PriceBase) * millPercentBase, 2);//设备费
                grid[row.Index, colTotal, true] = Math.Round(num.Multi(price).Div(PriceBase) * millPercentBase, 2);//合计费
            }

        }

        /// <summary>
        /// Same leaf and summary checks as CalcuteRowSel, but without rounding. Only the total
        /// column is divided by an extra 100; the equipment total is not.
        /// </summary>
        private void CalcutePercentRowSel2(C1.Win.C1FlexGrid.Row row)
        {
            if (Issum(row))//是否是汇总行
                return;
            if (!IshaveNoSon(row))
                return;
            BaseGrid grid = TheGrid;
          
            {
                object num = row[colAmount];
                object price =row[colPrice];
                object fixprice = row[colFixPrice];

                grid[row.Index, colFixTotal, true] = num.Multi(fixprice).Div(PriceBase);//设备费
                // For example, amount 20000 at price 5 with PriceBase 10000 gives
                // 20000×5/1,000,000 = 0.1.
                grid[row.Index, colTotal, true] = num.Multi(price).Div(PriceBase * 100);//合计费
            }

        }
        #endregion
    }

}
