/*
 * Defines the estimate step whose rows sort as EngineeListType.TempFee, on top of BasePrjStepGys.
 * It tags new rows with that sort ID and shows the total column in 元 or 万元. It adds the SbFee and
 * FoundationSetupFee of four other step modules held on TheModule to its own foundation fees.
 * Formula text is rewritten by replacing each matched {id,...} reference with a bracketed sum of
 * looked-up values. SelList switches the item form's tabs and moves the grid to a given tree row.
 */
using System;
using System.Data;
using ZalbeRex.Function;
using ZalbeRex.Static;
using C1.Win.C1FlexGrid;

namespace ZalbeRex.PrjStepGys
{
    /// <summary>
    /// 	其他费 步骤概算(针对施工设备安装工程的清单体系),与步骤条目的建安工程有具体的区别
    /// </summary>
    public class PrjStepTempFee : BasePrjStepGys
    {
        public PrjStepTempFee()
        {
        }

        /// <summary>
        /// GridCaption fills {0} with an empty string or 万, giving the header 合计(元) or 合计(万元); the
        /// pipe-separated names are the column headers in grid order.
        /// </summary>
        private string _GridCaption = @"SortID|TreeID|TreeCode|编号|名称|selfnumber|单位|计算式|数量|colFixturePrice|PriceID|单价|colFixtureTotal|合计({0}元)|工程类别|备注|IsMainFixture|单价编号|IsSum|DriveFeeID|混凝土编号";

        public override string GridCaption
        {
            get
            {
                // CalcluteUnit is compared with 1 within a tolerance of 0.00001 rather than by
                // exact equality; a unit of 1 shows 元, and any other value shows 万元.
                if (Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - 1) < 0.00001m)
                {
                    return string.Format(_GridCaption, "");
                }
                else
                {
                    return string.Format(_GridCaption, "万");
                }
            }
            // The setter passes the value to the base, but reads of this property always return
            // the formatted _GridCaption, whatever was set.
            set { base.GridCaption = value; }
        }

        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, Object UserData)
        {
            base.OnBeforeInsertFromUI(dRow, _gridRow, colFixed, parentGridRow, parentColFixed, UserData);
            // Runs after the base call so this sort ID replaces whatever the base wrote into
            // colSortID.
            dRow[PrjStepGysCols.colSortID] = EngineeListType.TempFee;
        }

        public override int SortID
        {
            get { return EngineeListType.TempFee; }
        }

        protected override void GetCurrentFoundationSbFee(int row, ref double selfSbFee, ref double selfInstFee, ref double selfInstFeeAZ)
        {
            base.GetCurrentFoundationSbFee(row, ref selfSbFee, ref selfInstFee, ref selfInstFeeAZ);
            // After the base fills the values, the SbFee of m_PrjStepFundation,
            // m_PrjStepMachineFix, m_PrjStepStellFix and m_PrjStepProtectEng is added to
            // selfSbFee, and their FoundationSetupFee to selfInstFee; selfInstFeeAZ keeps the base
            // value.
            selfSbFee += TheModule.m_PrjStepFundation.SbFee;
            selfSbFee += TheModule.m_PrjStepMachineFix.SbFee;
            selfSbFee += TheModule.m_PrjStepStellFix.SbFee;
            selfSbFee += TheModule.m_PrjStepProtectEng.SbFee;

            selfInstFee += TheModule.m_PrjStepFundation.FoundationSetupFee;
            selfInstFee += TheModule.m_PrjStepMachineFix.FoundationSetupFee;
            selfInstFee += TheModule.m_PrjStepStellFix.FoundationSetupFee;
            selfInstFee += TheModule.m_PrjStepProtectEng.FoundationSetupFee;
        }

        protected override bool ParseFormulaTreeID2Value(ref string calBase)
        {
            try
            {
                // Each pattern in ValueKindReg is applied in turn, and its own text picks the
                // lookup. A pattern containing 数量 uses FeeForAmount, one containing 设备费 uses
                // PricesFee, and any other uses FixtureFee.
                string[] FormulaKind = CustomFormula.GysFormula.ValueKindReg;
                //分析树形编号所指的值
                for (int form = 0; form < FormulaKind.Length; form++)
                {
                    int Kind0ValueType1Amount2 = 0;
                    if (FormulaKind[form].IndexOf("数量") != -1)
                    {
                        Kind0ValueType1Amount2 = 2;
                    }
                    else if (FormulaKind[form].IndexOf("设备费") != -1)
                    {
                        Kind0ValueType1Amount2 = 1;
                    }
                    System.Text.RegularExpressions.Regex reg = new System.Text.RegularExpressions.Regex(FormulaKind[form], System.Text.RegularExpressions.RegexOptions.Compiled);
                    System.Text.RegularExpressions.MatchCollection mat = reg.Matches(calBase);
                    // Replacing from the last match backwards keeps the Index of every earlier
                    // match valid, because each replacement changes the length of calBase.
                    for (int i = mat.Count - 1; i >= 0; i--)//然后从末尾遍历  至开头
                    {
                        string value = mat[i].Value;
                        // Only the text up to the first } is kept, then the braces are stripped
                        // and the rest is split on commas; a match {12, 15} gives the trimmed ids
                        // 12 and 15, each looked up in the chosen collection.
                        value = value.Substring(0, value.IndexOf("}") + 1);
                        value = value.Replace("{", "").Replace("}", "");//去掉括弧
                        string[] idValues = value.Split(',');
                        string addValue = "(";
                        for (int iValues = 0; iValues < idValues.Length; iValues++)
                        {
                            if (Kind0ValueType1Amount2 == 0)
                                addValue += FixtureFee[idValues[iValues].Trim()].ToString();
                            else if (Kind0ValueType1Amount2 == 2)
                                addValue += FeeForAmount[idValues[iValues].Trim()].ToString();
                            else
                                addValue += PricesFee[idValues[iValues].Trim()].ToString();
                            addValue += "+";
                        }
                        // Drops the trailing + and closes the bracket, so one id gives (v) and two
                        // ids give (v1+v2), which then replaces the whole match.
                        addValue = addValue.Substring(0, addValue.Length - 1) + ")";
                        calBase = CommonCSharp.Function.ReplaceStringRange(calBase, addValue, mat[i].Index, mat[i].Length);
                    }
                }
                return true;
            }
            catch (Exception)
            {
                // Any exception from a regex or a lookup returns false, and calBase may already
                // hold the replacements made before it.
                return false;
            }
        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            // Offers {建安工作量} in the calculation base column's drop-down; it is set after the base
            // call so it replaces any list the base assigned.
            TheGrid.Cols[colCalBase].ComboList = "||{建安工作量}";
        }

        //计算本行上面的合计值,颠倒一下建安工程的建安费和设备费
        protected override bool CalcluteSumOfAbove(int row, ref double Amount, ref double FixAmount, ref double AmountTotal)
        {
            // The base's success flag is returned unchanged; only Amount and FixAmount are
            // exchanged, and AmountTotal stays as the base computed it.
            bool isSuc = base.CalcluteSumOfAbove(row, ref Amount, ref FixAmount, ref AmountTotal);
            double dTemp = Amount;
            Amount = FixAmount;
            FixAmount = dTemp;
            return isSuc;
        }

        //导航
        public void SelList(int TreeID, int SortID)
        {
            // Only SortID 4 navigates. The form's _type and the ration sort ID then pick which
            // step control's tab to show, always under tab index 3.
            if (SortID != 4)
                return;
            if (TheItemForm._type == 4)
            {
                TheItemForm.tabControl.SelectedIndex = 3;
                TheItemForm.ctrlStepGYSSL.tblStepGys.SelectedIndex = 0;//前期工作费
            }
            else if (TheGlobalRationSort.ID >= 500)
            {
                TheItemForm.tabControl.SelectedIndex = 3;
                TheItemForm.ctrlStepGYSSL.tblStepGys.SelectedIndex = 1;//临时设施费 永久性渣场用地
            }
            else
            {
                TheItemForm.tabControl.SelectedIndex = 3;
                TheItemForm.ctrlStepGYS.tblStepGys.SelectedIndex = 0;//前期工作费
            }
            // FindRow searches the tree-ID column from the first non-fixed row. A result below
            // Rows.Fixed, such as -1 when nothing matches, leaves the selection as it is;
            // otherwise the row is selected and scrolled to the top.
            int iTemp = TheGrid.FindRow(TreeID, TheGrid.Rows.Fixed, TheGrid.ColFixed + PrjStepGysCols.colTreeID, false);
            if (iTemp >= TheGrid.Rows.Fixed)
            {
                TheGrid.Row = iTemp;
                TheGrid.TopRow = iTemp;
            }
        }
    }
}
