/*
 * Column positions for a ration-change detail grid. Each is a static readonly int from 0 to 5,
 * used to address grid or DataRow columns by index.
 */
using System.Data.SqlClient;

using ZalbeRex.Static;
using ZalbeRex.Function;
namespace ZalbeRex.Foundation.PrjRationChange
{
    public class PrjRationChangedetailCol_admin
    {
        #region 对列的描述
        public static readonly int colID = 0;
        public static readonly int CalRationSort = 1;
        public static readonly int CalChangeWayID = 2;
        public static readonly int Calgljcode = 3;
        public static readonly int calChangeCode = 4;
        public static readonly int calnumber =5;
        #endregion
    }
}
