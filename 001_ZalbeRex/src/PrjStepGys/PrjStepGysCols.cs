/*
 * Column index constants for a grid, numbered 0 through 20.
 */
using System.Windows.Forms;
using System.Data.SqlClient;
using ZalbeRex.Static;

namespace ZalbeRex.PrjStepGys
{
    /// <summary>
    /// Declared readonly, so the offsets cannot be reassigned at run time; inserting a column means
    /// renumbering every later field.
    /// </summary>
    public class PrjStepGysCols
    {
        public static readonly int colSortID = 0;
        public static readonly int colTreeID = 1;
        public static readonly int colTreeCode = 2;
        public static readonly int colCode = 3;
        public static readonly int colName = 4;
        public static readonly int colGGxh = 5;
        public static readonly int colUnit = 6;
        public static readonly int colCalBase = 7;
        public static readonly int colAmount = 8;
        public static readonly int colFixturePrice = 9;
        public static readonly int colPriceID = 10;
        public static readonly int colPrice = 11;
        public static readonly int colFixtureTotal = 12;
        public static readonly int colTotal = 13;
        public static readonly int colTypeName = 14;

        /// <summary>
        /// Numbering continues straight on from colTypeName; the blank line above leaves no gap.
        /// </summary>
        public static readonly int colMemo = 15;
        public static readonly int colIsMainFixture = 16;
        public static readonly int colPriceCode = 17;
        public static readonly int colIsSum = 18;
        public static readonly int colDriveFeeID = 19;
        public static readonly int colAssortcode = 20;
    }
}
