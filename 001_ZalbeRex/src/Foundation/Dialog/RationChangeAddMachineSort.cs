/*
 * Lists machine categories by tree code and name, filtered by the module's selected ration sort;
 * the index class gives the two grid column positions.
 */
using System;
using System.Data;

namespace ZalbeRex.Foundation.Dialog
{
	public class PrjRationChangeAddMachineSortcol
	{
		public static readonly int coltreecode = 0;

		public static readonly int Colname = 1;
	}

	public class PrjRationChangeAddMachineSort : PrjDataAccess
	{
		public PrjRationChangeAddMachineSort()
		{
			base.GridCaption = "代号|名称";
		}

		public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
		{
			System.Data.SqlClient.SqlCommand result = new System.Data.SqlClient.SqlCommand();
			result.Connection = base.m_FConnection;
			result.CommandType = CommandType.Text;
			result.CommandText = " Select treecode,name from dbo.GljMachinesort where rationsort=@rationsort";
			// When no sort is selected, the parameter becomes DBNull and the equality filter
			// returns nothing.
			result.Parameters.AddWithValue("@rationsort", (object)TheModuleFoundation.WorldSelectRationsort ?? DBNull.Value);
			return result;
		}
	}
}
