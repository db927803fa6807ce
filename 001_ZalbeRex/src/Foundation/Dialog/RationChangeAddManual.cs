/*
 * Lists manual entries for the selected ration sort, reading the table through a three-part name,
 * so the database is fixed regardless of the connection's default.
 */
using System;
using System.Data;

namespace ZalbeRex.Foundation.Dialog
{
	public class PrjRationChangeAddManualcol
	{
		public static readonly int colgljcode = 0;

		public static readonly int Colname = 1;

		public static readonly int Colspell = 2;
	}

	public class PrjRationChangeAddManual : PrjDataAccess
	{
		public PrjRationChangeAddManual()
		{
			base.GridCaption = "代号|名称|spell|单位";
		}

		public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
		{
			System.Data.SqlClient.SqlCommand result = new System.Data.SqlClient.SqlCommand();
			result.Connection = base.m_FConnection;
			result.CommandType = CommandType.Text;
			result.CommandText = " Select gljcode ,name,spell,unit from  SDfoundation.dbo.GljManual where rationsort=@rationsort";
			// A null selection is passed as DBNull, under which the equality filter yields an
			// empty result.
			result.Parameters.AddWithValue("@rationsort", (object)TheModuleFoundation.WorldSelectRationsort ?? DBNull.Value);
			return result;
		}
	}
}
