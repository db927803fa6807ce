/*
 * Static column positions for a money-flow detail grid, holding the same numbers as
 * PrjMoneyFlowCols. Fixed columns sit at 0 to 7, YP1 to YP25 at 8 to 32, and two trailing columns
 * at 33 and 34. The fields of the two classes are separate, so assigning a new value in one leaves
 * the other unchanged.
 */
using System.Data.SqlClient;
using ZalbeRex.Static;

namespace ZalbeRex.PrjMoneyYyear
{
    public class PrjMoneyFlowDetailCols
    {
        public static int colSortID = 0;//๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝสพ๏ฟฝ๏ฟฝ
        public static int colTreeID = 1;//ID
        public static int colTreecode = 2;//ID
        public static int colcode = 3;//๏ฟฝ๏ฟฝ๏ฟฝ
        public static int colname = 4;//๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ
        public static int coltotalMoney = 5;//๏ฟฝ๏ฟฝ๏ฟฝ
        public static int colSomeperccent = 6;//๏ฟฝ๏ฟฝึป๏ฟฝ๏ฟฝๅฑ?
        public static int colfitureyear = 7;//ะก๏ฟฝ๏ฟฝ
        /// <summary>
        /// Year column n is at n plus 7: colYP1 is 8 and colYP25 is 32.
        /// </summary>
        public static int colYP1 = 8;//ๅน??1
        public static int colYP2 = 9;//ีน๏ฟฝ๏ฟฝ2
        public static int colYP3 = 10;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP4 = 11;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP5 = 12;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP6 = 13;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP7 = 14;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP8 = 15;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP9 = 16;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP10 = 17;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP11 = 18;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP12 = 19;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP13 = 20;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP14 = 21;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP15 = 22;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP16 = 23;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP17 = 24;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP18 = 25;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP19 = 26;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP20 = 27;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP21 = 28;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP22 = 29;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP23 = 30;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP24 = 31;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        public static int colYP25 = 32;//ีน๏ฟฝ๏ฟฝ๏ฟฝฬพ๏ฟฝ๏ฟฝ๏ฟฝ2
        /// <summary>
        /// These directly follow colYP25. The fields are static and writable, so one assignment
        /// moves the index for every reader.
        /// </summary>
        public static int colmoneysort = 33;//ตฤตฺผ๏ฟฝ๏ฟฝ๏ฟฝ
        public static int colMemo = 34;//๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ
    }
}
