/*
 * Specializes BasePrjStepGys for the list identified by EngineeListType.MachineFix, whose grid
 * shows separate 设备费 and 安装费 columns under a two-line header. New rows are stamped with this
 * list's sort value, and drive-fee matching is delegated to the base's SelectDriveFee. Showing the
 * grid installs fixed dropdown choices for the calc-base and memo columns. SelList picks the
 * item-form tab for this list and selects a tree ID's row.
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
    /// 机电设备及安装工程
    /// </summary>
    public class PrjStepMachineFix : ZalbeRex.PrjStepGys.BasePrjStepGys
    {
        /// <summary>
        /// The newline splits the header into two lines, and the getter fills {0} and {1} with the
        /// same unit word.
        /// </summary>
        private string _GridCaption = "SortID|TreeID|TreeCode|编号|名称|selfnumber|单位|计算式|数量|  单价|     单价|单价|  合计({0}元)|  合计({1}元)|EngineeType|备注|IsMainFixture|单价编号|IsSum|DriveFeeID|assort\nSortID|TreeID|TreeCode|编号|名称|selfnumber|单位|计算式|数量|设备费|PRIceID|安装费|设备费|安装费|EngineeType|备注|IsMainFixture|单价编号|IsSum|DriveFeeID|assort";

        public PrjStepMachineFix()
        {

        }
        public override string GridCaption
        {
            get
            {
                // When CalcluteUnit is within 0.00001 of 1, no unit word is added; any other value
                // makes both totals read 合计(万元).
                if (System.Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - 1) < 0.00001m)
                    return string.Format(_GridCaption, "", "");
                else
                    return string.Format(_GridCaption, "万", "万");
            }
            set
            {
                base.GridCaption = value;
            }
        }
        #region IStepItem 成员
        public override void OnBeforeInsertFromUI(System.Data.DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow,
                    int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            base.OnBeforeInsertFromUI(dRow, _gridRow, colFixed, parentGridRow, parentColFixed, UserData);
            dRow[PrjStepGysCols.colSortID] = ZalbeRex.Static.EngineeListType.MachineFix;
        }

        public override int SortID
        {
            get { return ZalbeRex.Static.EngineeListType.MachineFix; }
        }

        public override void SuitDriveFee(System.Data.DataRow row)
        {
            SelectDriveFee(row);
        }

        public override void OnBeforeShowGrid(ZalbeRex.BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);

            TheGrid.Cols[colCalBase].ComboList = "";
            // This assignment overwrites the one just before it, so the calc-base column ends up
            // with this list.
            TheGrid.Cols[colCalBase].ComboList = "|||{第一部分建安工作量}";
            TheGrid.Cols[TheGrid.ColFixed + PrjStepGysCols.colMemo].ComboList = "|||{交通工具购置费}";
        }

        #endregion IStepItem 成员

        #region IItemForm 成员
        public void SelList(int TreeID, int SortID)
        {
            // Only SortID 2 proceeds, and the 单价补差 dialog type is tested before
            // TheGlobalRationSort.ID.
            if (SortID != 2)
                return;

            if (TheItemForm._type == (int)BasicDlg.dlgAddItemType.单价补差)
            {

                TheItemForm.tabControl.SelectedIndex = 3;
                TheItemForm.ctrlStepGYSSL.tblStepGys.SelectedIndex = 1;
            }
            else
            {
                if (TheGlobalRationSort.ID >= 500)
                {
                    TheItemForm.tabControl.SelectedIndex = 3;
                    TheItemForm.ctrlStepGYSSL.tblStepGys.SelectedIndex = 2;
                }
                else
                {
                    TheItemForm.tabControl.SelectedIndex = 3;
                    TheItemForm.ctrlStepGYS.tblStepGys.SelectedIndex = 3;
                }
            }

            // A TreeID that FindRow cannot locate yields -1, which leaves the current row
            // unchanged.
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
