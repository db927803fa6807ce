/*
 * Column indexes and a data-access class for the append-ration list. Its select command calls
 * GS_AppendRation_SelectAll with no parameters, so the row argument is not used.
 */
using System.Data;
using System.Data.SqlClient;

namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// PrjAppendCols 的摘要说明。
	/// </summary>
	public class PrjAppendCols
	{	
		public static readonly int AppendRationCode = 0;
		public static readonly int Name	= 1;
		public static readonly int Spell = 2;
		public static readonly int Unit	= 3;
	}
	public class PrjAppend:PrjDataAccess
	{
		public PrjAppend()
		{
			// Four headers in the order of PrjAppendCols, code first.
			this.GridCaption = "定额号|名称|Spell|单位";
		}
		public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand tCmd = new SqlCommand();
			tCmd.Connection = this.m_Connection;
			tCmd.CommandType = CommandType.StoredProcedure;
			tCmd.CommandText = "GS_AppendRation_SelectAll";
			return tCmd;
		}
	}
}
