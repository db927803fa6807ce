/*
 * Defines sixteen named integer indexes, numbered consecutively from 0 to 15 with no gaps or
 * duplicates, so each name picks out a distinct position.
 */
namespace ZalbeRex.EngineePrice
{
    public class PrjRationFetailCols
    {
        /// <summary>
        /// These are static readonly rather than const, so other assemblies read the values at run
        /// time instead of compiling them in.
        /// </summary>
        public static readonly int SmallOrder = 0;
        public static readonly int GljId = 1;
        public static readonly int GljCode = 2;
        public static readonly int Name = 3;
        public static readonly int Unit = 4;
        public static readonly int Price = 5;
        public static readonly int LimitPrice = 6;
        public static readonly int OldAmount = 7;
        public static readonly int ChangeFormula = 8;
        public static readonly int NewAmount = 9;
        public static readonly int FeeRate = 10;
        public static readonly int CalState = 11;
        public static readonly int Memo = 12;
        public static readonly int GljSort = 13;
        public static readonly int Team = 14;
        /// <summary>
        /// This is the highest index, 15, so a row indexed by every name here needs at least
        /// sixteen slots.
        /// </summary>
        public static readonly int RationID = 15;
    }
}
