namespace ZalbeRex.PrjMoneyYyear
{
    /// <summary>
    /// Column layout of the phased (分期) yearly table of PrjMoneyFinalTime: TreeID, the option
    /// name, then the 25 yearly columns YP1..YP25 (year n at colYP1 + n - 1).
    /// </summary>
    public class PrjMoneyFinalTimeCol
    {
        public static int colTreeID = 0;//树ID(TREEID)
        public static int colname = 1;
        public static int colYP1 = 2;
        public static int colYP2 = 3;
        public static int colYP3 = 4;
        public static int colYP4 = 5;
        public static int colYP5 = 6;
        public static int colYP6 = 7;
        public static int colYP7 = 8;
        public static int colYP8 = 9;
        public static int colYP9 = 10;
        public static int colYP10 = 11;
        public static int colYP11 = 12;
        public static int colYP12 = 13;
        public static int colYP13 = 14;
        public static int colYP14 = 15;
        public static int colYP15 = 16;
        public static int colYP16 = 17;
        public static int colYP17 = 18;
        public static int colYP18 = 19;
        public static int colYP19 = 20;
        public static int colYP20 = 21;
        public static int colYP21 = 22;
        public static int colYP22 = 23;
        public static int colYP23 = 24;
        public static int colYP24 = 25;
        public static int colYP25 = 26;
    }
}
