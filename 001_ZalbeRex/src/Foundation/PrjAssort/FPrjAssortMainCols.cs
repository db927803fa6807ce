/*
 * Zero-based positions of the main grid's data columns, numbered 0 through 14 without gaps.
 * FPrjAssortDetail reads ColGljCode from the parent grid, plus ColFixed, to key the detail rows.
 * The fields are static and writable, so a change affects every reader.
 */
namespace ZalbeRex.Foundation.PrjAssort
{
	/// <summary>
	/// Summary description for FPrjAssortMainCols.
	/// </summary>
	public class FPrjAssortMainCols
	{
		/// <summary>
		/// 属性列
		/// </summary>
	
		public static int ColGljCode = 0;
		public static int ColTreeId=1;
		public static int ColName = 2;
		public static int ColSpell = 3;
		public static int ColUnit=4;
		/// <summary>
		/// 属性列2
		/// </summary>
		public static int ColQiangDuDengJi=5;
		public static int ColShuiNiQiangDu=6;
		public static int ColShuiHueiBi=7;
		public static int ColJiPei=8;
		
		public static int ColMaxLiJing=9;
		
		public static int ColPeiHeBi=10;
		
		
		

		/// <summary>
		/// 第二个属性行内容
		/// </summary>
		public static int ColChiQi=11;
		public static int ColShuiJiaoBi=12;
		public static int ColShaLv=13;
		public static int ColCapability=14;
	
		public FPrjAssortMainCols()
		{
			

		}
	}
}
