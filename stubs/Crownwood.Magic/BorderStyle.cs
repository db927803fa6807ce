// Stand-in for the Crownwood Magic library (Crownwood.Magic.Common), not the vendor's code.
namespace Crownwood.Magic.Common
{
	/// <summary>The border a Magic-styled control draws.</summary>
	public enum BorderStyle
	{
		FixedSingle
	}
}
