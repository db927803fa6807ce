/*
 * Column layout and query for the semi-finished price list of the current ration sort. Columns 0
 * and 3, indexed as PriceID and Price, are not read from the table but selected as the literal 0.
 */
using System.Data;
using System.Data.SqlClient;

namespace ZalbeRex.Foundation.Dialog.DlgInsertDetail
{
    /// <summary>
    /// SemiInsertPriceCols 的摘要说明。
    /// </summary>
    public class PrjSemiInsertPriceCols
    {
        public static readonly int PriceID = 0;
        public static readonly int PriceCode = 1;
        public static readonly int Name = 2;
        public static readonly int Price = 3;
        public static readonly int Unit = 4;
    }

    public class PrjSemiInsertPrice : PrjDataAccess
    {
        public PrjSemiInsertPrice()
        {
            GridCaption = "PriceID|编号|名称|price|单位";

        }

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_FConnection;
            cmd.CommandType = System.Data.CommandType.Text;
            // The ration sort is appended with ToString, so the command text changes with each
            // selected sort; row is ignored.
            cmd.CommandText = ("select 0,gljcode,name,0,unit "
                + " from dbo.GljSemi where rationSort= " + TheModuleFoundation.WorldSelectRationsort.ToString());
            return cmd;
        }
    }
}
