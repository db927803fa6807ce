/*
 * Specializes BasePrjStepGys for the list identified by EngineeListType.SteelFix, using a two-line
 * header that splits prices and totals into 设备费 and 安装费 columns. The header's unit word follows
 * the project's CalcluteUnit, and new rows receive this list's sort value. SelList shows this list
 * in the item form and selects the row of a tree ID.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;

using System.Xml.Serialization;
using ZalbeRex.Static;

namespace ZalbeRex.PrjStepGys
{
    /// <summary>
    /// 一般钢结构
    /// </summary>
    public class PrjStepSteelFix : ZalbeRex.PrjStepGys.BasePrjStepGys
    {

        private string _GridCaption = "SortID|TreeID|TreeCode|编号|名称|selfnumber|单位|计算式|数量|  单价|     单价|单价|  合计({0}元)|  合计({1}元)|EngineeType|备注|IsMainFixture|单价编号|IsSum|DriveFeeID|assort\nSortID|TreeID|TreeCode|编号|名称|selfnumber|单位|计算式|数量|设备费|PRIceID|安装费|设备费|安装费|EngineeType|备注|IsMainFixture|单价编号|IsSum|DriveFeeID|assort";

        public PrjStepSteelFix()
        {
        }
        public override string GridCaption
        {
            get
            {
                // A CalcluteUnit within 0.00001 of 1 leaves both total headers without a unit
                // word; any other value gives 合计(万元) twice.
                if (System.Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - 1) < 0.00001m)
                    return string.Format(this._GridCaption, "", "");
                else
                    return string.Format(this._GridCaption, "万", "万");
            }
            set
            {
                // The getter never reads what this stores, so assigning a caption does not alter
                // the returned text.
                base.GridCaption = value;
            }
        }

        #region IStepItem 成员
        public override void OnBeforeInsertFromUI(System.Data.DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow,
                    int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            base.OnBeforeInsertFromUI(dRow, _gridRow, colFixed, parentGridRow, parentColFixed, UserData);
            dRow[PrjStepGysCols.colSortID] =ZalbeRex.Static.EngineeListType.SteelFix;
        }

        public override int SortID
        {
            get { return ZalbeRex.Static.EngineeListType.SteelFix; }
        }


        public override void OnBeforeShowGrid(ZalbeRex.BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            TheGrid.Cols[colCalBase].ComboList = "";
        }

        #endregion IStepItem 成员

        #region IItemForm 成员
        public void SelList(int TreeID, int SortID)
        {
            // Only SortID 3 is handled, and the sub-tab index depends on whether
            // TheGlobalRationSort.ID is at least 500.
            if (SortID != 3)
                return;

            if (TheGlobalRationSort.ID >= 500)
            {
                TheItemForm.tabControl.SelectedIndex = 3;
                TheItemForm.ctrlStepGYSSL.tblStepGys.SelectedIndex = 3;
            }
            else
            {
                TheItemForm.tabControl.SelectedIndex = 3;
                TheItemForm.ctrlStepGYS.tblStepGys.SelectedIndex = 4;
            }

            // FindRow yields -1 for an unknown TreeID, which fails the check below, so the
            // selection stays where it was.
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
