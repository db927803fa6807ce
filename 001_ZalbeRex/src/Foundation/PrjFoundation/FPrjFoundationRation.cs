/*
 * Manages the grid of rations for the selected chapter in the parent chapter grid. The
 * stored-procedure commands load and save rows, and the insert, update and delete calls pass the
 * current ration sort. Each time the parent selection changes, FilterRows finds that chapter and
 * every chapter whose tree code starts with its code, then sets a RowFilter on the loaded table.
 * The unit and spec drop-down lists are loaded once from distinct database values, and each new
 * value typed or chosen is added to them. Menu actions move rations between chapters with direct
 * UPDATE statements, then reload the grid and apply the filter again.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Data ; 
using C1.Win.C1Command ;
using C1.Win.C1FlexGrid;
using System.Collections.Specialized;
using VbLibrary;
using ZalbeRex.Function;
using System.Data.SqlClient;
using ZalbeRex.Static;
using System.Drawing.Design;
using System.Drawing.Imaging;

using VbLibrary.EFunctionReport;


using ZalbeRex.Foundation.Dialog;
using ZalbeRex.Foundation.Dialog.DlgInsertDetail;

namespace ZalbeRex.Foundation.PrjFoundation
{
	public class FPrjFoundationRation:PrjDataAccess
	{
		public FPrjFoundationRation()
		{
			// Seven pipe-separated captions, one per data column in FPrjFoundationRationCols
			// order.
			GridCaption="ID|Treeid|定额编号|定额名称|单位|规格名称|规格" ;
			m_ColIdex =new ColIdexs() ;
			m_ColIdex.ID =FPrjFoundationRationCols.ColID;
		}

		/// <summary>
		/// Freezes the first four data columns while the grid scrolls horizontally.
		/// </summary>
		public override int DataColFrozen
		{
			get
			{
				return 4;
			}
		}

		/// <summary>
		/// Each Get_*Command builds a stored-procedure call on m_FConnection and copies in the
		/// parameters that ParameterDefine builds from the row.
		/// </summary>
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand _cmd =new SqlCommand();
			_cmd.Connection=m_FConnection ;
			_cmd.CommandType =CommandType.StoredProcedure;
			_cmd.CommandText ="NEW_PR_FoundationRation_SelectAll";
			SqlParameter[] sps =ParameterDefine.get_SELECT_FoundationRation_Foundation(row);
			for(int i=0;i<sps.Length;i++)
				_cmd.Parameters.Add(sps[i]);
			return _cmd;
		}
		public override SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand _cmd =new SqlCommand();
			_cmd.Connection=m_FConnection ;
			_cmd.CommandType =CommandType.StoredProcedure;
			_cmd.CommandText ="dbo.PR_FoundationRation_Delete";
			SqlParameter[] sps =ParameterDefine.get_DELETE_FoundationRation_Foundation(row, TheModuleFoundation.WorldSelectRationsort);
			for(int i=0;i<sps.Length;i++)
				_cmd.Parameters.Add(sps[i]);
			return _cmd;
		}

		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand _cmd =new SqlCommand();
			_cmd.Connection=m_FConnection ;
			_cmd.CommandType =CommandType.StoredProcedure;
			_cmd.CommandText ="NEW_PR_FoundationRation_Update";
			SqlParameter[] sps =ParameterDefine.get_UPDATE_FoundationRation_Foundation(row, TheModuleFoundation.WorldSelectRationsort);
			for(int i=0;i<sps.Length;i++)
				_cmd.Parameters.Add(sps[i]);
			return _cmd;
		}

		public override SqlCommand Get_InsertCommand(object row)
		{
			SqlCommand _cmd =new SqlCommand();
			_cmd.Connection=m_FConnection ;
			_cmd.CommandType =CommandType.StoredProcedure;
			_cmd.CommandText ="NEW_PR_FoundationRation_Insert";
			SqlParameter[] sps =ParameterDefine.get_INSERT_FoundationRation_Foundation(row, TheModuleFoundation.WorldSelectRationsort);
			for(int i=0;i<sps.Length;i++)
				_cmd.Parameters.Add(sps[i]);
			return _cmd;
		}






		//每当选中不同的查询Grid时触发

		public override void OnParentGrid_SelChange(BaseGrid grid,BaseGrid theGrid)
		{
			if(grid==null)
				return ;
			// Ignores rows that are fixed header rows or lie past the last row, so FilterRows only
			// reads a real chapter row.
			if(grid.Row<grid.Rows.Fixed || grid.Row>=grid.Rows.Count)
				return ;	
			FilterRows(theGrid) ;
		}



		//小表数据和大表数据之间的处理
		public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, Object UserData)
		{
			if(dRow!=null)
			{
				// Grid cells are offset by colFixed, but DataRow columns use the raw column index.
				dRow[FPrjFoundationRationCols.ColRationCode] = _gridRow[colFixed+FPrjFoundationRationCols.ColRationCode] ;
				dRow[FPrjFoundationRationCols.ColTreeID] = _gridRow[colFixed+FPrjFoundationRationCols.ColTreeID] ;
				dRow[FPrjFoundationRationCols.ColName] = _gridRow[colFixed+FPrjFoundationRationCols.ColName] ;
				dRow[FPrjFoundationRationCols.ColUnit] = _gridRow[colFixed+FPrjFoundationRationCols.ColUnit] ;
				dRow[FPrjFoundationRationCols.ColNumberSort] = _gridRow[colFixed+FPrjFoundationRationCols.ColNumberSort] ;
				dRow[FPrjFoundationRationCols.ColNumber] = _gridRow[colFixed+FPrjFoundationRationCols.ColNumber] ;			
			}
		}

		//从添加窗口中获得相应的值
		public override Row GetGridRowFromAddForm(BaseGrid grid,ref bool isAdd , ref bool isNeedGljCode)
		{
			isNeedGljCode = true ;
			isAdd=true ;
			// Uses the last fixed row as a scratch row that receives the dialog's values; the
			// caller gets it back as the new row.
			Row _currentRow=grid.Rows[grid.Rows.Fixed-1] ;
			
			int treeID=CommonCSharp.Function.ToInt(grid.ParentGrid[grid.ParentGrid.Row ,grid.ParentGrid.ColFixed +FPrjFoundationChapterCols.ColTreeID ],0);

			DlgInsertRation dlg=new DlgInsertRation(TheModuleFoundation,treeID);
			// Reloads the distinct units and specs so that the dialog's combo boxes show the
			// current database values.
			getdsList();
			foreach(string st in GetList(0))
                dlg.cmbUnit.Items.Add(st) ;
			foreach(string st in GetList(1))
				dlg.cbxGG.Items.Add(st) ;
			dlg.ShowDialog();

			// With "insert and continue", pending grid edits are saved first and isAdd is cleared.
			if(dlg.isInsertContinue)
			{
				isAdd=false ;
				TheGrid.UpdateData(true ,null,null);//update before insert				
			}
			if(dlg.isCanAdd)
			{
				int colFix=grid.ColFixed; 
				_currentRow[colFix+FPrjFoundationRationCols.ColRationCode]=dlg._gljcode;  ;
				_currentRow[colFix+FPrjFoundationRationCols.ColTreeID]=treeID ;
				_currentRow[colFix+FPrjFoundationRationCols.ColName]=dlg._name;
				_currentRow[colFix+FPrjFoundationRationCols.ColUnit]=dlg._unit ;
				_currentRow[colFix+FPrjFoundationRationCols.ColNumberSort]=dlg._GG;
				_currentRow[colFix+FPrjFoundationRationCols.ColNumber]=dlg._GGNumric;
				return _currentRow;
			}
			// A null result means the dialog was closed without a row to add.
			return null ;
		}

		public override void UpdateCommandsStatus()
		{
			base.UpdateCommandsStatus();
			TheGrid.UIElement.COMM_UNSort.Checked=IsClikedUnSort ;
			TheGrid.UIElement.COMM_CancelSort.Enabled =!IsClikedUnSort &&TheGrid.IsSelectionValid() ; 
			C1Command _command=(C1Command)TheGrid.UserData;
			_command.Enabled =TheGrid.IsSelectionValid();
			TheGrid.UIElement.COMM_ADD.Enabled=TheGrid.ParentGrid.IsSelectionValid();
		}

		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
		}

		public override void AfterEdit(BaseGrid grid ,RowColEventArgs e)
		{
			// A newly typed unit or spec is added to its combo list, so later rows can pick it.
			if(e.Col==grid.ColFixed+FPrjFoundationRationCols.ColUnit)
				UpdateClist(grid,grid[e.Row,e.Col].ToString(),_UnitList,e.Col);
			if(e.Col==grid.ColFixed+FPrjFoundationRationCols.ColNumberSort)
				UpdateClist(grid,grid[e.Row,e.Col].ToString(),_RationSortList,e.Col);

		}

		public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
		{
			try
			{
				int col=e.Col-grid.ColFixed ;
				if(col==FPrjFoundationRationCols.ColNumber)
				{
					double testnumber=0;
					try
					{
						// If the cell cannot be parsed, testnumber stays 0 and the cell is drawn
						// blank, the same as a real zero such as 0.00000005.
						testnumber=double.Parse(grid[e.Row,e.Col].ToString()) ;
					}
					catch(System.Exception){}
					if(Math.Abs(testnumber)<0.0000001)
						e.Text="";
				}

			}
			catch(System.Exception ex)
			{
				ZalbeRex.Function.ExceptionFinction.HandleBaseGridExption(grid,ex) ;
			}
		}

		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			// The lists are loaded only once; if the query failed, _dsList stays null and the load
			// is tried again on the next show.
			if(_dsList==null)
			{
				getdsList();
				_RationSortList=GetList(1);
				_UnitList=GetList(0);
			}
			// Every item is followed by a pipe, so UpdateClist can later append "value|". Units m
			// and t give "||m|t|".
			string listUnit="||";
			foreach(string st in _UnitList)
				listUnit=listUnit+st+"|" ;
			string listSort="||";
			foreach(string st in _RationSortList)
				listSort= listSort +st+"|" ;
			grid.Cols[grid.ColFixed+FPrjFoundationRationCols.ColUnit].ComboList=listUnit ;
			grid.Cols[grid.ColFixed+FPrjFoundationRationCols.ColNumberSort].ComboList=listSort ;
		}


		public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
		{
			// Deletion is always allowed, whatever the base class decided.
			base.OnBeforeDelete (grid, row, ref canDelete);
			canDelete=true ;
		}




		/// <summary>
		/// When true, the grid shows only the rations with TREEID -1, the ones CancelSort has taken
		/// out of every chapter.
		/// </summary>
		private bool IsClikedUnSort=false ;
		private StringBuilder m_Filter=new StringBuilder();
		private void FilterRows(BaseGrid grid)
		{
			try
			{
				// The builder is cleared so that each call replaces the filter rather than adding
				// to it.
				m_Filter.Length =0;
				string strGLJCode = grid.ParentGrid [grid.ParentGrid.Row, grid.ParentGrid.ColFixed +FPrjFoundationChapterCols.ColTreeCode].ToString();

				// The prefix match on treecode selects the chapter and its descendants within the
				// current ration sort. Code 01 matches 01, 0102 and 010203.
				string cmdText=" select treeid FROM  FoundationRationChapter "+
					" WHERE  RationSort={1} AND "+
					" [treecode] IN"+
                    " (SELECT [treecode] FROM FoundationRationChapter "+			  
                    "  WHERE RationSort={1} AND "+
					" LEFT([treecode], Len('{0}')) ='{0}') " ;
				// Doubling each single quote keeps the tree code inside its SQL string literal.
				cmdText=String.Format(cmdText,strGLJCode.Replace("'","''"),TheModuleFoundation.WorldSelectRationsort);
				DataTable dt=TheModuleFoundation.ExecuteDataset(CommandType.Text,cmdText).Tables[0];
				string tids="";
				for(int i=0;i<dt.Rows.Count;i++)
				{
					tids+=dt.Rows[i][0].ToString() +",";					
				}
				// Removes the trailing comma: "3,7," becomes "3,7". When no chapter matches, the
				// string is empty, so Substring throws and the catch leaves the previous RowFilter
				// in place.
				tids=tids.Substring(0,tids.Length-1);
                
				if(!IsClikedUnSort)
				m_Filter.Append(" TREEID in ("+tids+")");
				else
					m_Filter.Append(" TREEID = -1 ");
				this._set.Tables[0].DefaultView.RowFilter = m_Filter .ToString();	
			}
			catch(System.Exception){}			
		}




		//--------------------------------------------action------------------
		public void COMM_UNSort_Click(object sender, ClickEventArgs e)
		{ 
			// Toggles between the selected chapter's rations and the rations with no chapter, then
			// filters again.
			if(IsClikedUnSort)
				IsClikedUnSort=false ;
			else
				IsClikedUnSort=true;
			FilterRows(this.TheGrid);
		}
		public void COMM_Drag_Click(object sender, ClickEventArgs e)
		{ 
			
		}
		public void COMM_CancelSort_Click(object sender, ClickEventArgs e)
		{ 
			System.Windows.Forms.Cursor.Current =System.Windows.Forms.Cursors.WaitCursor ;
			string GljCodes="";
			// Builds a quoted, comma-separated list of the ration codes in the selected rows, for
			// example 'A1','A2',.
			for(int row=this.TheGrid.Selection .TopRow;row<=this.TheGrid.Selection .BottomRow;row++)
				GljCodes+="'"+TheGrid[row,TheGrid.ColFixed +FPrjFoundationRationCols.ColRationCode].ToString().Replace("'","''")+"'," ;
			string cmdText="UPDATE dbo.FoundationRation SET TREEID=-1 WHERE Rationsort={0} AND RationCode IN ("+GljCodes.Substring(0,GljCodes.Length-1)+")";
			// Sets TREEID to -1 so the selected rations leave every chapter, then reloads the grid
			// and filters again so they drop out of view.
			TheModuleFoundation.ExecuteNonQuery(CommandType.Text, string.Format (cmdText,TheModuleFoundation.WorldSelectRationsort));
			TheGrid.UpdateData(true ,null,null);
			FilterRows(TheGrid);
			System.Windows.Forms.Cursor.Current =System.Windows.Forms.Cursors.Default ;

		}
		#region 拖拉




		public  void DragGrid(VbLibrary.DragBetweenGrids.DragInfo info)
		{
			// Reads the chapter id from the DataRow behind the parent-grid row the items were
			// dropped on.
			object treeId=((DataRow)this.TheGrid.ParentGrid.Rows [info.RowTarget].UserData)[FPrjFoundationChapterCols.ColTreeID];
    				
			switch(info.DropStyle)
			{
				case DragDropEffects.Move:

					for (int i=info.RowFirst;i<=info.RowLast;i++)
					{
					}
					break;
				case DragDropEffects.Copy:
					string GljCodes="";
					for(int i=info.RowFirst ;i<=info.RowLast;i++)
						GljCodes+="'"+TheGrid[i,TheGrid.ColFixed +FPrjFoundationRationCols.ColRationCode].ToString().Replace("'","''")+"'," ;
					// A copy-drop gives the dragged rations the target chapter's tree id in the
					// current ration sort.
					string cmdText="UPDATE dbo.FoundationRation SET TREEID={0} WHERE Rationsort={1} AND RationCode IN ("+GljCodes.Substring(0,GljCodes.Length-1)+")";
					TheModuleFoundation.ExecuteNonQuery(CommandType.Text, string.Format (cmdText,treeId,TheModuleFoundation.WorldSelectRationsort));
					break;
			}
			// Reloading and filtering again makes the view match the changed TREEID values.
			TheGrid.UpdateData(true ,null,null);
			FilterRows(TheGrid);
		}
		#endregion
		#region 定额的单位和标准一览
		private DataSet _dsList=null;
		private void getdsList()
		{
			// Two SELECTs in one batch return two tables: table 0 holds the distinct units and
			// table 1 the distinct NumberSort values. GetList reads them by that index.
			string cmdText="SELECT DISTINCT(UNIT) FROM FOUNDATIONRATION "+
				" SELECT DISTINCT(NumberSort) FROM FOUNDATIONRATION";
			try
			{
				_dsList=TheModuleFoundation.ExecuteDataset(CommandType.Text,cmdText);
			}
			catch(System.Exception){}
		}
		/// <param name="sort">0(单位) OR 1(规格)</param>
		private StringCollection GetList(int sort)
		{
			StringCollection sc=new StringCollection();
			try
			{

				// If _dsList is null or the table is missing, the exception is swallowed and the
				// collection is returned empty or partly filled.
				foreach(DataRow dRow in _dsList.Tables[sort].Rows)
				{
					sc.Add(dRow[0].ToString());
				}

			}
			catch(System.Exception){}
			return sc ;
		}
		StringCollection _UnitList ;
		StringCollection _RationSortList ;
		/// <summary>
		/// Uses a linear, case-sensitive search; a value already present leaves both the collection
		/// and the ComboList unchanged.
		/// </summary>
		private void UpdateClist(BaseGrid grid,string NewList,StringCollection sc,int listCol)
		{
			bool contian=false;
			foreach(string s in sc)
			{
				if(s.Equals(NewList))
				{
					contian=true;
					break;
				}
			}			
			if(!contian)
			{
				sc.Add(NewList);
				grid.Cols[listCol].ComboList=grid.Cols[listCol].ComboList+NewList+"|";
			}
		}
		#endregion
		public void setup_Click(object sender, ClickEventArgs e)
		{
			string strOldGG=this.TheGrid[TheGrid.Row,TheGrid.ColFixed +FPrjFoundationRationCols.ColNumberSort].ToString();
			// If the spec is blank, the ration name is offered as the starting text.
			if(strOldGG.Trim().Equals(""))
				strOldGG=this.TheGrid[TheGrid.Row , TheGrid.ColFixed+FPrjFoundationRationCols.ColName ].ToString(); 
			dlgEditGG dlg=new dlgEditGG(strOldGG)  ;
			dlg.ShowDialog() ;

			if(dlg._Ok)
			{
				CellRange _cRange=this.TheGrid.Selection ;
				int start=_cRange.TopRow ;
				int end=_cRange.BottomRow ;
				for(int i=start;i<=end;i++)
				{
					this.TheGrid.SetData(i,TheGrid.ColFixed +FPrjFoundationRationCols.ColNumberSort,dlg._GGname);
					// Numbers each selected row from the start value by the step: start 10 and
					// step 5 over three rows give 10, 15 and 20.
					this.TheGrid.SetData(i,TheGrid.ColFixed +FPrjFoundationRationCols.ColNumber,dlg._GGNumber+dlg._GGStep*(i-start));
				}
				UpdateClist(TheGrid,dlg._GGname,_RationSortList,TheGrid.ColFixed+FPrjFoundationRationCols.ColNumberSort);
			}
		}
	}
}
