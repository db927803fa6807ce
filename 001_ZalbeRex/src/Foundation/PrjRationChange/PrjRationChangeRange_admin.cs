/*
 * Maps the columns of a child grid of ranges and builds the stored-procedure commands for them.
 * Each range is a start code and an end code, scoped by the ID of the row selected in the main
 * grid. The parent key is kept in _mainId. OnParentGrid_SelChange copies it from the main grid's
 * CalMainID column and then reloads this grid, and the select and insert commands read it. The Add
 * command is enabled only while the parent grid has a valid selection, so it cannot create a range
 * without a parent row.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Resources;

using C1.Win.C1FlexGrid;


namespace ZalbeRex.Foundation.PrjRationChange
{
    /// <summary>
    /// Column positions within a range row. The five entries of GridCaption follow the same order.
    /// </summary>
    public class PrjRationChangeRangeCol_admin
    {

        public static readonly int colID = 0;
        public static readonly int CalMainID = 1;
        public static readonly int CalRationSort = 2;
        public static readonly int CalC1 = 3;
        public static readonly int calC2 = 4;

        public PrjRationChangeRangeCol_admin() { }

    }

	public class PrjRationChangerange_admin : PrjDataAccess
	{
		/// <summary>
		/// Parent key for select and insert. It stays -1 until a valid parent row is selected, so a
		/// select made before then passes -1.
		/// </summary>
		public object _mainId = -1;
		public PrjRationChangerange_admin()
		{			
			GridCaption = "代号|mainid|sort|开始定额|终止定额";
			m_ColIdex = new ColIdexs();
			// Column 0, colID, is the row key.
			m_ColIdex.ID  = 0;
		}
		public override SqlCommand Get_SelectCommand (object row)
		{
			SqlCommand commandSelectRangeRatch       = new SqlCommand();
			commandSelectRangeRatch.Connection       = m_FConnection;
			commandSelectRangeRatch.CommandType      = CommandType.StoredProcedure;
			commandSelectRangeRatch.CommandText      = "dbo.PR_Foundation_RationChange_SelectRange";
			// Loads only the ranges of the current parent; the row argument is not used.
			SqlParameter[] prams = 
			{
				new SqlParameter ("@mainid",    SqlDbType.Int,  4, ParameterDirection.Input,  true, 10, 0, "", DataRowVersion.Proposed, _mainId),
			};
			for (int i=0;i<prams.Length;i++)
				commandSelectRangeRatch.Parameters.Add(prams[i]);
			return commandSelectRangeRatch;
		}

		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand commandUpdateRangeRatch       = new SqlCommand();
			commandUpdateRangeRatch.Connection       = m_FConnection;
			commandUpdateRangeRatch.CommandType      = CommandType.StoredProcedure;
			commandUpdateRangeRatch.CommandText      = "dbo.PR_Foundation_RationChange_UpdateRange";
			DataRow _drow               = (DataRow)row;
			// Update sends only the key and the two codes, so it leaves the parent ID and sort
			// unchanged.
			SqlParameter[] prams = 
			{
				new SqlParameter ("@id",        SqlDbType.Int,  4, ParameterDirection.Input,  true, 10, 0, "", DataRowVersion.Proposed, _drow [PrjRationChangeRangeCol_admin.colID]),
				new SqlParameter ("@RationCode1", SqlDbType.VarChar, 200, ParameterDirection.Input,true,0,  0, "", DataRowVersion.Proposed, _drow [PrjRationChangeRangeCol_admin.CalC1]),
				new SqlParameter ("@RationCode2",  SqlDbType.VarChar, 500, ParameterDirection.Input,true,0,  0, "", DataRowVersion.Proposed, _drow [PrjRationChangeRangeCol_admin.calC2])
			};
			for (int i=0;i<prams.Length;i++)
				commandUpdateRangeRatch.Parameters.Add(prams[i]);
			return commandUpdateRangeRatch;
		}
		public override SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand commandDeleteRangeRatch       = new SqlCommand();
			commandDeleteRangeRatch.Connection       = m_FConnection;
			commandDeleteRangeRatch.CommandType      = CommandType.StoredProcedure;
			commandDeleteRangeRatch.CommandText      = "dbo.PR_Foundation_RationChange_DeleteRange";
			DataRow _drow = (DataRow)row;
			SqlParameter[] prams = 
			{
				new SqlParameter ("@id",       SqlDbType.Int,  4, ParameterDirection.Input,    true, 10, 0, "", DataRowVersion.Proposed, _drow [PrjRationChangeRangeCol_admin.colID]),

			};
			for (int i=0;i<prams.Length;i++)
				commandDeleteRangeRatch.Parameters.Add(prams[i]);
			return commandDeleteRangeRatch;
		}

		public override SqlCommand Get_InsertCommand(object row)
		{
			SqlCommand commandInsertRangeRatch       = new SqlCommand();
			commandInsertRangeRatch.Connection       = m_FConnection;
			commandInsertRangeRatch.CommandType      = CommandType.StoredProcedure;
			commandInsertRangeRatch.CommandText      = "dbo.PR_Foundation_RationChange_insertRange";
			DataRow _drow = (DataRow)row;
			// The new range is tied to the current sort and to _mainId. @id is an output parameter
			// with no input value.
			SqlParameter[] prams = 
			{
				new SqlParameter ("@RationSort", SqlDbType.Int,     4, ParameterDirection.Input,  true, 10, 0, "", DataRowVersion.Proposed, 
				TheModuleFoundation.WorldSelectRationsort),
				new SqlParameter ("@id",        SqlDbType.Int,      4, ParameterDirection.Output, true, 10, 0, "", DataRowVersion.Proposed, null),
				new SqlParameter ("@RationCode1",SqlDbType.VarChar, 20, ParameterDirection.Input,  true, 0,  0, "", DataRowVersion.Proposed, _drow [PrjRationChangeRangeCol_admin.CalC1]),
				new SqlParameter ("@RationCode2",  SqlDbType.VarChar,20, ParameterDirection.Input,  true, 0,  0, "", DataRowVersion.Proposed, _drow [PrjRationChangeRangeCol_admin.calC2]),
				new SqlParameter ("@mainid",    SqlDbType.Int,      4, ParameterDirection.Input,  true, 10, 0, "", DataRowVersion.Proposed, _mainId),
			};
			for (int i=0;i<prams.Length;i++)
				commandInsertRangeRatch.Parameters.Add(prams[i]);
			return commandInsertRangeRatch;
		}
		public override void OnParentGrid_SelChange (BaseGrid parendGrid,BaseGrid theGrid)
		{
			base.OnParentGrid_SelChange(parendGrid , theGrid) ;
			if (parendGrid == null)
				return;
			// Skips header rows and positions past the end. For example, with one fixed row, a Row
			// of 0 or a Row equal to Rows.Count leaves _mainId and the grid as they were.
			if ((parendGrid.Row < parendGrid.Rows.Fixed) || (parendGrid.Row >= parendGrid.Rows.Count))
				return;
			// Reads the key column of the main grid's layout (CalMainID offset by that grid's
			// fixed columns), not a column of this grid.
			_mainId = parendGrid [parendGrid.Row,parendGrid.ColFixed + PrjRationChangeMainCol_admin.CalMainID];
			
			// Must come after _mainId is set, because the reload runs Get_SelectCommand with it.
			theGrid.UpdateData() ;
		}

		/// <summary>
		/// Blanks both range codes on a new row, in the grid row and the data row, skipping
		/// whichever is null.
		/// </summary>
		public override void OnBeforeInsertFromUI(DataRow dRow,C1.Win.C1FlexGrid.Row _gridRow,int colFixed ,C1.Win.C1FlexGrid.Row parentGridRow,int parentColFixed,Object UserData)
		{
			if (_gridRow != null)
			{
				_gridRow[colFixed + PrjRationChangeRangeCol_admin.CalC1] = "";
				_gridRow[colFixed + PrjRationChangeRangeCol_admin.calC2] = "";
			}
			if (dRow != null)
			{
				dRow[PrjRationChangeRangeCol_admin.CalC1] = "";
				dRow[PrjRationChangeRangeCol_admin.calC2] = "";
			}
		}

		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			base.OnBeforeEdit(grid,e);
			// Locks the key column so colID cannot be edited by hand.
			if (e.Col == grid.ColFixed + PrjRationChangeRangeCol_admin.colID)
				e.Cancel = true;
		}

		public override void UpdateCommandsStatus()
		{
			base.UpdateCommandsStatus();
			// Add needs a valid parent selection, because insert takes its parent ID from _mainId.
			TheGrid.UIElement.COMM_ADD.Enabled = TheGrid.ParentGrid.IsSelectionValid();
		}

	}


}
