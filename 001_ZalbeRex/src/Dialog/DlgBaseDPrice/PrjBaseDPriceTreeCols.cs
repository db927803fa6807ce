/*
 * Fixed column indexes into the base electricity price table, as DBasePrice uses price to read the
 * top row. Any change must follow the grid caption's column order.
 */
namespace ZalbeRex.Dialog.DlgBaseDPrice
{
	/// <summary>
	/// 基础电价表的列序，与 PrjBaseDPriceTree.GridCaption "TreeID|TreeCode|名称|时间|价格|备注" 一致。
	/// </summary>
	public class PrjBaseDPriceTreeCols
	{
		public static readonly int TreeID = 0;
		public static readonly int TreeCode = 1;
		/// <summary>名称</summary>
		public static readonly int Name = 2;
		/// <summary>时间</summary>
		public static readonly int timeamount = 3;
		/// <summary>价格</summary>
		public static readonly int price = 4;
		/// <summary>备注</summary>
		public static readonly int memo = 5;
	}
}
