// Part of the maker's library "BaseSd", written for this build from its callers in 001_ZalbeRex
// (FPrjAssortMain limits the unit column of the mix-ratio grid to UnitDefine.UnitType.Unit_Ratio).
namespace BaseSd.Grid
{
	/// <summary>
	/// Unit lists for the unit columns of the grids, in C1FlexGrid ComboList form ("|" separated,
	/// the leading "|" leaves an empty choice).
	/// </summary>
	public static class UnitDefine
	{
		public static class UnitType
		{
			/// <summary>
			/// Units of a mix ratio (配合比): per cubic metre of concrete or mortar, or per tonne.
			/// </summary>
			public const string Unit_Ratio = "|m³|t";
		}
	}
}
