/*
 * Zero-based column offsets for the parent tree grid; the pump and parameter classes add them to
 * the grid's fixed column count.
 */
using System.Data.SqlClient;
using System.Windows.Forms;

namespace ZalbeRex.PrjDfShui
{
    public class PrjFTreeCalCols
    {
        public static int ColTreeId = 0;
        /// <summary>
        /// The length of this code divided by 4 gives the row's depth in the tree.
        /// </summary>
        public static int ColTreeCode = 1;
        public static int ColMaterialCode = 2;
        public static int ColName = 3;
        public static int ColSpell = 4;
        public static int ColUnit = 5;
        public static int ColBasePriceNumber = 6;
        public static int ColBaseprice = 7;
        public static int Colprice = 8;
        public static int ColSJPercent = 9;
        public static int ColbaseAndPrice = 10;
        /// <summary>
        /// Holds text read with bool.Parse; when it is true, edits in the child grids are cancelled
        /// and computed fees are not copied into Colprice.
        /// </summary>
        public static int ColIsByHand = 11;
        public static int ColSort = 12;
        public static int ColMemo = 13;
    }
}
