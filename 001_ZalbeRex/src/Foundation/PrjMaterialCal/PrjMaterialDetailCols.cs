namespace ZalbeRex.Foundation.PrjMaterialCal
{
	/// <summary>
	/// Column offsets of the material grid of the ration library (GljMaterial), relative to the
	/// grid's ColFixed; they must stay in step with the FPrjMaterialDetail caption
	/// "TreeId|代号|名称|材料类型|型号|Spell|单位|价格|备注".
	/// </summary>
	public class PrjMaterialDetailCols
	{
		public static int ColTreeId = 0;
		public static int ColGLjCode = 1;
		public static int ColName = 2;
		/// <summary>材料类型</summary>
		public static int ColNameNew = 3;
		/// <summary>型号</summary>
		public static int ColNameSort = 4;
		public static int ColSpell = 5;
		public static int ColUnit = 6;
		public static int ColPrice = 7;
		public static int ColMemo = 8;
	}
}
