/*
 * Runs a detail grid of money-flow rows that follows the selected row of a parent grid and loads
 * and saves its data through two stored procedures. When the parent selection changes, the parent
 * row's sort id and tree id are sent to the grid's reload, and a status label under the grid is
 * relabelled. The same parent row, together with the detail row's money-sort value, decides which
 * cells may be edited and which are tinted or left blank when drawn. Column captions are built
 * once per query: up to the project's configured year count, the per-year placeholders become year
 * headings. A second class holds fixed column offsets for a related year-by-year table.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Resources;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using ZalbeRex.Function;
using ZalbeRex.Static;

namespace ZalbeRex.PrjMoneyYyear
{
	public class PrjMoneyFlowDetail:PrjDataAccess 
	{
        public PrjMoneyFlowDetail()
        {
        }

        /// <summary>
        /// Looks up the parent row's sort id to choose a caption template, then renames the year
        /// placeholders. Any failure to read the sort id falls back to template 1.
        /// </summary>
        public override string GridCaption
        {
            get { 
                int preInt=1;
                
                try
                {
                    preInt = int.Parse(TheGrid.ParentGrid[TheGrid.ParentGrid.Row,TheGrid.ParentGrid.Cols.Fixed + PrjMoneyFlowCols.colSortID].ToString());                    
                }
                catch(Exception )
                {
                    preInt=1;
                }

                // Sort ids 1 to 5 share one template. Ids 6 and 7 put 到货周期 (arrival period) in the
                // column after the percentage. Any other id keeps fixturenum there but uses
                // somepercent instead of 比例.
                string captionEx="";
                switch(preInt)
                {
                    case 1:
                        captionEx = "SortID|TreeID|TreeCode|编号|工程或费用名称|投资合计(万元)|比例|fixturenum|YP1|YP2|YP3|YP4|YP5|YP6|YP7|YP8|YP9|YP10|YP11|YP12|YP13|YP14|YP15|YP16|YP17|YP18|YP19|YP20|YP21|YP22|YP23|YP24|YP25|moneysort|备注";
                        break;
                    case 2:
                        captionEx = "SortID|TreeID|TreeCode|编号|工程或费用名称|投资合计(万元)|比例|fixturenum|YP1|YP2|YP3|YP4|YP5|YP6|YP7|YP8|YP9|YP10|YP11|YP12|YP13|YP14|YP15|YP16|YP17|YP18|YP19|YP20|YP21|YP22|YP23|YP24|YP25|moneysort|备注";
                        break;
                    case 3:
                        captionEx = "SortID|TreeID|TreeCode|编号|工程或费用名称|投资合计(万元)|比例|fixturenum|YP1|YP2|YP3|YP4|YP5|YP6|YP7|YP8|YP9|YP10|YP11|YP12|YP13|YP14|YP15|YP16|YP17|YP18|YP19|YP20|YP21|YP22|YP23|YP24|YP25|moneysort|备注";
                        break;
                    case 4:
                        captionEx = "SortID|TreeID|TreeCode|编号|工程或费用名称|投资合计(万元)|比例|fixturenum|YP1|YP2|YP3|YP4|YP5|YP6|YP7|YP8|YP9|YP10|YP11|YP12|YP13|YP14|YP15|YP16|YP17|YP18|YP19|YP20|YP21|YP22|YP23|YP24|YP25|moneysort|备注";
                        break;
                    case 5:
                        captionEx = "SortID|TreeID|TreeCode|编号|工程或费用名称|投资合计(万元)|比例|fixturenum|YP1|YP2|YP3|YP4|YP5|YP6|YP7|YP8|YP9|YP10|YP11|YP12|YP13|YP14|YP15|YP16|YP17|YP18|YP19|YP20|YP21|YP22|YP23|YP24|YP25|moneysort|备注";
                        break;
                    case 6:
                    case 7:
                        captionEx = "SortID|TreeID|TreeCode|编号|工程或费用名称|投资合计(万元)|somepercent|到货周期|YP1|YP2|YP3|YP4|YP5|YP6|YP7|YP8|YP9|YP10|YP11|YP12|YP13|YP14|YP15|YP16|YP17|YP18|YP19|YP20|YP21|YP22|YP23|YP24|YP25|moneysort|备注";
                        break;
                    default:
                        captionEx = "SortID|TreeID|TreeCode|编号|工程或费用名称|投资合计(万元)|somepercent|fixturenum|YP1|YP2|YP3|YP4|YP5|YP6|YP7|YP8|YP9|YP10|YP11|YP12|YP13|YP14|YP15|YP16|YP17|YP18|YP19|YP20|YP21|YP22|YP23|YP24|YP25|moneysort|备注";
                        break;
                }

                // The year count comes from the first row of ProjTableYearSetup. A missing row, a
                // null value or a non-numeric value all end in the catch, leaving one year.
                int year=1;
                try
                {
                    string sqlDefine = "Select top 1 yearsum from DBO.ProjTableYearSetup";
                    object z = TheModule.ExecuteScalar(CommandType.Text, sqlDefine);
                    year = int.Parse(z.ToString());
                }
                catch (Exception)
                {
                    year=1;
                }

                return getCaptionMoneyShow(year,captionEx);
            }
        }

        /// <summary>
        /// Returns a fixed 5 to the base class.
        /// </summary>
        public override int DataColFrozen
        {
            get { return 5; }
        }

        /// <summary>
        /// Only builds the command and does not run it. The caller executes it on the shared
        /// connection, and ParameterDefine turns the given row object into the parameter values.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand command = new SqlCommand();
            command.Connection = (SqlConnection) this.m_Connection;
            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "GS_MoneyFLow_detail_Select";

            SqlParameter[] array = ParameterDefine.get_SELECT_MoneyFlow(row);

            for (int i = 0; i < array.Length; i++)
                command.Parameters.Add(array[i]);

            return command;
        }

        /// <summary>
        /// Mirrors Get_SelectCommand, but uses the update procedure and update parameters.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand command = new SqlCommand();
            command.Connection = (SqlConnection) this.m_Connection;
            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "GS_MoneyFLow_detail_Update"; 

            SqlParameter[] array = ParameterDefine.get_UPDATE_MoneyFlow(row);

            for (int i = 0; i < array.Length; i++)
                command.Parameters.Add(array[i]);

            return command;
        }

        /// <summary>
        /// Every step sits inside one catch-all. If a key cell cannot be parsed, or a money cell
        /// cannot be cast to decimal, the cell is drawn with the grid's normal text and style.
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                //合计类的数参数为0时,不显示
                int preCol = grid.ColFixed;
                int sortid = int.Parse(grid[e.Row, preCol + PrjMoneyFlowDetailCols.colmoneysort].ToString());
                int preID = int.Parse(grid[e.Row, preCol + PrjMoneyFlowDetailCols.colTreeID].ToString());
                int preSortID = int.Parse(grid[e.Row, preCol + PrjMoneyFlowDetailCols.colSortID].ToString());
                // Covers every money column from the investment total through YP25. A magnitude
                // below 0.00001 is shown as blank, so a cell holding 0.000004 reads as empty,
                // while 0.5 is still shown.
                if ((e.Col >= preCol + PrjMoneyFlowDetailCols.coltotalMoney) && (e.Col <= preCol + PrjMoneyFlowDetailCols.colYP25))
                {
                    if(Math.Abs((decimal)grid[e.Row, e.Col])<0.00001m)
                        e.Text = "";                
                }
                //预算等四张表中建安和设备列颜色
                if ((preID == -250) || (preID == -200))
                {
                    // In tree -250 and -200 rows, the percentage cell is tinted unless the
                    // money-sort value is 1, 2, 3, 6 or 8. These are the same sort values that
                    // OnBeforeEdit locks for tree -250. StyleNew gives the cell a style of its
                    // own, so the colour stays on the cell after this draw.
                    if ((e.Col == preCol + PrjMoneyFlowDetailCols.colSomeperccent) && (sortid != 1) && (sortid != 2) && (sortid != 3) && (sortid != 6) && (sortid != 8))
                    {
                        grid.GetCellRange(e.Row, e.Col).StyleNew.BackColor = Color.YellowGreen;
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        //获得实际的费用列的标题
        private string getCaptionMoneyShow(int year,string oldCaption)
        {
            string pattern = @"YP[0-9]+";
            Regex reg = new Regex(pattern,RegexOptions.Compiled);
            MatchCollection matches = reg.Matches(oldCaption);
            // The number of renamed columns is the smaller of the match count and the year count.
            // For example, year = 3 turns YP1, YP2 and YP3 into 第1年, 第2年 and 第3年 and leaves YP4
            // through YP25 unchanged. A year above 25 is capped at the 25 matches, and a year of 0
            // or less renames nothing.
            int endPos = matches.Count < year ? matches.Count : year;
            
            for (int i = endPos-1; i >= 0; --i)
            {
                string replacedString = "第" + (i + 1) +"年";
                oldCaption = CommonCSharp.Function.ReplaceStringRange(oldCaption, replacedString, matches[i].Index, matches[i].Length);
            }
            
            return oldCaption;
        }

        //父grid行改变时，更新资金流中间过渡表               
        public override void OnParentGrid_SelChange(BaseGrid parendGrid, BaseGrid theGrid)
        {
            if (parendGrid == null)
                return;

            // Ignores a selection on a fixed header row or past the last row, so the detail grid
            // and its label keep their previous state.
            if ((parendGrid.Row < parendGrid.Rows.Fixed) || (parendGrid.Row >= parendGrid.Rows.Count))
                return;

            Row row = parendGrid.Rows[parendGrid.Row];

            // Both ids start at -9000. A parent row whose ids fail to parse still triggers a
            // reload, using -9000 in place of each id that did not parse.
            int sortid = -9000;
            int treeid = -9000;
            try
            {
                sortid = int.Parse(row[parendGrid.ColFixed + PrjMoneyFlowCols.colSortID].ToString());
                treeid = int.Parse(row[parendGrid.ColFixed + PrjMoneyFlowCols.colTreeID].ToString());
            }
            catch (Exception )
            {

            }
            ArrayList al = new ArrayList();
            al.Add(sortid);
            al.Add(treeid);
            try
            {
                // The list passes the sort id first and the tree id second. A failed reload goes
                // to the shared exception handler, and the label is updated after it anyway.
                TheGrid.UpdateData(true, al, null);
            }
            catch (Exception theE)
            {
                ExceptionFinction.HandleOtherExption(theE, null);
            }

            // Requires the detail grid's UserData to hold a Label, because the cast runs on every
            // selection change.
            Label theLabel = (Label)TheGrid.UserData;
            
            if (treeid == -250)
            {
                theLabel.Text = "资金流详细: 当前可输入或修改建筑工程各项比例参数";
                theLabel.ForeColor = Color.Red;
            }
            else if (treeid == -200)
            {
                theLabel.Text = "资金流详细: 当前可输入或修改设备安装工程各项比例参数";
                theLabel.ForeColor = Color.Red;
            }
            else
            {
                     // Leaf parent rows with sort id 6 or 7 return early, so the red
                     // arrival-period message is not overwritten by the black default below.
                     if(IshaveNoSon(row))
                         switch (sortid)
                         {
                             case 6:
                             case 7:
                                 theLabel.Text = "资金流详细: 当前可输入或修改设备到货周期参数";
                                 theLabel.ForeColor = Color.Red;
                                 return;
                             default:
                                 break;
                         }
                     theLabel.Text = "资金流详细:";
                     theLabel.ForeColor = Color.Black;
            }
        }

        /// <summary>
        /// Applies its rules one after another, and a later assignment to e.Cancel overrides an
        /// earlier one, so their order sets the result. For example, take a parent in tree -250
        /// with sort id 1, a detail row with money-sort 4, and the percentage column. Step two
        /// locks the cell, the tree -250 rule unlocks it, and the final list leaves it unlocked
        /// because 4 is not in that list. With money-sort 2 instead, the final list locks it again.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);

            // If the parent grid has no valid current row, only the base class rules apply.
            if ((grid.ParentGrid.Row < grid.ParentGrid.Rows.Fixed) || (grid.ParentGrid.Row >= grid.ParentGrid.Rows.Count))
                return;

            Row rowParent = grid.ParentGrid.Rows[grid.ParentGrid.Row];
            
            int preSortID=int.Parse(grid[grid.Row, grid.Cols.Fixed + PrjMoneyFlowDetailCols.colmoneysort].ToString());
            int sortid = -9000;
            int treeid = -9000;
            try
            {
                sortid = int.Parse(rowParent[grid.ParentGrid.ColFixed + PrjMoneyFlowCols.colSortID].ToString());
                treeid = int.Parse(rowParent[grid.ParentGrid.ColFixed + PrjMoneyFlowCols.colTreeID].ToString());
            }
            catch (Exception)
            {

            }
            
            // A detail grid under a parent that has children allows only name and code edits,
            // unless a later rule unlocks a cell.
            if ((e.Col != grid.Cols.Fixed + PrjMoneyFlowDetailCols.colname) 
                && (e.Col != grid.Cols.Fixed + PrjMoneyFlowDetailCols.colcode))
            {
                if(!IshaveNoSon(rowParent)) //有子节点
                    e.Cancel = true;
            }

            // The percentage, fixture-year and total columns start locked. Only the tree-specific
            // rules and the arrival-period rule below can reopen them.
            if ((e.Col == grid.Cols.Fixed + PrjMoneyFlowDetailCols.colSomeperccent)
                || (e.Col == grid.Cols.Fixed + PrjMoneyFlowDetailCols.colfitureyear)
                || (e.Col == grid.Cols.Fixed + PrjMoneyFlowDetailCols.coltotalMoney))
            {
                e.Cancel = true;
            }

            // Unlocks the percentage even when the parent has children, because it runs after the
            // non-leaf lock.
            if ((treeid == -250)
                && (sortid==1) 
                && (e.Col == grid.Cols.Fixed + PrjMoneyFlowDetailCols.colSomeperccent))
            {
                e.Cancel = false;
            }

            if ((treeid == -200) 
                && (sortid == 4)
                && (e.Col == grid.Cols.Fixed + PrjMoneyFlowDetailCols.colSomeperccent))
            {
                e.Cancel = false;
            }

            //实现设备到货周期在修改时会出现输入框
            if (IshaveNoSon(rowParent))
                switch (sortid)
                {
                    case 6:
                    case 7:
                        // Reopens the fixture-year column only for detail rows whose money-sort is
                        // 2, under a leaf parent with sort id 6 or 7.
                        if ((preSortID == 2)
                            && (e.Col == grid.Cols.Fixed + PrjMoneyFlowDetailCols.colfitureyear))
                        {
                            e.Cancel = false;
                        }
                        break;
                    default:
                        break;
                }

            // The per-year cells are locked whatever the earlier rules decided, so no rule in this
            // method lets them be typed into.
            if ((e.Col >= grid.Cols.Fixed + PrjMoneyFlowDetailCols.colYP1) 
                && (e.Col <= grid.Cols.Fixed + PrjMoneyFlowDetailCols.colYP25))
            {
                e.Cancel = true;
            }
            // Runs last, so in tree -250 rows with these money-sort values even an unlocked
            // percentage cell is locked again. The tree -200 list below leaves out 1.
            if (treeid == -250)
            {
                switch (preSortID)
                {
                    case 1:
                    case 2:                         
                    case 3:
                    case 6:
                    case 8:
                        if ((e.Col != grid.Cols.Fixed + PrjMoneyFlowDetailCols.colname)
                        && (e.Col != grid.Cols.Fixed + PrjMoneyFlowDetailCols.colcode))
                            e.Cancel = true;
                        break;
                    default:
                        break;
                }
            }
            if (treeid == -200)
            {
                switch (preSortID)
                {
                    case 2:
                    case 3:
                    case 6:
                    case 8:
                        if ((e.Col != grid.Cols.Fixed + PrjMoneyFlowDetailCols.colname)
                            && (e.Col != grid.Cols.Fixed + PrjMoneyFlowDetailCols.colcode))
                            e.Cancel = true;
                        break;
                    default:
                        break;
                }
            }
        }

        //对于叶子节点返回true,否则返回false
        private bool IshaveNoSon(Row row)
        {
            // A row with no child nodes counts as a leaf. Its result decides both the label text
            // and the editing rules.
            return TreeFunction.NodeIsLeaf(row.Node);
        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);

            //调整Memo列的字符串,当编辑时为编辑风格="aaa|bbb|ccc"
            (grid.Cols[grid.ColFixed + PrjMoneyFlowDetailCols.colMemo] as RowCol).ComboList = "||次要设备";
        }

        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.AfterEdit(grid, e);
            //修改编号时，父grid中对应的值相应改变
            if (e.Col == grid.ColFixed 
                + PrjMoneyFlowDetailCols.colcode)
            {
                // Writes into the parent grid's current row at the same absolute column index. The
                // code column must therefore be at the same position in both grids.
                grid.ParentGrid[grid.ParentGrid.Row, e.Col] = grid[e.Row, e.Col].ToString();
            }
        }
    }

    //资金流表
    public class PrjMoneyYyearCols
    {
        /// <summary>
        /// These offsets are added to a grid's fixed-column count, like the other column classes
        /// here.
        /// </summary>
        public static int colSortID = 0;
        public static int colTreeID = 1;
        public static int colTreecode = 2;

        public static int colcode=3;
        public static int colname=4;

        public static int coltotalMoney=5; //投资合计
        /// <summary>
        /// From here to 55 the per-year columns alternate between a Y and a YP entry. Year n sits
        /// at 4 + 2n and its YP partner at 5 + 2n, so year 3 is at 10 and YP3 at 11.
        /// </summary>
        public static int colY1 = 6;
        public static int colYP1 = 7;
        public static int colY2 = 8;
        public static int colYP2 = 9;
        public static int colY3 = 10;
        public static int colYP3 = 11;
        public static int colY4 = 12;
        public static int colYP4 = 13;
        public static int colY5 = 14;
        public static int colYP5 = 15;
        public static int colY6 = 16;
        public static int colYP6 = 17;
        public static int colY7 = 18;
        public static int colYP7 = 19;
        public static int colY8 = 20;
        public static int colYP8 = 21;
        public static int colY9 = 22;
        public static int colYP9 = 23;
        public static int colY10 = 24;
        public static int colYP10 = 25;
        public static int colY11 = 26;
        public static int colYP11 = 27;
        public static int colY12 = 28;
        public static int colYP12 = 29;
        public static int colY13 = 30;
        public static int colYP13 = 31;
        public static int colY14 = 32;
        public static int colYP14 = 33;
        public static int colY15 = 34;
        public static int colYP15 = 35;
        public static int colY16 = 36;
        public static int colYP16 = 37;
        public static int colY17 = 38;
        public static int colYP17 = 39;
        public static int colY18 = 40;
        public static int colYP18 = 41;
        public static int colY19 = 42;
        public static int colYP19 = 43;
        public static int colY20 = 44;
        public static int colYP20 = 45;
        public static int colY21 = 46;
        public static int colYP21 = 47;
        public static int colY22 = 48;
        public static int colYP22 = 49;
        public static int colY23 = 50;
        public static int colYP23 = 51;
        public static int colY24 = 52;
        public static int colYP24 = 53;
        public static int colY25 = 54;
        public static int colYP25 = 55;

        /// <summary>
        /// The memo and year-flag columns follow directly after the last YP pair, which ends at 55.
        /// </summary>
        public static int colMemeo=56;

        public static int colismoneyYear = 57;    
    } 
}
