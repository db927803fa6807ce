/*
 * Column indexes for PriceSslTable detail rows, in the same order as the columns ExportFile
 * selects, from TreeID at 0 to LimitTotal at 22. ImportFile uses ColName and ColTreeCode to match
 * stored rows and rewrites ColGljCode through them.
 */
using System.Data.SqlClient;
using ZalbeRex.Function;
using ZalbeRex.Static;


namespace ZalbeRex.PrjStone
	//主要字段列的定义
{
	public class PrjStoneTreeCols
	{
		public static int ColTreeId = 0;
		public static int ColTreeCode = 1;
        public static int ColGljCode = 2;
		public static int ColUserCode = 3;
        public static int ColName = 4;
		public static int ColUnit = 5;
		public static int ColAmount = 6;
		public static int ColPriceID = 7;
		public static int ColPrice = 8;
        //最左边的表   砂石料市场价分析表中现有TreeID PriceID Price都只在导入里使用
        public static int ColPricenum = 9;
        public static int ColPriceCode = 10;
		public static int ColQcNum = 11;
		public static int ColPriceQlID = 12;
		public static int ColPriceQl = 13;
        public static int ColPriceQlcode = 14;
		public static int ColpriceQLNum = 15;
		public static int ColPriceZSNum = 16;
		public static int Coltotalpercent = 17;
		public static int ColTotal = 18;
		public static int ColMemo = 19;
		/// <summary>
		/// These last three indexes match LimitPrice, LimitPriceQL and LimitTotal, the final
		/// columns of that export select.
		/// </summary>
		public static int ColPriceLimit = 20;
		public static int ColPriceLimitQL = 21;
		public static int ColLimitTotal = 22;
	}
}
