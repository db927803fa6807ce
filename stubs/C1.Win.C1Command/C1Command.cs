// Stand-in for ComponentOne C1Command (C1.Win.C1Command), not the vendor's code.
// A command is a component holding the text, image, shortcut and state that every link to it
// shows, and raising Click when any of those links (or its shortcut) is used.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
	public delegate void ClickEventHandler(object sender, ClickEventArgs e);

	public class ClickEventArgs : EventArgs
	{
		internal ClickEventArgs()
		{
		}
	}

	public class C1Command : Component
	{
		private string _name = "";
		private string _text = "";
		private string _toolTipText;
		private Image _image;
		private int _imageIndex = -1;
		private bool _enabled = true;
		private bool _visible = true;
		private bool _checked;
		private Shortcut _shortcut = Shortcut.None;

		public event ClickEventHandler Click;

		/// <summary>Raised whenever something a link shows has changed.</summary>
		internal event EventHandler StateChanged;

		public string Name
		{
			get { return _name; }
			set { _name = value ?? ""; }
		}

		public string Text
		{
			get { return _text; }
			set { _text = value ?? ""; OnStateChanged(); }
		}

		public string ToolTipText
		{
			get { return _toolTipText; }
			set { _toolTipText = value; OnStateChanged(); }
		}

		public Image Image
		{
			get { return _image; }
			set { _image = value; OnStateChanged(); }
		}

		public int ImageIndex
		{
			get { return _imageIndex; }
			set { _imageIndex = value; OnStateChanged(); }
		}

		public bool Enabled
		{
			get { return _enabled; }
			set { _enabled = value; OnStateChanged(); }
		}

		public bool Visible
		{
			get { return _visible; }
			set { _visible = value; OnStateChanged(); }
		}

		public bool Checked
		{
			get { return _checked; }
			set { _checked = value; OnStateChanged(); }
		}

		public Shortcut Shortcut
		{
			get { return _shortcut; }
			set { _shortcut = value; OnStateChanged(); }
		}

		/// <summary>Free data the program keeps on the command.</summary>
		public object UserData { get; set; }

		internal bool HasClickHandlers
		{
			get { return Click != null; }
		}

		/// <summary>Raises Click for a use of the command through a link or its shortcut.</summary>
		internal void Invoke()
		{
			if (!_enabled) return;
			ClickEventHandler handler = Click;
			if (handler != null) handler(this, new ClickEventArgs());
		}

		internal void OnStateChanged()
		{
			EventHandler handler = StateChanged;
			if (handler != null) handler(this, EventArgs.Empty);
		}
	}
}
