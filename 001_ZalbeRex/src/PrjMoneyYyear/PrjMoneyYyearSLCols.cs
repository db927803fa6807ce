/*
 * Holds fixed column positions for a yearly money grid: sort ID, tree ID, treecode, code, name and
 * total in columns 0–5, then 25 year pairs, then a memo column.
 */
using ZalbeRex.Function;
using ZalbeRex.Static;
using System.Data.SqlClient;
using System.Windows.Forms;
namespace ZalbeRex.PrjMoneyYyear
{
    public class PrjMoneyYyearSLCols
    {
        public PrjMoneyYyearSLCols()
        { }

        #region YP1col
        /// <summary>
        /// These fields are static and not readonly, so one assignment changes the position for
        /// every user of this class.
        /// </summary>
        public static int colSortID = 0;

        public static int colTreeID = 1;

        public static int colTreecode = 2;

        public static int colcode = 3;

        public static int colname = 4;

        public static int coltotalMoney = 5;

        /// <summary>
        /// Each year n uses column 4 + 2n for colYn and 5 + 2n for colYPn; for year 10 that gives
        /// columns 24 and 25.
        /// </summary>
        public static int colY1 = 6;

        public static int colYP1 = 7;

        public static int colY2 = 8;

        public static int colYP2 = 9;

        public static int colY3 = 10;

        public static int colYP3 = 11;

        public static int colY4 = 12;

        public static int colYP4 = 13;

        public static int colY5 = 14;

        public static int colYP5 = 15;

        public static int colY6 = 16;

        public static int colYP6 = 17;

        public static int colY7 = 18;

        public static int colYP7 = 19;

        public static int colY8 = 20;

        public static int colYP8 = 21;

        public static int colY9 = 22;

        public static int colYP9 = 23;

        public static int colY10 = 24;

        public static int colYP10 = 25;

        public static int colY11 = 26;

        public static int colYP11 = 27;

        public static int colY12 = 28;

        public static int colYP12 = 29;

        public static int colY13 = 30;

        public static int colYP13 = 31;

        public static int colY14 = 32;

        public static int colYP14 = 33;

        public static int colY15 = 34;

        public static int colYP15 = 35;

        public static int colY16 = 36;

        public static int colYP16 = 37;

        public static int colY17 = 38;

        public static int colYP17 = 39;

        public static int colY18 = 40;

        public static int colYP18 = 41;

        public static int colY19 = 42;

        public static int colYP19 = 43;

        public static int colY20 = 44;

        public static int colYP20 = 45;

        public static int colY21 = 46;

        public static int colYP21 = 47;


        public static int colY22 = 48;

        public static int colYP22 = 49;

        public static int colY23 = 50;

        public static int colYP23 = 51;

        public static int colY24 = 52;

        public static int colYP24 = 53;

        public static int colY25 = 54;

        public static int colYP25 = 55;


        /// <summary>
        /// The memo column comes right after colYP25 (55), at 56.
        /// </summary>
        public static int colMemeo = 56;


        #endregion
    }
}
