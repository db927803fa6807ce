/*
 * Lists machine entries, with code, name, spell and unit, for the ration sort currently selected
 * in the module; the index class gives the grid positions of code, name and spell.
 */
using System;
using System.Data;

namespace ZalbeRex.Foundation.Dialog
{
	public class PrjRationChangeAddMachinecol
	{
		public static readonly int colgljcode = 0;

		public static readonly int Colname = 1;

		public static readonly int Colspell = 2;
	}

	public class PrjRationChangeAddMachine : PrjDataAccess
	{
		public PrjRationChangeAddMachine()
		{
			base.GridCaption = "代号|名称|spell|单位";
		}

		public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
		{
			System.Data.SqlClient.SqlCommand result = new System.Data.SqlClient.SqlCommand();
			result.Connection = base.m_FConnection;
			result.CommandType = CommandType.Text;
			result.CommandText = " Select gljcode ,name,spell,unit from  dbo.GljMachine where rationsort=@rationsort";
			// A null selection is sent as DBNull, so the equality test in the query matches no
			// rows under standard SQL null comparison.
			result.Parameters.AddWithValue("@rationsort", (object)TheModuleFoundation.WorldSelectRationsort ?? DBNull.Value);
			return result;
		}
	}
}
