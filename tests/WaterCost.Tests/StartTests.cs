using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using VbLibrary;
using Xunit;
using ZalbeRex;
using ZalbeRex.Dialog;
using ZalbeRex.Struct;

namespace WaterCost.Tests
{
    // The two programs' starts, the login and the main shell's commands.
    [Collection("WinForms")]
    public class StartTests
    {
        public StartTests()
        {
            // UIResource reads image.resources from the current folder, as the program does from its own.
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;
        }

        // Mono shows a message box as a form; its text is kept in a private field.
        private static string Describe(Form form)
        {
            FieldInfo text = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
            return form.GetType().Name + ":" + form.Text + ":" + (text == null ? "" : text.GetValue(form));
        }

        // Runs body on an STA thread with a timer that calls tick from its message loops.
        internal static void OnUiThread(Action body, Action tick, int seconds)
        {
            Exception failure = null;
            var thread = new Thread(() =>
            {
                var timer = new System.Windows.Forms.Timer { Interval = 100 };
                timer.Tick += delegate { tick(); };
                timer.Start();
                try { body(); }
                catch (Exception ex) { failure = ex; }
                finally { timer.Dispose(); }
            });
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            Assert.True(thread.Join(seconds * 1000), "the forms did not close in time");
            if (failure != null) throw new Exception("failed on the UI thread", failure);
        }

        // Runs body on an STA thread while the timer writes down each modal form other than main
        // that opens, and closes it. Exceptions that Windows Forms hands to ThreadException are
        // written down as well.
        internal static List<string> Run(Func<Form> main, Action<Form> body, int seconds)
        {
            var seen = new List<string>();
            Form form = null;
            ThreadExceptionEventHandler thrown = (s, e) => seen.Add("exception:" + e.Exception.GetType().Name);
            OnUiThread(() =>
            {
                form = main();
                Application.ThreadException += thrown;
                try { body(form); }
                finally { Application.ThreadException -= thrown; }
            }, () =>
            {
                foreach (Form open in Application.OpenForms.Cast<Form>().ToList())
                    if (open != form && open.Modal && open.Visible)
                    {
                        seen.Add(Describe(open));
                        open.DialogResult = DialogResult.Cancel;
                    }
            }, seconds);
            return seen;
        }

        // DlgLogin as Program builds it, with a saved server setting that fails at once (SqlClient
        // refuses a named-pipe server here); 登录 shows the code's own warning, the window stays
        // and no login is made; 退出 ends it.
        [Fact]
        public void LoginAgainstAnAbsentServerWarnsAndStays()
        {
            bool stayed = false;
            DlgLogin login = null;
            List<string> seen = Run(() => login = new DlgLogin(new LoginConfig { m_SqlServName = "np:dbhost" }, true, false), form =>
            {
                // Pressed from the dialog's own message loop, as a user would.
                form.Shown += delegate
                {
                    form.BeginInvoke((MethodInvoker)delegate
                    {
                        ((Button)form.Controls["Button_Login"]).PerformClick();
                        stayed = form.Visible && !login.LoginSuccess;
                        ((Button)form.Controls["Button_Exit"]).PerformClick();
                    });
                };
                form.ShowDialog();
            }, 30);

            Assert.True(stayed);
            Assert.False(login.LoginSuccess);
            Assert.Contains(seen, s => s.EndsWith(Resource.Items["KEY_CAPTION_WARNING"] + ":" + Resource.Items["UNKNOWN_SERIALERR"]));
            Assert.DoesNotContain(seen, s => s.StartsWith("exception:"));
        }

        // 版本切换 puts the program's own named instance on the server name and takes it off again.
        [Fact]
        public void VersionSwitchAddsAndRemovesTheInstance()
        {
            var names = new List<string>();
            Run(() => new DlgLogin(new LoginConfig { m_SqlServName = "dbhost", m_SoftS = false }, true, false), form =>
            {
                form.Shown += delegate
                {
                    form.BeginInvoke((MethodInvoker)delegate
                    {
                        var version = (CheckBox)form.Controls.Find("ckb2005", true)[0];
                        Control server = form.Controls.Find("ComboBox_SqlServer", true)[0];
                        names.Add(server.Text + ":" + version.Checked);
                        version.Checked = true;
                        names.Add(server.Text);
                        version.Checked = false;
                        names.Add(server.Text);
                        form.Close();
                    });
                };
                form.ShowDialog();
            }, 30);

            Assert.Equal("dbhost:False", names[0]);
            Assert.Matches(@"^dbhost\\\w+$", names[1]);
            Assert.Equal("dbhost", names[2]);
        }

        // 设置网络锁服务器IP地址, open once 网络版 is chosen, says so when the tool that sets the
        // network key's server is not beside the program.
        [Fact]
        public void NetworkKeyButtonTellsTheToolIsMissing()
        {
            List<string> seen = Run(() => new DlgLogin(new LoginConfig(), true, false), form =>
            {
                form.Shown += delegate
                {
                    form.BeginInvoke((MethodInvoker)delegate
                    {
                        ((RadioButton)form.Controls.Find("RbtnNet", true)[0]).Checked = true;
                        ((Button)form.Controls.Find("BtnTestNetRockey", true)[0]).PerformClick();
                        form.Close();
                    });
                };
                form.ShowDialog();
            }, 30);

            Assert.Contains(seen, s => s.EndsWith(":网络锁设置文件不存在!"));
        }

        // Runs a start's own Main on an STA thread. The timer acts once in the login window, then
        // writes down each other form that opens and closes it, dialogs first, so that Main returns.
        private static List<string> RunStart(Type shell, Action<DlgLogin> inLogin)
        {
            var seen = new List<string>();
            bool acted = false;
            // Mono keeps Main's continue/quit handler on a static event: it is taken off again.
            FieldInfo handlers = typeof(Application).GetField("ThreadException", BindingFlags.NonPublic | BindingFlags.Static);
            object before = handlers == null ? null : handlers.GetValue(null);
            OnUiThread(() =>
            {
                try { shell.Assembly.EntryPoint.Invoke(null, null); }
                finally { if (handlers != null) handlers.SetValue(null, before); }
            }, () =>
            {
                List<Form> open = Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToList();
                DlgLogin login = open.OfType<DlgLogin>().FirstOrDefault();
                if (login != null)
                {
                    if (!acted) { acted = true; inLogin(login); }
                    return;
                }
                bool dialog = open.Any(f => f.Modal);
                foreach (Form form in open)
                {
                    if (!seen.Contains(form.GetType().Name)) seen.Add(form.GetType().Name);
                    if (form.Modal) form.DialogResult = DialogResult.Cancel;
                    else if (!dialog) form.Close();
                }
            }, 60);
            return seen;
        }

        // The login's licence check counts the login as made, then asks the application to exit:
        // neither start opens its shell.
        [Fact]
        public void StartsEndWhenTheLoginAsksToExit()
        {
            Action<DlgLogin> exit = login => { login.LoginSuccess = true; Application.Exit(); };
            Assert.Empty(RunStart(typeof(WaterCost.Gys.MainForm), exit));
            Assert.Empty(RunStart(typeof(WaterCost.Foundation.MainForm), exit));
        }

        // A login that closes as made opens the shell; the main program's asks for a project.
        [Fact]
        public void StartsOpenTheShellAfterTheLogin()
        {
            Action<DlgLogin> close = login => { login.LoginSuccess = true; login.Close(); };
            List<string> seen = RunStart(typeof(WaterCost.Gys.MainForm), close);
            List<string> seenF = RunStart(typeof(WaterCost.Foundation.MainForm), close);

            Assert.Equal(new[] { "MainForm", "DlgOpenPrj" }, seen.Take(2));
            Assert.Equal("MainForm", seenF.First());
        }

        // 打开项目: 确定 hands the chosen project to the shell, which opens it only when the
        // dialog answers OK. Without a server Load stops at the project list, so the list and
        // the grid it shows are filled here.
        [Fact]
        public void OpenProjectOkHandsTheChosenProjectToTheShell()
        {
            DlgOpenPrj dlg = null;
            Run(() => dlg = new DlgOpenPrj(), form =>
            {
                form.Shown += delegate
                {
                    BindingFlags field = BindingFlags.Instance | BindingFlags.NonPublic;
                    var list = (VbLibrary.DataLayer.ItemsList)typeof(DlgOpenPrj).GetField("_itemList", field).GetValue(dlg);
                    list.ItemNameList.Add("Dam");
                    list.DBNameList.Add("GS_Dam");
                    typeof(VbLibrary.DataLayer.ItemsList).GetField("m_CanDo", field).SetValue(list, new[] { 1 });
                    dlg.m_GridSD.Rows.Add()[1] = "1.Dam";
                    dlg.m_GridSD.Row = dlg.m_GridSD.Rows.Fixed;
                    form.BeginInvoke((MethodInvoker)delegate
                    {
                        ((Button)form.Controls.Find("ButtonOk", true)[0]).PerformClick();
                        if (form.Visible) form.Close();
                    });
                };
                form.ShowDialog();
            }, 30);

            Assert.Equal(DialogResult.OK, dlg.DialogResult);
            Assert.Equal("GS_Dam", dlg.OpenDBName);
        }

        // Each command of the main shell opens its screen; the screens that read SQL
        // Server (here without a login, so without a connection) fail in their own load; the
        // ration tool's 关于 opens AboutDlgF.
        [Fact]
        public void ShellCommandsOpenTheirScreens()
        {
            var failed = new List<string>();
            Action<Form> clickAll = shell =>
            {
                foreach (ToolStripMenuItem top in shell.MainMenuStrip.Items)
                    foreach (ToolStripItem item in top.DropDownItems)
                        if (item is ToolStripMenuItem && !item.Text.StartsWith("退出"))
                        {
                            try { item.PerformClick(); }
                            catch (Exception ex) { failed.Add(item.Text + ":" + ex.StackTrace.Contains("SysUserDlg")); }
                        }
            };
            List<string> seen = Run(() => new WaterCost.Gys.MainForm(), clickAll, 60);
            List<string> seenF = Run(() => new WaterCost.Foundation.MainForm(), clickAll, 60);

            Assert.Equal(new[] { "DlgOpenPrj", "ItemManager", "ChangePassDlg", "AboutDlg" },
                seen.Where(s => !s.StartsWith("exception:")).Select(s => s.Split(':')[0]));
            // DlgOpenPrj and ItemManager read the project list in Load.
            Assert.Equal(2, seen.Count(s => s == "exception:InvalidOperationException"));
            // SysUserDlg reads the users while it is built.
            Assert.Equal(new[] { "系统用户管理(&U):True" }, failed);
            Assert.Equal(new[] { "AboutDlgF:关于 定额管理平台:" }, seenF);
        }

        // 存档管理 lists the archive catalogue, ItemListConfig.xml in the archive folder, and an
        // edit in its grid is written to the catalogue at once.
        [Fact]
        public void ArchiveCatalogueSavesAnEditAtOnce()
        {
            string dir = Path.Combine(Path.GetTempPath(), "archive-" + Guid.NewGuid().ToString("N"));
            string file = dir + "\\ItemListConfig.xml";
            // The dialog keeps its folder in the settings beside the program, here the test host's.
            string settings = Path.Combine(Application.StartupPath, "ApplicationConfig.xml");
            byte[] before = File.Exists(settings) ? File.ReadAllBytes(settings) : null;
            Directory.CreateDirectory(dir);
            try
            {
                ConfigManager.Write("ItemBackUpDir", dir);
                ConfigManager.Write(file, "DataBaseNameList", new[] { "GS_Sample" }, false);
                ConfigManager.Write(file, "GS_Sample", new ItemManagerSet { RiverRegion = "东江", ItemDatabaseName = "GS_Sample" }, false);
                object shown = null;
                Run(() => new ItemManagerSave(), form =>
                {
                    form.Shown += delegate
                    {
                        BaseGrid grid = ((ItemManagerSave)form).m_GridItemSave;
                        shown = grid[1, GridItemSaveCols.RiverRegion + 1];
                        grid.StartEditing(1, GridItemSaveCols.RiverRegion + 1);
                        grid.Controls.OfType<TextBox>().First(t => t.Visible).Text = "西江";
                        grid.FinishEditing();
                        form.Close();
                    };
                    form.ShowDialog();
                }, 30);

                Assert.Equal("东江", shown);
                Assert.Equal("西江", ((ItemManagerSet)ConfigManager.Read(file, "GS_Sample")).RiverRegion);

                // A folder without a catalogue leaves the grid's blank rows; 保存 writes none of
                // them and closes.
                string empty = Path.Combine(dir, "empty");
                Directory.CreateDirectory(empty);
                ConfigManager.Write("ItemBackUpDir", empty);
                List<string> seen = Run(() => new ItemManagerSave(), form =>
                {
                    form.Shown += delegate
                    {
                        ((Button)form.Controls.Find("btnSave", true)[0]).PerformClick();
                        if (form.Visible) form.Close();
                    };
                    form.ShowDialog();
                }, 30);
                Assert.Empty(seen);
            }
            finally
            {
                if (before == null) File.Delete(settings);
                else File.WriteAllBytes(settings, before);
                Directory.Delete(dir, true);
            }
        }
    }
}
