using C1.Win.C1Command;

namespace UI.Dialog.ProjectManage
{
	/// <summary>
	/// What the main window shares with the project windows: its toolbar, on which an active
	/// project window puts its own buttons, and its command holder. The main window sets both
	/// when it is built.
	/// </summary>
	public class CommonStatic
	{
		private CommonStatic()
		{
		}

		public static C1ToolBar TheMainToolBar = null;

		public static C1CommandHolder TheCmdHolderMain = null;
	}
}
