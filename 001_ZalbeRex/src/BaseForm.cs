/*
 * Base form that derived forms inherit to get an icon loaded from an embedded resource, a centred
 * start position, and registration in a static list of open forms. Load adds the form's
 * FormAndSetting entry to AllForms unless Contains already finds it, and Closed removes it again.
 * ShowGridTip places the shared status control beside a grid's current cell on the calling thread.
 * It then starts a worker thread that holds a static mutex while it sets the text, flashes the
 * fore colour and finally hides the control. TheMainStatusBar must be assigned before any tip is
 * shown.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using System.Reflection;
using System.Threading;

namespace ZalbeRex
{
	/// <summary>
	/// 此类几乎在所有的窗体中都从此类继承下来。
	/// 用以进行共同的处理。
	/// </summary>
	public partial class BaseForm : Form
	{
		/// <summary>
		/// Shared by every form: an entry is added in Load and removed in Closed.
		/// </summary>
		public static ArrayList AllForms = new ArrayList();
		public static Control TheMainStatusBar
		{
			get{ return _TheMainStatusBar; }
			// Only the first non-null assignment is kept, and later ones are ignored.
			set{ if(_TheMainStatusBar==null) _TheMainStatusBar = value; }
		}
		static private Control _TheMainStatusBar = null;
		public static void ShowGridTip(BaseGrid grid,string message,EnumStatusMode mode)
		{
			if(mode==EnumStatusMode.Normal)
				ShowNormalStatusBarText(grid,message);
			if( mode == EnumStatusMode.Warring )
				ShowWarringStatusBarText(grid,message);				
		}
		static void ShowNormalStatusBarText(BaseGrid grid,string message)
		{
			// The StatusThread constructor runs here on the calling thread, so the panel is
			// positioned and shown before the worker thread starts.
			StatusThread ss = new StatusThread(grid,mutex,TheMainStatusBar,EnumStatusMode.Warring,message);
			System.Threading.Thread trd = new System.Threading.Thread(new ThreadStart(ss.ThreadProc));
			trd.Start();
		}
		class StatusThread
		{
			private Mutex mtx;
			private Control pnl;
			private EnumStatusMode mode;
			private string message;
			public StatusThread(BaseGrid grid,Mutex _mtx,Control _pnl,EnumStatusMode _mode,string _msg)
			{
				mtx = _mtx;
				pnl = _pnl;
				mode = _mode;
				message = _msg;
				// The panel is clamped to the primary screen: with a cell right edge at 1900, a
				// 200-wide panel and a 1920-wide screen, 1900+200>1920, so x becomes 1720.
				Rectangle  cellRect = grid.GetCellRect(grid.Row,grid.Col);
				cellRect = grid.RectangleToScreen(cellRect);
				int x = cellRect.Right;
				int y = cellRect.Bottom;
				if(x+pnl.Width>Screen.PrimaryScreen.Bounds.Width)
					x = Screen.PrimaryScreen.Bounds.Width-pnl.Width;
				if(y+pnl.Height>Screen.PrimaryScreen.Bounds.Height)
					y = Screen.PrimaryScreen.Bounds.Height - pnl.Height;
				System.Drawing.Point location = new System.Drawing.Point(x,y);
				pnl.Location = location;
				pnl.Visible = true;
			}
			public void ThreadProc()
			{
				try
				{
					// Invoke runs each delegate on the panel's owning thread, and this worker
					// blocks until the delegate finishes.
					pnl.Invoke(new MethodInvoker(delegate { pnl.Visible = true; }));
					// Waits until the previous tip's thread releases the mutex, so overlapping
					// tips flash one after another.
					mtx.WaitOne();
					Color normalColor = Color.Empty;
					pnl.Invoke(new MethodInvoker(delegate { pnl.Text = message; normalColor = pnl.BackColor; }));
					Boolean red = true;
					// 24 steps of 100 ms give about 2.4 seconds of flashing; step 0 sets red and
					// step 23 sets green.
					for(int i=0;i<24;i++)
					{
						pnl.Invoke(new MethodInvoker(delegate { pnl.ForeColor =red?Color.Red:Color.Green; }));
						red = !red;
						Thread.Sleep(100);
					}
					pnl.Invoke(new MethodInvoker(delegate { pnl.BackColor = normalColor; }));

				}
				catch(Exception)
				{
					
				}
				finally
				{
					pnl.Invoke(new MethodInvoker(delegate { pnl.Visible = false; }));
					// Runs even after an exception; the panel is updated on its UI thread.
					mtx.ReleaseMutex();
				}
			}
		}
		/// <summary>
		/// Created unowned and shared by all StatusThread instances.
		/// </summary>
		static Mutex mutex = new Mutex(false);
		static void ShowWarringStatusBarText(BaseGrid grid,string message)
		{
		}
		private void BaseForm_Load(object sender, System.EventArgs e)
		{
			Assembly assembly = System.Reflection.Assembly.GetAssembly(typeof(BaseForm));
			// The resource is read from the assembly that defines BaseForm, so derived forms in
			// other assemblies still get this icon.
			System.IO.Stream stream = assembly.GetManifestResourceStream("LordaTor.GuizhouGS.ico");
			System.Drawing.Icon ico = new System.Drawing.Icon(stream);


            this.Icon = ico;
			// Derived forms can override the virtual getFormAndSetting; the Contains check keeps a
			// second Load from adding a duplicate entry.
			FormAndSetting fas = this.getFormAndSetting();
			if( AllForms.Contains(fas) )
				return;
			AllForms.Add( fas );
		}
		private void BaseForm_Closed(object sender, System.EventArgs e)
		{
			FormAndSetting fas = this.getFormAndSetting();
			// Removal matches by FormAndSetting equality, because a new instance is built here.
			AllForms.Remove(fas);
		}
		public BaseForm()
		{
			// Subscribing in the constructor registers every derived form without any call from
			// the subclass.
			this.Load += new System.EventHandler(this.BaseForm_Load);
			this.Closed+=new System.EventHandler(this.BaseForm_Closed);
			this.StartPosition = FormStartPosition.CenterScreen;
		}
		private void InitializeComponent()
		{
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(292, 266);
			this.Name = "BaseForm";

		}
		protected virtual FormAndSetting getFormAndSetting()
		{
			return new FormAndSetting(this);
		}
	}
}
