/*
 * Assigns fixed column positions for a grid of yearly amounts. Index 0 holds a hidden tree ID, and
 * 1 to 29 are shown columns for code, name, total, twenty-five yearly values and a memo. The
 * fields are public static and not readonly, so an assignment anywhere moves that column for every
 * user of this class.
 */
using System.Windows.Forms;

namespace ZalbeRex.PrjMoneyYyear
{
    public class PrjMoneyFinalCol
    {
        /// <summary>
        /// 隐藏数据，用于记忆
        /// </summary>
        public static int colTreeID = 0;//树ID(TREEID)
        /// <summary>
        /// 显示数据
        /// </summary>
        public static int colcode = 1;
        public static int colname = 2;
        public static int coltotalMoney = 3;
        /// <summary>
        /// colYP1 to colYP25 run consecutively from 4 to 28, so year n sits at colYP1 + n - 1; for
        /// example, year 3 gives 4 + 2 = 6.
        /// </summary>
        public static int colYP1 = 4;//年度偏差结算
        public static int colYP2 = 5;
        public static int colYP3 = 6;
        public static int colYP4 = 7;
        public static int colYP5 = 8;
        public static int colYP6 = 9;
        public static int colYP7 = 10;
        public static int colYP8 = 11;
        public static int colYP9 = 12;
        public static int colYP10 = 13;
        public static int colYP11 = 14;
        public static int colYP12 = 15;
        public static int colYP13 = 16;
        public static int colYP14 = 17;
        public static int colYP15 = 18;
        public static int colYP16 = 19;
        public static int colYP17 = 20;
        public static int colYP18 = 21;
        public static int colYP19 = 22;
        public static int colYP20 = 23;
        public static int colYP21 = 24;
        public static int colYP22 = 25;
        public static int colYP23 = 26;
        public static int colYP24 = 27;
        public static int colYP25 = 28;
        public static int colMemo = 29;
    }
}
