using Xunit;
using ZalbeRex;
using ZalbeRex.PrjDfShui;

namespace WaterCost.Tests
{
    /// <summary>
    /// 001_ZalbeRex: the electricity price of the 水电 pages (PrjDParCal) and the adjustment
    /// formula of a ration detail (PrjRationDetail). No database.
    /// </summary>
    [Collection("CalcluteNormalExpress")]
    public class ZalbeRexDetailRuleTests
    {
        [Fact]
        public void ElectricityPriceMixesGridAndGeneratorPricesByTheirShares()
        {
            // 电网: 0.5 ÷ ((1-5%)×(1-3%)) + 0.02
            double net = PrjDParCal.NetDFee(0.5, 5, 3, 0.02);
            // 自发电: 1000 ÷ (2×0.8×8×(1-5%)×(1-3%)) + 0.1 + 0.05
            double engine = PrjDParCal.EngineDFee(1000, 2, 0.8, 8, 5, 3, 0.1, 0.05);

            Assert.Equal(0.562594, net, 6);
            Assert.Equal(84.93025, engine, 5);
            Assert.Equal(net * 0.8 + engine * 0.2, PrjDParCal.AllDFee(net, 80, engine, 20), 9);
            // Without generators the generator price is 0, not a division by zero.
            Assert.Equal(0d, PrjDParCal.EngineDFee(1000, 0, 0.8, 8, 5, 3, 0.1, 0.05));
        }

        [Fact]
        public void DetailAmountFollowsItsAdjustmentFormulaAndTypedAmountsGiveAFactor()
        {
            Assert.Equal(4d, PrjRationDetail.NewAmountOf(3, "*1.2+0.4"), 9);   // operator: appended
            Assert.Equal(6d, PrjRationDetail.NewAmountOf(3, "2"), 9);          // otherwise a factor
            Assert.Equal(3d, PrjRationDetail.NewAmountOf(3, ""), 9);
            Assert.Equal("*0.3333", PrjRationDetail.FormulaFor(3, 1));
            Assert.Equal("+5", PrjRationDetail.FormulaFor(0, 5));              // no ration amount
        }
    }
}
