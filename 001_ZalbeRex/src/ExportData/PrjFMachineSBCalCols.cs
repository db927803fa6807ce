namespace ZalbeRex.ExportData
{
    /// <summary>
    /// Column positions in the wind-price pump data table, the same layout as the other
    /// electricity/water/wind machine tables (PrjSMachineSBCalCols). In the grid, each index is
    /// offset by the fixed columns.
    /// </summary>
    public class PrjFMachineSBCalCols
    {
        public static int ColID = 0;
        public static int ColMaterialCode = 1;
        public static int ColMachineCode = 2;
        public static int Colname = 3;
        public static int Colunit = 4;
        public static int ColNumberGG = 5;
        public static int Colprice = 6;
        public static int Colnumber = 7;
        public static int Colpricetotol = 8;
        public static int Colsort = 9;
    }
}
