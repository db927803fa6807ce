/*
 * Feeds a two-grid picker for typical mix records. PrjAssortTree loads the category list for the
 * current ration sort. PrjAssortMain reloads its rows whenever the selection in that category grid
 * changes, using the selected row's tree code. Both stored procedure calls take the shared
 * TheGlobalRationSort.ID. The column classes hold offsets that are added to ColFixed to reach a
 * cell. In the main grid only the IsImport flag can change, either by editing it or by
 * double-clicking elsewhere on the row.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using ZalbeRex.Function;

namespace ZalbeRex.Dialog.Assort
{
    /// <summary>
    /// 导入的五大材料主表.
    /// </summary>
    public class PrjPrjAssortMainCols
    {
        /// <summary>
        /// Offsets are relative to ColFixed and follow the same order as the 16 caption entries set
        /// in the PrjAssortMain constructor, so the two must change together.
        /// </summary>
        public static readonly int IsImport = 0;
        public static readonly int GljCode = 1;
        public static readonly int TreeID = 2;
        public static readonly int Name = 3;
        public static readonly int Spell = 4;
        public static readonly int Unit = 5;
        public static readonly int QiangDuDengJi = 6;
        public static readonly int ShuiNiQiangDu = 7;
        public static readonly int ShuiHueiBi = 8;     //水回比
        public static readonly int JiPei=9;  //级配
        public static readonly int MaxLiJing = 10;   //最大粒径
        public static readonly int PeiHeBi = 11;     //配合比
        public static readonly int ChiQi = 12;
        public static readonly int ShuiJiaoBi = 13;   //水胶比
        public static readonly int ShaLv = 14;  //砂率
        public static readonly int Capability = 15;  //容重

    }


    /// <summary>
    /// 五大材料典型配合比
    /// </summary>
    public class PrjAssortMain : PrjDataAccess
    {
        public PrjAssortMain()
        {
            // This caption has 16 pipe-separated entries, one for each offset 0 to 15 in
            // PrjPrjAssortMainCols.
            GridCaption = "导入|代号|TreeID|名称|Spell|单位|qddj|snqd|shb|jb|zdlj|phb|lq|sjb|sl|rz";
        }

        public override SqlCommand Get_SelectCommand(object row)
        {
            // A null tree code is sent as the literal "Unknown", so @TreeCode is never null.
            row = row == null ? "Unknown" : row;

            SqlCommand command = new SqlCommand();
            command.Connection = m_Connection;
            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "SDFOUNDATION..PR_GljAssort_SelectAllWTreeId";

            // The ration sort comes from global state rather than the row, so the tree and main
            // grids query the same sort.
            SqlParameter param1 = new SqlParameter("@RationSort", SqlDbType.Int, 10, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, TheGlobalRationSort.ID);
            SqlParameter param2 = new SqlParameter("@TreeCode", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, row);

            command.Parameters.Add(param1);
            command.Parameters.Add(param2);

            return command;

        }

        public override int DataColFrozen
        {
            get
            {
                // In the column order, 5 covers the offsets IsImport through Spell.
                return 5;
            }
        }

        public override void OnParentGrid_SelChange(BaseGrid parendGrid, BaseGrid theGrid)
        {
            try
            {
                // With no valid parent selection, every non-fixed row is removed and nothing is
                // reloaded. For example, with Fixed=1 and Count=8, seven rows are removed starting
                // at row 1.
                if (!parendGrid.IsSelectionValid())
                {
                    this.TheGrid.Rows.RemoveRange(this.TheGrid.Rows.Fixed, this.TheGrid.Rows.Count - this.TheGrid.Rows.Fixed);
                    return;
                }
                //另一个grid改变，再重新取数据
                base.OnParentGrid_SelChange(parendGrid, theGrid);

                // The TreeCode cell of the selected category row (offset 1 past ColFixed) is the
                // key this grid is reloaded with.
                object row = parendGrid[parendGrid.Row, parendGrid.ColFixed + PrjAssortTreeCols.TreeCode];
                this.TheGrid.UpdateData(true, row, null);
            }
            catch (Exception theEx)
            {
                ExceptionFinction.HandleOtherExption(theEx, this);
            }
        }

        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);


            // Every column except IsImport is cancelled, so editing can only change the import
            // flag.
            if (e.Col != grid.ColFixed + PrjPrjAssortMainCols.IsImport)
                e.Cancel = true;

        }

        public void GridAssortMain_DoubleClick(object sender, EventArgs e)
        {
            try
            {
                if (!this.TheGrid.IsSelectionValid())
                    return;

                // A double-click on the IsImport column itself is ignored and left to normal
                // editing, so the flag is not toggled twice.
                if (this.TheGrid.MouseCol == this.TheGrid.ColFixed + PrjPrjAssortMainCols.IsImport)
                    return;


                if (this.TheGrid.Row < this.TheGrid.Rows.Fixed)
                    return;

                // bool.Parse accepts only "True"/"False" text, and a null cell fails at ToString.
                // Either failure lands in the catch below.
                bool preValue = bool.Parse(this.TheGrid[this.TheGrid.Row, this.TheGrid.ColFixed + PrjPrjAssortMainCols.IsImport].ToString());
                this.TheGrid[this.TheGrid.Row, this.TheGrid.ColFixed + PrjPrjAssortMainCols.IsImport] = !preValue;
            }
            catch (Exception theEx)
            {
                ExceptionFinction.HandleOtherExption(theEx, this);
            }

        }



    }


    /// <summary>
    /// 五大材料分类列，用于记录NodeId
    /// </summary>
    public class PrjAssortTreeCols
    {
        /// <summary>
        /// TreeCode sits at offset 1, matching the "TreeCode" caption slot and the value that
        /// PrjAssortMain reads from this grid.
        /// </summary>
        public static readonly int TreeID = 0;         //ID
        public static readonly int TreeCode = 1;       //code
        public static readonly int Name = 2;
    }


    /// <summary>
    /// 五大材料分类显示
    /// </summary>
    public class PrjAssortTree : PrjDataAccess
    {
        public PrjAssortTree()
        {
            GridCaption = "TreeID|TreeCode|分类列表";
            m_ColIdex = new ColIdexs();
            // Stores the TreeCode column offset in m_ColIdex.
            m_ColIdex.TreeCode = PrjAssortTreeCols.TreeCode;
        }

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand command = new SqlCommand();
            command.Connection = m_Connection;
            command.CommandType = CommandType.StoredProcedure;
            // The row argument is ignored here, so the whole category list for the ration sort is
            // returned on every load.
            command.CommandText = "SDFOUNDATION..PR_GljAssortSort_SelectAllWRationSortLogic";

            SqlParameter param1 = new SqlParameter("@RationSort", SqlDbType.Int, 10, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, TheGlobalRationSort.ID);

            command.Parameters.Add(param1);

            return command;
        }

        public override int DataColFrozen
        {
            get
            {
                return 1;
            }
        }
    }
}
