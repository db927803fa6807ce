/*
 * Edits the machine category tree for the current Rationsort. It builds select, update, insert and
 * delete stored-procedure commands, and the update and insert commands also carry
 * WorldSelectRationsort. Its ColTreeCode values are what FPrjMachineMain.FilterRows prefix-matches
 * to gather a category and its descendants. A new row gets its TreeID from
 * dbo.PR_GljMachine_NextId and an empty name before any grid values are mapped in.
 */
using System.Windows.Forms;

using ZalbeRex.Static;
using ZalbeRex.Function;

using C1.Win.C1FlexGrid;
using System.Drawing.Drawing2D;
using System.Data.SqlClient;
using System.Data;
using ZalbeRex.Dialog;

namespace ZalbeRex.Foundation.PrjMachine
{
	/// <summary>
	/// Zero-based data-column offsets, in GridCaption order.
	/// </summary>
	public class FPrjMachineSortCols
	{
		public static int ColTreeID = 0;
		public static int ColTreeCode = 1;
		public static int ColGLjName = 2;

	}
	public class FPrjMachineSort : PrjDataAccess
	{
		public FPrjMachineSort()
			: base()
		{
			GridCaption = "TreeID|TreeCode|机械分类";
			// m_ColIdex records which data column holds the tree code.
			m_ColIdex = new ColIdexs();

			m_ColIdex.TreeCode = FPrjMachineSortCols.ColTreeCode;
		}
		#region ???
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand selectCMD = new SqlCommand();
			selectCMD.Connection = m_FConnection;
			selectCMD.CommandType = CommandType.StoredProcedure;

			selectCMD.CommandText = "dbo.PR_GljMachineSort_SelectAllWRationSortLogic";

			SqlParameter[] parameters = ParameterDefine.get_SELECT_MachineSort_Foundation(row);

			for (int i = 0; i < parameters.Length; ++i)
				selectCMD.Parameters.Add(parameters[i]);
			return selectCMD;
		}


		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand selectCMD = new SqlCommand();
			selectCMD.Connection = m_FConnection;
			selectCMD.CommandType = CommandType.StoredProcedure;

			selectCMD.CommandText = "[dbo].[PR_GljMachineSort_Update]";

			// The update passes the module's current Rationsort as well as the row.
			SqlParameter[] parameters = ParameterDefine.get_UPDATE_MachineSort_Foundation(row, TheModuleFoundation.WorldSelectRationsort);

			for (int i = 0; i < parameters.Length; ++i)
				selectCMD.Parameters.Add(parameters[i]);
			return selectCMD;
		}

        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand selectCMD = new SqlCommand();
            selectCMD.Connection = m_FConnection;
            selectCMD.CommandType = CommandType.StoredProcedure;
            selectCMD.CommandText = "[dbo].[PR_GljMachineSort_Insert]";

            SqlParameter[] parameters = ParameterDefine.get_INSERT_MachineSort_Foundation(row, TheModuleFoundation.WorldSelectRationsort);

            for (int i = 0; i < parameters.Length; ++i)
                selectCMD.Parameters.Add(parameters[i]);
            return selectCMD;
        }

		public override SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand selectCMD = new SqlCommand();
			selectCMD.Connection = m_FConnection;
			selectCMD.CommandType = CommandType.StoredProcedure;

			selectCMD.CommandText = "[dbo].[PR_GljMachineSort_Delete]";

			SqlParameter[] parameters = ParameterDefine.get_DELETE_MachineSort_Foundation(row);

			for (int i = 0; i < parameters.Length; ++i)
				selectCMD.Parameters.Add(parameters[i]);
			return selectCMD;
		}

        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);
        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
        }

		public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed,
															Row parentGridRow, int parentColFixed, object UserData)
		{
			if (dRow != null)
			{
				// The ID is fetched from the database before the row is saved.
				dRow[FPrjMachineSortCols.ColTreeID] = GetMaxId();
				dRow[FPrjMachineSortCols.ColGLjName] = "";
			}
			// Mapping runs after the defaults, so any column it writes replaces them.
			if (_gridRow != null)
				this.MapC1Row2DataRow(_gridRow, dRow, colFixed);
		}

		#endregion
		/// <summary>
		/// Returns the scalar from dbo.PR_GljMachine_NextId as an object, with no conversion, and
		/// it is stored into the row as returned.
		/// </summary>
		public object GetMaxId()
		{
			return TheModuleFoundation.ExecuteScalar(CommandType.StoredProcedure,"dbo.PR_GljMachine_NextId");
		}
	}
}
