/*
 * Manages the detail grid that lists the items making up the ration selected in the parent ration
 * grid. A change of parent selection reloads the details for that ration code, and new items come
 * from a shared selection dialog whose result rows MapCustRow2C1Row maps onto grid columns. Copy
 * puts the selected rows into a DataSet; paste sets each row's ration code to the current parent
 * ration and inserts it. The team drop-down list is loaded once from distinct database values and
 * grows as new team names are entered.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Data ; 
using C1.Win.C1Command ;
using C1.Win.C1FlexGrid;
using System.Collections;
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
	/// <summary>
	/// Zero-based column indexes relative to ColFixed, in the same order as the eight captions in
	/// GridCaption.
	/// </summary>
	public class FPrjFoundationDetailCols // 定额明细
	{
		public static int ColGljId=0;
		public static int ColRationCode=1 ;
		public static int ColDetailCode=2 ;
		public static int ColName=3 ;
		public static int ColUnit=4 ;
		public static int ColAmount=5 ;
		public static int ColTeam=6 ;
		public static int ColGljType=7;
	}

	public class FPrjFoundationDetail:PrjDataAccess
	{
		public FPrjFoundationDetail()
		{
			GridCaption="GljId|Rationcode|代号|名称|单位|数量|分组|class" ;
			m_ColIdex =new ColIdexs() ;
			m_ColIdex.ID =FPrjFoundationDetailCols.ColGljId;
		}

		public override int DataColFrozen
		{
			get
			{
				// Freezes the first two data columns while the grid scrolls horizontally.
				return 2;
			}
		}

		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand _cmd =new SqlCommand();
			_cmd.Connection=m_FConnection ;
			_cmd.CommandType =CommandType.StoredProcedure;
			_cmd.CommandText ="dbo.PR_FoundationRationDetail_SelectAllWRationCodeLogic";
			// Select and delete differ in their parameters: select also passes the current ration
			// sort, and delete passes only the row.
			SqlParameter[] sps =ParameterDefine.get_SELECT_RationDetail_Foundation(row,TheModuleFoundation.WorldSelectRationsort);
			for(int i=0;i<sps.Length;i++)
				_cmd.Parameters.Add(sps[i]);
			return _cmd;
		}
		public override SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand _cmd =new SqlCommand();
			_cmd.Connection=m_FConnection ;
			_cmd.CommandType =CommandType.StoredProcedure;
			_cmd.CommandText ="dbo.PR_FoundationRationDetail_Delete";
			SqlParameter[] sps =ParameterDefine.get_DELETE_RationDetail_Foundation(row);
			for(int i=0;i<sps.Length;i++)
				_cmd.Parameters.Add(sps[i]);
			return _cmd;
		}

		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand _cmd =new SqlCommand();
			_cmd.Connection=m_FConnection ;
			_cmd.CommandType =CommandType.StoredProcedure;
			_cmd.CommandText ="PR_FoundationRationDetail_Update";
			SqlParameter[] sps =ParameterDefine.get_UPDATE_RationDetail_Foundation(row,TheModuleFoundation.WorldSelectRationsort);
			for(int i=0;i<sps.Length;i++)
				_cmd.Parameters.Add(sps[i]);
			return _cmd;
		}

		public override SqlCommand Get_InsertCommand(object row)
		{
			SqlCommand _cmd =new SqlCommand();
			_cmd.Connection=m_FConnection ;
			_cmd.CommandType =CommandType.StoredProcedure;
			_cmd.CommandText ="PR_FoundationRationDetail_Insert";
			SqlParameter[] sps =ParameterDefine.get_INSERT_RationDetail_Foundation(row,TheModuleFoundation.WorldSelectRationsort);
			for(int i=0;i<sps.Length;i++)
				_cmd.Parameters.Add(sps[i]);
			return _cmd;
		}

		public override void OnParentGrid_SelChange(BaseGrid grid ,BaseGrid theGrid)
		{
			if(grid==null)
				return ;
			if(grid.Row<grid.Rows.Fixed || grid.Row>=grid.Rows.Count)
			{}
			else
			{
				try
				{
			
					Row gridRow=grid.Rows[grid.Row] ;
						
					// A new DataRow that carries only the ration code serves as the key that
					// UpdateData uses to reload the details.
					DataRow dRow=TheModuleFoundation.Fm_PrjFoundationRation.TheDataTable.NewRow();
					dRow[FPrjFoundationRationCols.ColRationCode]=gridRow[grid.ColFixed+FPrjFoundationRationCols.ColRationCode] ;
					TheGrid.UpdateData (true,dRow,null)  ;
				}
				catch(System.Exception ex)
				{
					ZalbeRex.Function.ExceptionFinction.HandleOtherExption(ex,null);
				}
			}

		}

		public override DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd,ref string GljCode)
		{
			batchAdd=true;
			// Returns null without opening the dialog unless a real data row is selected in the
			// parent ration grid.
			if(grid.ParentGrid.Row<grid.ParentGrid.Rows.Fixed || grid.ParentGrid.Row>grid.ParentGrid.Rows.Count -1)
				return null ;
		    // The parent ration code goes back through GljCode and is also used as the selection
		    // key in the dialog.
		    GljCode=grid.ParentGrid[grid.ParentGrid.Row,grid.ParentGrid.ColFixed +FPrjFoundationRationCols.ColRationCode].ToString() ;



			// The dialog is a shared instance, so every setting below is set again before each
			// use.
			DlgInsertDetail dlg=DlgInsertDetail.TheDialog as DlgInsertDetail;
			dlg.PageVisible=ShowPageFlag.Manual|ShowPageFlag.Meterial |ShowPageFlag.Machine |ShowPageFlag.Other;
			dlg.Name="定额明细";
			StructForSelect spl=new StructForSelect();
			
			spl.gljCode=GljCode;
			spl.selfTableGlJcode="RationCode";
			spl.ISZero=0;
			spl.ISLike=1;
			spl.TableName="";
			spl.SelectType=1;
			spl.TableColGlj="detailcode";
			spl.SelWhere=null;
			dlg.SelectFlag=spl;
			dlg.TheModule =TheModuleFoundation ;
			dlg.ShowDialog();
			// On OK the selected rows are returned as a table, which MapCustRow2C1Row then maps
			// row by row.
			if(dlg.DialogResult==DialogResult.OK)
				return dlg.TheSelectedTable ;
			
			return null ;
		}
		
		public override void MapCustRow2C1Row(ref Row gridRow,int colFixed ,DataRow _row)
		{
			try
			{
				// Reads the dialog table's columns by name; the team and GljId columns are not set
				// here.
				gridRow[colFixed+FPrjFoundationDetailCols.ColRationCode]=_row["parentGljCode"] ;
				gridRow[colFixed+FPrjFoundationDetailCols.ColDetailCode]=_row["代号"] ;
				gridRow[colFixed+FPrjFoundationDetailCols.ColName]=_row["名称"] ;
				gridRow[colFixed+FPrjFoundationDetailCols.ColUnit]=_row["单位"] ;
				gridRow[colFixed+FPrjFoundationDetailCols.ColAmount]=_row["数量"] ;
				gridRow[colFixed+FPrjFoundationDetailCols.ColGljType]=_row["类型"];
			}
			catch(System.Exception ex)
			{
				ZalbeRex.Function.ExceptionFinction.HandleOtherExption(ex,null);				
			}
		}

		public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
		{
			try
			{
				int col=e.Col-grid.ColFixed ;
				if(col==FPrjFoundationDetailCols.ColAmount)
				{
					double testnumber=0;
					try
					{
						// An unparsable cell also leaves testnumber at 0, so it is drawn blank
						// like a zero amount.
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
			base.OnBeforeShowGrid (grid);
			string ListTeam="||";
			// The team list is queried once and kept in TeamList; later shows reuse it along with
			// any names added since.
			if(TeamList==null)
				TeamList=GetTeamList();
			foreach(string st in TeamList)
				ListTeam=ListTeam+st+"|";
			grid.Cols[grid.ColFixed+ FPrjFoundationDetailCols.ColTeam].ComboList=ListTeam ;
		}

		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			// Name, ration code and detail code come from the selection and the parent, so editing
			// them is cancelled.
			if(e.Col==grid.ColFixed+FPrjFoundationDetailCols.ColName 
				|| e.Col==grid.ColFixed+FPrjFoundationDetailCols.ColRationCode
				
				|| e.Col==grid.ColFixed+FPrjFoundationDetailCols.ColDetailCode)
				e.Cancel=true ;

		}

		public override void OnAfterInsertRow(BaseGrid grid, DataRow row)
		{
		}
		public override  void AfterEdit(BaseGrid grid, RowColEventArgs e)
		{
			base.AfterEdit (grid, e);
			if(e.Col==grid.ColFixed+FPrjFoundationDetailCols.ColTeam)
			{
				string NewTeam=grid[e.Row,e.Col].ToString();
				UpdateClist(grid,NewTeam);
			}
		}

		public override void CopyTo (ref object copyToData)
		{
			DataSet ds=new DataSet();
			// Clone copies only the schema; ImportRow then adds the DataRow behind each selected
			// grid row.
			DataTable dt= TheDataTable.Clone();
			ArrayList l=new ArrayList();
			for(int row=this.TheGrid.Selection .TopRow;row<=this.TheGrid.Selection .BottomRow ;row++)
			{
				DataRowView d=(DataRowView)this.TheGrid.Rows[row].DataSource ;
				dt.ImportRow(d.Row); 
			}
			// With no rows copied, copyToData is left as it was.
			if(dt.Rows.Count>0)
			{
				ds.Tables.Add(dt);
				copyToData=ds;
			}

		}

		public override void PasteFrom (DataSet dt)
		{

			// Pasted details are moved to the ration currently selected in the parent grid.
			string RationCode=TheGrid.ParentGrid[TheGrid.ParentGrid.Row,TheGrid.ParentGrid.ColFixed+FPrjFoundationRationCols.ColRationCode].ToString().Trim();

			foreach(DataRow dRow in dt.Tables[0].Rows)
			{
				try
				{
					// Uses the integer column index; the pasted table keeps TheDataTable's column
					// order because CopyTo clones it.
					dRow[FPrjFoundationDetailCols.ColRationCode]=RationCode;
					// Each row is inserted as Added, and a failure on one row is swallowed so the
					// remaining rows are still pasted.
					IList id= UpdateData(true,dRow,DataRowState.Added)  ;
				}
				catch(System.Exception){}			

			}			
		}
		#region active

		//j建立班组名的ComboList
		StringCollection TeamList ;
		private StringCollection GetTeamList()
		{
			StringCollection sc=new StringCollection();
			// Reads distinct team names across all ration details, without filtering by ration
			// sort; a null team becomes an empty string.
			string cmdText="Select Distinct Team from dbo.foundationRationDetail";
			DataTable dt=TheModuleFoundation.ExecuteDataset(CommandType.Text,cmdText).Tables[0];
			foreach(DataRow dRow in dt.Rows)
                sc.Add(dRow[0].ToString());
			return sc ;
		}
		/// <summary>
		/// 更新班组List
		/// </summary>
		/// <param name="grid">转化为BaseGrid是因为自定义按钮的Click事件类型为此类型</param>
		private void UpdateClist(BaseGrid grid,string NewTeam)
		{
			bool contian=false;
			foreach(string s in TeamList)
			{
				if(s.Equals(NewTeam))
				{
					contian=true;
					break;
				}
			}			
			// Uses a case-sensitive match; a new name is added to the list and to the ComboList
			// with a trailing pipe.
			if(!contian)
			{
				TeamList.Add(NewTeam);
				grid.Cols[grid.ColFixed+FPrjFoundationDetailCols.ColTeam].ComboList=grid.Cols[grid.ColFixed+FPrjFoundationDetailCols.ColTeam].ComboList+NewTeam+"|";
			}
		}
		#endregion
		public override void UpdateCommandsStatus()
		{
			try
			{
				// Any failure, such as UserData not being a C1Command, is swallowed and the
				// remaining command states stay as they were.
				C1Command _command=(C1Command)TheGrid.UserData;
				_command.Enabled =TheGrid.IsSelectionValid();
				TheGrid.UIElement.COMM_ADD.Enabled=TheGrid.ParentGrid.IsSelectionValid();
				TheGrid.UIElement.COMM_COPY.Enabled=TheGrid.ParentGrid.IsSelectionValid();
				TheGrid.UIElement.COMM_DELETE.Enabled=TheGrid.ParentGrid.IsSelectionValid();
			}
			catch(System.Exception){}
		}
		public void setup_Click(object sender, ClickEventArgs e)
		{
			// The current ration's name from the parent grid is offered as the starting team text.
			string strOldTeam=this.TheGrid.ParentGrid[this.TheGrid.ParentGrid.Row,this.TheGrid.ParentGrid.ColFixed +FPrjFoundationRationCols.ColName].ToString();

			dlgEditTeam dlg=new dlgEditTeam(strOldTeam)  ;
			dlg.ShowDialog() ;

			if(dlg._Ok)
			{
				CellRange _cRange=this.TheGrid.Selection ;
				int start=_cRange.TopRow ;
				int end=_cRange.BottomRow ;
				// Writes the chosen team into every selected row, then adds the name to the team
				// list if it is new.
				for(int i=start;i<=end;i++)
					this.TheGrid.SetData(i,TheGrid.ColFixed +FPrjFoundationDetailCols.ColTeam,dlg._TeamName);
				UpdateClist(TheGrid,dlg._TeamName);
			}
		}

	}
}
