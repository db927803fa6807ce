namespace ZalbeRex.Dialog.DlgOfficeAndHouse2013
{
	/// <summary>
	/// 办公及生活营地投资（2013 版编制规定，定额类别 200）：the same parameters, office-fee row and
	/// calculation base as the older dialog, under the 2013 title.
	/// </summary>
	public class DlgOfficeAndHouse2013 : ZalbeRex.Dialog.DlgOfficeAndHouse.DlgOfficeAndHouse
	{
		/// <param name="type">1 水电工程，2 水利工程</param>
		public DlgOfficeAndHouse2013(int type)
			: base(type)
		{
			this.Name = "DlgOfficeAndHouse2013";
			this.Text = "办公及生活营地投资（2013）";
		}
	}
}
