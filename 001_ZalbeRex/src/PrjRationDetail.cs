/*
 * Loads, saves and edits the resource lines of rations through stored procedures, and computes and
 * saves a unit price from those lines. A price is computed in a fixed order: ComputePrice
 * refreshes the stored line prices, GetRationDetailPrice returns cost totals as output parameters,
 * FetchFee turns them into a fee table, and calcluteFee evaluates the fee-sort formula over that
 * table; the result is rounded to cents and written to ProjPrice. The grid handlers keep the
 * adjustment formula and the calculated amount in step and recompute the current price after
 * edits, deletions and inserts. The state they share is ThePrice, whose grid's current row is the
 * price being worked on, the detail grid TheGrid, and its parent ration grid.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using C1.Win.C1Command;
using C1.Win.C1FlexGrid;
using CustomFormula;
using ZalbeRex.Dialog.DlgInsertDetail;
using ZalbeRex.EngineePrice;
using ZalbeRex.Function;
using ZalbeRex.Static;

namespace ZalbeRex
{
    /// <summary>
    /// 定额构成表(定额的人材机明细 ProjRationDetail)与工程单价计算引擎。
    /// 单价 = 取费类别的单价计算公式(ItemFetchFeeSort.CalFormula)在各取费项目上的值，
    /// 取费项目的计算基础为 {人工费}、{材料费}、{机械使用费} … 或其他取费项目的公式(ItemFetchFee)。
    /// </summary>
    public class PrjRationDetail : PrjDataAccess
    {
        /// <summary>
        /// 单价计算公式在取费表中的名称(不会与取费项目重名)
        /// </summary>
        public static readonly string PriceFormulaName = "@#$!单价%^&*";

        /// <summary>
        /// 本明细所属的单价对象(建筑、安装、中间单价或砂石料工序单价)
        /// </summary>
        public PrjPrice ThePrice = null;

        public PrjRationDetail()
        {
            // Caption order must match PrjRationFetailCols; captions made of letters only are
            // hidden.
            GridCaption = "SmallOrder|GljId|代号|名称|单位|预算单价|基价|定额数量|调整公式|计算数量|费率(%)|选用|备注|类别|组|RationID";
            m_ColIdex = new ColIdexs();
            m_ColIdex.ID = PrjRationFetailCols.GljId;
        }

        /// <summary>
        /// Returns 4. In the caption order these are SmallOrder, GljId, 代号 and 名称.
        /// </summary>
        public override int DataColFrozen
        {
            get { return 4; }
        }

        #region sql generate
        /// <summary>
        /// The parameters are built from whatever value the grid passes. The selection handler and
        /// updateformular pass a ration ID, so one ration's lines are loaded.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_ProjRationDetail_SelectAllWRationIDLogic";
            SqlParameter[] parameters = ParameterDefine.get_SELECT_PriceRationDetail(row);
            for (int i = 0; i < parameters.Length; i++)
                cmd.Parameters.Add(parameters[i]);
            return cmd;
        }

        /// <summary>
        /// updateformular calls this same procedure directly, with parameters built from a detail
        /// DataRow.
        /// </summary>
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_ProjRationDetail_Update";
            SqlParameter[] parameters = ParameterDefine.get_UPDATE_PriceRationDetail(row);
            for (int i = 0; i < parameters.Length; i++)
                cmd.Parameters.Add(parameters[i]);
            return cmd;
        }

        /// <summary>
        /// Inserts one resource line of a ration. @GljID comes back as output and is the first
        /// parameter, so the grid stores the new key. Import builds a text call from this command's
        /// name and parameters, so it must stay a stored procedure.
        /// </summary>
        public override SqlCommand Get_InsertCommand(object row)
        {
            DataRow r = (DataRow)row;
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_ProjRationDetail_Insert";
            // Every input parameter takes its value from the row as given, because the source
            // column is empty. Only @GljID is an output parameter, and its Value after execution
            // holds the key the database assigned.
            SqlParameter[] parameters =
            {
                new SqlParameter("@GljID",SqlDbType.Int,9,ParameterDirection.Output,true,0,0,"",DataRowVersion.Proposed,null),
                new SqlParameter("@RationID",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,r[PrjRationFetailCols.RationID]),
                new SqlParameter("@SmallOrder",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,r[PrjRationFetailCols.SmallOrder]),
                new SqlParameter("@GljCode",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,r[PrjRationFetailCols.GljCode]),
                new SqlParameter("@unit",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,r[PrjRationFetailCols.Unit]),
                new SqlParameter("@Price",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,r[PrjRationFetailCols.Price]),
                new SqlParameter("@LimitPrice",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,r[PrjRationFetailCols.LimitPrice]),
                new SqlParameter("@OldAmount",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,r[PrjRationFetailCols.OldAmount]),
                new SqlParameter("@ChangeFormula",SqlDbType.VarChar,100,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,r[PrjRationFetailCols.ChangeFormula]),
                new SqlParameter("@NewAmount",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,r[PrjRationFetailCols.NewAmount]),
                new SqlParameter("@FeeRate",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,r[PrjRationFetailCols.FeeRate]),
                new SqlParameter("@CalState",SqlDbType.Bit,1,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,r[PrjRationFetailCols.CalState]),
                new SqlParameter("@Team",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,r[PrjRationFetailCols.Team]),
                new SqlParameter("@Memo",SqlDbType.VarChar,100,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,r[PrjRationFetailCols.Memo]),
                new SqlParameter("@GljSort",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,r[PrjRationFetailCols.GljSort])
            };
            for (int i = 0; i < parameters.Length; i++)
                cmd.Parameters.Add(parameters[i]);
            return cmd;
        }

        public override SqlCommand Get_DeleteCommand(object row)
        {
            // A line is deleted by its GljId alone. Neither the ration nor the order is needed.
            DataRow r = (DataRow)row;
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_ProjRationDetail_Delete";
            cmd.Parameters.Add(new SqlParameter("@GljID", SqlDbType.Int, 9, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, r[PrjRationFetailCols.GljId]));
            return cmd;
        }
        #endregion

        #region 单价计算引擎

        /// <summary>
        /// 计算单价表格(ThePrice.TheGrid)中第 row 行的单价，并刷新该行的单价显示
        /// </summary>
        public void CalcluteEngineePrice(int row)
        {
            try
            {
                BaseGrid grid = ThePrice == null ? null : ThePrice.TheGrid;
                // Requests for a missing price object or grid, a fixed header row, a negative row
                // or a row past the end return without computing anything.
                if (grid == null || row < grid.Rows.Fixed || row >= grid.Rows.Count)
                    return;
                // Column indexes in PrjPriceCols count from the first data column, so each one is
                // offset by ColFixed to reach the grid column.
                object priceID = grid[row, grid.ColFixed + PrjPriceCols.PriceID];
                object feeSortID = grid[row, grid.ColFixed + PrjPriceCols.FeeSortID];
                double price = ComputePrice(priceID, feeSortID);
                // The price is already saved; the plain indexer only refreshes the cell.
                grid[row, grid.ColFixed + PrjPriceCols.Price] = price;
            }
            catch (Exception ex)
            {
                // Errors are reported through ExceptionFinction and not rethrown. The grid event
                // handlers that call this method therefore keep running.
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        /// <summary>
        /// 计算一个单价(GS_ProjPrice_Select 返回的单价行)并保存
        /// </summary>
        public void CalcluteEngineePrice(DataRow priceRow)
        {
            // This overload writes the result into the given DataRow and touches no grid.
            // ComputePrice saves the price to the database in both overloads.
            if (priceRow == null)
                return;
            try
            {
                object priceID = priceRow[PrjPriceCols.PriceID];
                object feeSortID = priceRow[PrjPriceCols.FeeSortID];
                priceRow[PrjPriceCols.Price] = ComputePrice(priceID, feeSortID);
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        /// <summary>
        /// 刷新明细价格，按取费计算单价，四舍五入到分后写回 ProjPrice；没有取费类别的单价为0。
        /// </summary>
        private double ComputePrice(object priceID, object feeSortID)
        {
            // A missing or DBNull price ID returns 0 before any database call. Nothing is
            // refreshed or saved in that case.
            if (priceID == null || priceID is DBNull)
                return 0;

            // The resource prices may have changed since the lines were added, so the lines take
            // the current prices first.
            SqlParameter[] priceParam = {
                new SqlParameter("@PriceId", SqlDbType.Int, 9, ParameterDirection.Input, false, ((Byte)(0)), ((Byte)(0)), "", DataRowVersion.Proposed, priceID) };
            // This must run before the totals are read. GS_ProjRationDetail_SelectPriceDetail sums
            // the stored line prices, so stale prices would give stale totals.
            TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "GS_ProjRationDetail_UpdatePrice", priceParam);

            double price = 0;
            // ToInt falls back to -1 here, so a fee sort that is null, DBNull or cannot be
            // converted leaves the price at 0. That 0 is still saved below.
            if (CommonCSharp.Function.ToInt(feeSortID, -1, false) >= 0)
                price = ComputePriceValue(priceID, feeSortID);
            // AwayFromZero rounds halves outward. For example, 0.125 becomes 0.13 and -0.125
            // becomes -0.13, where the default banker's rounding would give 0.12.
            price = Math.Round(price, 2, MidpointRounding.AwayFromZero);

            // The rounded value is stored even when it is 0. A price whose fee sort was removed is
            // therefore reset and keeps no old value.
            string sql = "UPDATE dbo.ProjPrice SET Price=@Price WHERE PriceID=@PriceID";
            TheModule.ExecuteNonQuery(CommandType.Text, sql,
                new SqlParameter("@Price", price), new SqlParameter("@PriceID", priceID));
            return price;
        }

        /// <summary>
        /// 单价分析的同一算法：明细汇总 → 取费项目 → 单价计算公式
        /// </summary>
        private double ComputePriceValue(object priceID, object feeSortID)
        {
            // RationID is passed as null, so the price-level procedure runs over all rations of
            // the price. The detail table it returns is not used; only the output totals are.
            Hashtable outPars = new Hashtable();
            GetRationDetailPrice("GS_ProjRationDetail_SelectPriceDetail", priceID, null, ref outPars);

            double manualConst = ToDouble(outPars["ManualTotal"]);
            double materialConst = ToDouble(outPars["MaterialTotal"]);
            double machineConst = ToDouble(outPars["MachineTotal"]);
            double otherTotalConst = ToDouble(outPars["OtherTotal"]);
            double notFeeMaterialConst = ToDouble(outPars["NotFeeMaterial"]);
            double diffPrice = ToDouble(outPars["DiffPrice"]);
            double semiFee = ToDouble(outPars["SemiFee"]);
            double otherConstantFees = ToDouble(outPars["OtherConstantFees"]);
            double gysManual = ToDouble(outPars["GysMulitFeesManual"]);
            double gysMaterial = ToDouble(outPars["GysMulitFeesMaterial"]);
            double gysMachine = ToDouble(outPars["GysMulitFeesMachine"]);
            double gysOther = ToDouble(outPars["GysMulitFeesOther"]);
            double gysSemi = ToDouble(outPars["GysMulitFeesSemi"]);
            double gysPriceDiff = ToDouble(outPars["GysMulitFeesPriceDiff"]);

            // This is computed separately because the procedure's totals do not include it.
            // FetchFee only uses it for an item based on {甲供材料原价}.
            double masterGiveFee = GetMasterGiveFee(priceID);

            string[] feeNames = null;
            Hashtable fees = null, feeGys = null;
            string gysFeeName = "";
            // FetchFee replaces all four ref values. Items based on a cost total become doubles,
            // and formula items stay DataRows until calcluteFee evaluates them.
            FetchFee(feeSortID, diffPrice, manualConst, materialConst, machineConst, otherTotalConst, notFeeMaterialConst,
                semiFee, otherConstantFees, gysManual, gysMaterial, gysMachine, gysOther, gysSemi, gysPriceDiff,
                ref feeNames, ref fees, ref feeGys, ref gysFeeName, masterGiveFee);

            // The fee sort's price formula is read as a pseudo fee row named PriceFormulaName. Its
            // Fee is fixed at 100, so calcluteFee uses a rate of 100/100 = 1 and the referenced
            // items keep their full value.
            string sql = "select @Name AS Name, '' AS Unit, CalFormula AS CalBase,100 as Fee from ItemFetchFeeSort where FeeSortID=@FeeSortID";
            DataSet ds = TheModule.ExecuteDataset(CommandType.Text, sql, new SqlParameter[] { new SqlParameter("@Name", PriceFormulaName), new SqlParameter("@FeeSortID", feeSortID) });
            // A fee sort with no ItemFetchFeeSort row gives a price of 0.
            if (ds.Tables.Count <= 0 || ds.Tables[0].Rows.Count <= 0)
                return 0;
            DataRow formulaRow = ds.Tables[0].Rows[0];
            // The pseudo row goes into both tables, so the same formula can be evaluated over the
            // full amounts and over the expansion shares.
            fees[PriceFormulaName] = formulaRow;
            feeGys[PriceFormulaName] = formulaRow;
            // The estimate-expansion fee is the price formula evaluated over the expansion shares.
            fees[gysFeeName] = calcluteFee(PriceFormulaName, feeGys);
            // Each item of fees is evaluated at most once, because calcluteFee replaces each
            // DataRow it resolves with its double value.
            return calcluteFee(PriceFormulaName, fees);
        }

        /// <summary>
        /// 甲供材料原价：只在项目既有甲供材料又在取费中设了 {甲供材料原价} 时计算，按材料单价公式选用查询
        /// </summary>
        private double GetMasterGiveFee(object priceID)
        {
            // Each half of the UNION returns at most one row, and UNION drops duplicates. Two rows
            // therefore come back only when both halves find a row and the two codes differ.
            string sql = "select top 1 gljcode from dbo.PriceMaterial where mastergive2016=1 union select top 1 UserCode   from dbo.ItemFetchFee where CalBase='{甲供材料原价}'";
            DataTable dt = TheModule.ExecuteDataset(CommandType.Text, sql).Tables[0];
            // Without both a master-give material and a fee item based on {甲供材料原价}, the value is 0
            // and no report query runs.
            if (dt.Rows.Count != 2)
                return 0;

            // Which query runs depends on the item names in the material price formula. 原价 is
            // checked first, then 材料原价, and otherwise the stored procedure is used.
            DataTable dtFormula = TheModule.ExecuteDataset(CommandType.Text, "select ItemName from PriceMaterialCalFormula order by SmallOrder").Tables[0];
            DataSet ds;
            if (dtFormula.Select("ItemName ='原价'").Length >= 1)
                ds = TheModule.ExecuteDataset(CommandType.Text, string.Format(VbLibrary.Resource.Items["20160716_PR_Report_PricefeeDiff_YJ"], priceID));
            else if (dtFormula.Select("ItemName ='材料原价'").Length >= 1)
                ds = TheModule.ExecuteDataset(CommandType.Text, string.Format(VbLibrary.Resource.Items["20160716_PR_Report_PricefeeDiff_CLYJ"], priceID));
            else
            {
                SqlParameter param = new SqlParameter("@PriceId", SqlDbType.Int, 9, ParameterDirection.Input, false, ((byte)(0)), ((byte)(0)), "", DataRowVersion.Proposed, priceID);
                ds = TheModule.ExecuteDataset(CommandType.StoredProcedure, "PR_Report_PricefeeDiff", new SqlParameter[] { param });
            }
            // The value is the first cell of the second result table of whichever query ran.
            return CommonCSharp.Function.ToDouble(ds.Tables[1].Rows[0][0], 0.0D, false);
        }

        private static double ToDouble(object value)
        {
            // Used for the output parameters and grid cells in this class.
            return CommonCSharp.Function.ToDouble(value);
        }

        /// <summary>
        /// 取出单价(或某一定额)的人材机明细，并通过输出参数返回人工费、材料费、机械费等合计
        /// </summary>
        public DataTable GetRationDetailPrice(string sqlText, object PriceID, object RationID, ref Hashtable outPars)
        {
            // PriceID and RationID are typed as Int. The fourteen totals are nullable Decimal
            // outputs with scale 4, so each is read from par.Value once the procedure has run.
            SqlParameter par1 = new SqlParameter("@PriceId", SqlDbType.Int, 9, ParameterDirection.Input, false, 0, 0, "", DataRowVersion.Proposed, PriceID);
            SqlParameter par2 = new SqlParameter("@RationId", SqlDbType.Int, 9, ParameterDirection.Input, false, 0, 0, "", DataRowVersion.Proposed, RationID);
            SqlParameter par3 = new SqlParameter("@DiffPrice", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, "", DataRowVersion.Proposed, null);
            SqlParameter par4 = new SqlParameter("@ManualTotal", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, "", DataRowVersion.Proposed, null);
            SqlParameter par5 = new SqlParameter("@MaterialTotal", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, "", DataRowVersion.Proposed, null);
            SqlParameter par6 = new SqlParameter("@MachineTotal", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, "", DataRowVersion.Proposed, null);
            SqlParameter par7 = new SqlParameter("@OtherTotal", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, "", DataRowVersion.Proposed, null);
            SqlParameter par8 = new SqlParameter("@NotFeeMaterial", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, "", DataRowVersion.Proposed, null);
            SqlParameter par9 = new SqlParameter("@SemiFee", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, "", DataRowVersion.Proposed, null);
            SqlParameter par10 = new SqlParameter("@OtherConstantFees", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, "", DataRowVersion.Proposed, null);
            SqlParameter par11 = new SqlParameter("@GysMulitFeesManual", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, "", DataRowVersion.Proposed, null);
            SqlParameter par12 = new SqlParameter("@GysMulitFeesMaterial", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, "", DataRowVersion.Proposed, null);
            SqlParameter par13 = new SqlParameter("@GysMulitFeesMachine", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, "", DataRowVersion.Proposed, null);
            SqlParameter par14 = new SqlParameter("@GysMulitFeesOther", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, "", DataRowVersion.Proposed, null);
            SqlParameter par15 = new SqlParameter("@GysMulitFeesSemi", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, "", DataRowVersion.Proposed, null);
            SqlParameter par16 = new SqlParameter("@GysMulitFeesPriceDiff", SqlDbType.Decimal, 18, ParameterDirection.Output, true, 0, 4, "", DataRowVersion.Proposed, null);

            // The parameters are kept as separate variables so that their Values can still be read
            // after ExecuteDataset has run.
            SqlParameter[] parm;
            // Without a ration the @RationId parameter is left out, as the price-level procedure
            // takes no such parameter.
            if (RationID == null)
                parm = new SqlParameter[] { par1, par3, par4, par5, par6, par7, par8, par9, par10, par11, par12, par13, par14, par15, par16 };
            else
                parm = new SqlParameter[] { par1, par2, par3, par4, par5, par6, par7, par8, par9, par10, par11, par12, par13, par14, par15, par16 };

            DataSet dsData = TheModule.ExecuteDataset(CommandType.StoredProcedure, sqlText, parm);
            // A table supplied by the caller keeps any other keys it holds. The fourteen keys
            // below are overwritten.
            if (outPars == null)
                outPars = new Hashtable();
            // The keys match the parameter names without "@". ComputePriceValue reads them back
            // under these same names.
            outPars["DiffPrice"] = par3.Value;
            outPars["ManualTotal"] = par4.Value;
            outPars["MaterialTotal"] = par5.Value;
            outPars["MachineTotal"] = par6.Value;
            outPars["OtherTotal"] = par7.Value;
            outPars["NotFeeMaterial"] = par8.Value;
            outPars["SemiFee"] = par9.Value;
            outPars["OtherConstantFees"] = par10.Value;
            outPars["GysMulitFeesManual"] = par11.Value;
            outPars["GysMulitFeesMaterial"] = par12.Value;
            outPars["GysMulitFeesMachine"] = par13.Value;
            outPars["GysMulitFeesOther"] = par14.Value;
            outPars["GysMulitFeesSemi"] = par15.Value;
            outPars["GysMulitFeesPriceDiff"] = par16.Value;
            // A procedure that returns no result set gives an empty table instead of null.
            return dsData.Tables.Count > 0 ? dsData.Tables[0] : new DataTable();
        }

        /// <summary>
        /// 取出取费类别的取费项目：计算基础为 {人工费} 等基数的项目直接取对应合计，
        /// 其余项目保留取费行，由 calcluteFee 按公式计算。feeGys 中为估算扩大部分的对应值，
        /// GYSMulityFeeName 返回计算基础为 {估算扩大} 的项目名称。
        /// </summary>
        public void FetchFee(object FeeSortID, double DiffPrice, double manualConst, double materialConst, double machineConst,
            double OtherTotalConst, double NotFeeMaterialConst, double SemiFee, double OtherConstantFees,
            double GYSMulityFeeManual, double GYSMulityFeeMaterial, double GYSMulityFeeMachine, double GYSMulityFeeOther,
            double GysMulitFeesSemi, double GysMulitFeesPriceDiff,
            ref string[] feeNames, ref Hashtable fee, ref Hashtable feeGys, ref string GYSMulityFeeName, double MasterGivefee)
        {
            // Items are read in TreeCode order, so feeNames follows the tree order of the fee
            // items.
            string sql = "select Name,Unit,CalBase,Fee,TreeID,TreeCode,UserCode,IsShow from dbo.ItemFetchFee where FeeSortID=@FeeSortID order by TreeCode";
            SqlParameter[] feeSortParm = new SqlParameter[] { new SqlParameter("@FeeSortID", FeeSortID) };
            DataTable tmpTable = TheModule.ExecuteDataset(CommandType.Text, sql, feeSortParm).Tables[0];
            FetchFee(tmpTable, DiffPrice, manualConst, materialConst, machineConst, OtherTotalConst, NotFeeMaterialConst,
                SemiFee, OtherConstantFees, GYSMulityFeeManual, GYSMulityFeeMaterial, GYSMulityFeeMachine, GYSMulityFeeOther,
                GysMulitFeesSemi, GysMulitFeesPriceDiff, ref feeNames, ref fee, ref feeGys, ref GYSMulityFeeName, MasterGivefee);
        }

        /// <summary>
        /// The rule of FetchFee over fee rows already read (Name, CalBase, Fee columns).
        /// </summary>
        public static void FetchFee(DataTable feeRows, double DiffPrice, double manualConst, double materialConst, double machineConst,
            double OtherTotalConst, double NotFeeMaterialConst, double SemiFee, double OtherConstantFees,
            double GYSMulityFeeManual, double GYSMulityFeeMaterial, double GYSMulityFeeMachine, double GYSMulityFeeOther,
            double GysMulitFeesSemi, double GysMulitFeesPriceDiff,
            ref string[] feeNames, ref Hashtable fee, ref Hashtable feeGys, ref string GYSMulityFeeName, double MasterGivefee)
        {
            // New arrays and tables are created on every call, so nothing from an earlier
            // calculation is carried over.
            feeNames = new string[feeRows.Rows.Count];
            fee = new Hashtable();
            feeGys = new Hashtable();
            for (int i = 0; i < feeRows.Rows.Count; i++)
            {
                // Only CalBase is trimmed before the exact comparisons below. The item name is
                // used as stored, and it is the key that formulas reference.
                string calBase = feeRows.Rows[i]["CalBase"].ToString().Trim();
                string name = feeRows.Rows[i]["Name"].ToString();
                // If two rows share a name, feeNames lists both but the hashtables keep only the
                // later row's value.
                feeNames[i] = name;
                // Each base matched here gives a final double. fee receives the full total and
                // feeGys receives the matching expansion share, for example {人工费} gives
                // manualConst and GYSMulityFeeManual.
                if (calBase.Equals("{人工费}"))
                {
                    fee[name] = manualConst;
                    feeGys[name] = GYSMulityFeeManual;
                }
                else if (calBase.Equals("{材料费}"))
                {
                    fee[name] = materialConst;
                    feeGys[name] = GYSMulityFeeMaterial;
                }
                else if (calBase.Equals("{机械使用费}"))
                {
                    fee[name] = machineConst;
                    feeGys[name] = GYSMulityFeeMachine;
                }
                else if (calBase.Equals("{价差}"))
                {
                    fee[name] = DiffPrice;
                    feeGys[name] = GysMulitFeesPriceDiff;
                }
                else if (calBase.Equals("{其它费用}"))
                {
                    fee[name] = OtherTotalConst;
                    feeGys[name] = GYSMulityFeeOther;
                }
                else if (calBase.Equals("{未计价装置性材料费}"))
                {
                    fee[name] = NotFeeMaterialConst;
                    // This base has no expansion share passed in, so its share is 0.
                    feeGys[name] = 0d;
                }
                else if (calBase.Equals("{中间单价}"))
                {
                    fee[name] = SemiFee;
                    feeGys[name] = GysMulitFeesSemi;
                }
                else if (calBase.Equals("{其他常数费用}"))
                {
                    fee[name] = OtherConstantFees;
                    // There is no expansion share for constant fees either, so the share is 0.
                    feeGys[name] = 0d;
                }
                else if (calBase.Equals("{估算扩大}"))
                {
                    // Starts as the sum of the expansion shares; the callers overwrite it with the
                    // price formula evaluated over feeGys.
                    fee[name] = GYSMulityFeeManual + GYSMulityFeeMaterial + GYSMulityFeeMachine
                        + GYSMulityFeeOther + GysMulitFeesSemi + GysMulitFeesPriceDiff;
                    // The item's own share is 0, so the price formula evaluated over feeGys does
                    // not count this item twice.
                    feeGys[name] = 0d;
                    // When several items use {估算扩大}, the last one in TreeCode order is the one the
                    // callers overwrite.
                    GYSMulityFeeName = name;
                }
                else if (calBase.Equals("{甲供材料原价}"))
                {
                    // MasterGivefee is 0 unless GetMasterGiveFee found both a master-give material
                    // and this base.
                    fee[name] = MasterGivefee;
                    feeGys[name] = 0d;
                }
                else
                {
                    // Formula rows are evaluated by calcluteFee on first use.
                    fee[name] = feeRows.Rows[i];
                    feeGys[name] = feeRows.Rows[i];
                }
            }
        }

        /// <summary>
        /// 计算一个取费项目：公式中的每一项为被引用项目的值乘以本项目的费率(%)，
        /// 结果缓存回 fee；公式或引用有误时为0。
        /// </summary>
        public double calcluteFee(string feeName, Hashtable fee)
        {
            try
            {
                // Items already resolved, whether base totals or cached formula results, are
                // returned as they are.
                if (fee[feeName] is double)
                    return (double)fee[feeName];
                // A name missing from the table gives null here and throws the formula error
                // below. A value that is neither a double nor a DataRow fails the cast. Both cases
                // end in the catch and give 0.
                DataRow dr = (DataRow)fee[feeName];
                if (dr == null)
                    throw new Exception("取费 公式 错误");
                if (dr["CalBase"] == null)
                    throw new Exception("取费 基础 错误");
                string feeExpr = dr["CalBase"].ToString();
                if (feeExpr.Trim().Length <= 0)
                    throw new Exception("取费 基础 错误");

                // Each term returned by SetFormula is looked up as a fee name, and GetResult
                // receives one value per term in the same order.
                FormulaParser fm = new FormulaParser();
                string[] terms = fm.SetFormula(feeExpr);
                if (terms == null)
                    throw new Exception("取费 公式 错误 ");

                // Fee is a percentage: a referenced fee of 2000 and a Fee of 15 give 300.
                double rate = double.Parse(dr["fee"].ToString()) / 100;
                double[] values = new double[terms.Length];
                for (int idx = 0; idx < terms.Length; idx++)
                    values[idx] = calcluteFee(terms[idx], fee) * rate;
                // Caching replaces the DataRow with its result, so later references reuse the
                // value without parsing the formula again.
                fee[feeName] = Convert.ToDouble(fm.GetResult(values));
                return (double)fee[feeName];
            }
            catch (Exception)
            {
                // Only the item whose own evaluation failed becomes 0, and nothing is cached for
                // it. A referenced item that fails adds 0 through its own call, and the outer
                // formula is still evaluated.
                return 0;
            }
        }
        #endregion

        #region 明细表格事件

        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            // No reload is done while the detail grid is refreshing.
            if (TheGrid.isFresh)
                return;
            if (grid == null)
                return;
            // A parent selection on a header row or past the end does not reload the lines.
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
                return;
            try
            {
                // The detail lines are reloaded for the RationID of the newly selected ration row.
                TheGrid.UpdateData(true, grid[grid.Row, grid.ColFixed + PrjPriceRationCols.RationID], null);
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            try
            {
                // The GljSort column stores a type number, and the DataMap shows its type name
                // instead.
                grid.Cols[grid.ColFixed + PrjRationFetailCols.GljSort].DataMap = FetchFeeType.GljTypeMaskDic;
                grid.Cols[grid.ColFixed + PrjRationFetailCols.GljSort].TextAlign = TextAlignEnum.LeftCenter;
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        /// <summary>
        /// The formula, calculated amount, fee rate, choice within a team and memo can be edited;
        /// codes, names and prices come from the resource tables.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            // Header rows are left alone here. Only data cells outside the five editable columns
            // are cancelled.
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                return;
            // The column is made relative to the first data column so it can be compared with
            // PrjRationFetailCols.
            int col = e.Col - grid.ColFixed;
            if (col != PrjRationFetailCols.ChangeFormula && col != PrjRationFetailCols.NewAmount
                && col != PrjRationFetailCols.FeeRate && col != PrjRationFetailCols.CalState
                && col != PrjRationFetailCols.Memo)
                e.Cancel = true;
        }

        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                // The base class draws first. Only the displayed text of the formula column is
                // then overridden; the stored value is unchanged.
                base.OnDrawOwnerCell(grid, e);
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;
                if (e.Col == grid.ColFixed + PrjRationFetailCols.ChangeFormula)
                {
                    object o = grid[e.Row, e.Col];
                    string s = o == null ? "" : o.ToString().Trim();
                    // A neutral formula is drawn as an empty cell.
                    if (s.Equals("*1") || s.Equals("1"))
                        e.Text = "";
                }
            }
            catch (Exception)
            {
            }
        }

        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            try
            {
                // The formula and the calculated amount are kept in step in both directions, and
                // each derived cell is written with the saving indexer.
                int colChange = grid.ColFixed + PrjRationFetailCols.ChangeFormula;
                int colNew = grid.ColFixed + PrjRationFetailCols.NewAmount;
                double oldAmount = ToDouble(grid[e.Row, grid.ColFixed + PrjRationFetailCols.OldAmount]);
                if (e.Col == colChange)
                {
                    object o = grid[e.Row, colChange];
                    // A formula edit sets the amount. With a quota amount of 3, the formula
                    // "*1.2+0.4" gives 4 and "2" gives 6.
                    grid[e.Row, colNew, true] = NewAmountOf(oldAmount, o == null ? "" : o.ToString());
                }
                else if (e.Col == colNew)
                {
                    double newAmount = ToDouble(grid[e.Row, colNew]);
                    // An amount edit sets the formula. With a quota amount of 3, an amount of 1
                    // gives "*0.3333". With a quota amount of 0, an amount of 5 gives "+5".
                    grid[e.Row, colChange, true] = FormulaFor(oldAmount, newAmount);
                }
                // The price is recomputed after any edit, including edits to the fee rate, the
                // choice flag and the memo.
                RefreshCurrentPrice();
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            // Deleting lines changes the stored totals, so the current price is recomputed.
            RefreshCurrentPrice();
        }

        public override void OnAfterInsertRowsForCompute(BaseGrid grid)
        {
            base.OnAfterInsertRowsForCompute(grid);
            RefreshCurrentPrice();
        }

        public override void OnAfterBatchInserted(BaseGrid grid, DataRowCollection custRows)
        {
            base.OnAfterBatchInserted(grid, custRows);
            // The detail grid is reloaded from the database for the selected ration before the
            // price is recomputed. The grid then shows the lines as they were saved.
            ReloadDetail();
            RefreshCurrentPrice();
        }

        /// <summary>
        /// Resources picked in the insert dialog are added to the selected ration.
        /// </summary>
        public override DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd, ref string GljCode)
        {
            // Picked resources are added in one batch, which ends in OnAfterBatchInserted.
            batchAdd = true;
            BaseGrid rationGrid = grid.ParentGrid;
            // If no valid ration is selected, null is returned and nothing is added.
            if (rationGrid == null || !rationGrid.IsSelectionValid())
                return null;
            // The selected ration's ID goes out through GljCode and into the dialog's selection
            // settings, where selfTableGlJcode names the RationID column.
            GljCode = Convert.ToString(rationGrid[rationGrid.Row, rationGrid.ColFixed + PrjPriceRationCols.RationID]);

            DlgInsertDetail dlg = DlgInsertDetail.TheDialog;
            dlg.PageVisible = ShowPageFlag.Manual | ShowPageFlag.Meterial | ShowPageFlag.Machine | ShowPageFlag.Assort | ShowPageFlag.Semi;
            dlg.Name = "添加人材机";
            dlg.IsReplace = false;
            dlg.unitCode = "";
            dlg._isMachine = false;
            StructForSelect sfs = new StructForSelect();
            sfs.gljCode = GljCode;
            sfs.selfTableGlJcode = "RationID";
            sfs.ISZero = 0;
            sfs.ISLike = 1;
            sfs.TableName = "ProjRationDetail";
            sfs.SelectType = 1;
            sfs.TableColGlj = "gljCode";
            sfs.SelWhere = null;
            dlg.SelectFlag = sfs;
            dlg.TheModule = TheModule;
            dlg.ShowDialog();
            // Only a confirmed dialog returns rows. Cancelling returns null.
            if (dlg.DialogResult == DialogResult.OK)
                return dlg.TheSelectedTable;
            return null;
        }

        public override void MapCustRow2C1Row(ref Row gridRow, int colFixed, DataRow _row)
        {
            try
            {
                BaseGrid rationGrid = TheGrid.ParentGrid;
                // New lines belong to the ration selected in the parent grid.
                gridRow[colFixed + PrjRationFetailCols.RationID] = rationGrid[rationGrid.Row, rationGrid.ColFixed + PrjPriceRationCols.RationID];
                // SmallOrder is the data-row count plus one. With 1 fixed row and 4 rows in total,
                // it is 4.
                gridRow[colFixed + PrjRationFetailCols.SmallOrder] = TheGrid.Rows.Count - TheGrid.Rows.Fixed + 1;
                gridRow[colFixed + PrjRationFetailCols.GljCode] = _row["代号"];
                gridRow[colFixed + PrjRationFetailCols.Name] = _row["名称"];
                gridRow[colFixed + PrjRationFetailCols.Unit] = _row["单位"];
                gridRow[colFixed + PrjRationFetailCols.Price] = _row["预算单价"];
                gridRow[colFixed + PrjRationFetailCols.LimitPrice] = _row["基价"];
                // OldAmount and NewAmount both start from the picked quantity, and the formula
                // starts empty. This agrees with NewAmountOf, where an empty formula returns the
                // quota amount.
                gridRow[colFixed + PrjRationFetailCols.OldAmount] = _row["数量"];
                gridRow[colFixed + PrjRationFetailCols.ChangeFormula] = "";
                gridRow[colFixed + PrjRationFetailCols.NewAmount] = _row["数量"];
                gridRow[colFixed + PrjRationFetailCols.FeeRate] = 0;
                // New lines start selected, with a fee rate of 0 and an empty team and memo.
                gridRow[colFixed + PrjRationFetailCols.CalState] = true;
                gridRow[colFixed + PrjRationFetailCols.Memo] = "";
                gridRow[colFixed + PrjRationFetailCols.GljSort] = _row["GljType"];
                gridRow[colFixed + PrjRationFetailCols.Team] = "";
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        /// <summary>
        /// The coefficient command (kept in UserData4 of the detail grid) needs a selected ration.
        /// </summary>
        public override void UpdateCommandsStatus()
        {
            base.UpdateCommandsStatus();
            // The coefficient command is kept on the grid's UserData4. It is only enabled while
            // the parent ration grid has a valid selection.
            C1Command xs = TheGrid.UserData4 as C1Command;
            if (xs != null)
                xs.Enabled = TheGrid.ParentGrid != null && TheGrid.ParentGrid.IsSelectionValid();
        }

        /// <summary>
        /// 查看：跳转到人材机所在的基础单价页面，机械到机械单价，其余同机械组成
        /// </summary>
        public override void OnAfterGotoDetailClicked()
        {
            base.OnAfterGotoDetailClicked();
            if (!TheGrid.IsSelectionValid())
                return;
            string code = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjRationFetailCols.GljCode].ToString().Trim();
            // The base price page is selected first, so the jump that follows happens on that
            // page.
            TheItemForm.tabControl.SelectedIndex = 1;
            // A GljSort that cannot be converted gives -1, so such lines go to GotoDetail like
            // every non-machine line.
            if (CommonCSharp.Function.ToInt(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjRationFetailCols.GljSort], -1, false) == GljType.Machine)
                TheModule.m_PrjMachineDetail.GotoMachine(code);
            else
                TheModule.m_PrjMachineDetail.GotoDetail(FeeKindDefine.TwoFee, code);
        }

        #endregion

        #region 计算数量与调整公式

        /// <summary>
        /// 定额数量按调整公式计算：以运算符开头的公式接在定额数量之后，其他按乘数处理，空公式为定额数量本身。
        /// 例如 3 与 "*1.2+0.4" 为 4，3 与 "2" 为 6。
        /// </summary>
        internal static double NewAmountOf(double oldAmount, string formula)
        {
            // Null and blank formulas both return the quota amount unchanged.
            string f = formula == null ? "" : formula.Trim();
            if (f.Length == 0)
                return oldAmount;
            string expr;
            // A leading operator is appended as written. Quota 3 with "/2" gives 1.5, and quota 3
            // with "-1" gives 2, not -3.
            if (f.StartsWith("/") || f.StartsWith("*") || f.StartsWith("+") || f.StartsWith("-"))
                expr = oldAmount.ToString() + f;
            else
                expr = oldAmount.ToString() + "*" + f;
            // The amount is rounded to 4 decimals, matching the precision FormulaFor uses for its
            // ratio.
            return Math.Round(CalcluteNormalExpress.Calclute(expr), 4);
        }

        /// <summary>
        /// 由计算数量反推调整公式：定额数量3、计算数量1 → "*0.3333"；定额数量0、计算数量5 → "+5"
        /// </summary>
        internal static string FormulaFor(double oldAmount, double newAmount)
        {
            // The exact-zero check avoids dividing by zero. A quota amount of 0 can only be
            // adjusted by adding.
            if (0.0 != oldAmount)
                return "*" + Math.Round(newAmount / oldAmount, 4).ToString();
            return "+" + newAmount.ToString();
        }

        /// <summary>
        /// 刷新计算公式：定额调整方案只改写了明细的调整公式，这里按公式重算当前单价下各定额明细的计算数量并重算单价。
        /// </summary>
        public void updateformular()
        {
            try
            {
                // Only the price selected in the price grid is processed.
                BaseGrid priceGrid = ThePrice == null ? null : ThePrice.TheGrid;
                if (priceGrid == null || !priceGrid.IsSelectionValid())
                    return;
                object priceID = priceGrid[priceGrid.Row, priceGrid.ColFixed + PrjPriceCols.PriceID];

                // A PriceID that cannot be converted becomes -999. The rations are selected for
                // that ID and the current user name.
                SqlParameter[] rationParams = ParameterDefine.get_SELECT_PriceRation(new object[] { CommonCSharp.Function.ToInt(priceID, -999, false), UserName });
                DataTable rations = TheModule.ExecuteDataset(CommandType.StoredProcedure, "GS_ProjRation_Select", rationParams).Tables[0];
                foreach (DataRow ration in rations.Rows)
                {
                    DataTable details = TheModule.ExecuteDataset(CommandType.StoredProcedure, "GS_ProjRationDetail_SelectAllWRationIDLogic",
                        ParameterDefine.get_SELECT_PriceRationDetail(ration[PrjPriceRationCols.RationID])).Tables[0];
                    foreach (DataRow detail in details.Rows)
                    {
                        string formula = Convert.ToString(detail[PrjRationFetailCols.ChangeFormula]);
                        // Lines with no formula keep the amount they have.
                        if (formula.Trim().Length == 0)
                            continue;
                        double newAmount = NewAmountOf(ToDouble(detail[PrjRationFetailCols.OldAmount]), formula);
                        // A tolerance of 0.00001 skips lines whose amount already matches, so
                        // unchanged lines are not saved again.
                        if (Math.Abs(newAmount - ToDouble(detail[PrjRationFetailCols.NewAmount])) < 0.00001)
                            continue;
                        detail[PrjRationFetailCols.NewAmount] = newAmount;
                        // Each changed line is saved straight away with the same procedure the
                        // grid uses for updates.
                        TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "GS_ProjRationDetail_Update",
                            ParameterDefine.get_UPDATE_PriceRationDetail(detail));
                    }
                }
                // The price is recomputed from the saved lines first, and the detail grid is
                // reloaded after that so it shows the new amounts.
                CalcluteEngineePrice(priceGrid.Row);
                ReloadDetail();
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        private void RefreshCurrentPrice()
        {
            // The price grid's current row is used. CalcluteEngineePrice ignores the row if it is
            // out of range.
            if (ThePrice != null && ThePrice.TheGrid != null)
                CalcluteEngineePrice(ThePrice.TheGrid.Row);
        }

        private void ReloadDetail()
        {
            BaseGrid rationGrid = TheGrid == null ? null : TheGrid.ParentGrid;
            if (rationGrid == null || !rationGrid.IsSelectionValid())
                return;
            // The current line is remembered and restored after the reload, but only if that row
            // still exists.
            int row = TheGrid.Row;
            TheGrid.UpdateData(true, rationGrid[rationGrid.Row, rationGrid.ColFixed + PrjPriceRationCols.RationID], null);
            if (row >= TheGrid.Rows.Fixed && row < TheGrid.Rows.Count)
                TheGrid.Row = row;
        }

        #endregion

        #region 命令：系数、替换、未计价装材

        /// <summary>
        /// 系数：设置所选定额的人工、材料、机械系数(未勾选的系数为1)，并重算单价
        /// </summary>
        public void xs_Click(object sender, ClickEventArgs e)
        {
            try
            {
                BaseGrid rationGrid = TheGrid.ParentGrid;
                if (rationGrid == null || !rationGrid.IsSelectionValid())
                    return;
                int colFixed = rationGrid.ColFixed;
                int row = rationGrid.Row;
                // The focused ration's coefficients set the dialog's starting state, even when
                // more rows are selected.
                string manual = Convert.ToString(rationGrid[row, colFixed + PrjPriceRationCols.ManualNum]);
                string material = Convert.ToString(rationGrid[row, colFixed + PrjPriceRationCols.MaterialNum]);
                string machine = Convert.ToString(rationGrid[row, colFixed + PrjPriceRationCols.MachineNum]);

                ZalbeRex.Dialog.EngineePrice.RationXsSetup dlg = new ZalbeRex.Dialog.EngineePrice.RationXsSetup(CoefficientState(manual, material, machine));
                if (dlg.ShowDialog() != DialogResult.OK)
                    return;

                // An unchecked coefficient is reset to 1. A checked value that cannot be parsed
                // also becomes 1.
                object manualNum = dlg.checkManual.Checked ? (object)ParseCoefficient(dlg.ManualNum) : 1;
                object materialNum = dlg.checkMeterial.Checked ? (object)ParseCoefficient(dlg.MaterialNum) : 1;
                object machineNum = dlg.checkMachine.Checked ? (object)ParseCoefficient(dlg.MachineNum) : 1;

                // Every selected ration takes the coefficients; each cell write saves its row.
                int top = rationGrid.Selection.TopRow;
                // The rows from the top to the bottom of the selection are written, for example
                // rows 2 to 4 when three rations are selected.
                int bottom = rationGrid.Selection.BottomRow;
                // A selection starting in the header rows falls back to the current row.
                if (top < rationGrid.Rows.Fixed) top = row;
                // A bottom row above the top row is treated as a single-row selection.
                if (bottom < top) bottom = top;
                for (int i = top; i <= bottom && i < rationGrid.Rows.Count; i++)
                {
                    rationGrid[i, colFixed + PrjPriceRationCols.ManualNum, true] = manualNum;
                    rationGrid[i, colFixed + PrjPriceRationCols.MaterialNum, true] = materialNum;
                    rationGrid[i, colFixed + PrjPriceRationCols.MachineNum, true] = machineNum;
                }
                // The coefficients are saved row by row above, so the price is recomputed only
                // once at the end.
                RefreshCurrentPrice();
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        /// <summary>
        /// 系数对话框的状态串：B[人材机是否勾选]B A[人工]A C[材料]C J[机械]J，系数不为1的勾选。
        /// 例如 1.2、1、1 → "B[100]BA[1.2]AC[1]CJ[1]J"
        /// </summary>
        public static string CoefficientState(string manual, string material, string machine)
        {
            // Each value is normalised first, and any value not equal to 1 is checked. The inputs
            // "abc", "0.8" and "" give "B[010]BA[1]AC[0.8]CJ[1]J".
            string m = CoefficientText(manual), c = CoefficientText(material), j = CoefficientText(machine);
            return "B[" + (IsOne(m) ? "0" : "1") + (IsOne(c) ? "0" : "1") + (IsOne(j) ? "0" : "1") + "]B"
                + "A[" + m + "]A" + "C[" + c + "]C" + "J[" + j + "]J";
        }

        private static string CoefficientText(string value)
        {
            // Null and unparsable text become "1". Other values are rewritten through double, so
            // "1.20" becomes "1.2".
            double d;
            if (value == null || !double.TryParse(value.Trim(), out d))
                return "1";
            return d.ToString();
        }

        private static bool IsOne(string value)
        {
            double d;
            // Values within 0.0000001 of 1 count as one. Text that cannot be parsed does not.
            return double.TryParse(value, out d) && Math.Abs(d - 1) < 0.0000001;
        }

        private static double ParseCoefficient(string text)
        {
            // The dialog text is trimmed, and anything that cannot be parsed becomes a neutral
            // coefficient of 1.
            double d;
            if (text == null || !double.TryParse(text.Trim(), out d))
                return 1;
            return d;
        }

        /// <summary>
        /// 替换：把当前人材机换成对话框中选中的一项(数量与公式不变)，可只替换当前定额，也可替换所有单价中的该人材机
        /// </summary>
        public void COMM_REPLACE_Click(object sender, ClickEventArgs e)
        {
            if (TheGrid == null || !TheGrid.IsSelectionValid())
                return;
            try
            {
                int colFixed = TheGrid.ColFixed;
                int row = TheGrid.Row;
                // The old code is kept because the replace-everywhere branch matches stored lines
                // by it.
                object oldCode = TheGrid[row, colFixed + PrjRationFetailCols.GljCode];

                DlgInsertDetail dlg = DlgInsertDetail.TheDialog;
                dlg.Name = "替换人材机";
                dlg.PageVisible = ShowPageFlag.Manual | ShowPageFlag.Meterial | ShowPageFlag.Machine | ShowPageFlag.Semi;
                StructForSelect sfs = new StructForSelect();
                sfs.gljCode = oldCode;
                sfs.selfTableGlJcode = "RationID";
                sfs.ISLike = 0;
                sfs.ISZero = 1;
                sfs.SelectType = 1;
                sfs.SelWhere = null;
                sfs.TableColGlj = "gljCode";
                sfs.TableName = "ProjRationDetail";
                dlg.SelectFlag = sfs;
                dlg.TheModule = TheModule;
                dlg.IsReplace = true;
                // The current line's unit is passed to the dialog.
                dlg.unitCode = Convert.ToString(TheGrid[row, colFixed + PrjRationFetailCols.Unit]);
                dlg._isMachine = false;
                dlg.ShowDialog();
                // A cancelled dialog or an empty selection leaves everything unchanged.
                if (dlg.DialogResult != DialogResult.OK || dlg.TheSelectedTable.Rows.Count <= 0)
                    return;
                DataRow newItem = dlg.TheSelectedTable.Rows[0];

                // No is the default button, so pressing Enter replaces only the current line.
                if (DialogResult.No == MessageBox.Show("是否将所有单价中用到的该人材机替换,点击[是]替换全部,[否]替换当前", "提示",
                    MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2))
                {
                    // Only this line: the cells are changed and the row saved by its GljID.
                    TheGrid[row, colFixed + PrjRationFetailCols.Name] = newItem["名称"];
                    // Name, unit, prices and type are plain writes. The code is written last with
                    // the saving indexer, so one save carries all the new values.
                    TheGrid[row, colFixed + PrjRationFetailCols.Unit] = newItem["单位"];
                    TheGrid[row, colFixed + PrjRationFetailCols.Price] = newItem["预算单价"];
                    TheGrid[row, colFixed + PrjRationFetailCols.LimitPrice] = newItem["基价"];
                    TheGrid[row, colFixed + PrjRationFetailCols.GljSort] = newItem["GljType"];
                    TheGrid[row, colFixed + PrjRationFetailCols.GljCode, true] = newItem["代号"];
                    RefreshCurrentPrice();
                }
                else
                {
                    // Quantities, formulas, fee rates and memos stay as they are on every matching
                    // line. Only the code, unit, prices and type change.
                    SqlParameter[] replaceParams = {
                        new SqlParameter("@NewCode", newItem["代号"]),
                        new SqlParameter("@Unit", newItem["单位"]),
                        new SqlParameter("@Price", newItem["预算单价"]),
                        new SqlParameter("@LimitPrice", newItem["基价"]),
                        new SqlParameter("@GljSort", newItem["GljType"]),
                        new SqlParameter("@OldCode", oldCode) };
                    // The match is on GljCode alone, so lines are updated in every ration of every
                    // price.
                    string sql = "UPDATE dbo.ProjRationDetail SET GljCode=@NewCode, Unit=@Unit, Price=@Price, LimitPrice=@LimitPrice, GljSort=@GljSort WHERE GljCode=@OldCode";
                    TheModule.ExecuteNonQuery(CommandType.Text, sql, replaceParams);

                    // Every price using the new resource is recomputed.
                    string sqlPrices = "SELECT PriceID, FeeSortID FROM dbo.ProjPrice WHERE PriceID IN (SELECT PriceID FROM dbo.ProjPriceAndRation WHERE RationID IN (SELECT RationID FROM dbo.ProjRationDetail WHERE GljCode=@NewCode))";
                    // ComputePrice also refreshes each price's line prices before recomputing it.
                    DataTable prices = TheModule.ExecuteDataset(CommandType.Text, sqlPrices, new SqlParameter("@NewCode", newItem["代号"])).Tables[0];
                    foreach (DataRow p in prices.Rows)
                        ComputePrice(p["PriceID"], p["FeeSortID"]);
                    // The price grid is reloaded so it shows the new prices, and its row is put
                    // back afterwards.
                    int priceRow = ThePrice.TheGrid.Row;
                    ThePrice.TheGrid.UpdateData(true, null, null);
                    ThePrice.TheGrid.Row = priceRow;
                }
                // The detail grid is reloaded in both branches, so it shows the stored lines.
                ReloadDetail();
            }
            catch (Exception ex)
            {
                // Errors are handled against the detail grid.
                ExceptionFinction.HandleBaseGridExption(TheGrid, ex);
            }
        }

        /// <summary>
        /// 未计价装材：编辑所选定额的未计价装置性材料(树形表)，关闭后重算单价
        /// </summary>
        public void NoFeeMaterial_Click(object sender, ClickEventArgs e)
        {
            try
            {
                BaseGrid rationGrid = TheGrid.ParentGrid;
                if (rationGrid == null || !rationGrid.IsSelectionValid())
                    return;
                // The dialog edits the selected ration's material lines, keyed by this ID.
                object rationID = rationGrid[rationGrid.Row, rationGrid.ColFixed + PrjPriceRationCols.RationID];
                // The dialog is modal and is disposed when it closes.
                using (NoFeeMaterialDialog dlg = new NoFeeMaterialDialog(TheModule, rationID))
                    dlg.ShowDialog();
                // The price is recomputed however the dialog was closed, so any edits made in it
                // are counted.
                RefreshCurrentPrice();
                ReloadDetail();
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        /// <summary>
        /// 未计价装置性材料编辑窗口：PrjNoFeeMaterial 的树形表，表格的 UserData 为定额ID
        /// </summary>
        private class NoFeeMaterialDialog : BaseForm
        {
            /// <summary>
            /// The tree grid that shows and edits the material lines.
            /// </summary>
            private BaseTree m_Tree;

            public NoFeeMaterialDialog(PrjModule module, object rationID)
            {
                Text = "未计价装置性材料";
                Width = 720;
                Height = 420;
                StartPosition = FormStartPosition.CenterParent;
                ShowInTaskbar = false;
                MinimizeBox = false;

                Panel pnlTool = new Panel();
                pnlTool.Dock = DockStyle.Top;
                pnlTool.Height = 28;
                Button btnClose = new Button();
                btnClose.Text = "关闭";
                btnClose.Dock = DockStyle.Bottom;
                // The close button returns OK and is also the CancelButton, so Esc closes the
                // dialog the same way.
                btnClose.DialogResult = DialogResult.OK;

                m_Tree = new BaseTree();
                m_Tree.Dock = DockStyle.Fill;
                // The Fill control is added first. WinForms docks later-added controls first, so
                // the tree takes the space left by the top panel and the bottom button.
                Controls.Add(m_Tree);
                Controls.Add(pnlTool);
                Controls.Add(btnClose);
                CancelButton = btnClose;

                ZalbeRex.Dialog.DlgNoFeeMaterial.PrjNoFeeMaterial access = new ZalbeRex.Dialog.DlgNoFeeMaterial.PrjNoFeeMaterial();
                access.TheModule = module;
                // The item form's tree settings are used when there is one; otherwise null is
                // passed.
                m_Tree.InitialBaseTree(module.TheItemForm == null ? null : module.TheItemForm.m_PrjTreeSetting, access);
                m_Tree.GridName = "dlg_NoFeeMaterial";
                // The ration ID is stored on the tree's UserData.
                m_Tree.UserData = rationID;
                // The toolbar is built only when the module has an item form, because it needs
                // that form's command holder. It also serves as the tree's context menu.
                if (module.TheItemForm != null)
                {
                    m_Tree.UIElement = new UI.UIElement(module.TheItemForm.c1CmdHolderItem);
                    C1ToolBar toolBar = m_Tree.UIElement.CustmerToolBar("添加|删除|同级插入|下级插入|升级|降级");
                    toolBar.Dock = DockStyle.Fill;
                    pnlTool.Controls.Add(toolBar);
                    m_Tree.GridContextMenu = toolBar;
                }
                // The rows are loaded once, when the dialog is built.
                m_Tree.UpdateData(true, null, null);
            }
        }
        #endregion
    }
}
