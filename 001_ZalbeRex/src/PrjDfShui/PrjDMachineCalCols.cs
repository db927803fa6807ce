namespace ZalbeRex.PrjDfShui
{
    /// <summary>
    /// Column positions in the electricity/water/wind machine data table (PriceMaterialDFSMachine
    /// rows, as GS_DFS_selectMachine returns them). In the grid, each index is offset by the fixed
    /// columns. The same layout as PrjSMachineSBCalCols and PrjFMachineSBCalCols.
    /// </summary>
    public class PrjDMachineCalCols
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
