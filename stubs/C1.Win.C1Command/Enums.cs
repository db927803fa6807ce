// Stand-in for ComponentOne C1Command (C1.Win.C1Command), not the vendor's code: the enums the
// program sets on links, toolbars, holders and the outlook bar.
using System;

namespace C1.Win.C1Command
{
	/// <summary>What a link shows: its text, its image or both. 0 leaves it to the toolbar.</summary>
	[Flags]
	public enum ButtonLookFlags
	{
		Text = 1,
		Image = 2,
		TextAndImage = Text | Image,
		Both = Text | Image
	}

	/// <summary>Where the text of a button stands beside its image on a vertical toolbar.</summary>
	public enum ButtonLayoutEnum
	{
		Horizontal,
		Vertical,
		IconsLeft
	}

	/// <summary>The drawing style; kept for the callers, the stand-in draws one style.</summary>
	public enum LookAndFeelEnum
	{
		Office2000,
		Office2003
	}
}
