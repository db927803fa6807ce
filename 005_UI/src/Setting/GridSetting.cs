using System.Drawing;
using C1.Win.C1FlexGrid;

namespace UI.Setting
{
	/// <summary>
	/// The look a grid takes in BaseGrid.SetGridFace. The defaults are the program's standard
	/// grid face, the same as its designer styles: window-white cells, control-grey fixed cells
	/// with the caption at the bottom centre, whole-row range selection, the last column
	/// stretched and no dragging.
	/// </summary>
	public class GridSetting
	{
		public Color NormalBackColor = SystemColors.Window;
		public Color AlternateBackColor = SystemColors.Window;
		public Color FixedBackColor = SystemColors.Control;
		public Color GridLineBorderColor = SystemColors.ControlDark;
		public TextAlignEnum FixedTextAlign = TextAlignEnum.CenterBottom;
		public AllowDraggingEnum AllowDragging = AllowDraggingEnum.None;
		public bool ShowCursor = true;
		public bool ExtendLastCol = true;
		public SelectionModeEnum SelectionMode = SelectionModeEnum.RowRange;
		public bool AutoResize = false;

		public GridSetting()
		{
		}
	}

	/// <summary>
	/// The look of a tree grid: the grid face plus solid tree lines, and one row selected at a
	/// time.
	/// </summary>
	public class GridTreeSetting : GridSetting
	{
		public System.Drawing.Drawing2D.DashStyle LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;

		public GridTreeSetting()
		{
			SelectionMode = SelectionModeEnum.Row;
		}
	}
}
