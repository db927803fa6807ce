// Stand-in for the Cell ActiveX control (AxCELL50Lib), written for this project; not the vendor's code.
// The event arguments and handlers of AxCell's pop-up menu events.
using System;

namespace AxCELL50Lib
{
	/// <summary>MenuStart: a pop-up menu is about to open. section: 1 cells, 2 row headings,
	/// 3 column headings, 5 a sheet tab, 6 the sheet list button left of the tabs.</summary>
	public class _DCell2000Events_MenuStartEvent : EventArgs
	{
		public int section;

		public _DCell2000Events_MenuStartEvent(int section)
		{
			this.section = section;
		}
	}

	/// <summary>MenuCommand: an item added with AddPopMenu was chosen.</summary>
	public class _DCell2000Events_MenuCommandEvent : EventArgs
	{
		public int itemid;

		public _DCell2000Events_MenuCommandEvent(int itemid)
		{
			this.itemid = itemid;
		}
	}

	public delegate void _DCell2000Events_MenuStartEventHandler(object sender, _DCell2000Events_MenuStartEvent e);

	public delegate void _DCell2000Events_MenuCommandEventHandler(object sender, _DCell2000Events_MenuCommandEvent e);
}
