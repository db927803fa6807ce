using System.Windows.Forms;

namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// Base of the pages of the insert dialogs (人工、材料、机械、配合比、补充定额 …). The dialog finds
	/// the page on the selected tab and hands it the filter text and options through FilterGrid
	/// (each page filters its own list), and refreshes every page it shows through
	/// UpdateData(true), which loads the page's grids again.
	/// </summary>
	public class PageBaseWithFilter : UserControl
	{
		/// <summary>
		/// keyWord is the text searched for, ShowBig0 keeps only rows with a price above 0,
		/// SoSoFind matches the keyword anywhere instead of the whole value. The base page has no list.
		/// </summary>
		public virtual void FilterGrid(string keyWord, bool ShowBig0, bool SoSoFind)
		{
		}

		/// <summary>
		/// read true loads every grid of the page again with the parameters it was last loaded with.
		/// </summary>
		public void UpdateData(bool read)
		{
			if (read)
				UpdateGrids(this.Controls);
		}

		private static void UpdateGrids(Control.ControlCollection controls)
		{
			foreach (Control ctrl in controls)
			{
				BaseGrid grid = ctrl as BaseGrid;
				if (grid != null)
				{
					if (grid.PrjDataAccess != null)
						grid.UpdateData(true, null, null);
				}
				else
					UpdateGrids(ctrl.Controls);
			}
		}
	}
}
