/*
 * Column indexes for a ration replacement grid: 0 to 3 hold the original sort, code, name and
 * unit, 4 to 6 the new ones, then Number and GljSort.
 */
using System.Data.SqlClient;


namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// PrjRationReplaceCols 的摘要说明。
	/// </summary>
	public class PrjRationReplaceCols
	{	
		public static readonly int RationSort = 0;
		public static readonly int GljCode = 1;
		public static readonly int Name = 2;
		public static readonly int Unit	= 3;
		public static readonly int GljCodeNew = 4;
		public static readonly int NameNew = 5;
		public static readonly int UnitNew	= 6;
		public static readonly int Number = 7;
		public static readonly int GljSort = 8;
	}
}
