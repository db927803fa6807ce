/*
 * Fixed zero-based column indexes for a fee-detail grid, running from the tree id through a show
 * flag; as static readonly values they cannot be reassigned.
 */
using System.Data.SqlClient;
using System.Windows.Forms;
using ZalbeRex.Static;

namespace ZalbeRex.Foundation.PrjFetchFee
{
    /// <summary>
    /// 工料机信息查询列定义类
    /// </summary>
    public class PrjFetchFeedetailCols
    {
        public static readonly int ColTreeID = 0;
        public static readonly int ColTreeCode = 1;
        public static readonly int ColUserCode = 2;
        public static readonly int ColName = 3;
        public static readonly int ColUnit = 4;
        public static readonly int ColCalBase = 5;
        public static readonly int ColFee = 6;
        public static readonly int ColIsShow = 7;
    }
}
