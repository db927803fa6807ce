namespace ZalbeRex.PrjDfShui
{
    /// <summary>
    /// Column positions in the electricity/water/wind machine data table (PriceMaterialDFSMachine
    /// rows, as GS_DFS_selectMachine returns them). In the grid, each index is offset by the fixed
    /// columns. The same layout as PrjSMachineSBCalCols, whose positions it takes, and
    /// PrjFMachineSBCalCols.
    /// </summary>
    public class PrjDMachineCalCols : PrjSMachineSBCalCols
    {
    }
}
