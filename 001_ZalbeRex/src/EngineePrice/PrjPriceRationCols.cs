namespace ZalbeRex.EngineePrice
{
	/// <summary>
	/// PrjPriceRationCols 单价定额表列定义
	/// </summary>
	public class PrjPriceRationCols
	{
		/// <summary>
		/// Zero-based column positions of the ration list under a unit price. They follow the order
		/// of PrjPriceRation.GridCaption and of the rows GS_ProjRation_Select returns (PriceID,
		/// RationID, AllowEdit, RationCode, Name, Spell, Unit, ChangeFormula, Amount, ManualNum,
		/// MaterialNum, MachineNum, Memo, SubPrice, RationSort, GljType, LinkCount).
		/// </summary>
		public static readonly int PriceID = 0;
		public static readonly int RationID = 1;
		public static readonly int AllowEdit = 2;
		public static readonly int RationCode = 3;
		public static readonly int Name = 4;
		public static readonly int Spell = 5;
		public static readonly int Unit = 6;
		/// <summary>
		/// 数量列显示的是计算式，计算结果存在 Amount
		/// </summary>
		public static readonly int ChangeFormula = 7;
		public static readonly int Amount = 8;
		public static readonly int ManualNum = 9;
		public static readonly int MaterialNum = 10;
		public static readonly int MachineNum = 11;
		public static readonly int Memo = 12;
		public static readonly int SubPrice = 13;
		public static readonly int RationSort = 14;
		public static readonly int GljType = 15;
		public static readonly int LinkCount = 16;
	}
}
