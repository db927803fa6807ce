/*
 * Fixed column positions for unit-price rows, from allowEdit at 0 to UserName at 13; code that
 * reads columns through these indexes relies on this order.
 */
namespace ZalbeRex.EngineePrice
{
	/// <summary>
	/// PrjPriceCols ?????定义
	/// </summary>
	public class PrjPriceCols
	{
		/// <summary>
		/// Declared static readonly rather than const, so callers read the values at run time
		/// instead of copying them in.
		/// </summary>
		public static readonly int allowEdit = 0;
		public static readonly int SmallOrder = 1;
		public static readonly int PriceID=2;
		public static readonly int PriceCode=3;
		public static readonly int Name=4;
		public static readonly int Unit=5;
		public static readonly int Price = 6;
		public static readonly int FeeSortID=7;
		public static readonly int ConstructPlan= 8 ;
		public static readonly int ManualNum = 9;
		public static readonly int MaterialNum = 10;
		public static readonly int MachineNum = 11;
		public static readonly int PriceSort =12 ;
		public static readonly int UserName = 13;

	}
}
