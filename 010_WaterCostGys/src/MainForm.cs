using System;
using System.Windows.Forms;
using C1.Win.C1Command;
using UI.Dialog.ProjectManage;
using VbLibrary;
using ZalbeRex;
using ZalbeRex.Dialog;
using ZalbeRex.PageControls.DFSCal;

namespace WaterCost.Gys
{
	/// <summary>
	/// The MDI shell of the main program: the main toolbar and command holder that FormItem
	/// reads through CommonStatic, the status bar BaseForm writes to, and one menu command for
	/// each screen that the shell opens.
	/// </summary>
	public class MainForm : Form
	{
		private readonly C1CommandHolder cmdHolder = new C1CommandHolder();
		private readonly C1ToolBar mainToolBar = new C1ToolBar();
		private readonly StatusBar statusBar = new StatusBar();

		public MainForm()
		{
			Text = "水利水电工程概算";
			IsMdiContainer = true;
			WindowState = FormWindowState.Maximized;
			cmdHolder.Owner = this;
			mainToolBar.CommandHolder = cmdHolder;
			mainToolBar.Dock = DockStyle.Top;
			CommonStatic.TheCmdHolderMain = cmdHolder;
			CommonStatic.TheMainToolBar = mainToolBar;
			BaseForm.TheMainStatusBar = statusBar;

			MenuStrip menu = new MenuStrip();
			ToolStripMenuItem project = new ToolStripMenuItem("项目(&P)");
			project.DropDownItems.Add("打开项目(&O)", null, delegate { OpenProject(); });
			project.DropDownItems.Add("项目管理(&M)", null, delegate { new ItemManager().ShowDialog(this); });
			project.DropDownItems.Add(new ToolStripSeparator());
			project.DropDownItems.Add("退出(&X)", null, delegate { Close(); });
			ToolStripMenuItem system = new ToolStripMenuItem("系统(&S)");
			system.DropDownItems.Add("系统用户管理(&U)", null, delegate { new SysUserDlg().ShowDialog(this); });
			system.DropDownItems.Add("修改口令(&C)", null, delegate { new ChangePassDlg().ShowDialog(this); });
			ToolStripMenuItem help = new ToolStripMenuItem("帮助(&H)");
			help.DropDownItems.Add("关于(&A)", null, delegate { new AboutDlg().ShowDialog(this); });
			menu.Items.AddRange(new ToolStripItem[] { project, system, help });
			MainMenuStrip = menu;

			Controls.Add(mainToolBar);
			Controls.Add(menu);
			Controls.Add(statusBar);
			// .NET raises Shown from its message loop, so an exception here reaches ThreadException;
			// Mono raises it straight from Application.Run, where it would end the program.
			Shown += delegate
			{
				try { OpenProject(); }
				catch (Exception ex) { Application.OnThreadException(ex); }
			};
		}

		/// <summary>
		/// 打开项目: the project chosen in DlgOpenPrj opens in its own window, as
		/// ItemCompare.ComputProject opens one (type from the database name: GS 2, SD 1, else 4).
		/// </summary>
		public void OpenProject()
		{
			DlgOpenPrj dlg = new DlgOpenPrj();
			if (dlg.ShowDialog(this) != DialogResult.OK || dlg.OpenDBName == null || dlg.OpenDBName == "")
				return;
			string dbName = dlg.OpenDBName;
			int type = ItemType.SLDb_POWER_ELECTRIC;
			string text = "水电报价";
			if (dbName.ToUpper().StartsWith("GS"))
			{
				type = ItemType.SLDb_HYDRUAL;
				text = "水利概算";
			}
			else if (dbName.ToUpper().StartsWith("SD"))
			{
				type = ItemType.MainDb;
				text = "水电概算";
			}
			PrjModule module = new PrjModule(dbName, dlg.OpenCanDo, type);
			if (module.Version <= 0)
			{
				VbLibrary.Resource.ShowMessage("Unknown_Version_Compare", dlg.OpenPrjName);
				return;
			}
			FormItem form = new FormItem(module, type);
			form.DbName = dbName;
			module.TheItemForm = form;
			form.MdiParent = this;
			form.Text = text;
			form.Show();
		}
	}
}
