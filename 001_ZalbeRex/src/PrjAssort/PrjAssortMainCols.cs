namespace ZalbeRex.PrjAssort
{
    /// <summary>
    /// Zero-based column positions of the project mix (配合比) tree, in the order GS_Assort_Select
    /// returns them (the same order as the insert dialog's PrjAssortCols).
    /// </summary>
    public class PrjAssortMainCols
    {
        public static readonly int treeid = 0;
        public static readonly int treecode = 1;
        public static readonly int code = 2;
        public static readonly int GljCode = 3;
        public static readonly int Name = 4;
        public static readonly int Spell = 5;
        public static readonly int Unit = 6;
        /// <summary>
        /// 比例(%)：子配合比在父节点中所占的比例
        /// </summary>
        public static readonly int numpercent = 7;
        public static readonly int Price = 8;
        public static readonly int LimitPrice = 9;
        public static readonly int Memo = 10;
        public static readonly int ToPrinter = 11;
    }
}
