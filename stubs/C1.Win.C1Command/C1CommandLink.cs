// Stand-in for ComponentOne C1Command (C1.Win.C1Command), not the vendor's code.
// A link places a command on one toolbar or menu. A link belongs to one link list at a time:
// adding it to another list takes it out of the first.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
	public class C1CommandLink : Component
	{
		private C1Command _command;
		private ButtonLookFlags _buttonLook;
		private bool _delimiter;
		private string _text;

		public C1CommandLink()
		{
		}

		public C1CommandLink(C1Command command)
		{
			_command = command;
		}

		public C1Command Command
		{
			get { return _command; }
			set { _command = value; Changed(); }
		}

		/// <summary>0 (not set) lets the toolbar decide.</summary>
		public ButtonLookFlags ButtonLook
		{
			get { return _buttonLook; }
			set { _buttonLook = value; Changed(); }
		}

		/// <summary>Draws a separator before this link.</summary>
		public bool Delimiter
		{
			get { return _delimiter; }
			set { _delimiter = value; Changed(); }
		}

		/// <summary>The link's own caption; when not set the command's text shows.</summary>
		public string Text
		{
			get { return _text ?? (_command != null ? _command.Text : ""); }
			set { _text = value; Changed(); }
		}

		public int SortOrder { get; set; }

		public int MergeOrder { get; set; }

		public MenuMerge MergeType { get; set; }

		public bool AlwaysRecent { get; set; }

		/// <summary>The list that holds this link, if any.</summary>
		internal C1CommandLinks Owner { get; set; }

		internal bool HasOwnText
		{
			get { return _text != null; }
		}

		private void Changed()
		{
			if (Owner != null) Owner.NotifyChanged();
		}
	}

	/// <summary>The links of a toolbar or a menu, in display order.</summary>
	public class C1CommandLinks : Collection<C1CommandLink>
	{
		private readonly Action _changed;

		internal C1CommandLinks(Action changed)
		{
			_changed = changed;
		}

		public void AddRange(C1CommandLink[] links)
		{
			if (links == null) return;
			foreach (C1CommandLink link in links)
				Add(link);
		}

		protected override void InsertItem(int index, C1CommandLink item)
		{
			if (item == null) throw new ArgumentNullException("item");
			if (item.Owner != null)
			{
				// A link stands in one list only: it leaves the list it was in.
				if (item.Owner == this)
				{
					int old = IndexOf(item);
					if (old < index) index--;
				}
				item.Owner.Remove(item);
			}
			if (index > Count) index = Count;
			base.InsertItem(index, item);
			item.Owner = this;
			NotifyChanged();
		}

		protected override void SetItem(int index, C1CommandLink item)
		{
			RemoveAt(index);
			InsertItem(index, item);
		}

		protected override void RemoveItem(int index)
		{
			C1CommandLink link = this[index];
			base.RemoveItem(index);
			if (link.Owner == this) link.Owner = null;
			NotifyChanged();
		}

		protected override void ClearItems()
		{
			foreach (C1CommandLink link in this)
				if (link.Owner == this) link.Owner = null;
			base.ClearItems();
			NotifyChanged();
		}

		internal void NotifyChanged()
		{
			if (_changed != null) _changed();
		}
	}
}
