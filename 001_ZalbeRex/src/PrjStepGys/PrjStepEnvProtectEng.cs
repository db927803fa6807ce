/*
 * Specializes BasePrjStepGys for the list identified by EngineeListType.EnvProtectEng. New rows
 * get that sort value, and the calc-base column's dropdown is reset when the grid is shown.
 * Brace-enclosed tree-ID references in a formula are rewritten as parenthesized sums of values
 * from the base's FixtureFee, FeeForAmount and PricesFee tables. Sums the base computes above a
 * row come back with their two amounts exchanged. SelList moves the item form to this list and
 * selects the row of a given tree ID.
 */
using System;
using System.Windows.Forms;
using System.Data;
using System.Text.RegularExpressions;


namespace ZalbeRex.PrjStepGys
{
    /// <summary>
    /// 环境保护工程
    /// </summary>
    public class PrjStepEnvProtectEng : ZalbeRex.PrjStepGys.BasePrjStepGys
    {

        public PrjStepEnvProtectEng()
        {
            // The caption is assigned once here, with no unit placeholder, so the total header
            // stays 合计(万元) whatever CalcluteUnit holds.
            GridCaption = "SortID|TreeID|TreeCode|编号|名称|selfnumber|单位|数量|Amount|colFixturePrice|PriceID|单价|colFixtureTotal|合计(万元)|工程类别|备注|IsMainFixture|单价编号|IsSum|DriveFeeID|assort";
        }
        #region IStepItem 成员

        public override void OnBeforeInsertFromUI(System.Data.DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow,
            int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            base.OnBeforeInsertFromUI(dRow, _gridRow, colFixed, parentGridRow, parentColFixed, UserData);
            // Set after the base call so the new row keeps this list's sort value, the same one
            // SortID returns.
            dRow[PrjStepGysCols.colSortID] = ZalbeRex.Static.EngineeListType.EnvProtectEng;
        }

        public override int SortID
        {
            get { return ZalbeRex.Static.EngineeListType.EnvProtectEng; }
        }

        /// <summary>
        /// Each pattern in GysFormula.ValueKindReg picks its table by its own text: 数量 selects
        /// FeeForAmount, 设备费 selects PricesFee, and anything else selects FixtureFee. A match such
        /// as {12, 34} followed by more text is cut at the first closing brace, split on commas,
        /// and replaced with (a+b), where a and b are the table values for the trimmed IDs 12 and
        /// 34.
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
                    // Matches are replaced from last to first, so every earlier match's Index
                    // still points at the right place after a later range changes length.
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
                // Any exception gives false, but calBase is passed by ref, so replacements made
                // before the failure remain in the caller's string.
                return false;

            }
        }

        public override void OnBeforeShowGrid(ZalbeRex.BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);

            TheGrid.Cols[colCalBase].ComboList = "";
        }

        protected override bool CalcluteSumOfAbove(int row, ref double Amount, ref double FixAmount, ref double AmountTotal)
        {
            bool ret = base.CalcluteSumOfAbove(row, ref Amount, ref FixAmount, ref AmountTotal);

            // 引用的为设备费，计算的为安装费
            double tmp = Amount;
            // The caller gets the base's FixAmount in Amount and its Amount in FixAmount; for
            // example, 5 and 8 from the base arrive as 8 and 5. The base's boolean result is
            // passed on unchanged.
            Amount = FixAmount;
            FixAmount = tmp;

            return ret;
        }

        public void SelList(int TreeID, int SortID)
        {
            // Only SortID 6 is handled, and when TheGlobalRationSort.ID is 500 or more the method
            // returns before switching tabs or selecting a row.
            if (SortID != 6)
                return;

            if (TheGlobalRationSort.ID >= 500)
                return;

            TheItemForm.tabControl.SelectedIndex = 3;
            TheItemForm.ctrlStepGYS.tblStepGys.SelectedIndex = 2;

            // FindRow gives -1 when no row holds this TreeID, which fails the check below and
            // leaves the selection as it was.
            int row = TheGrid.FindRow(TreeID, TheGrid.Rows.Fixed, TheGrid.ColFixed + PrjStepGysCols.colTreeID, false);
            if (row >= TheGrid.Rows.Fixed)
            {
                TheGrid.Row = row;
                TheGrid.TopRow = row;
            }
        }

        #endregion IStepItem 成员
    }
}
