using System.Drawing;

namespace UI.Setting
{
	/// <summary>
	/// Cell colours the grids paint with: the normal cell back, the back of read-only rows
	/// (the parent rows of a tree) and the back of a cell whose formula cannot be parsed.
	/// </summary>
	public class GridColors
	{
		public Color CellBackNormal = SystemColors.Window;
		public Color RowReadOblyBack = SystemColors.Control;
		public Color CellBackFormulaError = Color.Pink;

		public GridColors()
		{
		}
	}
}
