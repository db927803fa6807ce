namespace ZalbeRex.ExportData
{
    /// <summary>
    /// Column positions in the wind-price pump data table, the same layout as the other
    /// electricity/water/wind machine tables (PrjSMachineSBCalCols, whose positions it takes). In
    /// the grid, each index is offset by the fixed columns.
    /// </summary>
    public class PrjFMachineSBCalCols : ZalbeRex.PrjDfShui.PrjSMachineSBCalCols
    {
    }
}
