/*
 * Backs a ration-sort grid. The index class names its four column positions. The select command
 * reads every sort through a stored procedure. The update command writes one edited row, using
 * parameters built from that row and the module-wide selected ration sort.
 */
using System.Data;

namespace ZalbeRex.Foundation.Dialog
{
	public class FPrjRationManageListCols
	{
		public static readonly int ColRationSort = 0;

		public static readonly int ColSortIndex = 1;

		public static readonly int ColName = 2;

		public static readonly int ColMemo = 3;
	}

	public class FPrjRationManageAccess : PrjDataAccess
	{
		public override int DataColFrozen
		{
			get
			{
				return 1;
			}
		}

		public FPrjRationManageAccess()
		{
			// The pipe-separated headers follow the same order as the indexes in
			// FPrjRationManageListCols, 0 through 3.
			base.GridCaption = "RationSort|SortIndex|定额名称|备注";
		}

		/// <summary>
		/// The row argument is ignored, so every call yields the same command with no parameters.
		/// </summary>
		public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
		{
			System.Data.SqlClient.SqlCommand result = new System.Data.SqlClient.SqlCommand();
			result.Connection = base.m_FConnection;
			result.CommandType = CommandType.StoredProcedure;
			result.CommandText = "PR_FoundationRationSort_SelectAll";
			return result;
		}

		public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row)
		{
			System.Data.SqlClient.SqlCommand result = new System.Data.SqlClient.SqlCommand();
			result.Connection = base.m_FConnection;
			result.CommandType = CommandType.StoredProcedure;
			result.CommandText = "dbo.PR_FoundationRationSort_Update";
			// Parameters come from the edited row plus the shared selection, and are then added to
			// the command one at a time.
			System.Data.SqlClient.SqlParameter[] uPDATE_RationManage_Foundation = ZalbeRex.Static.ParameterDefine.get_UPDATE_RationManage_Foundation(row, TheModuleFoundation.WorldSelectRationsort);
			for (int i = 0; i < uPDATE_RationManage_Foundation.Length; i++)
			{
				System.Data.SqlClient.SqlParameter value = uPDATE_RationManage_Foundation[i];
				result.Parameters.Add(value);
			}
			return result;
		}
	}
}
