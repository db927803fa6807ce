namespace ZalbeRex.Dialog
{
	/// <summary>
	/// Columns of the adjustment-way grid, in the order of PrjRationChangeWay.GridCaption
	/// "编号|mainid|调整方案|数量|是否选择".
	/// </summary>
	public enum PrjRationChangeWayCol
	{
		/// <summary>编号</summary>
		Calchangewayid = 0,
		/// <summary>mainid</summary>
		CalMainID = 1,
		/// <summary>调整方案</summary>
		Calwayname = 2,
		/// <summary>数量</summary>
		Calnumber = 3,
		/// <summary>是否选择</summary>
		calISselect = 4
	}

	/// <summary>
	/// Columns of the adjustment-scheme grid that is the parent of the way grid, in the order of its
	/// foundation twin PrjRationChangeMainCol_admin.
	/// </summary>
	public enum PrjRationChangeMainCol
	{
		CalRationSort = 0,
		CalMainID = 1,
		Calname = 2,
		calmemo = 3
	}
}
