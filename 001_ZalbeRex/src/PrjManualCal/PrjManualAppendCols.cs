/*
 * Holds column indices 0 to 3, used to read the four fields of the table named in the class
 * summary by position.
 */
using System.Data.SqlClient;
using System.Windows.Forms;
using ZalbeRex.Function;

namespace ZalbeRex.PrjManualCal
{
    /// <summary>
    /// "人工副钢材表"常量定义。
    /// </summary>
    public class PrjManualAppendCols
    {
        //人工副钢材表cols
        public static readonly int ID = 0;
        public static readonly int Item = 1;
        public static readonly int GzAndAdvance = 2;
        public static readonly int Cj = 3;
    }

}
