// Stand-in for the Crownwood Magic library (Crownwood.Magic.Controls), not the vendor's code.
// A tab control drawn on a plain Windows Forms control: a row (or rows) of tabs above or below
// the open page; only the open page is visible.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Windows.Forms;

namespace Crownwood.Magic.Controls
{
	public class TabControl : Control
	{
		public enum HideTabsModes
		{
			ShowAlways,
			HideAlways
		}

		private readonly TabPageCollection _tabPages;
		private TabPage _selected;
		// A page, or a position, asked to open while the control had no pages (the designer code sets
		// SelectedIndex and SelectedTab before it adds the pages): it opens when it is added.
		private TabPage _pendingTab;
		private int _pendingIndex = -1;
		private HideTabsModes _hideTabsMode = HideTabsModes.ShowAlways;
		private bool _positionTop;
		private bool _boldSelectedPage;
		private bool _multiline;

		/// <summary>Raised before another page opens; SelectedTab is still the old page.</summary>
		public event EventHandler SelectionChanging;

		/// <summary>Raised after another page has opened.</summary>
		public event EventHandler SelectionChanged;

		public TabControl()
		{
			SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
			_tabPages = new TabPageCollection(this);
		}

		public TabPageCollection TabPages
		{
			get { return _tabPages; }
		}

		public TabPage SelectedTab
		{
			get { return _selected; }
			set
			{
				if (value != null && _tabPages.Contains(value)) Select(value);
				else if (_tabPages.Count == 0) _pendingTab = value;
			}
		}

		public int SelectedIndex
		{
			get { return _selected == null ? -1 : _tabPages.IndexOf(_selected); }
			set
			{
				if (value >= 0 && value < _tabPages.Count) Select(_tabPages[value]);
				else if (_tabPages.Count == 0) _pendingIndex = value;
			}
		}

		public HideTabsModes HideTabsMode
		{
			get { return _hideTabsMode; }
			set { _hideTabsMode = value; PagesChanged(); }
		}

		/// <summary>True puts the tabs above the pages, false below.</summary>
		public bool PositionTop
		{
			get { return _positionTop; }
			set { _positionTop = value; PagesChanged(); }
		}

		public bool BoldSelectedPage
		{
			get { return _boldSelectedPage; }
			set { _boldSelectedPage = value; PagesChanged(); }
		}

		/// <summary>True wraps the tabs onto more rows when they do not fit.</summary>
		public bool Multiline
		{
			get { return _multiline; }
			set { _multiline = value; PagesChanged(); }
		}

		public bool RecordFocus { get; set; }

		public bool ShowArrows { get; set; }

		public Color ButtonInactiveColor { get; set; }

		private void Select(TabPage page)
		{
			if (page == _selected) return;
			OnSelectionChanging(EventArgs.Empty);
			if (_selected != null) _selected.SetSelectedFlag(false);
			_selected = page;
			if (page != null) page.SetSelectedFlag(true);
			PagesChanged();
			OnSelectionChanged(EventArgs.Empty);
		}

		protected virtual void OnSelectionChanging(EventArgs e)
		{
			EventHandler handler = SelectionChanging;
			if (handler != null) handler(this, e);
		}

		protected virtual void OnSelectionChanged(EventArgs e)
		{
			EventHandler handler = SelectionChanged;
			if (handler != null) handler(this, e);
		}

		internal void PageAdded(TabPage page)
		{
			if (!Controls.Contains(page)) Controls.Add(page);
			page.Visible = false;
			// The first page opens as it comes in, and so does a page (or position) asked for
			// before it was added. Selected is true on every new page, so it does not choose.
			bool pending = page == _pendingTab || (_pendingTab == null && _pendingIndex == _tabPages.IndexOf(page));
			if (pending)
			{
				_pendingTab = null;
				_pendingIndex = -1;
			}
			if (_selected == null || pending) Select(page);
			else PagesChanged();
		}

		internal void PageRemoved(TabPage page, int index)
		{
			if (Controls.Contains(page)) Controls.Remove(page);
			if (page != _selected)
			{
				PagesChanged();
				return;
			}
			if (_tabPages.Count > 0)
				Select(_tabPages[Math.Min(index, _tabPages.Count - 1)]);
			else
				ClearSelection();
		}

		internal void PagesCleared(TabPage[] pages)
		{
			foreach (TabPage page in pages)
				if (Controls.Contains(page)) Controls.Remove(page);
			ClearSelection();
		}

		private void ClearSelection()
		{
			if (_selected == null)
			{
				PagesChanged();
				return;
			}
			OnSelectionChanging(EventArgs.Empty);
			_selected = null;
			PagesChanged();
			OnSelectionChanged(EventArgs.Empty);
		}

		internal void PagesChanged()
		{
			PerformLayout();
			Invalidate();
		}

		protected override void OnControlAdded(ControlEventArgs e)
		{
			base.OnControlAdded(e);
			TabPage page = e.Control as TabPage;
			if (page != null && !_tabPages.Contains(page)) _tabPages.Add(page);
		}

		protected override void OnControlRemoved(ControlEventArgs e)
		{
			base.OnControlRemoved(e);
			TabPage page = e.Control as TabPage;
			if (page != null && _tabPages.Contains(page)) _tabPages.Remove(page);
		}

		private int RowHeight
		{
			get { return Font.Height + 8; }
		}

		private Font TabFont(TabPage page)
		{
			return page == _selected && _boldSelectedPage ? new Font(Font, FontStyle.Bold) : (Font)Font.Clone();
		}

		/// <summary>The tab of each page, and the area the open page fills.</summary>
		private List<KeyValuePair<TabPage, Rectangle>> Tabs(out Rectangle body)
		{
			List<KeyValuePair<TabPage, Rectangle>> tabs = new List<KeyValuePair<TabPage, Rectangle>>();
			if (_hideTabsMode == HideTabsModes.HideAlways)
			{
				body = ClientRectangle;
				return tabs;
			}
			int x = 0, row = 0;
			foreach (TabPage page in _tabPages)
			{
				int width;
				using (Font font = TabFont(page))
					width = TextRenderer.MeasureText(page.Title, font).Width + 12;
				if (page.ImageList != null && page.ImageIndex >= 0) width += page.ImageList.ImageSize.Width + 4;
				if (_multiline && x > 0 && x + width > Width)
				{
					x = 0;
					row++;
				}
				tabs.Add(new KeyValuePair<TabPage, Rectangle>(page, new Rectangle(x, row * RowHeight, width, RowHeight)));
				x += width;
			}
			int header = (row + 1) * RowHeight;
			if (_positionTop)
				body = new Rectangle(0, header, Width, Math.Max(0, Height - header));
			else
			{
				body = new Rectangle(0, 0, Width, Math.Max(0, Height - header));
				for (int i = 0; i < tabs.Count; i++)
				{
					Rectangle r = tabs[i].Value;
					r.Y += body.Height;
					tabs[i] = new KeyValuePair<TabPage, Rectangle>(tabs[i].Key, r);
				}
			}
			return tabs;
		}

		protected override void OnLayout(LayoutEventArgs levent)
		{
			Rectangle body;
			Tabs(out body);
			foreach (TabPage page in _tabPages)
			{
				if (page == _selected)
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
			List<KeyValuePair<TabPage, Rectangle>> tabs = Tabs(out _);
			foreach (KeyValuePair<TabPage, Rectangle> tab in tabs)
			{
				Rectangle r = tab.Value;
				bool open = tab.Key == _selected;
				// The open tab stands 2 pixels taller, in its page's colour, and opens onto the page;
				// the others are drawn lower (or higher, below the pages) and closed.
				if (!open)
				{
					if (_positionTop) r.Y += 2;
					r.Height -= 2;
				}
				using (Brush fill = new SolidBrush(open ? tab.Key.BackColor : SystemColors.Control))
					e.Graphics.FillRectangle(fill, r);
				e.Graphics.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - 1);
				if (open)
					using (Pen pen = new Pen(tab.Key.BackColor))
					{
						int y = _positionTop ? r.Bottom - 1 : r.Y;
						e.Graphics.DrawLine(pen, r.X + 1, y, r.Right - 2, y);
					}
				int textLeft = r.X;
				if (tab.Key.ImageList != null && tab.Key.ImageIndex >= 0 && tab.Key.ImageIndex < tab.Key.ImageList.Images.Count)
				{
					Size size = tab.Key.ImageList.ImageSize;
					tab.Key.ImageList.Draw(e.Graphics, r.X + 4, r.Y + (r.Height - size.Height) / 2, tab.Key.ImageIndex);
					textLeft += size.Width + 4;
				}
				using (Font font = TabFont(tab.Key))
					TextRenderer.DrawText(e.Graphics, tab.Key.Title, font, new Rectangle(textLeft, r.Y, r.Right - textLeft, r.Height), ForeColor,
						TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
			}
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			if (e.Button != MouseButtons.Left) return;
			foreach (KeyValuePair<TabPage, Rectangle> tab in Tabs(out _))
				if (tab.Value.Contains(e.Location))
				{
					Select(tab.Key);
					break;
				}
		}
	}

	/// <summary>The pages of a tab control, in tab order.</summary>
	public class TabPageCollection : Collection<TabPage>
	{
		private readonly TabControl _owner;

		internal TabPageCollection(TabControl owner)
		{
			_owner = owner;
		}

		public void AddRange(TabPage[] pages)
		{
			if (pages == null) return;
			foreach (TabPage page in pages)
				Add(page);
		}

		protected override void InsertItem(int index, TabPage item)
		{
			if (item == null) throw new ArgumentNullException("item");
			if (Contains(item)) return;
			base.InsertItem(index, item);
			_owner.PageAdded(item);
		}

		protected override void RemoveItem(int index)
		{
			TabPage page = this[index];
			base.RemoveItem(index);
			_owner.PageRemoved(page, index);
		}

		protected override void SetItem(int index, TabPage item)
		{
			RemoveAt(index);
			Insert(index, item);
		}

		protected override void ClearItems()
		{
			TabPage[] pages = new TabPage[Count];
			CopyTo(pages, 0);
			base.ClearItems();
			_owner.PagesCleared(pages);
		}
	}
}
