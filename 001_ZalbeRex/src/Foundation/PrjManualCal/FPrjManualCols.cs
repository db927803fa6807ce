/*
 * Zero-based data-column offsets, Rationsort through Memo, for a manual-entry grid; unlike the
 * machine column classes, these fields are readonly.
 */
namespace ZalbeRex.Foundation.PrjManualCal
{
	using System.Data.SqlClient;

	using ZalbeRex.Static;
	using System.Windows.Forms;
	using ZalbeRex.Dialog;

	public class FPrjManualCols
	{
		public static readonly int Rationsort = 0;
		public static readonly int GljCode = 1;
		public static readonly int Name = 2;
		public static readonly int Spell = 3;
		public static readonly int AreaKind = 4;
		public static readonly int EngineeType = 5;
		public static readonly int Grade = 6;
		public static readonly int Unit = 7;
		public static readonly int Memo = 8;
	}
}
