/*
 * Lists the adjustment methods for the current ration sort and saves each row's selection flag
 * back to gljAssortChange. After an edit, the same column is cleared on every other data row, so
 * at most one row stays selected. Edits are limited to the selection column.
 */
using System.Data;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using ZalbeRex.Function;


namespace ZalbeRex.Dialog
{
    // chagewayid	编号
    // wayname	调整方法
    // isselect	选择

    /// <summary>
    /// 选择 编辑列
    /// </summary>
    public class PrjAssortChangeCol
    {
        public static readonly int CalID = 0;
        public static readonly int Calname = 1;
        public static readonly int CalisSelect = 2;
    }

    /// <summary>
    /// 关联 调整方法
    /// </summary>
    public class PrjAssortChange : PrjDataAccess
    {
        public PrjAssortChange()
        {
            GridCaption = "编号|调整方法|选择";
        }

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand command = new SqlCommand();
            command.Connection = m_Connection;
            command.CommandType = CommandType.Text;

            // The selected columns come back in the order of PrjAssortChangeCol offsets 0, 1 and
            // 2.
            command.CommandText = "SELECT ChangeWayID,WayName,isSelect from sdfoundation.dbo.gljAssortChange where rationsort=@RationSort";
            command.Parameters.AddWithValue("@RationSort", TheGlobalRationSort.ID);

            return command;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand command = new SqlCommand();
            command.Connection = m_Connection;
            command.CommandType = CommandType.Text;
            DataRow rown = (DataRow)row;
            // A selection value that cannot be converted becomes 0, and an ID that cannot be
            // converted becomes -1.
            int isSelect = CommonCSharp.Function.ToInt(rown[PrjAssortChangeCol.CalisSelect],0,false);
            int ID = CommonCSharp.Function.ToInt(rown[PrjAssortChangeCol.CalID], -1, false);
            string sql = "UPDATE SDFoundation.dbo.gljAssortChange SET isselect =@IsSelect WHERE changewayid=@ChangeWayID";
            command.CommandText = sql;
            command.Parameters.AddWithValue("@IsSelect", isSelect);
            command.Parameters.AddWithValue("@ChangeWayID", ID);
            return command;
        }

        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.AfterEdit(grid, e);

            // For example, with Fixed=1, Count=4 and an edit on row 2, rows 1 and 3 are set to
            // false in the edited column, and row 2 keeps its new value.
            for (int i = grid.Rows.Fixed; i < grid.Rows.Count; ++i)
            {
                if (i == e.Row)
                {
                    continue;
                }
                grid[i, e.Col, true] = false;
            }
        }

        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);


            // Only the selection column stays editable, so the clearing in AfterEdit only ever
            // runs on that column.
            if (e.Col != grid.ColFixed + PrjAssortChangeCol.CalisSelect)
                e.Cancel = true;
        }
    }
}
