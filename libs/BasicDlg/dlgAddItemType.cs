// Part of the maker's library "BasicDlg", written for this build from its callers in 001_ZalbeRex
// (PrjStepFundation, PrjStepMachineFix and PrjStepOtherFee compare FormItem._type with it).
namespace BasicDlg
{
	/// <summary>
	/// The kinds of item the add-item dialog makes. FormItem._type holds 1 (水电), 2 (水利) or
	/// 4 (other) for an estimate; the price-difference item is a kind of its own.
	/// </summary>
	public enum dlgAddItemType
	{
		单价补差 = 3
	}
}
