// Stand-in for the Crownwood Magic library (Crownwood.Magic.Controls), not the vendor's code.
using System;
using System.Windows.Forms;

namespace Crownwood.Magic.Controls
{
	/// <summary>
	/// A page of a Magic tab control; Title is the text on its tab. Selected is true on a new page
	/// (the designer code writes Selected = false on the pages that are not open); setting it
	/// true opens the page.
	/// </summary>
	public class TabPage : Panel
	{
		private string _title = "Page";
		private bool _selected = true;
		private int _imageIndex = -1;
		private ImageList _imageList;

		public string Title
		{
			get { return _title; }
			set { _title = value ?? ""; Changed(); }
		}

		public bool Selected
		{
			get { return _selected; }
			set
			{
				_selected = value;
				TabControl owner = Parent as TabControl;
				if (value && owner != null && owner.TabPages.Contains(this)) owner.SelectedTab = this;
			}
		}

		public int ImageIndex
		{
			get { return _imageIndex; }
			set { _imageIndex = value; Changed(); }
		}

		public ImageList ImageList
		{
			get { return _imageList; }
			set { _imageList = value; Changed(); }
		}

		internal void SetSelectedFlag(bool value)
		{
			_selected = value;
		}

		private void Changed()
		{
			TabControl owner = Parent as TabControl;
			if (owner != null) owner.PagesChanged();
		}
	}
}
