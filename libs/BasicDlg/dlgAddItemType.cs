// Part of the maker's library "BasicDlg", written for this build from its callers in 001_ZalbeRex
// (PrjStepFundation, PrjStepMachineFix and PrjStepOtherFee compare FormItem._type with it).
namespace BasicDlg
{
	/// <summary>
	/// The kinds of item the add-item dialog makes. FormItem._type holds 1 (水电), 2 (水利) or
	/// 4 (other) for an estimate; the 单价补差 branches of the callers offer the {(陆上)…}/GF fee
	/// tags that BasePrjStepGys prices only for type 4, so it is that type.
	/// </summary>
	public enum dlgAddItemType
	{
		单价补差 = 4
	}
}
