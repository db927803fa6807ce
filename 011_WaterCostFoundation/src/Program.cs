using System;
using System.Threading;
using System.Windows.Forms;
using VbLibrary;
using ZalbeRex.Dialog;
using ZalbeRex.Struct;

namespace WaterCost.Foundation
{
	/// <summary>
	/// The ration-library tool's start (定额管理平台): logs in as a ration editor with DlgLogin,
	/// then opens FormItemFoundation over PrjModuleFoundation in its shell.
	/// </summary>
	internal static class Program
	{
		[STAThread]
		private static void Main()
		{
			// Held while the tool runs; the updater will not start while it is held.
			using (Mutex running = new Mutex(false, "Warter Cost Foundation"))
			{
				running.WaitOne(TimeSpan.Zero, false);
				Application.EnableVisualStyles();
				DlgLogin login = new DlgLogin((LoginConfig)ConfigManager.Read("LoginConfig"), false, true);
				login.ShowDialog();
				if (login.LoginSuccess)
					Application.Run(new MainForm());
			}
		}
	}
}
