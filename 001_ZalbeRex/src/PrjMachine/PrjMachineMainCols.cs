/*
 * Fixed zero-based grid column positions, one static int per column, numbered 0 through 21 with no
 * gaps or repeats.
 */
namespace ZalbeRex.PrjMachine
{
    public class PrjMachineMainCols
    {
        #region ЪфГідЊЫиБэИёСаБэПиМўЫїв§
        public static int ColTreeID = 0;
        public static int ColAllowDelete = 1;
        public static int ColGLjCode = 2;
        public static int ColName = 3;
        public static int ColSpell = 4;
        public static int ColUnit = 5;
        public static int ColGGName = 6;
        public static int ColGGNumeric = 7;
        /// <summary>
        /// The One, Two and Three groups each take three columns in the same order, starting at 8,
        /// 11 and 14.
        /// </summary>
        public static int ColOneTotol = 8;
        public static int ColOneNum = 9;
        public static int ColOneTotolLimit = 10;
        public static int ColTwoTotol = 11;
        public static int ColTwoNum = 12;
        public static int ColTwoTotolLimit = 13;
        public static int ColThreeTotol = 14;
        public static int ColThreeNum = 15;
        public static int ColThreeTotolLimit = 16;
        /// <summary>
        /// The price pair comes straight after the third group, which ends at 16.
        /// </summary>
        public static int ColPrice = 17;
        public static int ColPriceLimit = 18;
        public static int ColMemo = 19;
        public static int ColToPrinter = 20;
        /// <summary>
        /// This is the highest index, so the layout spans 22 columns.
        /// </summary>
        public static int ColUsed = 21;
        #endregion

    }
}
