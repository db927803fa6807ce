/*
 * Column indexes for a twelve-column list and a data-access class that loads it through
 * GS_Assort_Select. The command carries no parameters, so the row argument is ignored.
 */
using System.Data;
using System.Data.SqlClient;

namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// PrjAssortCols 的摘要说明。
	/// </summary>
	public class PrjAssortCols
	{	
		/// <summary>
		/// Indexes 0 to 11 must follow the twelve entries of the caption set in the PrjAssort
		/// constructor, from treeid through ToPrinter.
		/// </summary>
		public static readonly int treeid = 0;
		public static readonly int treecode = 1;
		public static readonly int code	= 2;
		public static readonly int GljCode	= 3;
		public static readonly int Name	= 4;
		public static readonly int Spell = 5;
		public static readonly int Unit	= 6;
		public static readonly int numpercent = 7;
		public static readonly int Price = 8;
		public static readonly int LimitPrice = 9;
		public static readonly int Memo = 10;
		public static readonly int ToPrinter = 11;
	}
	public class PrjAssort:PrjDataAccess
	{
		public PrjAssort()
		{
			this.GridCaption = "treeid|treecode|code|代号|名称|Spell|单位|比例|预算单价|基价|备注|ToPrinter";
		}
		public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand tCmd = new SqlCommand();
			tCmd.Connection = this.m_Connection;
			tCmd.CommandType = CommandType.StoredProcedure;
			tCmd.CommandText = "GS_Assort_Select";
			return tCmd;
		}
	}
}
