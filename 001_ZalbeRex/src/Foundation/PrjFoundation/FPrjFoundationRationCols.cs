/*
 * Static indexes 0 through 6 naming the column positions of foundation ration rows, from ID to
 * Number.
 */
namespace ZalbeRex.Foundation.PrjFoundation
{
    public class FPrjFoundationRationCols
    {
        public static int ColID = 0;
        public static int ColTreeID = 1;
        public static int ColRationCode = 2;
        public static int ColName = 3;
        public static int ColUnit = 4;
        public static int ColNumberSort = 5;
        public static int ColNumber = 6;
    }
}
