using System;
using System.Windows.Forms;
using VbLibrary;
using ZalbeRex;
using ZalbeRex.Foundation;

namespace WaterCost.Foundation
{
	/// <summary>
	/// The ration-library tool's shell: the status bar BaseForm writes to, the library window
	/// FormItemFoundation over PrjModuleFoundation, and 关于 / 退出.
	/// </summary>
	public class MainForm : Form
	{
		private readonly StatusBar statusBar = new StatusBar();

		public MainForm()
		{
			Text = "定额管理平台";
			IsMdiContainer = true;
			WindowState = FormWindowState.Maximized;
			BaseForm.TheMainStatusBar = statusBar;

			MenuStrip menu = new MenuStrip();
			ToolStripMenuItem file = new ToolStripMenuItem("文件(&F)");
			file.DropDownItems.Add("退出(&X)", null, delegate { Close(); });
			ToolStripMenuItem help = new ToolStripMenuItem("帮助(&H)");
			help.DropDownItems.Add("关于(&A)", null, delegate { new AboutDlgF().ShowDialog(this); });
			menu.Items.AddRange(new ToolStripItem[] { file, help });
			MainMenuStrip = menu;
			Controls.Add(menu);
			Controls.Add(statusBar);

			// .NET raises Shown from its message loop, so an exception here reaches ThreadException;
			// Mono raises it straight from Application.Run, where it would end the program.
			Shown += delegate
			{
				try { OpenLibrary(); }
				catch (Exception ex) { Application.OnThreadException(ex); }
			};
		}

		private void OpenLibrary()
		{
			FormItemFoundation library = new FormItemFoundation(new PrjModuleFoundation());
			library.MdiParent = this;
			library.WindowState = FormWindowState.Maximized;
			library.Show();
		}
	}
}
