/*
 * Builds the stored-procedure commands and grid behaviour for a detail grid. Its rows hold a code,
 * a change-code operator and a number, each tied to one change-way row. The parent key lives in
 * _mainId. OnParentGrid_SelChange copies it from column colchangewayid of the selected parent row
 * and reloads this grid, and the select and insert commands read it. OnBeforeShowGrid sets the
 * drop-down choices, OnDrawOwnerCell hides near-zero numbers, and cmd_Click fills the code cell of
 * the current row from a selection dialog. UpdateCommandsStatus expects TheGrid.UserData to hold
 * the C1Command whose enabled state it sets.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Resources;

using	C1.Win.C1Command;
using	C1.Win.C1FlexGrid;


namespace ZalbeRex.Foundation.PrjRationChange
{
	public class PrjRationChangedetail_admin : PrjDataAccess
	{
		/// <summary>
		/// Holds the parent change-way ID taken from the way grid. It is -1 until a valid parent
		/// row is selected.
		/// </summary>
		public object _mainId = -1;
		public PrjRationChangedetail_admin()
		{
			// Six captions, in the order of the PrjRationChangedetailCol_admin indexes.
			GridCaption = "序号|mainid|sort|代号|标示|系数";
			m_ColIdex = new ColIdexs();
			m_ColIdex.ID  = 0;
		}
		public override SqlCommand Get_SelectCommand (object row)
		{
			SqlCommand commandSelectwk       = new SqlCommand();
			commandSelectwk.Connection       = m_FConnection;
			commandSelectwk.CommandType      = CommandType.StoredProcedure;
			commandSelectwk.CommandText      = "dbo.PR_Foundation_RationChange_Selectdetail";
			// Loads only the rows of the current change way; the row argument is not used.
			SqlParameter[] prams = 
			{
				new SqlParameter ("@changewayid",    SqlDbType.Int,  4, ParameterDirection.Input,  true, 10, 0, "", DataRowVersion.Proposed, _mainId),
			};

			for (int i=0;i<prams.Length;i++)
				commandSelectwk.Parameters.Add(prams[i]);

			return commandSelectwk;
		}
		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand commandUpdateoh       = new SqlCommand();
			commandUpdateoh.Connection       = m_FConnection;
			commandUpdateoh.CommandType      = CommandType.StoredProcedure;
			commandUpdateoh.CommandText      = "dbo.PR_Foundation_RationChange_Selectupdate";
			DataRow _drow               = (DataRow)row;
			// Update sends the key, code, change code and number from the row, so it leaves the
			// parent change way as it is.
			SqlParameter[] prams = 
			{
				new SqlParameter ("@id",        SqlDbType.Int,    4, ParameterDirection.Input,  true, 10, 0, "", DataRowVersion.Proposed, _drow [PrjRationChangedetailCol_admin.colID]),
				new SqlParameter ("@gljcode",   SqlDbType.VarChar,200, ParameterDirection.Input,  true,  0, 0, "", DataRowVersion.Proposed, _drow [PrjRationChangedetailCol_admin.Calgljcode]),
				new SqlParameter ("@ChangeCode",SqlDbType.VarChar, 50, ParameterDirection.Input,  true,  0, 0, "", DataRowVersion.Proposed, _drow [PrjRationChangedetailCol_admin.calChangeCode]),
				new SqlParameter ("@number",      SqlDbType.Decimal,  18, ParameterDirection.Input,  true, 10, 0, "", DataRowVersion.Proposed, _drow [PrjRationChangedetailCol_admin.calnumber]),
			};

			for (int i=0;i<prams.Length;i++)
				commandUpdateoh.Parameters.Add(prams[i]);

			return commandUpdateoh;
		}
		public override SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand commandDelete         = new SqlCommand();
			commandDelete.Connection         = m_FConnection;
			commandDelete.CommandType        = CommandType.StoredProcedure;
			commandDelete.CommandText        = "dbo.PR_Foundation_RationChange_Selectdelete";
			DataRow _drow = (DataRow)row;
			SqlParameter[] prams = 
			{
				new SqlParameter ("@id",        SqlDbType.Int,  4, ParameterDirection.Input,  true, 10, 0, "", DataRowVersion.Proposed, _drow [PrjRationChangedetailCol_admin.colID]),
			};
			for (int i=0;i<prams.Length;i++)
				commandDelete.Parameters.Add(prams[i]);
			return commandDelete;
		}
		public override SqlCommand Get_InsertCommand(object row)
		{
			SqlCommand commandInsert         = new SqlCommand();
			commandInsert.Connection         = m_FConnection;
			commandInsert.CommandType        = CommandType.StoredProcedure;
			commandInsert.CommandText        = "dbo.PR_Foundation_RationChange_Selectinsert";
			DataRow _drow = (DataRow)row;
			// Insert ties the row to the current sort and to _mainId, passed as @ChangeWayID. @id
			// is an output parameter with no input value.
			SqlParameter[] prams = 
			{
				new SqlParameter ("@RationSort", SqlDbType.Int, 4,  ParameterDirection.Input,true,10, 0, "", DataRowVersion.Proposed, 
					TheModuleFoundation.WorldSelectRationsort),
				new SqlParameter ("@id",        SqlDbType.Int,    4, ParameterDirection.Output, true, 10, 0, "", DataRowVersion.Proposed, null),
				new SqlParameter ("@gljcode",   SqlDbType.VarChar,200, ParameterDirection.Input,  true,  0, 0, "", DataRowVersion.Proposed, _drow [PrjRationChangedetailCol_admin.Calgljcode]),
				new SqlParameter ("@ChangeCode",SqlDbType.VarChar, 50, ParameterDirection.Input,  true,  0, 0, "", DataRowVersion.Proposed, _drow [PrjRationChangedetailCol_admin.calChangeCode]),
				new SqlParameter ("@number",      SqlDbType.Decimal, 18, ParameterDirection.Input,  true, 10, 0, "", DataRowVersion.Proposed, _drow [PrjRationChangedetailCol_admin.calnumber]),
				new SqlParameter ("@ChangeWayID", SqlDbType.Int,    4, ParameterDirection.Input,  true, 10, 0, "", DataRowVersion.Proposed, _mainId),
			};

			for (int i=0;i<prams.Length;i++)
				commandInsert.Parameters.Add(prams[i]);

			return commandInsert;
		}
		public override void OnParentGrid_SelChange (BaseGrid parendGrid,BaseGrid theGrid)
		{
			base.OnParentGrid_SelChange(parendGrid , theGrid) ;
			if (parendGrid == null)
				return;
			// Ignores a parent position in the header rows or past the last row, leaving _mainId
			// and the data unchanged.
			if ((parendGrid.Row < parendGrid.Rows.Fixed) || (parendGrid.Row >= parendGrid.Rows.Count))
				return;
			// Reads column 0 of the way layout in the parent grid, offset by the parent's fixed
			// columns.
			_mainId = parendGrid [parendGrid.Row,parendGrid.ColFixed + PrjRationChangeWayCol_admin.colchangewayid];
			
			// Runs after _mainId is updated, so the reload selects the new parent's rows.
			theGrid.UpdateData() ;
		}
		public override void  OnBeforeShowGrid (BaseGrid grid)
		{
			// Pipe-separated drop-down choices. The change code offers the operators *, /, +, -
			// and #, and the code column offers a fixed list of names.
			grid.Cols[grid.Cols.Fixed + PrjRationChangedetailCol_admin.calChangeCode].ComboList = "|*|/|+|-|#|";
			grid.Cols[grid.Cols.Fixed + PrjRationChangedetailCol_admin.Calgljcode].ComboList = "|||All|Manul|Material|Machine|";
		}

		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			base.OnBeforeEdit(grid,e);
			if (e.Col == grid.ColFixed + PrjRationChangedetailCol_admin.colID)
				e.Cancel = true;
		}

		public override void OnBeforeInsertFromUI(DataRow dRow,C1.Win.C1FlexGrid.Row _gridRow,int colFixed ,C1.Win.C1FlexGrid.Row parentGridRow,int parentColFixed,Object UserData)
		{
			if (_gridRow != null)
			{
				_gridRow[colFixed + PrjRationChangedetailCol_admin.Calgljcode] = "";
				_gridRow[colFixed + PrjRationChangedetailCol_admin.calChangeCode] = "";
				// The number starts at 0, which OnDrawOwnerCell then shows as an empty cell.
				_gridRow[colFixed + PrjRationChangedetailCol_admin.calnumber] =0;

			}
			if (dRow != null)
			{
				dRow[PrjRationChangedetailCol_admin.Calgljcode] = "";
				dRow[PrjRationChangedetailCol_admin.calChangeCode] = "";
				dRow[PrjRationChangedetailCol_admin.calnumber] =0;
			}
		}
		public override void OnDrawOwnerCell(BaseGrid grid,C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e) 
		{
			base.OnDrawOwnerCell(grid,e);
			try
			{
				if (e.Col == grid.ColFixed + PrjRationChangedetailCol_admin.calnumber)
				{
					// Values whose absolute value is below 0.0001 draw as blank. For example, 0 or
					// 0.00005 shows nothing, while 0.5 shows normally. Any exception is swallowed,
					// and the cell then draws as the base left it.
					if (Math.Abs(CommonCSharp.Function.ToDouble(grid [e.Row ,e.Col],0,false) ) < 0.0001)
						e.Text = "" ;
				}

			}
			catch(Exception)
			{
			}
		}

		public override void UpdateCommandsStatus()
		{
			base.UpdateCommandsStatus();
			TheGrid.UIElement.COMM_ADD.Enabled = TheGrid.ParentGrid.IsSelectionValid();

			// TheGrid.UserData must be a C1Command. It is enabled only while this grid has a valid
			// selection, since cmd_Click writes into the current row.
			C1Command _command                    =(C1Command)TheGrid.UserData ;
			_command.Enabled                      = TheGrid.IsSelectionValid();

		}
		/// <summary>
		/// Opens the selection dialog modally and returns at once if the dialog gives an empty
		/// string.
		/// </summary>
		public void cmd_Click(object sender, ClickEventArgs e)
		{
            ZalbeRex.Foundation.Dialog.dlgRationChangeSelectGLJ dlg           = new ZalbeRex.Foundation.Dialog.dlgRationChangeSelectGLJ();
			dlg.TheModule                            = TheModuleFoundation;
			dlg.ShowDialog();
			
			if (dlg._str.Equals(""))
				return;

			// A # at index 1 or later sets the change code to #. For example, A#B does, while #AB
			// (index 0) or AB does not. In every case the dialog string then goes into the code
			// cell.
			if(dlg._str.IndexOf("#") > 0)
				TheGrid[TheGrid.Row,TheGrid.ColFixed + PrjRationChangedetailCol_admin.calChangeCode] = "#" ;
			
			TheGrid[TheGrid.Row,TheGrid.ColFixed + PrjRationChangedetailCol_admin.Calgljcode] = dlg._str;

		}


	}

    


}
