using System;

namespace UI.Setting
{
	/// <summary>
	/// The place of one named panel of a page, kept between sessions (ConfigManager writes an
	/// array of these as XML): its edges, from which the page rebuilds its bounds.
	/// </summary>
	[Serializable]
	public class ControlInfo
	{
		public string ControlName = "";
		public int left;
		public int top;
		public int right;
		public int bottom;

		public ControlInfo()
		{
		}
	}
}
