namespace ZalbeRex.BidEngine
{
	/// <summary>
	/// 工料机及费用类别。
	/// The values are the GljSort bits of the detail rows (see ZalbeRex.Static.FetchFeeType): the
	/// report plug-ins put them into a "GljSort in (...)" filter and compare them with
	/// FetchFeeType.SemiPrice and FetchFeeType.OtherConstantFees.
	/// </summary>
	public enum GLJTypeEnum
	{
		/// <summary>人工</summary>
		Manual = 1,
		/// <summary>材料</summary>
		Material = 2,
		/// <summary>机械</summary>
		Machine = 4,
		/// <summary>未计价装置性材料</summary>
		NotAvail = 8,
		/// <summary>中间单价</summary>
		Middle = 16,
		/// <summary>其他费用</summary>
		Other = 32,
		/// <summary>其他常数费用</summary>
		Constant = 128,
		/// <summary>估算扩大</summary>
		GYSMulityFee = 256,
		/// <summary>甲供材料原价 (no detail row carries this sort)</summary>
		MasterGive = 512
	}
}
