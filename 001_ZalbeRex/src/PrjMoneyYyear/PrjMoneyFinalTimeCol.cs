namespace ZalbeRex.PrjMoneyYyear
{
    /// <summary>
    /// Column layout of the phased (分期) yearly table of PrjMoneyFinalTime: TreeID, the option
    /// name, then the 25 yearly columns YP1..YP25 (year n at colYP1 + n - 1), the layout of
    /// PrjMoneyFinalMachineCol.
    /// </summary>
    public class PrjMoneyFinalTimeCol : PrjMoneyFinalMachineCol
    {
    }
}
