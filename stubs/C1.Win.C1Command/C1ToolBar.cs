// Stand-in for ComponentOne C1Command (C1.Win.C1Command), not the vendor's code.
// A toolbar is a Windows Forms tool strip showing one button per command link; a link to a
// menu shows as a split button with the menu's drop-down.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
	public class C1ToolBar : ToolStrip, ISupportInitialize
	{
		private readonly C1CommandLinks _commandLinks;
		private bool _horizontal = true;
		private bool _movable = true;
		private StringAlignment _buttonAlign = StringAlignment.Center;
		private ButtonLayoutEnum _buttonLayoutVert = ButtonLayoutEnum.Vertical;
		private ButtonLookFlags _buttonLookVert;
		private int _initCount;

		public C1ToolBar()
		{
			_commandLinks = new C1CommandLinks(RebuildItems);
			GripStyle = ToolStripGripStyle.Visible;
		}

		public C1CommandLinks CommandLinks
		{
			get { return _commandLinks; }
		}

		public C1CommandHolder CommandHolder { get; set; }

		/// <summary>Shows the grip a user drags the toolbar by.</summary>
		public bool Movable
		{
			get { return _movable; }
			set
			{
				_movable = value;
				GripStyle = value ? ToolStripGripStyle.Visible : ToolStripGripStyle.Hidden;
			}
		}

		/// <summary>False stacks the buttons from top to bottom.</summary>
		public bool Horizontal
		{
			get { return _horizontal; }
			set
			{
				_horizontal = value;
				LayoutStyle = value ? ToolStripLayoutStyle.HorizontalStackWithOverflow : ToolStripLayoutStyle.VerticalStackWithOverflow;
				RebuildItems();
			}
		}

		/// <summary>How button contents line up on a vertical toolbar.</summary>
		public StringAlignment ButtonAlign
		{
			get { return _buttonAlign; }
			set { _buttonAlign = value; RebuildItems(); }
		}

		/// <summary>Image above or beside the text on a vertical toolbar.</summary>
		public ButtonLayoutEnum ButtonLayoutVert
		{
			get { return _buttonLayoutVert; }
			set { _buttonLayoutVert = value; RebuildItems(); }
		}

		/// <summary>What the links that set no look of their own show on a vertical toolbar.</summary>
		public ButtonLookFlags ButtonLookVert
		{
			get { return _buttonLookVert; }
			set { _buttonLookVert = value; RebuildItems(); }
		}

		public void BeginInit()
		{
			_initCount++;
		}

		public void EndInit()
		{
			if (_initCount > 0) _initCount--;
			RebuildItems();
		}

		private void RebuildItems()
		{
			if (_initCount > 0 || IsDisposed) return;
			SuspendLayout();
			LinkItems.Fill(Items, _commandLinks, this);
			ResumeLayout();
		}

		protected override void OnVisibleChanged(EventArgs e)
		{
			base.OnVisibleChanged(e);
			// Mono lays a vertical tool strip out across once its page first shows; lay it out again.
			if (!_horizontal && Visible) PerformLayout();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing) LinkItems.Clear(Items);
			base.Dispose(disposing);
		}
	}
}
