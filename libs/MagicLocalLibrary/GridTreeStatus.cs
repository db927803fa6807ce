// Part of the maker's library "MagicLocalLibrary", written for this build from its callers in
// 001_ZalbeRex (BaseTree.Get_Status saves it through VbLibrary.ConfigManager, which uses
// XmlSerializer, and BindData reads the column widths back).
using System;

namespace MagicLocalLibrary.Setting
{
	/// <summary>
	/// The saved display state of a tree grid: the column widths it inherits from GridStatus.
	/// </summary>
	[Serializable]
	public class GridTreeStatus : UI.Setting.GridStatus
	{
		public GridTreeStatus()
		{
		}
	}
}
