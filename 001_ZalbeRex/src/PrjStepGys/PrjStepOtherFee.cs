/*
 * Specializes BasePrjStepGys for the list identified by EngineeListType.OtherFee, whose rows can
 * take their base from totals of the other lists. GetCurrentFoundationSbFee adds up fees held by
 * five sibling step objects on TheModule. OnCellButtonClick feeds those totals into the base's
 * design-fee helpers and a dlgMesureAndDesign dialog, then writes the accepted figure into the
 * current row. The calc-base and memo dropdowns are chosen from RationSortID, is2014 and the
 * dialog type, both when the grid is shown and on each calc-base click. Rows whose memo holds
 * {勘察设计费计算} get a yellow prompt and a button instead of a list.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

using System.Text.RegularExpressions;
using System.Xml.Serialization;
using ZalbeRex.Static;

namespace ZalbeRex.PrjStepGys
{
    /// <summary>
    /// 其他费用
    /// </summary>
    public class PrjStepOtherFee : ZalbeRex.PrjStepGys.BasePrjStepGys
    {

        // PriceID是数据库字段，造成大题循序错误，先改成PriceCode
        private string _GridCaption = "SortID|TreeID|TreeCode|编号|名称|selfnumber|单位|计算式|数量|colFixturePrice|PriceID|单价|colFixtureTotal|合计({0}元)|EngineeType|备注|IsMainFixture|PriceCode|IsSum|DriveFeeID";
        /// <summary>
        /// Each pipe-separated entry is one dropdown choice for the calc-base column.
        /// </summary>
        private string calBaseStr = "|||{投资合计}|{建安工作量}|{设备费}|{建设征地和移民安置}|{农村移民补偿}|{建安工作量}+{设备费}|{勘察设计费}| ";
        private string calBaseStr2013 = "|||{投资合计}|{建安工作量}|{设备费}|{建设征地和移民安置}|{农村移民补偿}|{建安工作量}+{设备费}|{勘察设计费}|";
        /// <summary>
        /// 2014水利计算标准
        /// </summary>
        private string calBaseStrSL2014 = "|||{投资合计}|{建安工作量}|{设备费}|{建设征地和移民安置}|{农村移民补偿}|{建安工作量}+{设备费}|{勘察设计费计算}";
        private string calBaseStrFDC = "|||{建安工作量}+{设备费}|{建安工作量}|{设备费}|{安装费}|{勘察设计费计算}";
        private string calBaseStrGF = "|||{建安工作量}+{设备费}|{建安工作量}|{设备费}|{安装费}|{勘察设计费计算}";


        public PrjStepOtherFee()
        {
        }
        public override string GridCaption
        {
            get
            {
                // The decimal CalcluteUnit is compared to 1 within 0.00001; a match fills {0} with
                // no unit word, and anything else fills it with 万.
                if (System.Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - 1) < 0.00001m)
                    return string.Format(_GridCaption, "");
                else
                    return string.Format(_GridCaption, "万");
            }
            set
            {
                // The value is stored through the base, but the getter above builds its text
                // without reading it.
                base.GridCaption = value;
            }
        }

        #region IStepItem 成员

        public override void OnBeforeInsertFromUI(System.Data.DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow,
            int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            base.OnBeforeInsertFromUI(dRow, _gridRow, colFixed, parentGridRow, parentColFixed, UserData);
            dRow[PrjStepGysCols.colSortID] = ZalbeRex.Static.EngineeListType.OtherFee;
        }

        public override int SortID
        {
            get { return ZalbeRex.Static.EngineeListType.OtherFee; }
        }

        /// <summary>
        /// The row argument is not used. All three outputs are zeroed first, so any values passed
        /// in are discarded. selfSbFee sums SbFee over five sibling steps, selfInstFee sums their
        /// FoundationSetupFee, and selfInstFeeAZ takes only the MachineFix and StellFix setup fees.
        /// For example, setup fees of 10, 4, 3, 2 and 1 give selfInstFee 20 and selfInstFeeAZ 7.
        /// </summary>
        protected override void GetCurrentFoundationSbFee(int row, ref double selfSbFee, ref double selfInstFee, ref double selfInstFeeAZ)
        {
            selfSbFee = 0; selfInstFee = 0; selfInstFeeAZ = 0;

            selfSbFee += TheModule.m_PrjStepFundation.SbFee;
            selfSbFee += TheModule.m_PrjStepMachineFix.SbFee;
            selfSbFee += TheModule.m_PrjStepStellFix.SbFee;
            selfSbFee += TheModule.m_PrjStepTempFee.SbFee;
            selfSbFee += TheModule.m_PrjStepProtectEng.SbFee;

            selfInstFee += TheModule.m_PrjStepFundation.FoundationSetupFee;
            selfInstFee += TheModule.m_PrjStepMachineFix.FoundationSetupFee;
            selfInstFee += TheModule.m_PrjStepStellFix.FoundationSetupFee;
            selfInstFee += TheModule.m_PrjStepTempFee.FoundationSetupFee;
            selfInstFee += TheModule.m_PrjStepProtectEng.FoundationSetupFee;

            selfInstFeeAZ += TheModule.m_PrjStepMachineFix.FoundationSetupFee;
            selfInstFeeAZ += TheModule.m_PrjStepStellFix.FoundationSetupFee;
        }

        /// <summary>
        /// Each pattern's own text picks the table: 数量 selects FeeForAmount, 设备费 selects PricesFee,
        /// and anything else selects FixtureFee. The match text up to its first closing brace, such
        /// as {5, 8}, is stripped of braces, split on commas, and replaced with (a+b), where a and
        /// b are the table values for the trimmed IDs.
        /// </summary>
        protected override bool ParseFormulaTreeID2Value(ref string calBase)
        {
            try
            {
                string[] FormulaRegs = CustomFormula.GysFormula.ValueKindReg;

                for (int i = 0; i < FormulaRegs.Length; i++)
                {
                    int valueType = 0;
                    if (-1 != FormulaRegs[i].IndexOf("数量"))
                        valueType = 2;
                    else if (-1 != FormulaRegs[i].IndexOf("设备费"))
                        valueType = 1;
                    
                    Regex r = new Regex(FormulaRegs[i], RegexOptions.Compiled);
                    MatchCollection mc = r.Matches(calBase);
                    // Replacing from the last match backwards keeps the Index of earlier matches
                    // valid while lengths change.
                    for (int j = mc.Count - 1; j >= 0; j--)
                    {
                        string treeCode = mc[j].Value;
                        treeCode = treeCode.Substring(0, treeCode.IndexOf("}") + 1);
                        treeCode = treeCode.Replace("{", "").Replace("}", "");

                        string[] idArr = treeCode.Split(new char[] { ',' });//6054,7025,6025
                        string value = "(";
                        for (int k = 0; k < idArr.Length; k++)
                        {
                            if (valueType == 0)
                                value += FixtureFee[idArr[k].Trim()].ToString();
                            else if (valueType == 2)
                                value += FeeForAmount[idArr[k].Trim()].ToString();
                            else
                                value += PricesFee[idArr[k].Trim()].ToString();
                            value += "+";
                        }
                        value = value.Substring(0, value.Length - 1) + ")";
                        calBase = CommonCSharp.Function.ReplaceStringRange(calBase,
                        value,
                        mc[j].Index, mc[j].Length);
                    }
                }
                return true;
            }
            catch (System.Exception)
            {
                // Any exception returns false, and replacements already written into the ref
                // calBase remain there.
                return false;

            }
        }

        public override void OnBeforeShowGrid(ZalbeRex.BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            // The branches are tried in order, so RationSortID 500 with is2014 set takes this list
            // even when the dialog type is 单价补差.
            if (TheModule.m_PrjProperty.RationSortID == 500 && TheModule.m_PrjProperty.is2014)
            {
                TheGrid.Cols[colCalBase].ComboList = calBaseStr;
                TheGrid.Cols[PrjStepGysCols.colMemo + TheGrid.ColFixed].ComboList = "||{建设管理费(枢纽)}|{建设管理费(引水)}|{建设管理费(河道)}|{勘察设计费计算}";
            }
            else if (TheItemForm._type == (int)BasicDlg.dlgAddItemType.单价补差)
            {
                // Within the 单价补差 dialog type, RationSortID 90022 takes the GF lists and every
                // other ID takes the FDC lists.
                if (TheModule.m_PrjProperty.RationSortID == 90022)
                {
                    TheGrid.Cols[colCalBase].ComboList = calBaseStrGF;
                    TheGrid.Cols[PrjStepGysCols.colMemo + TheGrid.ColFixed].ComboList = "||{工程建设管理费}|{工程建设监理费}|{项目咨询服务费}|{项目技术经济评审费}|{项目验收费}|{生产准备费}|";
                }
                else
                {
                    TheGrid.Cols[colCalBase].ComboList = calBaseStrFDC;
                    TheGrid.Cols[PrjStepGysCols.colMemo + TheGrid.ColFixed].ComboList = "||{(陆上)建设管理费}|{(陆上)监理费}|{(陆上)咨询服务费}|{(陆上)评审费}|{(陆上)验收费}|{(陆上)培训及进场费}|{(陆上)管理用具购置费}|{(陆上)工器具及家具购置费}|{(海上)建设管理费}|{(海上)监理费}|{(海上)咨询服务费}|{(海上)评审费}|{(海上)验收费}|{(海上)培训及进场费}|{(海上)管理用具购置费}|{(海上)工器具及家具购置费}|{勘察设计费计算}";
                }
            }
            else if (TheModule.m_PrjProperty.RationSortID == 90017)
                TheGrid.Cols[PrjStepGysCols.colMemo + TheGrid.ColFixed].ComboList = "||{建设管理费(枢纽)}|{建设管理费(河道)}| ";
            else if (TheModule.m_PrjProperty.RationSortID == 200)
            {
                // RationSortID 200 gets the 2013 calc-base list; any ID not caught above falls
                // through to the default lists below.
                TheGrid.Cols[colCalBase].ComboList = calBaseStr2013;
                TheGrid.Cols[PrjStepGysCols.colMemo + TheGrid.ColFixed].ComboList = "||{项目技术经济评估审查费}|{项目验收费}|{水电工程质量检测费}|{水电工程定额标准编制管理费}|{建设征地和移民安置费用}| ";
            }
            else
            {
                TheGrid.Cols[colCalBase].ComboList = calBaseStr;
                TheGrid.Cols[PrjStepGysCols.colMemo + TheGrid.ColFixed].ComboList = "||{勘察设计费}|{勘察设计费计算}|{建设征地和移民安置费用}|{项目技术经济评估审查费}|{项目验收费}|{项目验收费第1号修改}|{建设管理费}|{经济技术咨询费建安}|{经济技术咨询费设备}|{建筑工程材料价差及税金}|{临时工程材料价差及税金}| ";
            }
        }

        public override void OnDrawOwnerCell(BaseGrid grid, C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e)
        {
            base.OnDrawOwnerCell(grid, e);

            // A null memo cell makes ToString throw; the empty catch lets painting go on with only
            // the base's drawing.
            try
            {
                // Only the calc-base cell of a row whose memo contains {勘察设计费计算} is restyled.
                // Setting e.Text changes what is painted, not the cell's stored value.
                if (e.Col == PrjStepGysCols.colCalBase + TheGrid.ColFixed && TheGrid[e.Row, PrjStepGysCols.colMemo + TheGrid.ColFixed].ToString().IndexOf("{勘察设计费计算}") >= 0)
                {
                    grid.GetCellRange(e.Row, e.Col).StyleNew.BackColor = System.Drawing.Color.Yellow;

                    e.Text = "点击计算勘察设计费";
                }
            }
            catch (System.Exception)
            {
            }
        }

        public override void OnCellClick(BaseGrid grid)
        {
            base.OnCellClick(grid);
            try
            {
                // The calc-base list is re-chosen for the clicked row before its editor opens. A
                // memo holding {勘察设计费计算} sets the list to "...", which in C1FlexGrid shows an
                // ellipsis button whose click reaches OnCellButtonClick.
                if (grid.Col == grid.ColFixed + PrjStepGysCols.colCalBase)
                {
                    if (TheGrid[grid.Row, PrjStepGysCols.colMemo + TheGrid.ColFixed].ToString().IndexOf("{勘察设计费计算}") >= 0)
                        TheGrid.Cols[colCalBase].ComboList = "...";
                    else
                    {
                        // Otherwise the list is picked by these tests in order: 500 with is2014,
                        // then the 单价补差 dialog type, then RationSortID 200, and finally the
                        // default list.
                        if (TheModule.m_PrjProperty.RationSortID == 500 && TheModule.m_PrjProperty.is2014)
                        {
                            TheGrid.Cols[colCalBase].ComboList = calBaseStr;
                            return;
                        }

                        if (TheItemForm._type == (int)BasicDlg.dlgAddItemType.单价补差)
                            TheGrid.Cols[colCalBase].ComboList = calBaseStrFDC;
                        else
                        {
                            if (TheModule.m_PrjProperty.RationSortID == 200)
                                TheGrid.Cols[colCalBase].ComboList = calBaseStr2013;
                            else
                                TheGrid.Cols[colCalBase].ComboList = calBaseStr;
                        }
                    }
                }
            }
            catch (System.Exception)
            {
            }
        }

        public override void OnCellButtonClick(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            base.OnCellButtonClick(grid, e);

            double selfSbFee = 0, selfInstFee = 0, selfInstFeeAZ = 0;
            // Row -1 is passed, but the override above ignores it and totals the sibling steps.
            // The three helpers then all work on equipment plus installation fee combined.
            GetCurrentFoundationSbFee(-1, ref selfSbFee, ref selfInstFee, ref selfInstFeeAZ);
            double dDefaultValue2 = GetItemMeasurementDesignBaseFee(selfSbFee + selfInstFee, true);
            double dDefaultValue = GetItemMeasurementDesignBaseFee(selfSbFee + selfInstFee, false);
            double dPredictFee = GetItemPreFee(selfSbFee + selfInstFee);
            ZalbeRex.Dialog.dlgMesureAndDesign dlg =
                new ZalbeRex.Dialog.dlgMesureAndDesign(TheModule,
                dDefaultValue2, dDefaultValue, dPredictFee);
            dlg.ShowDialog();

            if (dlg.IsOk)
            {
                double v = dlg._VV38;
                // The dialog's _VV38 value becomes the total, multiplied by 10000 only when
                // PriceBase is 1. Calc base and amount always get v times 10000, and price gets 1.
                // With v of 2.5 and PriceBase 1, the total, calc base and amount are each 25000.
                if (PriceBase == 1)
                    grid[grid.Row, colTotal, true] = v * 10000;
                else
                    grid[grid.Row, colTotal, true] = v;

                grid[grid.Row, colCalBase, true] = v * 10000;
                grid[grid.Row, colAmount, true] = v * 10000;
                grid[grid.Row, colPrice, true] = 1;
            }
        }

        public double DesingFee
        {
            get
            {
                // Reads the total of the first row the query returns; no row gives 0, and a found
                // value is multiplied by PriceBase.
                string strSQL = "SELECT top 1 total FROM ProjTable WHERE SortID =5 and memo like '%{勘察设计费计算}%' or memo like '%{勘察设计费}%'";
                object o = TheModule.ExecuteScalar(CommandType.Text, strSQL);
                if (o == null)
                    return 0;
                else
                    return double.Parse(o.ToString()) * PriceBase;
            }
        }

        protected override bool CalcluteSumOfAbove(int row, ref double Amount, ref double FixAmount, ref double AmountTotal)
        {
            bool ret = base.CalcluteSumOfAbove(row, ref Amount, ref FixAmount, ref AmountTotal);

            // 引用的为设备费，计算的为安装费
            double tmp = Amount;
            // Amount and FixAmount from the base trade places, so 6 and 9 reach the caller as 9
            // and 6; the base's result is returned unchanged.
            Amount = FixAmount;
            FixAmount = tmp;

            return ret;
        }
        #endregion IStepItem 成员
    }
}
