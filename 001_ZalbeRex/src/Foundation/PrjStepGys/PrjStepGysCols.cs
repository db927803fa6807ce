/*
 * Holds the zero-based data column indices, 0 through 8, of the project step grid, in the same
 * order as the caption BasePrjStepGys sets.
 */
namespace ZalbeRex.Foundation.PrjStepGys
{
	/// <summary>
	/// PrjStepGysCols : 列序号。
	/// </summary>
	public class PrjStepGysCols
	{

		public static readonly int colSortID = 0;
		public static readonly int colTreeID = 1;
		public static readonly int colTreeCode = 2;

		public static readonly int colCode = 3;
		public static readonly int colName = 4;
		public static readonly int colUnit = 5;
		public static readonly int colCalBase = 6;
        public static readonly int colPrice = 7;
		public static readonly int colMemo = 8;

		public PrjStepGysCols()
		{
		}
	}
}
