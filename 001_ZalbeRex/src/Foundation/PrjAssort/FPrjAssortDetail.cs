/*
 * Data access for the detail grid under a selected main row. It builds stored-procedure commands
 * for select, delete, update and insert on the inherited connection field. Each command's
 * parameters come from the row plus the module's WorldSelectRationsort value. When the parent
 * grid's selection moves, it builds a key row holding the parent's GljCode and hands it to the
 * detail grid to reload. Adding goes through a shared selection dialog whose returned table is
 * added as a batch. Copy exports the selected rows as a DataSet, and paste re-keys each row to the
 * current parent's code before inserting it. Edits are blocked on the key, code and name columns.
 */
using System;
using System.Windows.Forms;

using ZalbeRex.Function;
using ZalbeRex.Foundation.Dialog.DlgInsertDetail;
using ZalbeRex.Static;

using System.Data.SqlClient;
using System.Data;

using ZalbeRex.Dialog;

using C1.Win.C1FlexGrid;
namespace ZalbeRex.Foundation.PrjAssort
{
	/// <summary>
	/// Summary description for FPrjAssortDetail.
	/// </summary>
	public class FPrjAssortDetail: PrjDataAccess
    {
	  
        #region constructor
        public FPrjAssortDetail()
		{
			// Five pipe-separated captions, in the same order as the indexes 0 to 4 in
			// FPrjAssortDetailCols.
			GridCaption = "AssortCode|材料代号|名称|单位|数量";
		} 
		#endregion

        #region update command

        public override int DataColFrozen
        {
            get
            {
                return 2;
            }
        }

        #endregion

        #region commands define
		/// <summary>
		/// All four Get_*Command methods differ only in the procedure name and the ParameterDefine
		/// builder. They read the m_FConnection field directly rather than a reopening property, so
		/// the connection's state is not checked here.
		/// </summary>
		public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
		{
			System.Data.SqlClient.SqlCommand sqlRetCmd = new System.Data.SqlClient.SqlCommand();
			sqlRetCmd.Connection = this.m_FConnection;
			
			
			sqlRetCmd.CommandType = System.Data.CommandType.StoredProcedure;
			sqlRetCmd.CommandText = "dbo.PR_GljAssortDetail_SelectAllWLogic";
			
			SqlParameter[] sqlParamters = ParameterDefine.get_SELECT_AssortDetail_Foundation(row, TheModuleFoundation.WorldSelectRationsort);

			// Each builder result is copied into the command one parameter at a time; an empty
			// array gives a command with no parameters.
			for(int i=0; i<sqlParamters.Length; i++)
				sqlRetCmd.Parameters.Add(sqlParamters[i]);

			return sqlRetCmd;
		}



		public override SqlCommand Get_DeleteCommand(object row) 
		{
			System.Data.SqlClient.SqlCommand sqlRetCmd = new System.Data.SqlClient.SqlCommand();
			sqlRetCmd.Connection = this.m_FConnection;
			
			sqlRetCmd.CommandType = System.Data.CommandType.StoredProcedure;
			sqlRetCmd.CommandText = "dbo.PR_GljAssortDetail_Delete";
			
			SqlParameter[] sqlParamters = ParameterDefine.get_DELETE_AssortDetail_Foundation(row,TheModuleFoundation.WorldSelectRationsort);

			for(int i=0; i<sqlParamters.Length; i++)
				sqlRetCmd.Parameters.Add(sqlParamters[i]);

			return sqlRetCmd;
		}


		public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row)
		{
			System.Data.SqlClient.SqlCommand sqlRetCmd = new System.Data.SqlClient.SqlCommand();
			sqlRetCmd.Connection = this.m_FConnection;
			
			sqlRetCmd.CommandType = System.Data.CommandType.StoredProcedure;
			sqlRetCmd.CommandText = "dbo.PR_GljAssortDetail_Update";
			
			SqlParameter[] sqlParamters = ParameterDefine.get_UPDATE_AssortDetail_Foundation(row,TheModuleFoundation.WorldSelectRationsort);

			for(int i=0; i<sqlParamters.Length; i++)
				sqlRetCmd.Parameters.Add(sqlParamters[i]);

			return sqlRetCmd;
		}


		public override System.Data.SqlClient.SqlCommand Get_InsertCommand(object row)
		{
			System.Data.SqlClient.SqlCommand sqlRetCmd = new System.Data.SqlClient.SqlCommand();
			sqlRetCmd.Connection = this.m_FConnection;
			
			sqlRetCmd.CommandType = System.Data.CommandType.StoredProcedure;
			sqlRetCmd.CommandText = "dbo.PR_GljAssortDetail_Insert";
			
			SqlParameter[] sqlParamters = ParameterDefine.get_INSERT_AssortDetail_Foundation(row, TheModuleFoundation.WorldSelectRationsort);

			for(int i=0; i<sqlParamters.Length; i++)
				sqlRetCmd.Parameters.Add(sqlParamters[i]);

			return sqlRetCmd;
		}
		#endregion
		//
		#region	Grid Notifications

		//更新父表数据
		public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
		{

			if(grid == null)
				return;

			// Only data rows count. A fixed header row or an index past the end returns early, so
			// the detail grid keeps whatever it showed before.
			if(grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
			{
				return;
			}

			try
			{
				Row gridRow = grid.Rows[grid.Row];

				// NewRow gives a detached row with the main table's schema; it is not added to
				// that table. Only the GljCode cell is filled, and the row serves as the key for
				// the detail reload.
				DataRow newRow = TheModuleFoundation.Fm_PrjAssortMain.TheDataTable.NewRow();
				// The grid column is offset by ColFixed but the DataRow column is not. For
				// example, with ColFixed 1 and ColGljCode 0, grid column 1 is read and data column
				// 0 is written.
				newRow[FPrjAssortMainCols.ColGljCode] = gridRow[grid.ColFixed + FPrjAssortMainCols.ColGljCode];


				this.TheGrid.UpdateData(true, newRow, null);

			}
			catch(Exception e)
			{
				// Errors are routed to the shared handler so the selection-change event itself
				// never throws.
				ExceptionFinction.HandleOtherExption(e);
			}
	
		}


		public override DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd, ref string GljCode)
		{
			// batchAdd is set before the guard, so the caller sees batch mode even when null comes
			// back because no parent row is selected.
			batchAdd = true;
			if(grid.ParentGrid.Row < grid.ParentGrid.Rows.Fixed || grid.ParentGrid.Row > grid.ParentGrid.Rows.Count - 1)
				return null;

			// The parent's code is passed back through the ref parameter and also used to filter
			// the dialog below.
			GljCode = grid.ParentGrid[
				 grid.ParentGrid.Row , grid.ParentGrid.ColFixed+FPrjAssortMainCols.ColGljCode].ToString();


			// TheDialog is a shared instance, so its settings persist from call to call. Every
			// property it relies on is therefore set again here.
			DlgInsertDetail theDialog = DlgInsertDetail.TheDialog;
            theDialog.PageVisible = ZalbeRex.Dialog.DlgInsertDetail.ShowPageFlag.Meterial;
			theDialog.Name = "配合比";
			// The unit passed to the dialog comes from the detail grid's current row when its
			// selection is valid, otherwise it is empty.
			if(grid.IsSelectionValid())
				theDialog.unitCode = grid[grid.Row , grid.ColFixed+FPrjAssortDetailCols.ColUnit].ToString();
			else
				theDialog.unitCode = "";
			theDialog._isMachine = false;
			StructForSelect selectFlag = new StructForSelect();
			selectFlag.gljCode = GljCode;
			selectFlag.selfTableGlJcode = "AssortCode";
			selectFlag.ISZero = 0;
			selectFlag.ISLike = 1;
			selectFlag.TableName = "";
			selectFlag.SelectType = 1;
			selectFlag.TableColGlj = "detailcode";
			selectFlag.SelWhere = null;
			theDialog.SelectFlag = selectFlag;

			theDialog.TheModule = this.TheModuleFoundation;
			theDialog.ShowDialog();
			// The caller receives the dialog's selected table only on OK; a cancel yields null,
			// just as a missing parent row does.
			if(theDialog.DialogResult == DialogResult.OK)
				return theDialog.TheSelectedTable;
			else
				return null;
			 
		}

		#endregion
		//
		#region	GridMagaer Notifications

		//实现数据绑定
		public override void MapCustRow2C1Row(ref Row gridRow,int colFixed,DataRow _row)
		{
			try
			{
				// Columns are read by name from the result set. A missing name throws and leaves
				// the later cells unset; the handler then reports it.
				gridRow[colFixed+FPrjAssortDetailCols.ColGLjCode] = _row["parentGljCode"];
				gridRow[colFixed+FPrjAssortDetailCols.ColDetailCode] = _row["代号"];
				gridRow[colFixed+FPrjAssortDetailCols.ColName] = _row["名称"];
				gridRow[colFixed+FPrjAssortDetailCols.ColUnit] = _row["单位"];
				gridRow[colFixed+FPrjAssortDetailCols.ColAmount] = _row["数量"];
			
			}
			catch(Exception e)
			{
				ExceptionFinction.HandleOtherExption(e);
			}
		}
		public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
		{

		}

		//Handle grid before show
		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			base.OnBeforeShowGrid(grid);
		}

		public override void OnBeforeEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			// Only the unit and amount cells stay editable; key, detail code and name are fixed
			// once a row exists.
			if(e.Col==grid.ColFixed+FPrjAssortDetailCols.ColGLjCode
				||e.Col==grid.ColFixed+FPrjAssortDetailCols.ColName
                || e.Col == grid.ColFixed + FPrjAssortDetailCols.ColDetailCode)
				e.Cancel = true;
		}

		#endregion
		//
		#region Copy Paste Operation
		public override void CopyTo(ref object copyToData)
		{
			// Clone copies the schema without rows, and ImportRow then keeps each selected row's
			// values and row state.
			DataSet ds  = new DataSet();
			DataTable newTable = this.TheDataTable.Clone();

			//拷贝选中的资料

			for(int i = TheGrid.Selection.TopRow; i <= TheGrid.Selection.BottomRow; i ++)
			{
				// Every selected grid row is expected to be bound to a DataRowView; the loop
				// covers TopRow to BottomRow inclusive.
				DataRowView theRowView = (DataRowView)(TheGrid.Rows[i].DataSource);
				newTable.ImportRow(theRowView.Row);
			}

			// An empty selection leaves copyToData as the caller passed it.
			if(newTable.Rows.Count <= 0)
				return;
			
			ds.Tables.Add(newTable);
			copyToData = ds;


			 
		}

		public override void PasteFrom(DataSet dt)
		{
			// The parent code is read once, trimmed, and applied to every pasted row.
			string GljCode = TheGrid.ParentGrid[TheGrid.ParentGrid.Row , TheGrid.ParentGrid.ColFixed + FPrjAssortMainCols.ColGljCode].ToString().Trim();

			System.Collections.IList retList;

			// Only the first table of the pasted set is used. ColGLjCode is used here as a DataRow
			// index, not a grid index. Each row is inserted as Added. A failure on one row is
			// ignored and the loop goes on to the next.
			foreach(DataRow theRow in dt.Tables[0].Rows)
			{
				try
				{
					theRow[FPrjAssortDetailCols.ColGLjCode] = GljCode;

					retList = this.UpdateData(true ,theRow, DataRowState.Added);
				}
				catch(Exception)
				{
				}
			}

		}
		#endregion

		public override void OnAfterInsertRow(BaseGrid grid, DataRow row)
		{
		}

		/// <summary>
		/// 更新该增加按钮和该表插入一行后，其他按钮的有效状态
		/// </summary>

		#region toolbar command
		public override void UpdateCommandsStatus()
		{
			try
			{
				base.UpdateCommandsStatus ();
				// Add is enabled only while the parent grid has a valid selection. Any exception
				// is swallowed so a status refresh never interrupts the UI.
				this.TheGrid.UIElement.COMM_ADD.Enabled = TheGrid.ParentGrid.IsSelectionValid();
			}
			catch(Exception)
			{
			}
		}
		#endregion
	}
}
