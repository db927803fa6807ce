namespace ZalbeRex.Dialog
{
	/// <summary>
	/// 字段序列
	/// </summary>
	internal class FetchFeeCols
	{
		/// <summary>名称</summary>
		public static readonly int Name=0;
		/// <summary>单位</summary>
		public static readonly int Unit=1;
		/// <summary>计算基数</summary>
		public static readonly int CalBase=2;
		/// <summary>费率(%)</summary>
		public static readonly int Fee=3;
		/// <summary>取费费率唯一ID</summary>
		public static readonly int TreeID=4;
		/// <summary>分类标识</summary>
		public static readonly int TreeCode=5;
		/// <summary>自定义编号</summary>
		public static readonly int UserCode=6;
		/// <summary>是否被选中</summary>
		public static readonly int IsShow=7;
	}
}
