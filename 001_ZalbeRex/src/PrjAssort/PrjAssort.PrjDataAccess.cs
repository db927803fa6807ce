/*
 * Holds nine fixed zero-based column positions for detail rows, from GljCode at 0 through
 * NewAmount at 8. Other code can then index a detail row's columns by name rather than by number.
 */
using System.Data.SqlClient;

using ZalbeRex.Function;
using ZalbeRex.Static;
using VbLibrary;

using ZalbeRex.MaterialFormal;

namespace ZalbeRex.PrjAssort
{
    public class PrjAssortDetailCols
    {
        public static readonly int GljCode = 0;
        public static readonly int DetailCode = 1;
        public static readonly int Name = 2;
        public static readonly int Unit = 3;
        public static readonly int Price = 4;
        public static readonly int LimitPrice = 5;
        public static readonly int OldAmount = 6;
        public static readonly int ChangeFormula = 7;
        public static readonly int NewAmount = 8;
    }
}
