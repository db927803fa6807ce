namespace ZalbeRex.DataAccess.Print
{
	/// <summary>
	/// 引用报表：picks another project whose report order and print marks are copied into this
	/// one. DBName is the database of the chosen project once the dialog closes with OK. The
	/// project list of OtemItemDlg, offering every project of the user.
	/// </summary>
	public class ReportItemManager : ZalbeRex.Dialog.Special.OtemItemDlg
	{
		public ReportItemManager()
			: base(null, 0, false)
		{
			this.label1.Text = "引用以下项目的报表顺序：";
			this.Name = "ReportItemManager";
			this.Text = "引用报表";
		}

		/// <summary>
		/// 被引用项目的数据库名称
		/// </summary>
		public string DBName
		{
			get { return ImportDb; }
		}
	}
}
