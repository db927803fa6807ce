// Stand-in for ComponentOne C1Command (C1.Win.C1Command), not the vendor's code.
// A main menu is a Windows Forms menu strip with one top-level item per command link.
using System;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
	public class C1MainMenu : MenuStrip
	{
		private readonly C1CommandLinks _commandLinks;

		public C1MainMenu()
		{
			_commandLinks = new C1CommandLinks(RebuildItems);
		}

		public C1CommandLinks CommandLinks
		{
			get { return _commandLinks; }
		}

		public C1CommandHolder CommandHolder { get; set; }

		private void RebuildItems()
		{
			if (IsDisposed) return;
			SuspendLayout();
			LinkItems.Fill(Items, _commandLinks, null);
			// A child form's menu merges into its MDI parent's menu as each link asks.
			for (int i = 0, j = 0; i < Items.Count; i++)
			{
				if (Items[i] is ToolStripSeparator) continue;
				while (j < _commandLinks.Count && _commandLinks[j].Command == null) j++;
				if (j >= _commandLinks.Count) break;
				Items[i].MergeAction = ToMergeAction(_commandLinks[j].MergeType);
				j++;
			}
			ResumeLayout();
		}

		private static MergeAction ToMergeAction(MenuMerge merge)
		{
			switch (merge)
			{
				case MenuMerge.MergeItems: return MergeAction.MatchOnly;
				case MenuMerge.Replace: return MergeAction.Replace;
				case MenuMerge.Remove: return MergeAction.Remove;
				default: return MergeAction.Append;
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing) LinkItems.Clear(Items);
			base.Dispose(disposing);
		}
	}
}
