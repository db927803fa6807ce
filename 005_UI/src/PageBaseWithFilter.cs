using System.Windows.Forms;

namespace UI
{
	/// <summary>
	/// A page of a selection dialog whose list can be filtered. The dialog passes the keyword
	/// and its options to the page on view through FilterGrid, and asks the page to read or
	/// write its data through UpdateData, as the project pages do.
	/// </summary>
	public class PageBaseWithFilter : UserControl
	{
		public PageBaseWithFilter()
		{
		}

		/// <summary>
		/// Filters the page's list: keyWord is the text searched for, ShowBig0 keeps only rows
		/// with a price above 0, SoSoFind matches the keyword anywhere instead of the whole value.
		/// Each page filters its own grid; the base page has none.
		/// </summary>
		public virtual void FilterGrid(string keyWord, bool ShowBig0, bool SoSoFind)
		{
		}

		/// <summary>
		/// read true loads the page from its data source, false writes the page back.
		/// </summary>
		public void UpdateData(bool read)
		{
			if (read)
				DataFromSource2UI();
			else
				DataFromUI2Source();
		}

		protected virtual void DataFromSource2UI()
		{
		}

		protected virtual void DataFromUI2Source()
		{
		}
	}
}
