/*
 * Holds five static readonly column positions, numbered 0 through 4, so code can index these
 * columns by name instead of by number.
 */
namespace ZalbeRex.AppendRation
{
    public class PrjAppendrationCols
    {
        public static readonly int ColAppendRationCode = 0;
        public static readonly int ColName = 1;
        public static readonly int ColSpell = 2;
        public static readonly int ColUnit = 3;
        public static readonly int Colmemo = 4;
    }
}
