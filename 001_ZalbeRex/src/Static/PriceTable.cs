/*
 * Integer codes 1 to 5 naming price tables; TempFee (4) is what TempFeeControl passes to
 * SetPriceDiff.
 */
namespace ZalbeRex.Static
{
	/// <summary>
	/// PirceTable 的摘要说明。
	/// </summary>
	public class PriceTable
	{
		static public readonly int Foundation	= 1;
		static public readonly int MachineFix	= 2;
		static public readonly int SteelFix	    = 3;
		static public readonly int TempFee      = 4;
		static public readonly int OtherFee     = 5;
    }
}
