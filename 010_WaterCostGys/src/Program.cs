using System;
using System.Threading;
using System.Windows.Forms;
using VbLibrary;
using ZalbeRex.Dialog;
using ZalbeRex.Struct;

namespace WaterCost.Gys
{
	/// <summary>
	/// The main program's start: logs in with DlgLogin, then runs the MDI shell that opens the
	/// projects.
	/// </summary>
	internal static class Program
	{
		[STAThread]
		private static void Main()
		{
			// Held while the program runs; the updater will not start while it is held.
			using (Mutex running = new Mutex(false, "Warter Cost Item"))
			{
				running.WaitOne(TimeSpan.Zero, false);
				Application.EnableVisualStyles();
				DlgLogin login = new DlgLogin((LoginConfig)ConfigManager.Read("LoginConfig"), true, false);
				login.ShowDialog();
				if (login.LoginSuccess)
					Application.Run(new MainForm());
			}
		}
	}
}
