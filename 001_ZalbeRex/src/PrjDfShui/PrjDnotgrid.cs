/*
 * Holds the one electricity price row that GS_DTree_Select loads and GS_DTree_Update saves, with
 * no grid of its own. The page reads and writes the price, the hand-entry flag and the memo
 * through three properties, and each of them goes through CurRow to the first row of the first
 * loaded table. Before a load, or when the table is empty, the getters return 0, false or an empty
 * string and the setters do nothing.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using ZalbeRex.Static;

namespace ZalbeRex.PrjDfShui
{
    /// <summary>
    /// 电价计算的结果行(PriceMaterialDFS 中 gljcode 为 C110010 的一行)，列与风、水价的树表
    /// (PrjFTreeCalCols、PrjSTreeCalCols)相同。
    /// </summary>
    public class PrjDNotgridCols
    {
        public static int ColTreeId = 0;
        public static int ColTreeCode = 1;
        public static int ColMaterialCode = 2;
        public static int ColName = 3;
        public static int ColSpell = 4;
        public static int ColUnit = 5;
        public static int ColBasePriceNumber = 6;
        public static int ColBaseprice = 7;
        /// <summary>
        /// 电价(综合电价或手填电价)
        /// </summary>
        public static int Colprice = 8;
        public static int ColSJPercent = 9;
        public static int ColbaseAndPrice = 10;
        /// <summary>
        /// 是否手填电价
        /// </summary>
        public static int ColIsByHand = 11;
        public static int ColSort = 12;
        public static int Colmemo = 13;
    }

    /// <summary>
    /// 电价：没有表格的一行数据(电价、是否手填、备注)，由电风水页面的文本框与复选框编辑。
    /// </summary>
    public class PrjDnotgrid : PrjDataAccess
    {
        public PrjDnotgrid()
        {
            GridCaption = "TreeId|TreeCode|MaterialCode|名称|Spell|unit|BasepriceNumber|Baseprice|价格|比例(%)|baseAndprice|是否手算|sort|memo";
            m_ColIdex = new ColIdexs();
            // The key is the TreeId column at position 0, the first entry of the caption.
            m_ColIdex.ID = PrjDNotgridCols.ColTreeId;
        }

        /// <summary>
        /// The single electricity row, or null before it is loaded or when the table is empty.
        /// </summary>
        private DataRow CurRow
        {
            get
            {
                // The table count is checked first, so Tables[0] is only indexed when a table
                // exists; only row 0 is ever used, and any further rows are ignored.
                if (_set.Tables.Count <= 0 || _set.Tables[0].Rows.Count <= 0)
                    return null;
                return _set.Tables[0].Rows[0];
            }
        }

        /// <summary>
        /// 电价总费用(元/kW·h)；没有数据或不是数值时为0
        /// </summary>
        public decimal TotolDfee
        {
            get
            {
                DataRow row = CurRow;
                if (row == null)
                    return 0;
                try
                {
                    // The row is indexed by position, so position 8 must stay the price column. A
                    // DBNull value turns into an empty string, fails to parse and gives 0.
                    return decimal.Parse(row[PrjDNotgridCols.Colprice].ToString());
                }
                catch (Exception)
                {
                    return 0;
                }
            }
            set
            {
                DataRow row = CurRow;
                // With no row loaded the value is dropped, so the page has to wait for the load
                // before it writes the price.
                if (row != null)
                    row[PrjDNotgridCols.Colprice] = value;
            }
        }

        /// <summary>
        /// 是否手填电价
        /// </summary>
        public bool isbyhand
        {
            get
            {
                DataRow row = CurRow;
                if (row == null)
                    return false;
                object o = row[PrjDNotgridCols.ColIsByHand];
                // DBNull is checked before the conversion, because Convert.ToBoolean throws on
                // DBNull; a NULL flag therefore reads as not hand-entered.
                if (o == null || o is DBNull)
                    return false;
                return Convert.ToBoolean(o);
            }
            set
            {
                DataRow row = CurRow;
                if (row != null)
                    row[PrjDNotgridCols.ColIsByHand] = value;
            }
        }

        /// <summary>
        /// 电价备注
        /// </summary>
        public string Dmemo
        {
            get
            {
                DataRow row = CurRow;
                if (row == null)
                    return "";
                object o = row[PrjDNotgridCols.Colmemo];
                // Both null and DBNull give an empty string, so a text box bound to the memo never
                // gets a null.
                return o == null || o is DBNull ? "" : o.ToString();
            }
            set
            {
                DataRow row = CurRow;
                if (row != null)
                    row[PrjDNotgridCols.Colmemo] = value;
            }
        }

        /// <summary>
        /// The procedure reads the electricity row itself, so no parameter is passed.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            // No parameters are added, so the same single row comes back whatever row object is
            // passed.
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_DTree_Select]";
            return cmd;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_DTree_Update]";
            // The update parameters are built from the row being saved, and each one is added to
            // the command in the order returned.
            SqlParameter[] parameters = ParameterDefine.get_UPDATE_DTree(row);
            for (int i = 0; i < parameters.Length; i++)
                cmd.Parameters.Add(parameters[i]);
            return cmd;
        }
    }
}
