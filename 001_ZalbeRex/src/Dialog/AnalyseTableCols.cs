namespace ZalbeRex.Dialog
{
	/// <summary>
	/// 分部分项列表字段定义
	/// </summary>
	internal class AnalyseTableCols
	{
		/// <summary>取费唯一ID</summary>
		public readonly static int ID=0;
		/// <summary>分类标识</summary>
		public readonly static int TreeCode=1;
		/// <summary>编号</summary>
		public readonly static int UserCode=2;
		/// <summary>名称</summary>
		public readonly static int Name=3;
		/// <summary>计算基数</summary>
		public readonly static int CalBase=4;
		/// <summary>单位</summary>
		public readonly static int Unit=5;
		/// <summary>数量</summary>
		public readonly static int Amount=6;
		/// <summary>单价</summary>
		public readonly static int Price=7;
		/// <summary>合价</summary>
		public readonly static int Total=8;
		/// <summary>备注</summary>
		public readonly static int Custom=9;
		/// <summary>排序ID</summary>
		public readonly static int GljSort=10;
		/// <summary>是否选中</summary>
		public readonly static int IsShow=11;
	}
}
