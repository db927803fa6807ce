// Stand-in for ComponentOne C1Command (C1.Win.C1Command), not the vendor's code.
// An outlook-style bar: the titles of its pages stand one under the other, the selected page
// opens below its title and the titles of the later pages move to the bottom.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
	public class C1OutBar : Control, ISupportInitialize
	{
		private int _selectedIndex;
		private int _pageTitleHeight = 20;

		public C1OutBar()
		{
			SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
		}

		public LookAndFeelEnum LookAndFeel { get; set; }

		public int PageTitleHeight
		{
			get { return _pageTitleHeight; }
			set { _pageTitleHeight = Math.Max(1, value); PerformLayout(); Invalidate(); }
		}

		/// <summary>Index of the selected page among all pages, in the order they were added.</summary>
		public int SelectedIndex
		{
			get { return _selectedIndex; }
			set { _selectedIndex = value; PerformLayout(); Invalidate(); }
		}

		public C1OutPage SelectedPage
		{
			get
			{
				List<C1OutPage> pages = Pages;
				C1OutPage selected = _selectedIndex >= 0 && _selectedIndex < pages.Count ? pages[_selectedIndex] : null;
				if (selected != null && selected.PageVisible) return selected;
				// A hidden page cannot stay open: the first shown page takes its place.
				foreach (C1OutPage page in pages)
					if (page.PageVisible) return page;
				return null;
			}
			set
			{
				int index = Pages.IndexOf(value);
				if (index >= 0) SelectedIndex = index;
			}
		}

		internal List<C1OutPage> Pages
		{
			get
			{
				List<C1OutPage> pages = new List<C1OutPage>();
				foreach (Control c in Controls)
					if (c is C1OutPage) pages.Add((C1OutPage)c);
				return pages;
			}
		}

		public void BeginInit()
		{
		}

		public void EndInit()
		{
			PerformLayout();
		}

		internal void PageChanged()
		{
			PerformLayout();
			Invalidate();
		}

		protected override void OnControlAdded(ControlEventArgs e)
		{
			base.OnControlAdded(e);
			PageChanged();
		}

		protected override void OnControlRemoved(ControlEventArgs e)
		{
			base.OnControlRemoved(e);
			PageChanged();
		}

		/// <summary>The title areas of the shown pages and the area the selected page fills.</summary>
		private List<KeyValuePair<C1OutPage, Rectangle>> TitleRects(out Rectangle body)
		{
			List<KeyValuePair<C1OutPage, Rectangle>> rects = new List<KeyValuePair<C1OutPage, Rectangle>>();
			List<C1OutPage> shown = new List<C1OutPage>();
			foreach (C1OutPage page in Pages)
				if (page.PageVisible) shown.Add(page);
			C1OutPage selected = SelectedPage;
			int at = shown.IndexOf(selected);
			int top = 0;
			for (int i = 0; i <= at; i++)
			{
				rects.Add(new KeyValuePair<C1OutPage, Rectangle>(shown[i], new Rectangle(0, top, Width, _pageTitleHeight)));
				top += _pageTitleHeight;
			}
			int bottom = Height - (shown.Count - at - 1) * _pageTitleHeight;
			if (bottom < top) bottom = top;
			for (int i = at + 1; i < shown.Count; i++)
				rects.Add(new KeyValuePair<C1OutPage, Rectangle>(shown[i], new Rectangle(0, bottom + (i - at - 1) * _pageTitleHeight, Width, _pageTitleHeight)));
			body = new Rectangle(0, top, Width, bottom - top);
			return rects;
		}

		protected override void OnLayout(LayoutEventArgs levent)
		{
			Rectangle body;
			TitleRects(out body);
			C1OutPage selected = SelectedPage;
			foreach (C1OutPage page in Pages)
			{
				if (page == selected)
				{
					page.Bounds = body;
					page.Visible = true;
				}
				else
					page.Visible = false;
			}
			base.OnLayout(levent);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			C1OutPage selected = SelectedPage;
			foreach (KeyValuePair<C1OutPage, Rectangle> title in TitleRects(out _))
			{
				Rectangle r = title.Value;
				e.Graphics.FillRectangle(SystemBrushes.Control, r);
				ControlPaint.DrawBorder3D(e.Graphics, r, Border3DStyle.Raised);
				using (Font font = title.Key == selected ? new Font(Font, FontStyle.Bold) : (Font)Font.Clone())
					TextRenderer.DrawText(e.Graphics, title.Key.Text, font, r, ForeColor,
						TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
			}
		}

		protected override void OnMouseClick(MouseEventArgs e)
		{
			base.OnMouseClick(e);
			foreach (KeyValuePair<C1OutPage, Rectangle> title in TitleRects(out _))
				if (title.Value.Contains(e.Location))
				{
					SelectedPage = title.Key;
					break;
				}
		}
	}

	/// <summary>A page of an outlook bar; its Text is the title.</summary>
	public class C1OutPage : Panel
	{
		private bool _pageVisible = true;
		private int _imageIndex = -1;

		public int ImageIndex
		{
			get { return _imageIndex; }
			set { _imageIndex = value; }
		}

		/// <summary>False takes the page and its title off the bar.</summary>
		public bool PageVisible
		{
			get { return _pageVisible; }
			set
			{
				_pageVisible = value;
				C1OutBar bar = Parent as C1OutBar;
				if (bar != null) bar.PageChanged();
			}
		}

		protected override void OnTextChanged(EventArgs e)
		{
			base.OnTextChanged(e);
			C1OutBar bar = Parent as C1OutBar;
			if (bar != null) bar.Invalidate();
		}
	}
}
