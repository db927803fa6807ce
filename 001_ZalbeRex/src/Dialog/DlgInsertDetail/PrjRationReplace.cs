/*
 * Supplies the data for a replacement grid: the rows come from the GS_Replace_GetNeedReplace
 * stored procedure, with parameters built from the passed row. The grid shows the old code, name
 * and unit beside the new ones. The new-code and new-name cells get an ellipsis button. Clicking
 * it opens the shared detail-insert dialog in replace mode. On OK, the first picked item is
 * written into the matching data row. The update command only selects the constant 1, so nothing
 * is written back through it.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using ZalbeRex.Static;

namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// PrjRationReplace 的摘要说明。
	/// </summary>
	/// 
	public class PrjRationReplace : PrjDataAccess
	{
		public PrjRationReplace()
		{			
			// Nine captions separated by |, one per grid column. The last caption has no trailing
			// separator.
			GridCaption = "RationSort|";	
			GridCaption += "原代号|";
			GridCaption += "原名称|";
			GridCaption += "原单位|";
			GridCaption += "新代号|";	
			GridCaption += "新名称|";
			GridCaption += "新单位|";	
			GridCaption += "转换系数|";	
			GridCaption += "GljSort";		
		}	

		public override SqlCommand Get_SelectCommand(Object row)
		{
			SqlCommand theCommand = new SqlCommand();
			theCommand.Connection = this.TheModule.Connection;
			theCommand.CommandType = CommandType.StoredProcedure;
			theCommand.CommandText = "[DBO].[GS_Replace_GetNeedReplace]";
			// The parameter array is built from the row argument by ParameterDefine, and each
			// entry is added to the command.
			SqlParameter[] ps =  ParameterDefine.get_SELECT_RationReplace(row);
			for(int i=0;i<ps.Length;i++)  theCommand.Parameters.Add(ps[i]);
			return theCommand;
		}	
		public override SqlCommand Get_UpdateCommand(Object row)
		{
			SqlCommand theCommand = new SqlCommand();
			theCommand.Connection = this.TheModule.Connection;
			theCommand.CommandType = CommandType.Text;
			theCommand.CommandText = "Select 1";
			return theCommand;
		}
		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			int offset = grid.ColFixed;
			// In C1FlexGrid, a ComboList of "..." shows an ellipsis button in these cells.
			// Clicking that button raises the cell-button event handled below.
			grid.Cols[offset + PrjRationReplaceCols.GljCodeNew].ComboList ="...";//0513     
			grid.Cols[offset + PrjRationReplaceCols.NameNew].ComboList ="...";//0513     
		}
    
		public override void OnCellButtonClick(BaseGrid grid,RowColEventArgs e)
		{
			base.OnCellButtonClick(grid,e);
			// The column constants count data columns only, so the fixed-column count is added.
			// With one fixed column, data column k is grid column k+1.
			int offset = grid.ColFixed;
			if(e.Col != offset + PrjRationReplaceCols.GljCodeNew && e.Col != offset + PrjRationReplaceCols.NameNew) return;
			// TheDialog is one shared instance, so every setting below is overwritten on each
			// click.
			DlgInsertDetail dlgFill = DlgInsertDetail.TheDialog;
			dlgFill.IsReplace = true;
			dlgFill.PageVisible = ShowPageFlag.Manual|ShowPageFlag.Meterial|ShowPageFlag.Machine|ShowPageFlag.Semi;
			StructForSelect myFlag = new StructForSelect();
			myFlag.gljCode ="";
			myFlag.selfTableGlJcode ="gljcode";
			myFlag.ISZero =0;//0513    
			myFlag.ISLike =1;//0513    
			myFlag.TableName ="PriceMachineDetail";
			myFlag.SelectType =1;//0513    
			myFlag.TableColGlj ="detailcode";
			myFlag.SelWhere =null;

			dlgFill.SelectFlag =myFlag;
			dlgFill.TheModule =TheModule;
			//0513
			StructSelectedColsFilter ssx =new StructSelectedColsFilter();
			ssx.ShowEdrl =false;//0513
			ssx.ShowType =false;//0513
			ssx.ShowPrice =false;//0513
			dlgFill.SelectedColsFilter=ssx	;//0513

			dlgFill.ShowDialog();
			if (DialogResult.OK ==dlgFill.DialogResult)
			{
				// Turns the grid row into a table row by removing the fixed header rows. With one
				// fixed row, grid row 3 maps to table row 2.
				DataRow theRow = this._set.Tables[0].Rows[e.Row -grid.Rows.Fixed];
				// Only the first selected row is read, by the column names 代号, 名称, 单位 and GljType.
				theRow[PrjRationReplaceCols.GljCodeNew] = dlgFill.TheSelectedTable.Rows[0]["代号"] ;
				theRow[PrjRationReplaceCols.NameNew] = dlgFill.TheSelectedTable.Rows[0]["名称"] ;
				theRow[PrjRationReplaceCols.UnitNew] = dlgFill.TheSelectedTable.Rows[0]["单位"] ;
				// Each new pick resets this column, which the caption calls the conversion factor,
				// to 1.
				theRow[PrjRationReplaceCols.Number] = 1;
				theRow[PrjRationReplaceCols.GljSort] = dlgFill.TheSelectedTable.Rows[0]["GljType"];
				
			}
		}
	}
}
