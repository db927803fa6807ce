using System.Data.SqlClient;
using ZalbeRex.Static;
namespace ZalbeRex.Dialog
{
	/// <summary>
	/// Column indexes for the equipment usage cost grid; the order must match the caption and data
	/// source columns.
	/// </summary>
	public class PrjComputeMachineFeeCol
	{
		/// <summary>
		/// 设备序号
		/// </summary>
		public static readonly int id=0;
		/// <summary>
		/// 目录码
		/// </summary>
		public static readonly int gljcode=1;
		/// <summary>
		/// 名称
		/// </summary>
		public static readonly int name=2;
		/// <summary>
		/// 原值
		/// </summary>
		public static readonly int price=3;
		/// <summary>
		/// 残值率
		/// </summary>
		public static readonly int usedOldPercent=4;
		/// <summary>
		/// 耐用年限
		/// </summary>
		public static readonly int yearUsed=5;

		/// <summary>
		/// 年工作台班
		/// </summary>
		public static readonly int WorkTimePerYear=6;
		/// <summary>
		/// 耐用总台班
		/// </summary>
		public static readonly int LifeWorkTime=7;
		/// <summary>
		/// 残值
		/// </summary>
		public static readonly int BaseUsedOldFee=8;
		/// <summary>
		/// 机械检修费
		/// </summary>
		public static readonly int RepariFee=9;
		/// <summary>
		/// 大修理次数
		/// </summary>
		public static readonly int BigRepairTimes=10;
		/// <summary>
		/// 一次大修理费
		/// </summary>
		public static readonly int RepairFeePercentOnetime=11;
		/// <summary>
		/// 寿命期大修费
		/// </summary>
		public static readonly int RepairFeePercentAllTime=12;
		/// <summary>
		/// 转场运输费
		/// </summary>
		public static readonly int ChangeMachineFee=13;
		/// <summary>
		/// 调整系数
		/// </summary>
		public static readonly int ChangeMachineFeePercent=14;
		/// <summary>
		/// 拆安费
		/// </summary>
		public static readonly int FixAndUnFixFee=15;
		/// <summary>
		/// 调整系数
		/// </summary>
		public static readonly int FixAndUnFixFeePercent=16;
		/// <summary>
		/// Last column index; any new column goes after it so the earlier indexes stay valid.
		/// </summary>
		public static readonly int FirstFee=17;

		public PrjComputeMachineFeeCol()
		{
		}
	}
}
