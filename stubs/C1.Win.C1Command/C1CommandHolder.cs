// Stand-in for ComponentOne C1Command (C1.Win.C1Command), not the vendor's code.
// The holder keeps a form's commands, gives context menus to controls and fires a command
// when its shortcut is pressed on the owner's form.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
	public class C1CommandHolder : Component, ISupportInitialize
	{
		private readonly C1Commands _commands = new C1Commands();
		private readonly Dictionary<Control, C1ContextMenu> _contextMenus = new Dictionary<Control, C1ContextMenu>();
		private Control _owner;
		private Form _hookedForm;

		public C1Commands Commands
		{
			get { return _commands; }
		}

		/// <summary>The form or control whose form takes the commands' shortcuts.</summary>
		public Control Owner
		{
			get { return _owner; }
			set
			{
				if (_owner != null)
				{
					_owner.ParentChanged -= Owner_ParentChanged;
					_owner.HandleCreated -= Owner_ParentChanged;
					_owner.VisibleChanged -= Owner_ParentChanged;
				}
				_owner = value;
				if (_owner != null)
				{
					// A control finds its form only once it (or a control around it) is placed.
					_owner.ParentChanged += Owner_ParentChanged;
					_owner.HandleCreated += Owner_ParentChanged;
					_owner.VisibleChanged += Owner_ParentChanged;
				}
				HookForm();
			}
		}

		public bool SmoothImages { get; set; }

		public LookAndFeelEnum LookAndFeel { get; set; }

		public bool StateUpdateOnIdle { get; set; }

		/// <summary>Shows the menu when the control is right-clicked.</summary>
		public void SetC1ContextMenu(Control control, C1ContextMenu menu)
		{
			if (control == null) return;
			if (!_contextMenus.ContainsKey(control))
				control.Disposed += delegate { _contextMenus.Remove(control); };
			_contextMenus[control] = menu;
			control.ContextMenuStrip = menu != null ? menu.Strip : null;
		}

		public void BeginInit()
		{
		}

		public void EndInit()
		{
		}

		private void Owner_ParentChanged(object sender, EventArgs e)
		{
			HookForm();
		}

		private void HookForm()
		{
			Form form = _owner as Form ?? (_owner != null ? _owner.FindForm() : null);
			if (form == _hookedForm) return;
			if (_hookedForm != null) _hookedForm.KeyDown -= Form_KeyDown;
			_hookedForm = form;
			if (form != null)
			{
				form.KeyPreview = true;
				form.KeyDown += Form_KeyDown;
			}
		}

		private void Form_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.Handled || e.KeyData == Keys.None) return;
			C1Command command = FindShortcutCommand((Shortcut)(int)e.KeyData, (Form)sender);
			if (command == null) return;
			e.Handled = true;
			e.SuppressKeyPress = true;
			command.Invoke();
		}

		/// <summary>
		/// Several commands may share a shortcut (each grid builds its own set on one holder):
		/// the one on the context menu of the focused control, or of a control around it, wins;
		/// otherwise the shortcut fires only when a single usable command carries it.
		/// </summary>
		private C1Command FindShortcutCommand(Shortcut shortcut, Form form)
		{
			List<C1Command> candidates = new List<C1Command>();
			foreach (C1Command command in _commands)
				if (command.Shortcut == shortcut && command.Enabled && command.Visible)
					candidates.Add(command);
			if (candidates.Count == 0) return null;

			Control focused = form.ActiveControl;
			while (focused is ContainerControl && ((ContainerControl)focused).ActiveControl != null)
				focused = ((ContainerControl)focused).ActiveControl;
			for (Control c = focused; c != null; c = c.Parent)
			{
				C1ContextMenu menu;
				if (!_contextMenus.TryGetValue(c, out menu) || menu == null) continue;
				foreach (C1CommandLink link in menu.CommandLinks)
					if (candidates.Contains(link.Command)) return link.Command;
			}
			return candidates.Count == 1 ? candidates[0] : null;
		}
	}

	/// <summary>The commands of a holder.</summary>
	public class C1Commands : Collection<C1Command>
	{
		public void AddRange(C1Command[] commands)
		{
			if (commands == null) return;
			foreach (C1Command command in commands)
				Add(command);
		}
	}
}
