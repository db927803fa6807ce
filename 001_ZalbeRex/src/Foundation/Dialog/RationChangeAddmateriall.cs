/*
 * Lists every material entry with code, name, spell and unit; unlike the sibling dialogs it has no
 * ration-sort filter, so the result does not depend on the module selection.
 */
using System.Data;

namespace ZalbeRex.Foundation.Dialog
{
	public class PrjRationChangeAddmaterialcol
	{
		public static readonly int colgljcode = 0;

		public static readonly int Colname = 1;

		public static readonly int Colspell = 2;
	}

	public class PrjRationChangeAddmaterial : PrjDataAccess
	{
		public PrjRationChangeAddmaterial()
		{
			base.GridCaption = "代号|名称|spell|单位";
		}

		public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
		{
			System.Data.SqlClient.SqlCommand result = new System.Data.SqlClient.SqlCommand();
			result.Connection = base.m_FConnection;
			result.CommandType = CommandType.Text;
			result.CommandText = " Select gljcode ,name,spell,unit from  dbo.gljmaterial ";
			return result;
		}
	}
}
