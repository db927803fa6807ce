/*
 * Drives the grid of hand-calculated price items: it defines the grid's captions and edit rules,
 * supplies the stored-procedure commands that save rows to the PriceManual table, and keeps each
 * item's formula rows in PriceManualCAL in step with it. Edits to the hand flag, unit, grade, area
 * or engineering type either run a bulk SQL recalculation, chosen by TheGlobalRationSort.ID and
 * TheItemForm._type, or copy a price from the formula grid held in TheModule.m_PrjManualCalSL and
 * re-run FormulaChanged on each of its rows. The current row's grade, area kind and engineering
 * type are turned into a ManualConst table kept in that row's UserData; RowColChange and AfterEdit
 * both refresh it. CopyTo/PasteFrom and ExportFile/ImportFile carry an item together with its
 * formula rows, and ImportFile reads tables in the order ExportFile writes them.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data.SqlClient;
using System.Data;
using System.Drawing;
using ZalbeRex;
using ZalbeRex.Dialog.Common;
using ZalbeRex.Static;
using C1.Win.C1FlexGrid;
using VbLibrary;
using System.Windows.Forms;
using C1.Win.C1Command;
using ZalbeRex.Function;
using ZalbeRex.Dialog.ManualConst;

namespace ZalbeRex.PrjManualCal
{
    /// <summary>
    /// Data-access layer for the manual price grid; columns are addressed as ColFixed (or
    /// Cols.Fixed) plus a PrjManualSLCols offset, both in grid cells and in DataRow indexes.
    /// </summary>
    public class PrjManualSL : PrjDataAccess
    {
        public PrjManualSL()
            : base()
        {

        }

        /// <summary>
        /// Keeps the first three data columns frozen while the grid scrolls horizontally.
        /// </summary>
        public override int DataColFrozen
        {
            get { return 3; }
        }

        /// <summary>
        /// Returns the pipe-separated captions, one per column in order, after applying the label
        /// swaps chosen by the current ration sort and item type.
        /// </summary>
        public override string GridCaption
        {
            get
            {
                // The swaps are applied one after another, so later ones act on the result of
                // earlier ones: for ID 90023 with _type 4, "级别" is already "JB" when the _type 4
                // block runs, so its "定额人工等级" replacement finds nothing to change.
                string demo = "allowEdit|编号|名称|Spell|地区系数|工程类别|级别|单位|预算单价|基价|是否手算|备注";

                if (
                     TheGlobalRationSort.ID == 85000 || TheGlobalRationSort.ID == 86001)
                {
                    demo = demo.Replace("地区系数", "DXXS").Replace("工程类别", "GCLB");
                }
                if (TheGlobalRationSort.ID == 90017)
                {
                    demo = demo.Replace("地区系数", "地区类别").Replace("工程类别", "GCLB");
                }

                if (TheGlobalRationSort.ID == 500
                   && TheItemForm.m_PrjModule.m_PrjProperty.is2014)
                {//湖北2014和2013定额页面不一样
                    demo = demo.Replace("地区系数", "DXXS").Replace("工程类别", "GCLB");
                }
                if (TheGlobalRationSort.ID == 90023)
                {
                    demo = demo.Replace("地区系数", "DXXS").Replace("工程类别", "GCLB").Replace("级别", "JB");
                }
                if (TheItemForm._type == 4)
                {//装配式建筑
                    demo = demo.Replace("地区系数", "DXXS").Replace("工程类别", "GCLB")
                        .Replace("级别", "定额人工等级");
                }



                return demo;
            }
            // A caption assigned from outside is passed to the base class; the getter above never
            // reads it back.
            set
            {
                base.GridCaption = value;
            }
        }


        /// <summary>
        /// The select procedure takes no parameters; like the other command builders, this creates
        /// a new command on m_Connection on every call.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {

            SqlCommand cmd = new SqlCommand();
            cmd.Connection = this.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_Manual_Select";
            return cmd;
        }

        /// <summary>
        /// Builds the update-procedure call with the parameters ParameterDefine derives from the
        /// given row; ImportFile also calls this to build its update command.
        /// </summary>
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = this.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_Manual_Update]".Trim();
            // Each parameter is added one by one onto the newly built command.
            SqlParameter[] p = ParameterDefine.get_UPDATE_MANUAL(row);
            for (int i = 0; i < p.Length; i++)
            {
                cmd.Parameters.Add(p[i]);
            }
            return cmd;
        }

        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = this.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_Manual_Delete]";
            SqlParameter[] p = ParameterDefine.get_DELETE_MANUAL(row);
            for (int i = 0; i < p.Length; i++)
            {
                cmd.Parameters.Add(p[i]);
            }
            return cmd;
        }

        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = this.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_Manual_Insert]";
            SqlParameter[] p = ParameterDefine.get_INSERT_MANUAL(row);
            for (int i = 0; i < p.Length; i++)
            {
                cmd.Parameters.Add(p[i]);
            }
            return cmd;
        }

        /// <summary>
        /// Doubles each single quote so the value can sit inside a quoted T-SQL literal, for
        /// example O'Neil becomes O''Neil; null becomes an empty string.
        /// </summary>
        private static string EscapeSql(object value)
        {
            return value == null ? "" : value.ToString().Replace("'", "''");
        }

        /// <summary>
        /// Produces the next free code of the form A plus four digits, by reading characters 2 to 5
        /// of the existing PriceManual codes.
        /// </summary>
        private string getAutoGljCode()
        {

            // RIGHT(LEFT(code,5),4) takes characters 2 to 5, so for A0041 it yields 0041; the
            // BETWEEN filter limits the maximum to four-character values in that range.
            string sql =
"SELECT max(RIGHT(LEFT(GljCode, 5), 4)) AS num  FROM PriceManual  WHERE RIGHT(LEFT(GljCode, 5),4) BETWEEN '0000' and '9999'"
;
            object objNum = TheModule.ExecuteScalar(CommandType.Text, sql);
            int num = 0;
            try
            {
                // If the scalar cannot be parsed, for instance when no code matches, the exception
                // goes to the handler and num stays 0, so the result is A0001.
                num = int.Parse(objNum.ToString());
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex);
            }
            // The format 0### always prints at least four digits, so a maximum of 0041 gives 42
            // and then "A0042".
            string glj = "A" + (num + 1).ToString("0###");
            return glj;
        }

        /// <summary>
        /// Fills the new DataRow before it is inserted: code, unit and name come from the grid row,
        /// every other listed field gets a fixed default.
        /// </summary>
        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            if (dRow != null)
            {
                dRow[PrjManualSLCols.isbyhand] = false;
                dRow[PrjManualSLCols.AllowDelete] = true;
                dRow[PrjManualSLCols.GljCode] = _gridRow[colFixed + PrjManualSLCols.GljCode];
                dRow[PrjManualSLCols.LimitPrice] = 0;
                dRow[PrjManualSLCols.Price] = 0;
                dRow[PrjManualSLCols.AreaKind] = 6;
                dRow[PrjManualSLCols.EngineeType] = 0;
                if (TheGlobalRationSort.ID == 500)//湖北项目定额级别和非手算内容的预算价格有关联
                    dRow[PrjManualSLCols.Grade] = 14;
                else
                    dRow[PrjManualSLCols.Grade] = 0;
                dRow[PrjManualSLCols.Unit] = _gridRow[colFixed + PrjManualSLCols.Unit];
                dRow[PrjManualSLCols.Name] = _gridRow[colFixed + PrjManualSLCols.Name];
            }
        }

        /// <summary>
        /// Shows the new-code dialog and stages its result in a grid row, setting both ref flags to
        /// true whether or not the dialog is confirmed; a null return means the dialog was
        /// cancelled.
        /// </summary>
        public override Row GetGridRowFromAddForm(BaseGrid grid, ref bool isAdd, ref bool isNeedGljcode)
        {
            isNeedGljcode = true;
            isAdd = true;
            // The staging row is the last fixed row, Rows.Fixed - 1, not a data row.
            Row row = grid.Rows[grid.Rows.Fixed - 1];
            NewGljCode ngc = new NewGljCode(TheModule, 1);
            ngc.ShowDialog();
            //更新grid显示
            if (ngc.isCanAdd)
            {
                row[grid.ColFixed + PrjManualSLCols.AllowDelete] = true;
                row[grid.ColFixed + PrjManualSLCols.GljCode] = ngc._gljcode;
                row[grid.ColFixed + PrjManualSLCols.isbyhand] = false;
                row[grid.ColFixed + PrjManualSLCols.Price] = 0;
                row[grid.ColFixed + PrjManualSLCols.AreaKind] = 6;
                row[grid.ColFixed + PrjManualSLCols.EngineeType] = 0;
                row[grid.ColFixed + PrjManualSLCols.Grade] = 0;
                row[grid.ColFixed + PrjManualSLCols.Unit] = ngc._unit;
                row[grid.ColFixed + PrjManualSLCols.Name] = ngc._name;
                return row;
            }
            else
                return null;
        }

        /// <summary>
        /// After the base drawing, marks rows whose AllowDelete is true with a blue "*" in the
        /// header column and blanks near-zero prices; any exception leaves the base result as
        /// drawn.
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            decimal dec = new decimal(0);
            try
            {
                base.OnDrawOwnerCell(grid, e);

                if (e.Row < grid.Rows.Fixed
                    || e.Row >= grid.Rows.Count)
                    return;

                if (e.Col < 0 || e.Col >= grid.Cols.Count)
                    return;

                // col is the data-column offset, so -1 is the column just left of the first data
                // column.
                int col = e.Col - grid.ColFixed;
                if (col == -1)
                    if ((bool)grid[e.Row, grid.ColFixed + PrjManualSLCols.AllowDelete])
                    {
                        e.Text = "*";
                        e.Style = grid.Styles.Add("new");
                        e.Style.ForeColor = System.Drawing.Color.Blue;
                    }
                // Cells that fail to parse as decimal are treated as 0 and therefore drawn blank
                // as well.
                if (col == PrjManualSLCols.Price || col == PrjManualSLCols.LimitPrice)
                {
                    try
                    {
                        dec = decimal.Parse((grid[e.Row, e.Col]).ToString());
                    }
                    catch (Exception)
                    {
                        dec = new decimal(0);
                    }
                    // new decimal(1,0,0,false,4) is 0.0001, so a price of 0.00004 is shown empty
                    // while 0.0001 is shown.
                    if (Math.Abs(dec) < (new decimal(1, 0, 0, false, 4)))
                        e.Text = "";
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Lets a row be deleted only when its AllowDelete cell is true, warning otherwise; if the
        /// cell cannot be cast to bool, canDelete is left as the caller set it.
        /// </summary>
        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            bool allowDelete = false;
            try
            {
                allowDelete = (bool)grid[row, grid.ColFixed + PrjManualSLCols.AllowDelete];
                if (!allowDelete)
                    Resource.ShowWarning("WAR_CANNOT_DELETE");
                canDelete = allowDelete;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Sets up the unit list, the two-decimal price formats and the lookup maps that show area
        /// kind, grade and engineering type as text, using the project's RationSortID for area and
        /// grade.
        /// </summary>
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            grid.Cols[grid.ColFixed + PrjManualSLCols.Unit].ComboList = "工日|工时|组班|组日|%|元|元/人年";
            grid.Cols[grid.ColFixed + PrjManualSLCols.LimitPrice].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjManualSLCols.Price].Format = "0.00";
            ManualAreaDic mAreaDic = new ManualAreaDic(TheModule, TheModule.m_PrjProperty.RationSortID);
            grid.Cols[grid.ColFixed + PrjManualSLCols.AreaKind].DataMap = mAreaDic.dic;
            grid.Cols[grid.ColFixed + PrjManualSLCols.AreaKind].TextAlign = TextAlignEnum.LeftCenter;
            ManualGradeDic mGradeDic = new ManualGradeDic(TheModule, TheModule.m_PrjProperty.RationSortID);
            grid.Cols[grid.ColFixed + PrjManualSLCols.Grade].DataMap = mGradeDic.dic;
            grid.Cols[grid.ColFixed + PrjManualSLCols.Grade].TextAlign = TextAlignEnum.LeftCenter;

            EngineeType mEngineerDic = new EngineeType();
            grid.Cols[grid.ColFixed + PrjManualSLCols.EngineeType].DataMap = mEngineerDic.dic;
            grid.Cols[grid.ColFixed + PrjManualSLCols.EngineeType].TextAlign = TextAlignEnum.LeftCenter;

            // The flag keeps the RowColChange handler from being attached again when the grid is
            // shown more than once, which would run RefreshManualOption several times per move.
            if (!IsAtatched)
            {
                TheGrid.RowColChange += new EventHandler(TheGrid_RowColChange);
                IsAtatched = true;
            }
        }
        /// <summary>
        /// Set once the RowColChange handler has been attached to TheGrid.
        /// </summary>
        private bool IsAtatched = false;

        /// <summary>
        /// Cancels edits to cells that must stay fixed; later checks only run when the earlier ones
        /// did not already decide.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            int FixCol = grid.Cols.Fixed;
            // The flag, code and spell columns are never editable through the grid.
            if (e.Col == FixCol + PrjManualSLCols.AllowDelete
                || e.Col == FixCol + PrjManualSLCols.GljCode
                || e.Col == FixCol + PrjManualSLCols.Spell
                )
            {
                e.Cancel = true;
            }
            else if (e.Col == FixCol + PrjManualSLCols.GljCode && !(bool)grid[e.Row, FixCol + PrjManualSLCols.AllowDelete])
            {
                e.Cancel = true;
            }
            else
            {
                // Price can be typed only on rows marked as hand-calculated; otherwise it comes
                // from the formula grid (see AfterEdit).
                if (e.Col == FixCol + PrjManualSLCols.Price)
                    if (!(bool)grid[e.Row, FixCol + PrjManualSLCols.isbyhand])
                    {
                        e.Cancel = true;
                        return;
                    }
                // Rows whose unit is "%" or "元", or whose code is A5000, keep their area kind,
                // engineering type, grade and unit fixed.
                if (e.Col == FixCol + PrjManualSLCols.AreaKind
                    || e.Col == FixCol + PrjManualSLCols.EngineeType
                    || e.Col == FixCol + PrjManualSLCols.Grade
                    || e.Col == FixCol + PrjManualSLCols.Unit)
                    if ("%".Equals(grid[e.Row, FixCol + PrjManualSLCols.Unit])
                        || "元".Equals(grid[e.Row, FixCol + PrjManualSLCols.Unit])
                        || "A5000".Equals(grid[e.Row, FixCol + PrjManualSLCols.GljCode])
                        )
                        e.Cancel = true;

                // For this ration sort the area column is read-only on every row, whatever the
                // unit.
                if (TheGlobalRationSort.ID == 90017)
                {
                    if (e.Col == FixCol + PrjManualSLCols.AreaKind)
                
                        e.Cancel = true;

                    
                }
            }
        }

        /// <summary>
        /// 传入的这个是2014状态下的手算项修改
        /// </summary>
        public void Update2014manual0Nofresh()
        {

            // Runs a stored SQL script taken from the resource table, choosing the script key by
            // ration sort; it does not refresh the grid, so callers follow it with
            // TheGrid.UpdateData(true).
            if (TheGlobalRationSort.ID == 90023)
            {


                TheModule.ExecuteNonQuery(CommandType.Text, VbLibrary.Resource.Items["20161206_hn_computeManul"]);
            }
            else
                TheModule.ExecuteNonQuery(CommandType.Text, VbLibrary.Resource.Items["201503_computManul2014"]);
        }

        /// <summary>
        /// 更新非政策的手算费用
        /// </summary>
        public void UpdateFdCGCmanual()
        {
            // Non-manual rows whose grade is outside 124 to 130 keep their
            // current price.
            string sql = String.Format(" update dbo.PriceManual set Price= case Grade when 124 then  9.46    when 125 then  6.99  when 126 then  5.44  " +
" when 127 then  4.46     when 128 then  33.27   when 129 then  36.09    when 130 then  47.33 else Price end  where isbyhand <>1");
            // The statement carries no parameters; the String.Format call leaves the text as
            // written.
            TheModule.ExecuteNonQuery(CommandType.Text, sql);

        }
        /// <summary>
        /// Reacts to a finished cell edit; the first two branches recompute prices in the database
        /// and reload the grid, the last one works row by row through the formula grid.
        /// </summary>
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            int FixCol = grid.Cols.Fixed;

            if (TheGlobalRationSort.ID == 500 && TheItemForm.m_PrjModule.m_PrjProperty.is2014)//湖北省2013采用2014的计算规则
            {
                if (e.Col == FixCol + PrjManualSLCols.isbyhand || e.Col == FixCol + PrjManualSLCols.Grade)
                {
                    Update2014manual0Nofresh();
                    TheGrid.UpdateData(true);
                }
            }
            else if (TheItemForm._type == 4)
            { //装配式建筑

                // Within the item-type-4 branch, this sort reuses the script-based update while
                // all others use the fixed grade price table in UpdateFdCGCmanual.
                if (TheGlobalRationSort.ID == 90022)
                {
                    if (e.Col == FixCol + PrjManualSLCols.isbyhand || e.Col == FixCol + PrjManualSLCols.Grade)
                    {
                        Update2014manual0Nofresh();
                        TheGrid.UpdateData(true);
                    }
                }
                else
                {
                    if (e.Col == FixCol + PrjManualSLCols.isbyhand || e.Col == FixCol + PrjManualSLCols.Grade)
                    {
                        UpdateFdCGCmanual();
                        TheGrid.UpdateData(true);
                    }
                }
            }
            else
            {
                // price defaults to 0 and isbyhand to true, so an unreadable flag cell is treated
                // as still hand-calculated and no price is copied.
                decimal price = new decimal(0);
                bool isbyhand = true;
                // Turning the hand flag off replaces the row's price with the price of the formula
                // row flagged as the price row.
                if (e.Col == FixCol + PrjManualSLCols.isbyhand)
                {
                    try
                    {
                        isbyhand = bool.Parse(grid[e.Row, e.Col].ToString());
                    }
                    catch (Exception)
                    {
                        isbyhand = true;
                    }
                    if (!isbyhand)
                    {
                        BaseGrid manualCalGrid = TheModule.m_PrjManualCalSL.TheGrid;
                        // An empty formula grid, with no rows past the fixed ones, gives a price
                        // of 0; a cell that fails to parse also gives 0.
                        if (manualCalGrid.Rows.Count <= manualCalGrid.Rows.Fixed)
                            price = new decimal(0);
                        else
                        {
                            try
                            {
                                price = decimal.Parse(manualCalGrid[getselectRow(manualCalGrid),
                                    manualCalGrid.Cols.Fixed + PrjManualCalSLCols.ColPrice].ToString());
                            }
                            catch (Exception)
                            { price = new decimal(0); }
                        }
                        grid[e.Row, FixCol + PrjManualSLCols.Price, true] = price;
                    }
                }

                // Only a change to "%" acts here; other unit values pass through to the refresh
                // below.
                if (e.Col == FixCol + PrjManualSLCols.Unit)
                {
                    //如果选中%,则把数据库里的该往的公式全部删掉
                    object txtUnit = grid[e.Row, FixCol + PrjManualSLCols.Unit];
                    object gljcode = grid[e.Row, FixCol + PrjManualSLCols.GljCode];
                    // Choosing "%" removes the item's formula rows from PriceManualCAL, marks the
                    // row hand-calculated with price 0, and reloads the formula grid.
                    if ("%".Equals(txtUnit))
                    {
                        string sql = "delete PriceManualCAL where GljCode='{0}'";
                        sql = string.Format(sql, EscapeSql(gljcode));
                        // The third indexer argument is passed as true on these writes, as in the
                        // other programmatic writes in this class.
                        grid[e.Row, FixCol + PrjManualSLCols.isbyhand, true] = 1;
                        grid[e.Row, FixCol + PrjManualSLCols.Price, true] = 0;

                        TheModule.ExecuteNonQuery(CommandType.Text, sql);
                        TheModule.m_PrjManualCalSL.TheGrid.UpdateData(true);
                    }
                }
                // Runs after every edit in this branch, before the loop below, so the current
                // row's constant table is rebuilt from its new grade, area and type first.
                RefreshManualOption();

                // A change to any of these three fields re-runs FormulaChanged on every data row
                // of the formula grid.
                if (e.Col == FixCol + PrjManualSLCols.AreaKind
                    || e.Col == FixCol + PrjManualSLCols.EngineeType
                    || e.Col == FixCol + PrjManualSLCols.Grade
                    )
                {
                    BaseTree manualCalGrid = (BaseTree)TheModule.m_PrjManualCalSL.TheGrid;
                    for (int r = manualCalGrid.Rows.Fixed; r < manualCalGrid.Rows.Count; r++)
                    {
                        manualCalGrid.PrjDataAccess.TheModule.m_PrjManualCalSL.FormulaChanged(manualCalGrid, r);
                    }
                }
            }
        }
        /// <summary>
        /// 定位到公式表中选择为几式的那一行
        /// </summary>
        /// <param name="grid"></param>
        /// <returns></returns>
        private int getselectRow(BaseGrid grid)
        {
            // Starts at row 1 and returns 1 when no row is flagged, so with IsPrice true only on
            // row 3 the result is 3, and with none flagged it is 1.
            int rows = 1;
            bool isShi = false;
            // The first row with the flag wins; later flagged rows are ignored.
            for (int i = 1; i < grid.Rows.Count; i++)
            {
                try
                {
                    isShi = bool.Parse(grid[i, grid.Cols.Fixed + PrjManualCalSLCols.ColIsPrice].ToString());
                }
                catch (Exception)
                {
                    // Any cell that does not parse as bool ends the search at once with row 1.
                    return 1;
                }
                if (isShi)
                {
                    rows = i;
                    break;
                }
            }
            return rows;

        }

        /// <summary>
        /// Fires whenever the grid cursor moves, including when CalaclateAllPrice sets TheGrid.Row.
        /// </summary>
        private void TheGrid_RowColChange(object sender, EventArgs e)
        {
            RefreshManualOption();
        }

        /// <summary>
        /// Builds a ManualConst from the current row's grade, area kind and engineering type and
        /// stores its ConstTable in that row's UserData; any parse or lookup failure leaves
        /// UserData as it was.
        /// </summary>
        private void RefreshManualOption()
        {
            try
            {
                try
                {
                    // All three cells must parse as integers; an empty or non-numeric cell throws
                    // and skips the update.
                    int grade = int.Parse(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjManualSLCols.Grade].ToString());
                    int areaKind = int.Parse(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjManualSLCols.AreaKind].ToString());
                    int engineeType = int.Parse(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjManualSLCols.EngineeType].ToString());
                    ManualConst mc = new ManualConst(TheModule,
                        grade,
                        areaKind,
                        engineeType);
                    TheGrid.Rows[TheGrid.Row].UserData = mc.ConstTable;
                }
                catch (Exception)
                {
                }

            }
            finally
            {
            }
        }

        /// <summary>
        /// After the base insert, moves the cursor to the first grid row whose code equals the
        /// inserted row's code; if none matches, the cursor stays where it was.
        /// </summary>
        public override void OnAfterInsertRow(BaseGrid grid, DataRow row)
        {
            base.OnAfterInsertRow(grid, row);
            object gljcode = row[PrjManualSLCols.GljCode];//插入后光标定位到插入行
            foreach (Row _row in TheGrid.Rows)
            {
                object obj = _row[TheGrid.ColFixed + PrjManualSLCols.GljCode];
                if (gljcode.Equals(obj))
                {
                    TheGrid.Row = _row.Index;
                    break;
                }
            }
        }


        /// <summary>
        /// 根据选项卡，重新计算手工计算项人工、材料、机械、费用
        /// </summary>
        public void CalaclateAllPrice()
        {
            if (TheGlobalRationSort.ID == 85000)
            {
                // Area kind 6 is the fallback when PriceManual is empty or its first value does
                // not parse.
                int areaKind = 6;
                try
                {
                    areaKind = int.Parse(TheModule.ExecuteDataset(CommandType.Text, "select top 1 areakind from dbo.PriceManual").Tables[0].Rows[0][0].ToString());
                }
                catch (Exception)
                {
                }

                // Copies the chosen area's AreaQuotiety into both Hinge and WaterAndRiver of
                // auxiliary row ID 1.
                string updateStr = string.Format("UPDATE A set A.Hinge= B.AreaQuotiety,A.WaterAndRiver= B.AreaQuotiety from  "
                        + " dbo.PriceManualAuxiliary A ,dbo.PriceManualArea B  WHERE A.ID=1 and B.ID={0}", areaKind);
                TheModule.ExecuteNonQuery(CommandType.Text, updateStr);
            }

            // The loop starts at row 0, so fixed rows are visited too.
            for (int i = 0; i < TheGrid.Rows.Count; i++)
            {
                // Moving the cursor raises RowColChange, which rebuilds that row's constant table
                // before its formula rows are recalculated below.
                TheGrid.Row = i;
                BaseTree manualCalGrid = (BaseTree)TheModule.m_PrjManualCalSL.TheGrid;
                for (int r = manualCalGrid.Rows.Fixed; r < manualCalGrid.Rows.Count; r++)
                {
                    manualCalGrid.PrjDataAccess.TheModule.m_PrjManualCalSL.FormulaChanged(manualCalGrid, r);
                }
            }
        }

        /// <summary>
        /// Lets the user pick an area kind and engineering type in a dialog, writes them to the
        /// eligible rows, then recalculates all prices.
        /// </summary>
        public void setTypArea_Click(object sender, ClickEventArgs e)
        {
            ManualSelectType frm = new ManualSelectType(this.TheModule);
            frm.ShowDialog();
            // Closing the dialog without confirming changes nothing.
            if (!frm._isOK)
                return;
            else
            {
                try
                {
                    for (int i = TheGrid.Rows.Fixed; i < TheGrid.Rows.Count; i++)
                    {
                        object oUnit = TheGrid[i, TheGrid.ColFixed + PrjManualSLCols.Unit];
                        object oGljCode = TheGrid[i, TheGrid.ColFixed + PrjManualSLCols.GljCode];
                        // Rows with unit "元", "%" or "元/人年", and the A5000 row, keep their area
                        // and type.
                        if (!oUnit.ToString().Trim().Equals("元")
                            && !oUnit.ToString().Trim().Equals("%")
                            && !oUnit.ToString().Trim().Equals("元/人年")
                            && !oGljCode.ToString().Trim().Equals("A5000"))
                        {
                            TheGrid[i, TheGrid.ColFixed + PrjManualSLCols.AreaKind, true] = frm._areaType;
                            TheGrid[i, TheGrid.ColFixed + PrjManualSLCols.EngineeType, true] = frm._Etype;
                        }
                    }
                }
                catch (Exception)
                {

                }
                // Runs even if the loop above stopped on an exception, so rows already set are
                // recalculated along with the rest.
                CalaclateAllPrice();
            }
        }

        /// <summary>
        /// Packs the selected rows into a DataSet: table 0 holds the manual rows and table 1 their
        /// formula rows from PriceManualCAL; an empty selection leaves copyToData as base.CopyTo
        /// set it.
        /// </summary>
        public override void CopyTo(ref object copyToData)
        {
            base.CopyTo(ref copyToData);
            DataSet copyData = new DataSet();
            // Clone copies only the schema, so the selected rows are imported one by one.
            DataTable _dt = TheDataTable.Clone();

            // Covers each row from the top to the bottom of the selection, inclusive.
            int r = TheGrid.Selection.TopRow;
            while (r <= TheGrid.Selection.BottomRow)
            {
                DataRowView drView = (DataRowView)TheGrid.Rows[r].DataSource;
                _dt.ImportRow(drView.Row);
                r++;
            }
            if (_dt.Rows.Count <= 0)
                return;

            StringBuilder sql = new StringBuilder();
            sql.Append("SELECT TreeID, TreeCode, GLjCode, UserCode, Name, Unit, Formula,Price,IsPrice,Memo FROM PriceManualCAL ");
            // The 'Unknown' placeholder opens the IN list so every real code can be appended with
            // a leading comma.
            sql.Append("where GLjCode in('Unknown'");

            object obj_GLjCode;
            foreach (DataRow row in _dt.Rows)
            {
                obj_GLjCode = row[PrjManualSLCols.GljCode];
                sql.Append(",'" + EscapeSql(obj_GLjCode) + "'");
            }
            sql.Append(")");

            string strSelect = sql.ToString();

            DataSet relData = null;
            relData = TheModule.ExecuteDataset(CommandType.Text, strSelect);

            // Marks the copied rows as unchanged so they travel as plain data.
            _dt.AcceptChanges();
            copyData.Tables.Add(_dt);
            if (relData.Tables.Count > 0)
            {
                DataTable dt = relData.Tables[0];
                // A DataTable can belong to only one DataSet, so it is removed from relData before
                // being added to copyData.
                relData.Tables.Remove(dt);

                copyData.Tables.Add(dt);
            }
            copyToData = copyData;
        }
        /// <summary>
        /// Inserts each pasted row under a new code with a two-digit suffix and duplicates the
        /// source item's formula rows under that code.
        /// </summary>
        public override void PasteFrom(DataSet dt)
        {
            base.PasteFrom(dt);

            if (dt.Tables[0].Rows.Count <= 0)
                return;
            foreach (DataRow row in dt.Tables[0].Rows)
            {
                String gljCode = row[PrjManualSLCols.GljCode].ToString().Trim();
                string strnewGljcode = "";
                // A code with a dot, such as A0042.03, is treated as ending in a two-digit suffix:
                // the last two characters are dropped, and the highest suffix stored under A0042.
                // plus one is used, so a highest of 05 gives A0042.06.
                if (gljCode.IndexOf(".", 0) > 0)
                {
                    string sql1 = "select max(right(replace(gljcode,' ',''),2)) from dbo.PriceManual where gljcode like '" +
                        EscapeSql(gljCode.Remove(gljCode.Length - 2, 2)) + "%'";
                    object RightCount = TheModule.ExecuteScalar(CommandType.Text, sql1);
                    int Rightrows = CommonCSharp.Function.ToInt(RightCount, -1, false);
                    Rightrows = Rightrows + 1;
                    // Format 0# pads to two digits; a lookup result of -1 gives the suffix 00.
                    strnewGljcode = gljCode.Remove(gljCode.Length - 2, 2) + Rightrows.ToString("0#");
                }
                else
                {
                    //求没有.的最大的合并数量
                    string sql1 = "select max(right(replace(gljcode,' ',''),2)) from dbo.PriceManual where gljcode like '" + EscapeSql(gljCode) + ".%'";
                    object RightCount = TheModule.ExecuteScalar(CommandType.Text, sql1);
                    int Rightrows = CommonCSharp.Function.ToInt(RightCount, -1, false);
                    Rightrows = Rightrows + 1;
                    // A code without a dot, such as A0042, gets the next suffix after the highest
                    // A0042.xx already stored, for example A0042.04 after A0042.03.
                    strnewGljcode = gljCode + "." + Rightrows.ToString("0#");
                }

                row[PrjManualSLCols.GljCode] = strnewGljcode;
                row[PrjManualSLCols.AllowDelete] = true;
                // The row is saved as added, its changes are accepted, and it is saved again as
                // modified.
                UpdateData(true, row, DataRowState.Added);
                row.AcceptChanges();
                UpdateData(true, row, DataRowState.Modified);

                // The formula rows are copied inside the database from the source code, so the
                // source item must still exist in PriceManualCAL.
                string strInsert = "insert into dbo.PriceManualCAL" +
                        " (TreeCode, GLjCode, UserCode, Name, Unit, Formula,Price,IsPrice,Memo) " +
                        "select TreeCode, '{0}' as gljcode " +
                        ", UserCode, Name, Unit, Formula,Price,IsPrice,Memo from PriceManualCAL where gljcode='{1}'";
                strInsert = string.Format(strInsert, EscapeSql(strnewGljcode), EscapeSql(gljCode));

                TheModule.ExecuteNonQuery(CommandType.Text, strInsert);
            }
        }
        /// <summary>
        /// Imports a DataSet laid out as ExportFile writes it (0 manual, 1 formula, 2 base, 3 area,
        /// 4 auxiliary, 5 append, 6 other, 7 foundation), one section per option ticked in the
        /// dialog.
        /// </summary>
        public override bool ImportFile(int RationSort, int VerInfo, DataSet dt, int ImportOption)
        {
            //先判断是否是相同的定额
            string sql_check_ration = "Select  RationSort,VerInfo from DBO.itemsetup";
            DataTable dt_check = TheModule.ExecuteDataset(CommandType.Text, sql_check_ration).Tables[0];
            // Only the first itemsetup row is compared; a different ration sort aborts the import
            // before any change is made.
            int irationsql = (int)dt_check.Rows[0]["RationSort"];
            if (irationsql != RationSort)
            {
                MessageBox.Show("采用不同定额的项目之间不能导入", "提示", MessageBoxButtons.OK);
                return false;
            }
            ImportPre pre = new ImportPre();
            if (pre.ShowDialog() == DialogResult.OK)
            {
                string ssql = "UPDATE [PriceManualBase] SET [Name] = @Name, [Unit] = @Unit, [Hinge] = @Hinge, [WaterAndRiver] = @WaterAndRiver WHERE [GljCode] = @GljCode";
                object value = null;

                //1. PriceManulBase
                if (pre.CheckManualBase.Checked)
                {
                    SqlCommand cmd = new SqlCommand();
                    cmd.CommandType = CommandType.Text;
                    cmd.Connection = TheModule.Connection;

                    // ImportOption and value are passed by ref, so whatever ImportRecord sets in
                    // them carries into every later record and section.
                    foreach (DataRow row in dt.Tables[2].Rows)
                    {
                        cmd.CommandText = ssql;
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@GljCode", row["GljCode"]);
                        cmd.Parameters.AddWithValue("@Name", row["Name"]);
                        cmd.Parameters.AddWithValue("@Unit", row["Unit"]);
                        cmd.Parameters.AddWithValue("@Hinge", row["Hinge"]);
                        cmd.Parameters.AddWithValue("@WaterAndRiver", row["WaterAndRiver"]);
                        ImportExportFunction.ImportRecord(cmd, cmd, cmd, ref ImportOption, ref value);
                    }
                }

                //3. PriceManulArea
                ssql = "UPDATE [PriceManualArea] SET [AreaQuotiety]=@AreaQuotiety WHERE [AreaName]=@AreaName";
                if (pre.CheckManualArea.Checked)
                {
                    SqlCommand cmd = new SqlCommand();
                    cmd.CommandType = CommandType.Text;
                    cmd.Connection = TheModule.Connection;

                    foreach (DataRow row in dt.Tables[3].Rows)
                    {
                        cmd.CommandText = ssql;
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@AreaName", row["AreaName"]);
                        cmd.Parameters.AddWithValue("@AreaQuotiety", row["AreaQuotiety"]);
                        ImportExportFunction.ImportRecord(cmd, cmd, cmd, ref ImportOption, ref value);
                    }
                }

                //4. PriceManualAuxiliary
                ssql = "UPDATE [PriceManualAuxiliary] SET [Hinge]=@Hinge, [WaterAndRiver]=@WaterAndRiver WHERE [Item]=@Item";
                if (pre.CheckManualAuxiliary.Checked)
                {
                    SqlCommand cmd = new SqlCommand();
                    cmd.CommandType = CommandType.Text;
                    cmd.Connection = TheModule.Connection;

                    foreach (DataRow row in dt.Tables[4].Rows)
                    {
                        cmd.CommandText = ssql;
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Item", row["Item"]);
                        cmd.Parameters.AddWithValue("@Hinge", row["Hinge"]);
                        cmd.Parameters.AddWithValue("@WaterAndRiver", row["WaterAndRiver"]);
                        ImportExportFunction.ImportRecord(cmd, cmd, cmd, ref ImportOption, ref value);
                    }
                }

                //5. PriceManualAppend
                ssql = "UPDATE [PriceManualAppend] SET [GzAndAdvance]=@GzAndAdvance, [Cj]=@Cj WHERE [Item]=@Item";
                if (pre.CheckManualAuxiliary.Checked)
                {
                    SqlCommand cmd = new SqlCommand();
                    cmd.CommandType = CommandType.Text;
                    cmd.Connection = TheModule.Connection;

                    foreach (DataRow row in dt.Tables[5].Rows)
                    {
                        cmd.CommandText = ssql;
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Item", row["Item"]);
                        cmd.Parameters.AddWithValue("@GzAndAdvance", row["GzAndAdvance"]);
                        cmd.Parameters.AddWithValue("@Cj", row["Cj"]);
                        ImportExportFunction.ImportRecord(cmd, cmd, cmd, ref ImportOption, ref value);
                    }
                }

                //6. PriceManualOther
                ssql = "UPDATE [PriceManualOther] SET [value]=@value WHERE [Name]=@Name";
                if (pre.CheckManualAuxiliary.Checked)
                {
                    SqlCommand cmd = new SqlCommand();
                    cmd.CommandType = CommandType.Text;
                    cmd.Connection = TheModule.Connection;

                    foreach (DataRow row in dt.Tables[6].Rows)
                    {
                        cmd.CommandText = ssql;
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Name", row["Name"]);
                        cmd.Parameters.AddWithValue("@value", row["value"]);
                        ImportExportFunction.ImportRecord(cmd, cmd, cmd, ref ImportOption, ref value);
                    }
                }

                //7. PriceManulCalFoundation 节水省煤（综合基础费中当地积累提取）
                ssql = "INSERT INTO [PriceManulCalFoundation] ([TreeCode], [GLjCode], [UserCode], [Name], [Unit], [Formula], [Price], [IsPrice], [Memo]) VALUES "
                  + " (@TreeCode, @GLjCode, @UserCode, @Name, @Unit, @Formula, @Price, @IsPrice, @Memo)";
                if (pre.CheckManualAuxiliary.Checked)
                {
                    SqlCommand cmd = new SqlCommand();
                    cmd.CommandType = CommandType.Text;
                    cmd.Connection = TheModule.Connection;
                    // Foundation rows are replaced outright: the table is emptied before the rows
                    // from table 7 are inserted.
                    cmd.CommandText = "DELETE FROM [PriceManulCalFoundation]";
                    cmd.ExecuteNonQuery();

                    foreach (DataRow row in dt.Tables[7].Rows)
                    {
                        cmd.CommandText = ssql;
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@TreeCode", row["TreeCode"]);
                        cmd.Parameters.AddWithValue("@GLjCode", row["GLjCode"]);
                        cmd.Parameters.AddWithValue("@UserCode", row["UserCode"]);
                        cmd.Parameters.AddWithValue("@Name", row["Name"]);
                        cmd.Parameters.AddWithValue("@Unit", row["Unit"]);
                        cmd.Parameters.AddWithValue("@Formula", row["Formula"]);
                        cmd.Parameters.AddWithValue("@Price", row["Price"]);
                        // Any IsPrice value other than boolean false, including DBNull, is stored
                        // as 1.
                        cmd.Parameters.AddWithValue("@IsPrice", (row["IsPrice"].Equals(false) ? 0 : 1));
                        cmd.Parameters.AddWithValue("@Memo", row["Memo"]);
                        ImportExportFunction.ImportRecord(cmd, null, null, ref ImportOption, ref value);
                    }
                }

                //2. PriceManual && PriceManualCal
                if (pre.CheckManual.Checked)
                {
                    DataTable dt_manual = dt.Tables[0];
                    foreach (DataRow row in dt_manual.Rows)
                    {
                        // A new row is filled with copies of the imported values so the commands
                        // work on a row separate from the source table.
                        DataRow rowNew = dt_manual.NewRow();
                        for (int i = 0; i < row.ItemArray.Length; i++)
                        {
                            rowNew[i] = row[i];
                        }
                        #region 2.1 Manual sqlcommand
                        //添加手工计算子项
                        SqlCommand cmd_update = Get_UpdateCommand(rowNew);
                        // The update and insert commands are built while rowNew still holds the
                        // imported code; the code is replaced with a new A-code only afterwards,
                        // for the third command.
                        SqlCommand cmd_insert = Get_InsertCommand(rowNew);
                        // getAutoGljCode queries the database each time, so it is called once per
                        // imported row.
                        rowNew[PrjManualSLCols.GljCode] = getAutoGljCode();
                        rowNew[PrjManualSLCols.AllowDelete] = 1;
                        SqlCommand cmd_allinsert = Get_InsertCommand(rowNew);
                        #endregion

                        #region 2.2 ManualCal sqlcommand && excute
                        // The returned flag tells which of the three commands was used and decides
                        // below which code the formula rows follow.
                        int updateFlag = ImportExportFunction.ImportRecord(cmd_insert, cmd_update, cmd_allinsert, ref ImportOption, ref value);

                        if (pre.CheckManualCal.Checked)
                        {
                            // A skipped item keeps its existing formula rows untouched.
                            if (updateFlag == ImportAction.Skip)
                            {
                                continue;
                            }

                            string newGljCode = "delete PriceManualCAL where GljCode='{0}'";
                            object gljcode = null;
                            // A record imported as new uses the freshly generated code; otherwise
                            // the imported code is kept.
                            if (updateFlag == ImportAction.New)
                                gljcode = rowNew[PrjManualSLCols.GljCode];
                            else
                                gljcode = row[PrjManualSLCols.GljCode];
                            newGljCode = string.Format(newGljCode, EscapeSql(gljcode));
                            //删除该工料机对应的费用明细
                            TheModule.ExecuteNonQuery(CommandType.Text, newGljCode);
                            //复制新的费用明细
                            DataRow[] rowssql_newGljCode = dt.Tables[1].Select("GLjCode='" + EscapeSql(row[PrjManualSLCols.GljCode]) + "'");
                            foreach (DataRow rowNewGljCode in rowssql_newGljCode)
                            {
                                // Each matching formula row is copied and re-pointed at the chosen
                                // code before its commands are built.
                                DataRow rowNewNew_GljCode = dt.Tables[1].NewRow();
                                for (int i = 0; i < rowNewGljCode.ItemArray.Length; i++)
                                {
                                    rowNewNew_GljCode[i] = rowNewGljCode[i];
                                }
                                rowNewNew_GljCode[PrjManualCalSLCols.ColGLjCode] = gljcode;
                                cmd_update = TheModule.m_PrjManualCalSL.Get_UpdateCommand(rowNewNew_GljCode);
                                cmd_insert = TheModule.m_PrjManualCalSL.Get_InsertCommand(rowNewNew_GljCode);
                                cmd_allinsert = null;
                                ImportExportFunction.ImportRecord(cmd_insert, cmd_update, cmd_allinsert, ref ImportOption);
                            }
                            //将这次已经作为新添加子循环移除掉
                            foreach (DataRow rowNewGljCode in rowssql_newGljCode)
                                dt.Tables[1].Rows.Remove(rowNewGljCode);
                        }
                        #endregion
                    }
                }

            }
            return true;
        }
        /// <summary>
        /// Reads the manual item tables of the given database, or of the current connection's
        /// database when none is given, into one DataSet in the fixed order ImportFile expects.
        /// </summary>
        public override DataSet ExportFile(string exportDb)
        {
            //备份出来
            try
            {
                // The first statement runs the select procedure by its three-part name; each
                // SELECT after it adds one more table to the result, eight tables in all.
                string sql_Select = "{0}.dbo.GS_Manual_Select;SELECT * FROM {0}.dbo.PriceManualCAL;SELECT * FROM {0}.dbo.PriceManualBase;"
                    + "SELECT * FROM {0}.dbo.PriceManualArea;SELECT * FROM {0}.dbo.PriceManualAuxiliary;SELECT * FROM {0}.dbo.PriceManualAppend;"
                    + "SELECT * FROM {0}.dbo.PriceManualOther;SELECT * FROM {0}.dbo.PriceManulCalFoundation";
                string dbstring = "";
                // A null, empty or blank name falls back to the connection's own database.
                if (exportDb != null && exportDb.Trim().Length > 0)
                    dbstring = exportDb;
                else
                    dbstring = TheModule.Connection.Database;

                sql_Select = string.Format(sql_Select, dbstring);
                DataSet ds = TheModule.ExecuteDataset(CommandType.Text, sql_Select);
                // The relation links each manual item to its formula rows by code, so the codes in
                // table 0 must be unique or Relations.Add throws.
                ds.Relations.Add("RManual_ManualCal", ds.Tables[0].Columns[PrjManualSLCols.GljCode],
                    ds.Tables[1].Columns[PrjManualCalSLCols.ColGLjCode]);
                // Every exported item is marked deletable, so rows created from this data can be
                // removed later.
                foreach (DataRow row in ds.Tables[0].Rows)
                    row[PrjManualSLCols.AllowDelete] = 1;
                return ds;
            }
            finally
            {
            }
        }
    }
}
