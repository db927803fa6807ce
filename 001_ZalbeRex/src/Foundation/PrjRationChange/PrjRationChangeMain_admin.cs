/*
 * Maps a main grid's columns to fixed indexes and builds the SQL Server commands that load,
 * insert, update and delete its rows. Each row holds an ID, a name and a memo. Every command reads
 * row values through the indexes in PrjRationChangeMainCol_admin, so those indexes must match the
 * order of GridCaption. Select, insert and update all scope rows by
 * TheModuleFoundation.WorldSelectRationsort, so that value must be set before the grid loads or
 * saves. The grid hooks block edits of the ID column and blank the name and memo of a new row.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Resources;

using C1.Win.C1FlexGrid;

namespace ZalbeRex.Foundation.PrjRationChange
{
    /// <summary>
    /// Column positions within a data row. The grid adds its fixed-column count to these; for
    /// example, with one fixed column CalMainID lands on grid column 2.
    /// </summary>
    public class PrjRationChangeMainCol_admin
    {

        public static readonly int CalRationSort = 0;
        public static readonly int CalMainID = 1;
        public static readonly int Calname = 2;
        public static readonly int calmemo = 3;
        public PrjRationChangeMainCol_admin() { }
    }

	public class PrjRationChangeMain_admin : PrjDataAccess
	{
		public PrjRationChangeMain_admin()
		{
			// Four pipe-separated captions, one per index in PrjRationChangeMainCol_admin, in the
			// same order.
			GridCaption = "sort|编号|调整方案|备注";
			m_ColIdex = new ColIdexs();
			// Marks column 1, the CalMainID column, as the row key.
			m_ColIdex.ID  = 1;
		}
		public override SqlCommand Get_SelectCommand (object row)
		{
			SqlCommand commandSelectTGGF       = new SqlCommand();
			commandSelectTGGF.Connection       = m_FConnection;
			commandSelectTGGF.CommandType      = CommandType.Text;
			// Unlike the other commands, this one runs as text that executes the procedure, with
			// @RationSort bound by name inside the statement.
			commandSelectTGGF.CommandText      = "exec SDfoundation.dbo.PR_Foundation_RationChange_SelectMain @RationSort";
			// The sort comes from the module rather than from the row, so the loaded rows are
			// those of the currently chosen sort; the row argument is ignored.
			commandSelectTGGF.Parameters.Add(new SqlParameter ("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, true, 10, 0, "", DataRowVersion.Proposed,
				TheModuleFoundation.WorldSelectRationsort));


			return commandSelectTGGF;
		}

		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand commandUpdateTGGF       = new SqlCommand();
			commandUpdateTGGF.Connection       = m_FConnection;
			commandUpdateTGGF.CommandType      = CommandType.StoredProcedure;
			commandUpdateTGGF.CommandText      = "dbo.PR_Foundation_RationChange_updateMain";
			// Casting row to DataRow throws InvalidCastException for any other object. The same
			// cast is made in the delete and insert commands.
			DataRow _drow               = (DataRow)row;
			// The arguments follow the SqlParameter overload of name, type, size, direction,
			// nullable, precision, scale, source column, row version and value; with an empty
			// source column only the value counts.
			SqlParameter[] prams = 
			{
				new SqlParameter ("@RationSort",SqlDbType.Int   , 4,  ParameterDirection.Input,true,10, 0, "", DataRowVersion.Proposed,
					TheModuleFoundation.WorldSelectRationsort),
				new SqlParameter ("@mainid",   SqlDbType.Int     , 4,  ParameterDirection.Input,true,10, 0, "", DataRowVersion.Proposed, _drow [PrjRationChangeMainCol_admin.CalMainID]),
				new SqlParameter ("@name",     SqlDbType.VarChar  , 200, ParameterDirection.Input,true,0,  0, "", DataRowVersion.Proposed, _drow [PrjRationChangeMainCol_admin.Calname]),
				new SqlParameter ("@memo",     SqlDbType.VarChar  , 500, ParameterDirection.Input,true,0,  0, "", DataRowVersion.Proposed, _drow [PrjRationChangeMainCol_admin.calmemo])
			};
			for (int i=0;i<prams.Length;i++)
				commandUpdateTGGF.Parameters.Add(prams[i]);
			return commandUpdateTGGF;
		}

		public override SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand commandDeleteTGGF         = new SqlCommand();
			commandDeleteTGGF.Connection         = m_FConnection;
			commandDeleteTGGF.CommandType        = CommandType.StoredProcedure;
			commandDeleteTGGF.CommandText        = "dbo.PR_Foundation_RationChange_DelecteMain";
			DataRow _drow = (DataRow)row;
			SqlParameter[] prams = 
			{
				new SqlParameter ("@mainid",   SqlDbType.Int,  4, ParameterDirection.Input,  true, 10, 0, "", DataRowVersion.Proposed, _drow [PrjRationChangeMainCol_admin.CalMainID]),
			};
			for (int i=0;i<prams.Length;i++)
				commandDeleteTGGF.Parameters.Add(prams[i]);
			return commandDeleteTGGF;
		}

		public override SqlCommand Get_InsertCommand(object row)
		{
			SqlCommand commandInsertTGGF         = new SqlCommand();
			commandInsertTGGF.Connection         = m_FConnection;
			commandInsertTGGF.CommandType        = CommandType.StoredProcedure;
			commandInsertTGGF.CommandText        = "dbo.PR_Foundation_RationChange_insertMain";
			DataRow _drow = (DataRow)row;
			// @mainid is an output parameter with no input value, so the key is not taken from the
			// row; name and memo are.
			SqlParameter[] prams = 
			{
				new SqlParameter ("@RationSort", SqlDbType.Int,    4, ParameterDirection.Input,  true, 10, 0, "", DataRowVersion.Proposed,
					TheModuleFoundation.WorldSelectRationsort),
				new SqlParameter ("@mainid",    SqlDbType.Int,    4, ParameterDirection.Output, true, 10, 0, "", DataRowVersion.Proposed, null),
				new SqlParameter ("@name",      SqlDbType.VarChar, 200,ParameterDirection.Input,  true, 0,  0, "", DataRowVersion.Proposed, _drow [PrjRationChangeMainCol_admin.Calname]),
				new SqlParameter ("@memo",      SqlDbType.VarChar, 500,ParameterDirection.Input,  true, 0,  0, "", DataRowVersion.Proposed, _drow [PrjRationChangeMainCol_admin.calmemo])
			};
			for (int i=0;i<prams.Length;i++)
				commandInsertTGGF.Parameters.Add(prams[i]);
			return commandInsertTGGF;
		}
		
		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			try
			{
				// Grid columns are offset by the fixed-column count, so with one fixed column
				// edits in grid column 2 are cancelled and the key cannot be typed over. Any
				// exception is swallowed, which leaves the edit allowed.
				if (e.Col == grid.Cols.Fixed + PrjRationChangeMainCol_admin.CalMainID)
					e.Cancel = true;
			}
			catch
			{
			}
		}

		/// <summary>
		/// Starts a new row with an empty name and memo in both the grid row and the data row.
		/// Either may be null and is then skipped.
		/// </summary>
		public override void OnBeforeInsertFromUI(DataRow dRow,C1.Win.C1FlexGrid.Row _gridRow,int colFixed ,C1.Win.C1FlexGrid.Row parentGridRow,int parentColFixed,Object UserData)
		{
			if (_gridRow != null)
			{
				_gridRow[colFixed + PrjRationChangeMainCol_admin.Calname] = "";
				_gridRow[colFixed + PrjRationChangeMainCol_admin.calmemo] = "";

			}
			if (dRow != null)
			{
				dRow[PrjRationChangeMainCol_admin.Calname] = "";
				dRow[PrjRationChangeMainCol_admin.calmemo] = "";
			}
		}

	}
}
