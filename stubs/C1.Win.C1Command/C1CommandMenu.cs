// Stand-in for ComponentOne C1Command (C1.Win.C1Command), not the vendor's code.
// A menu is a command that holds links; on a toolbar or in a menu it opens as a drop-down,
// and a context menu shows it on right click.
using System;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
	public class C1CommandMenu : C1Command
	{
		private readonly C1CommandLinks _commandLinks;

		/// <summary>Raised as the menu opens, before its items show.</summary>
		public event EventHandler Popup;

		/// <summary>Raised when links are added, removed or changed.</summary>
		internal event EventHandler LinksChanged;

		public C1CommandMenu()
		{
			_commandLinks = new C1CommandLinks(OnLinksChanged);
		}

		public C1CommandLinks CommandLinks
		{
			get { return _commandLinks; }
		}

		internal void OnPopup()
		{
			EventHandler handler = Popup;
			if (handler != null) handler(this, EventArgs.Empty);
		}

		private void OnLinksChanged()
		{
			EventHandler handler = LinksChanged;
			if (handler != null) handler(this, EventArgs.Empty);
		}
	}

	/// <summary>A menu shown on right click over the controls a holder gives it to.</summary>
	public class C1ContextMenu : C1CommandMenu
	{
		private ContextMenuStrip _strip;
		private EventHandler _refill;

		/// <summary>The Windows Forms menu that shows the links, made on first use.</summary>
		internal ContextMenuStrip Strip
		{
			get
			{
				if (_strip == null)
				{
					_strip = new ContextMenuStrip();
					_strip.Opening += delegate { OnPopup(); };
					_refill = delegate { LinkItems.Fill(_strip.Items, CommandLinks, null); };
					_refill(null, EventArgs.Empty);
					LinksChanged += _refill;
				}
				return _strip;
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && _strip != null)
			{
				LinksChanged -= _refill;
				LinkItems.Clear(_strip.Items);
				_strip.Dispose();
				_strip = null;
			}
			base.Dispose(disposing);
		}
	}
}
