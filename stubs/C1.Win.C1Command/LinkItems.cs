// Stand-in for ComponentOne C1Command (C1.Win.C1Command), not the vendor's code.
// Turns command links into Windows Forms tool strip items that follow their command's state
// and raise its Click.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
	internal static class LinkItems
	{
		private static readonly TypeConverter KeysConverter = TypeDescriptor.GetConverter(typeof(Keys));

		/// <summary>
		/// Replaces the items with one item per link (a separator before each delimiter link).
		/// toolBar gives buttons for a toolbar, null gives menu items.
		/// </summary>
		internal static void Fill(ToolStripItemCollection items, C1CommandLinks links, C1ToolBar toolBar)
		{
			Clear(items);
			foreach (C1CommandLink link in links)
			{
				if (link.Command == null) continue;
				if (link.Delimiter && items.Count > 0) items.Add(new ToolStripSeparator());
				items.Add(toolBar != null ? CreateButton(link, toolBar) : CreateMenuItem(link));
			}
		}

		internal static void Clear(ToolStripItemCollection items)
		{
			ToolStripItem[] old = new ToolStripItem[items.Count];
			items.CopyTo(old, 0);
			items.Clear();
			foreach (ToolStripItem item in old)
				item.Dispose();
		}

		private static ToolStripItem CreateButton(C1CommandLink link, C1ToolBar toolBar)
		{
			C1CommandMenu menu = link.Command as C1CommandMenu;
			ToolStripItem item;
			if (menu != null)
			{
				ToolStripSplitButton split = new ToolStripSplitButton();
				BindSubMenu(split, split.DropDownItems, menu);
				split.ButtonClick += delegate
				{
					// A menu with its own Click handler runs it; otherwise the button opens the list.
					if (menu.HasClickHandlers) menu.Invoke();
					else split.ShowDropDown();
				};
				item = split;
			}
			else
			{
				item = new ToolStripButton();
				item.Click += delegate { link.Command.Invoke(); };
			}
			if (!toolBar.Horizontal)
			{
				item.TextImageRelation = toolBar.ButtonLayoutVert == ButtonLayoutEnum.Vertical
					? TextImageRelation.ImageAboveText : TextImageRelation.ImageBeforeText;
				ContentAlignment align = toolBar.ButtonAlign == StringAlignment.Near ? ContentAlignment.MiddleLeft
					: toolBar.ButtonAlign == StringAlignment.Far ? ContentAlignment.MiddleRight : ContentAlignment.MiddleCenter;
				item.TextAlign = align;
				item.ImageAlign = align;
			}
			Bind(item, link, toolBar);
			return item;
		}

		private static ToolStripMenuItem CreateMenuItem(C1CommandLink link)
		{
			ToolStripMenuItem item = new ToolStripMenuItem();
			C1CommandMenu menu = link.Command as C1CommandMenu;
			if (menu != null)
				BindSubMenu(item, item.DropDownItems, menu);
			else
				item.Click += delegate { link.Command.Invoke(); };
			Bind(item, link, null);
			return item;
		}

		/// <summary>Keeps a drop-down filled with the menu's links and raises Popup as it opens.</summary>
		private static void BindSubMenu(ToolStripDropDownItem owner, ToolStripItemCollection items, C1CommandMenu menu)
		{
			EventHandler refill = delegate { Fill(items, menu.CommandLinks, null); };
			refill(null, EventArgs.Empty);
			menu.LinksChanged += refill;
			owner.DropDownOpening += delegate { menu.OnPopup(); };
			owner.Disposed += delegate
			{
				menu.LinksChanged -= refill;
				Clear(items);
			};
		}

		/// <summary>Shows the command's state on the item now and whenever it changes.</summary>
		private static void Bind(ToolStripItem item, C1CommandLink link, C1ToolBar toolBar)
		{
			C1Command command = link.Command;
			EventHandler update = delegate { Update(item, link, command, toolBar); };
			update(null, EventArgs.Empty);
			command.StateChanged += update;
			item.Disposed += delegate { command.StateChanged -= update; };
		}

		private static void Update(ToolStripItem item, C1CommandLink link, C1Command command, C1ToolBar toolBar)
		{
			item.Text = link.HasOwnText ? link.Text : command.Text;
			item.Image = command.Image;
			item.ToolTipText = String.IsNullOrEmpty(command.ToolTipText) ? item.Text : command.ToolTipText;
			item.Enabled = command.Enabled;
			item.Available = command.Visible;

			ToolStripButton button = item as ToolStripButton;
			if (button != null) button.Checked = command.Checked;
			ToolStripMenuItem menuItem = item as ToolStripMenuItem;
			if (menuItem != null)
			{
				menuItem.Checked = command.Checked;
				// Shown only: the holder handles the keys, so the menu must not fire them again.
				menuItem.ShortcutKeyDisplayString = command.Shortcut == Shortcut.None ? null
					: KeysConverter.ConvertToString((Keys)command.Shortcut);
				item.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
				return;
			}

			ButtonLookFlags look = link.ButtonLook;
			if (look == 0 && toolBar != null && !toolBar.Horizontal) look = toolBar.ButtonLookVert;
			if (look == 0) look = command.Image != null ? ButtonLookFlags.Image : ButtonLookFlags.Text;
			if ((look & ButtonLookFlags.Image) == 0 || command.Image == null)
				item.DisplayStyle = ToolStripItemDisplayStyle.Text;
			else if ((look & ButtonLookFlags.Text) == 0)
				item.DisplayStyle = ToolStripItemDisplayStyle.Image;
			else
				item.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
		}
	}
}
