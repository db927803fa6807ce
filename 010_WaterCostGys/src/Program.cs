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
				// .NET shows this dialog for an exception that reaches the message loop and lets the
				// user go on; Mono's default is to end the program.
				Application.ThreadException += delegate(object sender, ThreadExceptionEventArgs e)
				{
					if (new ThreadExceptionDialog(e.Exception).ShowDialog() == DialogResult.Abort)
						Application.Exit();
				};
				DlgLogin login = new DlgLogin((LoginConfig)ConfigManager.Read("LoginConfig"), true, false);
				// Application.Exit from the login (also after LoginSuccess, when its checks end the
				// program) closes only the login here, before Application.Run: then the start ends.
				bool exitAsked = false;
				login.FormClosing += delegate(object sender, FormClosingEventArgs e) { exitAsked |= e.CloseReason == CloseReason.ApplicationExitCall; };
				login.ShowDialog();
				if (login.LoginSuccess && !exitAsked)
					Application.Run(new MainForm());
			}
		}
	}
}
