/*
 * Loads, filters and edits the material rows shown in a detail grid under a material-category
 * parent grid. Inserts, updates and deletes go through stored procedures. The displayed rows are
 * narrowed on the client through the table's DefaultView.RowFilter, which FilterRows rebuilds.
 * FilterRows runs when the parent selection changes, when the search and checkbox handlers fire,
 * when the unsorted toggle flips, and after rows are moved to another category. The IsClikedUnSort
 * flag and the m_Filter buffer are shared by those paths. Code that writes TREEID reloads with
 * UpdateData before it calls FilterRows, so the filter is applied to fresh data.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;

using ZalbeRex.Function;
using C1.Win.C1FlexGrid;
using ZalbeRex.Foundation;

namespace ZalbeRex.Foundation.PrjMaterialCal
{
	public class FPrjMaterialDetail :PrjDataAccess
	{
		/// <summary>
		/// When true, FilterRows shows only rows whose TREEID is -1, the value
		/// COMM_CancelSort_Click writes. COMM_UNSort_Click toggles it, and UpdateCommandsStatus
		/// mirrors it into the menu check state.
		/// </summary>
		private bool IsClikedUnSort=false;
		/// <summary>
		/// A reused buffer for the row filter, cleared to length 0 at the start of every FilterRows
		/// call.
		/// </summary>
		private StringBuilder m_Filter=new StringBuilder();

        public FPrjMaterialDetail()
        {
            GridCaption = "TreeId|代号|名称|材料类型|型号|Spell|单位|价格|备注";
        }
		/// <summary>
		/// Takes no parameters, so the whole material list is loaded and narrowing to a category
		/// happens afterwards in FilterRows.
		/// </summary>
		public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand sqlCommand = new SqlCommand();
			sqlCommand.Connection = m_FConnection;
			sqlCommand.CommandType = System.Data.CommandType.StoredProcedure ;
			sqlCommand.CommandText = "NEW_GS_Material_Select"; 

			return sqlCommand;
		}
		
		public override System.Data.SqlClient.SqlCommand  Get_DeleteCommand(object row)
		{
			SqlCommand sqlCommand = new SqlCommand();
			sqlCommand.Connection = m_FConnection;
			sqlCommand.CommandType = System.Data.CommandType.StoredProcedure ;
			sqlCommand.CommandText = "dbo.PR_GljMaterial_Delete";

			// ParameterDefine builds the parameters from the row, and the loop copies each one
			// into the command.
			SqlParameter[] p=ZalbeRex.Static.ParameterDefine.get_DELETE_MATERIAL_Foundation(row);            
			for(int i=0;i<p.Length;i++) sqlCommand.Parameters.Add(p[i]);

			return sqlCommand ;
		}
		
		public override System.Data.SqlClient.SqlCommand  Get_UpdateCommand(object row)
		{
			SqlCommand sqlCommand = new SqlCommand();
			sqlCommand.Connection = m_FConnection;
			sqlCommand.CommandType = System.Data.CommandType.StoredProcedure ;
			sqlCommand.CommandText = "NEW_GS_Material_update";

			SqlParameter[] p=ZalbeRex.Static.ParameterDefine.get_UPDATE_MATERIAL_Foundation(row);            
			for(int i=0;i<p.Length;i++) sqlCommand.Parameters.Add(p[i]);

			return sqlCommand ;
		}
		
		public override System.Data.SqlClient.SqlCommand  Get_InsertCommand(object row)
		{
			SqlCommand sqlCommand = new SqlCommand();
			sqlCommand.Connection = m_FConnection;
			sqlCommand.CommandType = System.Data.CommandType.StoredProcedure ;
			sqlCommand.CommandText = "NEW_GS_Material_Insert"; 

			SqlParameter[] p=ZalbeRex.Static.ParameterDefine.get_INSERT_MATERIAL_Foundation(row);            
			for(int i=0;i<p.Length;i++) sqlCommand.Parameters.Add(p[i]);

			return sqlCommand ;
		}
		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			base.OnBeforeShowGrid(grid);

			// Column constants are relative to the data columns, so ColFixed is added. The leading
			// pipe in a C1FlexGrid ComboList lets the user type a unit that is not in the list.
			grid.Cols[grid.ColFixed+PrjMaterialDetailCols.ColUnit].ComboList = "|㎡|m³|t|元|%|根|吨|条";
		}
		public override void OnDrawOwnerCell(BaseGrid grid,OwnerDrawCellEventArgs e)
		{
			try 
			{
				// Converts the absolute grid column into the index used by PrjMaterialDetailCols.
				int nColDetail=e.Col-grid.ColFixed;

				if(nColDetail==PrjMaterialDetailCols.ColPrice )
				{
					double dblValue=0;
					// A null or unparsable cell leaves dblValue at 0, so it is drawn blank too.
					try {dblValue=double.Parse(grid[e.Row,e.Col].ToString());}
					catch(Exception){}

					// Only the drawn text changes, not the cell value. For example, 0.00000005
					// shows as empty, while 0.01 is shown.
					if(System.Math.Abs(dblValue)<0.0000001) e.Text="";
				}
			}
			catch (Exception er) {ZalbeRex.Function.ExceptionFinction.HandleBaseGridExption(grid,er);}
		}

        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            if (grid == null) return;
            // Skips the refilter when the parent cursor is on a header row or has no row, because
            // FilterRows reads the parent's current row.
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count) return;

            FilterRows(theGrid);
        }
		public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
		{
            if (dRow != null)
            {
                dRow[PrjMaterialDetailCols.ColGLjCode] = _gridRow[colFixed + PrjMaterialDetailCols.ColGLjCode];
                dRow[PrjMaterialDetailCols.ColTreeId] = _gridRow[colFixed + PrjMaterialDetailCols.ColTreeId];
                dRow[PrjMaterialDetailCols.ColName] = _gridRow[colFixed + PrjMaterialDetailCols.ColName];
                dRow[PrjMaterialDetailCols.ColUnit] = _gridRow[colFixed + PrjMaterialDetailCols.ColUnit];
                dRow[PrjMaterialDetailCols.ColNameNew] = _gridRow[colFixed + PrjMaterialDetailCols.ColNameNew];
                dRow[PrjMaterialDetailCols.ColNameSort] = _gridRow[colFixed + PrjMaterialDetailCols.ColNameSort];
                // Price is always stored as 0 for a new material, whatever the grid row holds.
                dRow[PrjMaterialDetailCols.ColPrice] = 0;
                dRow[PrjMaterialDetailCols.ColMemo] = _gridRow[colFixed + PrjMaterialDetailCols.ColMemo];

            }
		}
        /// <summary>
        /// Uses the last fixed row (Rows.Fixed - 1) as a staging row. When the NewGljCode dialog is
        /// accepted, the row is filled and returned; when it is cancelled, null is returned.
        /// </summary>
        public override Row GetGridRowFromAddForm(BaseGrid grid, ref bool isAdd, ref bool isNeedGljcode)
        {
            isNeedGljcode = true;
            isAdd = true;
            Row gridNewRow = grid.Rows[grid.Rows.Fixed - 1];
            ZalbeRex.Foundation.Dialog.NewGljCode f = new ZalbeRex.Foundation.Dialog.NewGljCode(TheModuleFoundation, 2);
            f.ShowDialog();
            if (f.isCanAdd)
            {

                // The new material is placed in the category currently selected in the parent
                // grid, so Add needs a valid parent selection (see UpdateCommandsStatus).
                object objTreeId = grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + FPrjMaterialSortCols.ColTreeID];
                gridNewRow[grid.ColFixed + PrjMaterialDetailCols.ColGLjCode] = f._gljcode;
                gridNewRow[grid.ColFixed + PrjMaterialDetailCols.ColName] = f._name;
                gridNewRow[grid.ColFixed + PrjMaterialDetailCols.ColUnit] = f._unit;
                gridNewRow[grid.ColFixed + PrjMaterialDetailCols.ColTreeId] = objTreeId;
                gridNewRow[grid.ColFixed + PrjMaterialDetailCols.ColMemo] = "";
                gridNewRow[grid.ColFixed + PrjMaterialDetailCols.ColNameNew] = "";
                gridNewRow[grid.ColFixed + PrjMaterialDetailCols.ColNameSort] = "";
                gridNewRow[grid.ColFixed + PrjMaterialDetailCols.ColPrice] = 0;
                return gridNewRow;
            }
            else return null;
        }
		public override void OnBeforeEdit(BaseGrid grid,RowColEventArgs e)
		{
			base.OnBeforeEdit (grid,e);

		}
		public override void OnBeforeDelete(BaseGrid grid,int row,ref bool canDelete)
		{
			// Deletion is not vetoed here. For rows where isDFS returns true, the Delete command
			// is disabled in UpdateCommandsStatus instead.
			canDelete=true;        	
		}

		private void FilterRows(BaseGrid grid)
		{
			try
			{
				string sBr0="(Price>0) ";
				m_Filter.Length=0;

				// TheGrid.UserData must hold a Control array: index 0 is the search box, 1 the
				// fuzzy-match checkbox, and 2 the price-above-zero checkbox. A bad cast or index
				// is swallowed by the outer catch, which leaves the previous RowFilter in place.
				Control[] ctls=(Control[])TheGrid.UserData;
				TextBox textBoxFilterCode=(TextBox)ctls[0];
				CheckBox cbxCode=(CheckBox)ctls[1];
				CheckBox cbxBr0=(CheckBox)ctls[2];

                string treecode = grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + FPrjMaterialSortCols.ColTreeCode].ToString();

                // Selects the treeid of every category whose treecode starts with the selected
                // code. For example, "01" matches "01", "0102" and "010203" but not "02", so a
                // category shows its own materials and those of all its descendants.
                string sqlsubsort = " select treeid FROM   [GljMaterialSort]" +
                " WHERE [treecode] IN " +
                "(SELECT [treecode]" +
                "FROM   [GljMaterialSort] " +
                " WHERE LEFT([treecode], Len('{0}')) ='{0}') ";

				// Single quotes in the tree code are doubled before it is embedded in the SQL
				// literal.
				sqlsubsort =string.Format(sqlsubsort, treecode.Replace("'", "''"));

				DataTable dtSub=TheModuleFoundation.ExecuteDataset(CommandType.Text, sqlsubsort).Tables[0];

				string treeids="";

				for(int i=0;i<dtSub.Rows.Count; i++)
				{
					treeids=treeids+dtSub.Rows[i][0].ToString()+",";
				}

				// Drops the trailing comma, so "3,7," becomes "3,7". When no category matches,
				// Substring throws and the catch keeps the old filter.
				treeids=treeids.Substring(0,treeids.Length-1);


				// In unsorted mode the category is ignored and only TREEID -1 rows pass.
				if(!this.IsClikedUnSort)
					m_Filter.Append(" TREEID in ("+treeids+")");
				else
					m_Filter.Append(" TREEID = -1 ");



				if(textBoxFilterCode.Text.Trim().Length>0)
				{
					string sCode=textBoxFilterCode.Text.Trim();
					sCode=sCode.Replace("%","").Replace("'","");
					// Without the checkbox the term has no wildcards and must match the whole
					// field. With it, "abc" becomes "%abc%" and matches anywhere in Spell, GljCode
					// or Name.
					if(cbxCode.Checked) sCode="%"+sCode+"%";

					m_Filter.Append(" AND ( Spell LIKE '"+sCode +"' OR GljCode LIKE '"+sCode+"' OR Name LIKE '"+sCode+"' )");
				}

				if(cbxBr0.Checked )
				{
					string sFilterCondition=sBr0;
					// For example, this gives "(Price>0) AND ( TREEID in (3,7))", which narrows
					// the category view to priced rows.
					if(!m_Filter.ToString().Trim().Equals("")) sFilterCondition=sFilterCondition+"AND (" +m_Filter.ToString()+")";

					_set.Tables[0].DefaultView.RowFilter =sFilterCondition;
				}
				else
				{
					_set.Tables[0].DefaultView.RowFilter =m_Filter.ToString();

				}
			}
			catch(Exception)
			{
			}
		}

		/// <summary>
		/// Each of the UI handlers below rebuilds the whole filter from the current state of all
		/// the controls, rather than adjusting it.
		/// </summary>
		public void	CheckBoxBig0_CheckedChanged(object sender,EventArgs e)
		{
			FilterRows(TheGrid);
		}

		public void CheckBoxSoSo_CheckedChanged(object sender,EventArgs e)
		{
			FilterRows(TheGrid);
		}

		public void txtResult_TextChanged(object sender,EventArgs e)
		{
			FilterRows(TheGrid);
		}

        public bool isDFS()
        {
            try
            {
                // Any failure, such as no current row or a null cell, makes the method return
                // false.
                string code = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMaterialDetailCols.ColGLjCode].ToString();
                if (code.Trim().StartsWith("C110030") || code.Trim().StartsWith("C110020") || code.Trim().StartsWith("C110010"))
                {
                    return true;
                }
                return false;
            }
            catch (Exception)
            {
                return false;
            }
        }


		/// <summary>
		/// Enables Cancel Sort only outside unsorted mode and with a valid selection. Disables
		/// Delete when the current row's code has one of the prefixes in isDFS. Enables Add only
		/// when the parent has a valid selection, which GetGridRowFromAddForm needs for the TreeID.
		/// </summary>
		public override void UpdateCommandsStatus()
		{
			base.UpdateCommandsStatus ();
            
			TheGrid.UIElement.COMM_UNSort.Checked=IsClikedUnSort;
			TheGrid.UIElement.COMM_CancelSort.Enabled=!IsClikedUnSort&& TheGrid.IsSelectionValid();

            bool isdfs=isDFS();
            TheGrid.UIElement.COMM_DELETE.Enabled = (!isdfs);
            TheGrid.UIElement.COMM_ADD.Enabled =TheGrid.ParentGrid.IsSelectionValid();
		}

		/// <summary>
		/// Flips between category view and unsorted view, then reapplies the filter.
		/// </summary>
		public void COMM_UNSort_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{

			if(this.IsClikedUnSort) this.IsClikedUnSort=false;
			else this.IsClikedUnSort=true;

			FilterRows(TheGrid);

		}

		public void COMM_Drag_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{

		}
		
		public void COMM_CancelSort_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			Cursor.Current=Cursors.WaitCursor;
			string codes="";

			for(int row=TheGrid.Selection.TopRow;row<=TheGrid.Selection.BottomRow;row++)
			{
				// Quotes each selected code and doubles any embedded quote. For example, A1 and
				// B'2 become 'A1','B''2',.
				codes=codes+"'"+TheGrid[row,TheGrid.ColFixed+PrjMaterialDetailCols.ColGLjCode].ToString().Replace("'","''")+"'"+",";
			}

			string strSql="UPDATE dbo.GljMaterial SET TREEID=-1 WHERE GLJCODE IN ("+codes.Substring(0,codes.Length-1)+")";

			TheModuleFoundation.ExecuteNonQuery(CommandType.Text,strSql);
			// Reloads first so the moved rows carry TREEID -1 before FilterRows hides them from
			// the category view.
			TheGrid.UpdateData(true,null,null);		

			FilterRows(this.TheGrid);
			
			Cursor.Current=Cursors.Default;
		}

		public void DragGrid(VbLibrary.DragBetweenGrids.DragInfo info)
		{
			// Reads the target category id from the DataRow attached as UserData to the
			// parent-grid row under the drop point.
			object ob=((DataRow)this.TheGrid.ParentGrid.Rows[info.RowTarget].UserData)[FPrjMaterialSortCols.ColTreeID];
			switch(info.DropStyle)
			{
			// A copy drop changes nothing in the database, but the grid is still reloaded and
			// refiltered below.
			case DragDropEffects.Copy:
				break;
			case DragDropEffects.Move:
				string codes="";

				for(int row=info.RowFirst;row<=info.RowLast;row++)
				{
					codes=codes+"'"+TheGrid[row,TheGrid.ColFixed+PrjMaterialDetailCols.ColGLjCode].ToString().Replace("'","''")+"'"+",";
				}
				// Only the category id is filled in by string.Format. The code list is
				// concatenated in before formatting.
				string strSql="UPDATE dbo.GljMaterial SET TREEID={0} WHERE GLJCODE IN ("+codes.Substring(0,codes.Length-1)+")";
				TheModuleFoundation.ExecuteNonQuery(CommandType.Text,string.Format(strSql,ob));
				break;
			}
			TheGrid.UpdateData(true,null,null);
			FilterRows(TheGrid);
		}
	}
}
