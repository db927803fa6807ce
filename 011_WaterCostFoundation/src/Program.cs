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
				// .NET shows this dialog for an exception that reaches the message loop and lets the
				// user go on; Mono's default is to end the program.
				Application.ThreadException += delegate(object sender, ThreadExceptionEventArgs e)
				{
					if (new ThreadExceptionDialog(e.Exception).ShowDialog() == DialogResult.Abort)
						Application.Exit();
				};
				DlgLogin login = new DlgLogin((LoginConfig)ConfigManager.Read("LoginConfig"), false, true);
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
