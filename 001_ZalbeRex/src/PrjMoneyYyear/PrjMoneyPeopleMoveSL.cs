/*
 * Supplies the SQL commands and grid hooks for a tree-structured cost table stored in
 * dbo.ProjtablePepoleMove, where rows nest by treecode and each row's codesort value decides what
 * may be edited, deleted or drawn. The grid framework calls the Get_*Command methods to load and
 * save rows, and calls the edit and tree hooks as the user works. Leaf rows with a negative
 * codesort get their total computed as price times amount. After tree changes, non-leaf rows have
 * price and amount zeroed, and totals are re-aggregated up each root. After value edits, a
 * server-side computation runs and the grid reloads from the database.
 */
using System;
using System.Collections;
using ZalbeRex.Function;
using ZalbeRex.Static;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
namespace ZalbeRex.PrjMoneyYyear
{
    public class PrjMoneyPeopleMoveSL : PrjDataAccess
    {
        /// <summary>
        /// {0} and {1} are filled by the GridCaption getter with a unit prefix for the price and
        /// total headers; the pipe-separated order matches the columns returned by the select.
        /// </summary>
        string _GridCaption = "treeid|treecode|编号|项目名称|单位|数量|单价({0}元)|formula|合计({1}元)|备注|费用类别";
        public PrjMoneyPeopleMoveSL()
        {
            // Column 0 is treeid and column 1 is treecode, matching the first two fields of the
            // select statements below.
            m_ColIdex = new ColIdexs();
            m_ColIdex.ID = 0;
            m_ColIdex.TreeCode = 1;
        }

        public override string GridCaption
        {
            get
            {
                // The replacement is written back into _GridCaption, so it stays in effect for
                // every later read, not just this one.
                if (TheGlobalRationSort.ID == 85000)
                    _GridCaption = _GridCaption.Replace("费用类别", "fylb");
                // A calculation unit of 1 gives plain headers; any other value puts "万" into both
                // headers, so price and total read in that unit.
                if (Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - 1) < 0.00001m)
                    return string.Format(_GridCaption, "", "");
                else
                    return string.Format(_GridCaption, "万", "万");
            }
            set
            {
                base.GridCaption = value;
            }
        }

        public override int DataColFrozen
        {
            get
            {
                // The first two columns stay frozen when the grid scrolls horizontally.
                return 2;
            }
        }
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = this.m_Connection;

            // The ration sort ID picks the source: ID 85000 and ID 500 with is2014 seed a fixed
            // skeleton into the table only when it is empty, then select it; every other case
            // calls a stored procedure.
            if (TheGlobalRationSort.ID == 85000)
            {
                cmd.CommandType = CommandType.Text;
                // Treecodes nest in four-character segments, so '00010001' is a child of '0001'.
                // All seeded children get codesort -1, which makes them editable and deletable.
                cmd.CommandText = "if not exists (select * from dbo.ProjtablePepoleMove ) begin insert into dbo.ProjtablePepoleMove (treecode,code,name,codesort) select '0001','Ⅱ','专项部分投资',-1 union  select '00010001','一','水库区征地移民安置补偿费',-1 union  select '00010002','二','工程区征地移民安置补偿费',-1 union  select '00010003','三','水土保持工程',-1 union  select '00010004','四','环境保护工程',-1 union  select '00010005','五','小水电送出工程',-1  end  select treeid,treecode,code,name,unit,amount,price,formula,totol,memo,codesort  from dbo.ProjtablePepoleMove order by treecode";

            }
            else if (TheGlobalRationSort.ID == 500 && TheModule.m_PrjProperty.is2014)
            {
                cmd.CommandType = CommandType.Text;
                // Besides the codesort -1 children, this skeleton seeds a -100 parent and summary
                // rows with codesort 0, 1, 2 and 4. AfterEdit's text batch fills the totals of the
                // 0 and 4 rows. It also adds the -300 and -400 top-level rows.
                cmd.CommandText =@" if not exists (select * from dbo.ProjtablePepoleMove ) begin insert into dbo.ProjtablePepoleMove (treecode,code,name,codesort) " +
  @"     select  '0001','I','建设征地移民补偿投资',-100 " +
  @"   union   " +
  @"   select   '00010001','一','农村部分补偿费',-1 " +
  @"  union   " +
  @"  select   '00010002','二','城(集)镇部分补偿费',-1 " +
  @"  union   " +
  @"  select   '00010003','三','工业企业补偿费',-1 " +
  @"  union   " +
  @"  select   '00010004','四','专业项目补偿费',-1 " +
  @"  union   " +
  @"  select   '00010005','五','防护工程费',-1 " +
  @" union   " +
  @"  select   '00010006','六','库底清理费',-1 " +
  @" union   " +
  @" select   '00010007','七','其他费用',-1 " +
  @" union   " +
  @" select   '0002','','一至七项小计',0 " +
  @" union   " +
  @" select   '0003','','基本预备费',1 " +
  @" union   " +
  @" select   '0004','','有关税费',2  " +
  @" union   " +
  @" select   '0005','','静态投资',4 "+
 @" insert into dbo.ProjtablePepoleMove (treecode,code,name,codesort) " +
 @" select  '0010','II','环境保护工程投资',-300 " +
 @"    union   " +
 @"  select   '0011','III','水土保护工程投资',-400 " +
@"  end " +
 @"  select treeid,treecode,code,name,unit,amount,price,formula,totol,memo,codesort  " +
 @"  from dbo.ProjtablePepoleMove order by treecode ";

            }
            else
            {
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.CommandText = "GS_MoneyPeopleMove_Select";

            }

            return cmd;

        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = this.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_MoneyPeopleMove_update]".Trim();
            // ParameterDefine builds the parameters from the row; the delete and insert commands
            // below follow the same pattern.
            SqlParameter[] parms = ParameterDefine.get_UPDATE_MoneyPeopleMove(row);
            for (int i = 0; i < parms.Length; i++)
                cmd.Parameters.Add(parms[i]);

            return cmd;

        }

        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = this.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_MoneyPeopleMove_delete]";
            SqlParameter[] parms = ParameterDefine.get_DELETE_MoneyPeopleMove(row);
            for (int i = 0; i < parms.Length; i++)
                cmd.Parameters.Add(parms[i]);

            return cmd;
        }

        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = this.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_MoneyPeopleMove_insert]";
            SqlParameter[] parms = ParameterDefine.get_INSERT_MoneyPeopleMove(row);
            for (int i = 0; i < parms.Length; i++)
                cmd.Parameters.Add(parms[i]);

            return cmd;
        }
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            // Edits on header rows or out-of-range coordinates are ignored before any cell is
            // read.
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;
            if (e.Col < 0 || e.Col >= grid.Cols.Count) return;
            int type = -1;
            //field of CodeSort
            try
            {
                // If codesort is missing or not an integer, type stays -1 and the switch below
                // leaves Cancel as it is.
                type = int.Parse(grid[e.Row, grid.ColFixed + PrjMoneyPeopleMoveCols.Colcodesort].ToString());
            }
            catch (Exception)
            {

            }


            int colFixed = grid.ColFixed;
            // The leaf test uses the grid's current row, grid.Row, while the other checks use
            // e.Row.
            Row _row = grid.Rows[grid.Row];
            // if the grid is not leaf , cann't import data;
            if (!IshaveNoSon(_row))
            {
                // Non-leaf rows take their totals from their children, so price, amount and
                // formula are locked there.
                if (e.Col == colFixed + PrjMoneyPeopleMoveCols.Colformula
                    || e.Col == grid.ColFixed + PrjMoneyPeopleMoveCols.Colamount
                    || e.Col == grid.ColFixed + PrjMoneyPeopleMoveCols.Colprice
                    )
                    e.Cancel = true;

            }

            //总合计不能编辑
            if (e.Col == colFixed + PrjMoneyPeopleMoveCols.Coltotol)
                e.Cancel = true;

            // The else binds to the inner if. For a row with a non-negative codesort, price,
            // amount and formula are cancelled, and every other column has Cancel set to false.
            // That replaces whatever the non-leaf and total checks above decided.
            if (!cando(grid, e.Row))
                if (e.Col == colFixed + PrjMoneyPeopleMoveCols.Colformula
                    || e.Col == grid.ColFixed + PrjMoneyPeopleMoveCols.Colamount
                    || e.Col == grid.ColFixed + PrjMoneyPeopleMoveCols.Colprice
                    )
                    e.Cancel = true;
                else
                    e.Cancel = false;
            // Codesort values 0, 3, 4, 10, 14 and 15 lock the whole row. Because this runs after
            // the checks above, it overrides them.
            switch (type)
            {
                case 3:
                    e.Cancel = true;

                    break;
                case 14:
                    e.Cancel = true;

                    break;

                case 0:
                    e.Cancel = true;

                    break;
                case 10:
                case 4:
                    e.Cancel = true;

                    break;

                case 15:
                    e.Cancel = true;

                    break;

                default:
                    break;
            }

            // enable it
            if (e.Col == colFixed + PrjMoneyPeopleMoveCols.Colcodesort)
                e.Cancel = false;
        }

        #region override

        /// <summary>
        /// Returns true for a leaf row, that is, a row with no child nodes.
        /// </summary>
        private bool IshaveNoSon(C1.Win.C1FlexGrid.Row row)
        {
            return TreeFunction.NodeIsLeaf(row.Node);

        }
        /// <summary>
        /// 计算所有的非叶节点的和
        /// </summary>
        /// <param name="grid"></param>
        private void computeAllEndFee(BaseGrid grid)
        {
            int colFixed = grid.ColFixed;
            ArrayList al = TreeFunction.GetAllRootNode(grid);
            foreach (Row item in al)
            {
                C1.Win.C1FlexGrid.Node root = item.Node;
                ArrayList _colIndex = new ArrayList();
                // The Sum function is applied to the total column, starting at each root row's
                // node.
                TreeFunction.AggreteNode(grid, root, colFixed + PrjMoneyPeopleMoveCols.Coltotol, 0, true,
                    AggreteFunctionDefine.Sum, ref _colIndex);
            }

        }

        private void setNoSonZero(BaseGrid grid)
        {
            int colFixed = grid.ColFixed;
            // The loop starts one past the first non-fixed row, so the first data row is never
            // zeroed.
            for (int i = grid.Rows.Fixed + 1; i < grid.Rows.Count; i++)
            {
                Row _row = grid.Rows[i];
                if (!IshaveNoSon(_row))
                {
                    // Non-leaf rows hold no price or amount of their own; they are zeroed here
                    // before the totals are re-aggregated.
                    grid[i, colFixed + PrjMoneyPeopleMoveCols.Colprice, true] = 0;
                    grid[i, colFixed + PrjMoneyPeopleMoveCols.Colamount, true] = 0;


                }
            }
        }

        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            base.OnAfterDeleteRows(grid, row);
            // The cleanup runs whether or not cando passes, because the deleted row can no longer
            // be checked.
            setNoSonZero(grid);
            computeAllEndFee(grid);


        }

        public override void OnAfterInsertRow(BaseGrid grid, System.Data.DataRow row)
        {
            base.OnAfterInsertRow(grid, row);
            // The same pattern repeats in each tree hook below: the base handler runs first, then
            // the cleanup runs only when the current row has a negative codesort.
            if (cando(grid, grid.Row))
            {
                setNoSonZero(grid);
                computeAllEndFee(grid);
            }
        }

        public override void OnAfterNodeDegrade(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e)
        {
            base.OnAfterNodeDegrade(grid, e);
            if (cando(grid, grid.Row))
            {
                setNoSonZero(grid);
                computeAllEndFee(grid);
            }
        }

        public override void OnAfterNodeMoveDown(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e)
        {
            base.OnAfterNodeMoveDown(grid, e);
            if (cando(grid, grid.Row))
            {
                setNoSonZero(grid);
                computeAllEndFee(grid);
            }
        }

        public override void OnAfterNodeMoveUp(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e)
        {
            base.OnAfterNodeMoveUp(grid, e);
            if (cando(grid, grid.Row))
            {
                setNoSonZero(grid);
                computeAllEndFee(grid);
            }
        }

        public override void OnAfterNodeInsertBrother(BaseGrid grid, C1.Win.C1FlexGrid.Row row)
        {
            base.OnAfterNodeInsertBrother(grid, row);
            if (cando(grid, grid.Row))
            {
                setNoSonZero(grid);
                computeAllEndFee(grid);
            }
        }

        public override void OnAfterNodeInsertChild(BaseGrid grid, C1.Win.C1FlexGrid.Row row)
        {
            base.OnAfterNodeInsertChild(grid, row);
            if (cando(grid, grid.Row))
            {
                setNoSonZero(grid);
                computeAllEndFee(grid);
            }
        }

        public override void OnAfterNodeUpgrade(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e)
        {
            base.OnAfterNodeUpgrade(grid, e);
            if (cando(grid, grid.Row))
            {
                setNoSonZero(grid);
                computeAllEndFee(grid);
            }
        }

        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;
            if (e.Col < 0 || e.Col >= grid.Cols.Count) return;
            string pro_Cmd = "GS_MoneyPeopleMove_update_compute";
            // For ID 500 with is2014, the stored procedure name is replaced by a text batch. It
            // copies the -100 row's total into the codesort 0 row, then sets the codesort 4 row to
            // the sum of rows 0, 1 and 2, treating nulls as 0.
            if (TheGlobalRationSort.ID == 500 && TheModule.m_PrjProperty.is2014)
                pro_Cmd = "update dbo.ProjtablePepoleMove set totol=(select totol from dbo.ProjtablePepoleMove where codesort=-100 ) where codesort=0 " +
                    " update dbo.ProjtablePepoleMove set totol=(select  sum( isnull(totol,0)) from dbo.ProjtablePepoleMove where codesort=0 or codesort=1 or codesort=2) where codesort=4";
            if (e.Col == grid.Cols.Fixed + PrjMoneyPeopleMoveCols.Colprice
                || e.Col == grid.Cols.Fixed + PrjMoneyPeopleMoveCols.Colamount
                || e.Col == grid.Cols.Fixed + PrjMoneyPeopleMoveCols.Coltotol)
            {
                // Only rows with a negative codesort get a recomputed total. Example: price 12.345
                // and amount 3 give 37.035, which Math.Round rounds to even as 37.04. A parse
                // failure writes 0 instead.
                if (cando(grid, e.Row))
                {
                    decimal total = 0;
                    decimal price = 0, amount = 0;
                    try
                    {
                        price = decimal.Parse(grid[e.Row, grid.ColFixed + PrjMoneyPeopleMoveCols.Colprice].ToString());
                        amount = decimal.Parse(grid[e.Row, grid.ColFixed + PrjMoneyPeopleMoveCols.Colamount].ToString());
                        total = price * amount;

                    }
                    catch (Exception)
                    {
                        total = 0;
                    }
                    grid[e.Row, grid.ColFixed + PrjMoneyPeopleMoveCols.Coltotol, true] = Math.Round(total, 2);
                    computeAllEndFee(grid);
                }

                // This runs even when cando is false. A text batch made of just a procedure name
                // is executed by SQL Server as a call to that procedure.
                TheModule.ExecuteNonQuery(CommandType.Text, pro_Cmd);
                int xx = e.Row;
                // The reload resets the grid, so the edited row's index is saved first and
                // reselected afterwards.
                TheGrid.UpdateData(true);
                grid.Row = xx;

            }

            if (e.Col == grid.Cols.Fixed + PrjMoneyPeopleMoveCols.Colcodesort)
            {
                // Setting codesort to a non-negative value locks price and amount in OnBeforeEdit,
                // so they are cleared here before the recompute and reload.
                if (!cando(grid, e.Row))
                {

                    grid[e.Row, grid.ColFixed + PrjMoneyPeopleMoveCols.Colprice, true] = 0;
                    grid[e.Row, grid.ColFixed + PrjMoneyPeopleMoveCols.Colamount, true] = 0;
                }
                TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyPeopleMove_update_compute");

                int xx = e.Row;
                TheGrid.UpdateData(true);
                grid.Row = xx;
            }


        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            // For ID 85000 the codesort column is hidden by giving it zero width. Otherwise a
            // DataMap is attached so codes display as text from the matching fee-kind dictionary.
            if (TheGlobalRationSort.ID == 85000)
                grid.Cols[grid.ColFixed + PrjMoneyPeopleMoveCols.Colcodesort].Width = 0;
            else
            {
                if (TheGlobalRationSort.ID == 500 && TheModule.m_PrjProperty.is2014)
                {
                    PeopleMoveFeeKindDefine2014 PeopleFee = new PeopleMoveFeeKindDefine2014();
                    grid.Cols[grid.ColFixed + PrjMoneyPeopleMoveCols.Colcodesort].DataMap = PeopleFee.dic;
                    grid.Cols[grid.ColFixed + PrjMoneyPeopleMoveCols.Colcodesort].TextAlign = TextAlignEnum.LeftCenter;
                }
                else
                {
                    PeopleMoveFeeKindDefine PeopleFee = new PeopleMoveFeeKindDefine();
                    grid.Cols[grid.ColFixed + PrjMoneyPeopleMoveCols.Colcodesort].DataMap = PeopleFee.dic;
                    grid.Cols[grid.ColFixed + PrjMoneyPeopleMoveCols.Colcodesort].TextAlign = TextAlignEnum.LeftCenter;
                }
            }
        }

        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
        {
            if (dRow == null)
                return;
            // _gridRow can be null here, so the grid writes below are skipped in that case.
            if (_gridRow != null)
                MapC1Row2DataRow(_gridRow, dRow, colFixed);
            // A new row starts empty with codesort -1, which lets cando, OnBeforeEdit and
            // OnBeforeDelete treat it as an editable, deletable entry.
            dRow[PrjMoneyPeopleMoveCols.Coltotol] = 0;
            dRow[PrjMoneyPeopleMoveCols.Colname] = "";
            dRow[PrjMoneyPeopleMoveCols.Colmemo] = "";
            dRow[PrjMoneyPeopleMoveCols.Colformula] = "";
            dRow[PrjMoneyPeopleMoveCols.Colcode] = "";
            dRow[PrjMoneyPeopleMoveCols.Colcodesort] = -1;
            //当插入时候，将隐藏列置零
            if (_gridRow != null)
            {
                _gridRow[colFixed + PrjMoneyPeopleMoveCols.Coltotol] = 0;
                _gridRow[colFixed + PrjMoneyPeopleMoveCols.Colname] = "";
                _gridRow[colFixed + PrjMoneyPeopleMoveCols.Colmemo] = "";
                _gridRow[colFixed + PrjMoneyPeopleMoveCols.Colformula] = "";
                _gridRow[colFixed + PrjMoneyPeopleMoveCols.Colcode] = "";
                _gridRow[colFixed + PrjMoneyPeopleMoveCols.Colcodesort] = -1;
            }
        }


        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;
            if (e.Col < 0 || e.Col >= grid.Cols.Count) return;
            if (e.Col == grid.ColFixed + PrjMoneyPeopleMoveCols.Coltotol
                || e.Col == grid.ColFixed + PrjMoneyPeopleMoveCols.Colamount
                || e.Col == grid.ColFixed + PrjMoneyPeopleMoveCols.Colprice)
            {
                try
                {
                    // Zero values draw as blank cells. If this parse fails, the codesort check
                    // below is skipped too, because both sit in one try block.
                    double c = double.Parse(grid[e.Row, e.Col].ToString());
                    if (Math.Abs(c) < 0.0000001)
                        e.Text = "";

                    int codesott = int.Parse(grid[e.Row, grid.ColFixed + PrjMoneyPeopleMoveCols.Colcodesort].ToString());
                    // Rows with codesort -100 or -200 show no figures in the total, amount or
                    // price columns.
                    if (codesott == -100 || codesott == -200)
                        e.Text = "";

                }
                catch (Exception)
                {
                }
            }
        }
        #endregion override

        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            base.OnBeforeDelete(grid, row, ref canDelete);
            try
            {
                int codesort = int.Parse(grid[row, grid.ColFixed + PrjMoneyPeopleMoveCols.Colcodesort].ToString());
                // Only codesort -1 rows can be deleted. If the codesort cannot be parsed,
                // canDelete keeps the value the base handler set.
                if (codesort != -1)
                    canDelete = false;
            }
            catch (Exception)
            {
            }
        }


        /// <summary>
        /// Returns true only when the row's codesort parses to a negative integer; a parse failure
        /// or a value of zero or above gives false.
        /// </summary>
        private bool cando(BaseGrid grid, int row)
        {
            bool flag = false;
            try
            {
                int codesort = int.Parse(grid[row, grid.ColFixed + PrjMoneyPeopleMoveCols.Colcodesort].ToString());
                if (codesort < 0)
                    flag = true;
            }
            catch (Exception)
            {
            }
            return flag;
        }
    }
}
