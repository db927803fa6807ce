/*
 * Specializes BasePrjStepGys for the list identified by EngineeListType.Foundation. The grid
 * caption is rebuilt on each read, with a unit word chosen from the project's CalcluteUnit. New
 * rows get this list's sort value, and formula text with brace-enclosed tree IDs is turned into
 * parenthesized sums of values from the base's fee tables. Amounts the base sums above a row are
 * handed back exchanged. SelList opens the item-form tab that matches the dialog type and
 * rate-sort ID, then selects a tree ID's row.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;

using System.Text.RegularExpressions;
using System.Xml.Serialization;
using ZalbeRex.Static;

namespace ZalbeRex.PrjStepGys
{
    /// <summary>
    /// 第一部分建筑工程
    /// </summary>
    public class PrjStepFundation : ZalbeRex.PrjStepGys.BasePrjStepGys
    {
        private string _GridCaption = "SortID|TreeID|TreeCode|编号|名称|selfnumber|单位|计算式|数量|colFixturePrice|PriceID|单价|colFixtureTotal|合计({0}元)|工程类别|备注|IsMainFixture|单价编号|IsSum|DriveFeeID|混凝土编号";

        public PrjStepFundation()
        {
        }

        public override string GridCaption
        {
            get
            {
                // CalcluteUnit is a decimal, so it is compared to 1 within a 0.00001 tolerance;
                // inside that range no unit word is inserted, and otherwise 万 is inserted, as in
                // 合计(万元).
                if (System.Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - 1) < 0.00001m)
                    return string.Format(_GridCaption, "");
                else
                    return string.Format(_GridCaption, "万");
            }
            set
            {
                // The value is stored through the base, but the getter above never reads it, so
                // assigning a caption does not change what this property returns.
                base.GridCaption = value;
            }
        }
        public override void OnBeforeInsertFromUI(System.Data.DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow,
                    int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            base.OnBeforeInsertFromUI(dRow, _gridRow, colFixed, parentGridRow, parentColFixed, UserData);
            // Set after the base call so the row keeps this list's sort value, the same one SortID
            // returns.
            dRow[PrjStepGysCols.colSortID] = ZalbeRex.Static.EngineeListType.Foundation;
        }

        public override int SortID
        {
            get { return ZalbeRex.Static.EngineeListType.Foundation; }
        }

        /// <summary>
        /// The text of each pattern in GysFormula.ValueKindReg chooses the source table: 数量 means
        /// FeeForAmount, 设备费 means PricesFee, and anything else means FixtureFee. A match whose
        /// text up to its first closing brace reads {3,9} loses its braces, is split on commas, and
        /// is replaced by (x+y), where x and y are the table values for 3 and 9 after trimming
        /// spaces.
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
                    // Working backwards keeps each earlier match's stored Index valid while later
                    // ranges are replaced with text of a different length.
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
                // Any exception ends the parse with false; because calBase is a ref parameter,
                // substitutions done before the failure stay in the caller's text.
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
            // The base fills all three totals; only Amount and FixAmount are exchanged below, so
            // base values of 4 and 7 reach the caller as 7 and 4.
            bool ret = base.CalcluteSumOfAbove( row, ref Amount, ref FixAmount,ref  AmountTotal);

            // 引用的为设备费，计算的为建安费
            double tmp = Amount;
            Amount = FixAmount;
            FixAmount = tmp;

            return ret;
        }

        #region IItemForm 成员
        public void SelList(int TreeID, int SortID)
        {
            // Every SortID except 1 is ignored.
            if (SortID != 1)
                return;

            // The 单价补差 dialog type is tested before the rate-sort ID, so it decides the sub-tab
            // even when TheGlobalRationSort.ID is 500 or more.
            if (TheItemForm._type == (int)BasicDlg.dlgAddItemType.单价补差)
            {
                TheItemForm.tabControl.SelectedIndex = 3;
                TheItemForm.ctrlStepGYSSL.tblStepGys.SelectedIndex = 2;
            }
            else
            {
                if (TheGlobalRationSort.ID >= 500)
                {
                    TheItemForm.tabControl.SelectedIndex = 3;
                    TheItemForm.ctrlStepGYSSL.tblStepGys.SelectedIndex = 0;
                }
                else
                {
                    TheItemForm.tabControl.SelectedIndex = 3;
                    TheItemForm.ctrlStepGYS.tblStepGys.SelectedIndex = 1;
                }
            }

            // When nothing matches, FindRow gives -1, which fails the check below, so only a real
            // hit becomes the current row and is scrolled to the top.
            int row = TheGrid.FindRow(TreeID, TheGrid.Rows.Fixed, TheGrid.ColFixed + PrjStepGysCols.colTreeID, false);
            if (row >= TheGrid.Rows.Fixed)
            {
                TheGrid.Row = row;
                TheGrid.TopRow = row;
            }
        }

        #endregion
    }
}
