using System;

namespace UI.Setting
{
	/// <summary>
	/// What a grid keeps between sessions (ConfigManager writes it as XML under the grid's
	/// name): the width of each column, -1 where the grid chooses the width itself.
	/// </summary>
	[Serializable]
	public class GridStatus
	{
		public int[] colWidths = null;

		public GridStatus()
		{
		}
	}
}
