/*
 * Holds consecutive column indices 0 to 11 as static readonly ints, so grid code can refer to
 * columns by name instead of by number, from the deletable flag through GljCode, Price and
 * LimitPrice to Memo.
 */
namespace ZalbeRex.PrjManualCal
{
    public class PrjManualSLCols
    {
        public static readonly int AllowDelete = 0;
        public static readonly int GljCode = 1;
        public static readonly int Name = 2;
        public static readonly int Spell = 3;
        public static readonly int AreaKind = 4;
        public static readonly int EngineeType = 5;
        public static readonly int Grade = 6;
        public static readonly int Unit = 7;
        public static readonly int Price = 8;
        public static readonly int LimitPrice = 9;
        public static readonly int isbyhand = 10;
        public static readonly int Memo = 11;
    }
}
