/*
 * Drives the child grid of formula rows shown under the selected row of the PrjManualSL parent
 * grid, and loads and saves its rows through the GS_ManualCal stored procedures. When a formula
 * cell is edited, every row's formula is rewritten by text substitution: first the constants in
 * the parent row's UserData hashtable are filled in, then other rows' names are replaced by their
 * prices. The result is evaluated, rounded to two decimals and summed up the tree. The row marked
 * as priced pushes its price into the parent row's Price column, unless the parent row's isbyhand
 * flag is set, which also blocks all editing here.
 */
using System;
using System.Collections;
using System.Data;
using C1.Win.C1FlexGrid;
using System.Data.SqlClient;
using ZalbeRex.Dialog;
using ZalbeRex.Function;
using ZalbeRex.Static;
namespace ZalbeRex.PrjManualCal
{
	/// <summary>
	/// Column offsets of the child grid relative to grid.ColFixed; the constructor's GridCaption
	/// lists one header per offset, in the same order from 0 through 10.
	/// </summary>
	public class PrjManualCalSLCols
	{
		public static int ColTreeID = 0;
		public static int ColTreeCode = 1;
		public static int ColGLjCode = 2;
		public static int ColUserCode = 3;
		public static int ColName = 4;
		public static int ColUnit = 5;
		public static int ColFormula=6;
		public static int ColCalBase = 7;
		public static int ColPrice=8;
		public static int ColIsPrice=9;
		public static int ColMemo = 10;
		public PrjManualCalSLCols()
		{
		}
	}

	/// <summary>
	/// Summary description for PrjManualCalSL.
	/// </summary>
	public class PrjManualCalSL:PrjDataAccess
	{


		public PrjManualCalSL()
		{
			GridCaption = "TreeID|TreeCode|GljCode|编号|名称|单位|计算公式|计算式|单价|是否计价|备注";
			// m_ColIdex tells the base class which columns hold the row ID, the tree code, the
			// formula and the result, with the price column serving as the result.
			m_ColIdex = new ColIdexs();
			m_ColIdex.ID = PrjManualCalSLCols.ColTreeID;
			m_ColIdex.TreeCode = PrjManualCalSLCols.ColTreeCode;
			m_ColIdex.Formual = PrjManualCalSLCols.ColFormula;
			m_ColIdex.Result = PrjManualCalSLCols.ColPrice;
		}

		public override int DataColFrozen
		{
			get
			{
				return 4;
			}
		}
		public DataColumn TreeID
		{
			get
			{
				// Returns null until the data set holds at least one table.
				if(this.m_DataSet.Tables.Count<1) return null;
				return m_DataSet.Tables[0].Columns[PrjManualCalSLCols.ColTreeID];
			}
		}


		public override void OnParentGrid_SelChange(BaseGrid grid,BaseGrid theGrid)
		{
			if( grid == null )
				return ;

			try
			{
				// A selection on a fixed row or past the last row leaves the child grid as it is.
				if( grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count )
					return ;

				Row r = grid.Rows[grid.Row];

				// A new, unattached row from the parent's table serves only as a key carrier. Just
				// its GljCode is filled, copied from the selected parent row, and the row is
				// handed to UpdateData to reload this grid; any exception is swallowed.
				DataRow row  = TheModule.m_PrjManualSL.TheDataTable.NewRow();

				row[(int)PrjManualSLCols.GljCode] = r[grid.ColFixed+(int)PrjManualSLCols.GljCode];
				TheGrid.UpdateData(true,row,null);
			}
			catch(Exception )
			{}



		}


		/// <summary>
		/// Each of the four command builders wraps one GS_ManualCal stored procedure on the shared
		/// connection and takes its parameters from the matching ParameterDefine method for the
		/// given row.
		/// </summary>
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = this.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_ManualCal_Select]";
			cmd.Connection = this.m_Connection;
			SqlParameter[] paras = ParameterDefine.get_SELECT_MANUALCAL(row);
			for(int i=0;i<paras.Length;i++)
			{
				cmd.Parameters.Add(paras[i]);
			}
			return cmd;
		}

		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_ManualCal_Update]";
			cmd.Connection = m_Connection;
			SqlParameter[] paras = ParameterDefine.get_UPDATE_MANUALCAL(row);
			for(int i=0;i<paras.Length;i++)
			{
				cmd.Parameters.Add(paras[i]);
			}
			return cmd;
		}

		public override SqlCommand Get_InsertCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_ManualCal_Insert]";
			cmd.Connection = m_Connection;
			SqlParameter[] paras = ParameterDefine.get_INSERT_MANUALCAL(row);
			for(int i=0;i<paras.Length;i++)
			{
				cmd.Parameters.Add(paras[i]);
			}
			return cmd;
		}

		public override SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_ManualCal_Delete]";
			cmd.Connection = m_Connection;
			SqlParameter[] paras = ParameterDefine.get_DELETE_MANUALCAL(row);
			for(int i=0;i<paras.Length;i++)
			{
				cmd.Parameters.Add(paras[i]);
			}
			return cmd;
		}

		public override void  OnBeforeInsertFromUI(DataRow dRow, Row gridRow, int colFixed,Row parentGridRow, int parentColFixed,object UserData)
		{
			if( dRow == null ) 
				return ;

			// New rows default to the unit 元/工日, inherit the GljCode of the selected parent row,
			// and start unpriced with IsPrice 0.
			gridRow[colFixed+PrjManualCalSLCols.ColUnit] = "元/工日";
			if( gridRow != null)
				this.MapC1Row2DataRow(gridRow,dRow,colFixed);
			dRow[PrjManualCalSLCols.ColGLjCode] = parentGridRow[parentColFixed + PrjManualSLCols.GljCode];
			gridRow[PrjManualCalSLCols.ColIsPrice+colFixed]= 0;


		}


		private void ReplaceConstAfterFormulaChanged(ref object formula,int row)
		{
			// The parent row's UserData must be a Hashtable of constant names to values. Each key
			// found in the formula text is replaced by its value after passing it through
			// FormatToDouble with 4 as the second argument.
			Hashtable table = (Hashtable)TheGrid.ParentGrid.Rows[TheGrid.ParentGrid.Row].UserData;
			foreach (object key in table.Keys) {
				string exp = formula.ToString();
				object ptag=CommonCSharp.Function.FormatToDouble(table[key],4);
				exp = exp.Replace(key.ToString(),ptag.ToString());
				formula = exp;
			}


			object val=TheGrid.ParentGrid[TheGrid.ParentGrid.Row,TheGrid.ParentGrid.ColFixed + PrjManualSLCols.GljCode];
			int rwStart = TheGrid.Rows.Fixed;
			// For parent code A5000 the scan starts at the root node of the edited row instead of
			// the first data row, so only names from that root onward are substituted.
			if( val.ToString().Trim().ToUpper().Equals("A5000") )
			{
				Node node = TheGrid.Rows[row].Node.GetNode(NodeTypeEnum.Root);
				if(  node != null )
					rwStart = node.Row.Index;
			}

			// Names are replaced in row order as plain substrings. A row whose name or price cell
			// throws, for example a null cell, is skipped.
			for (int rw = rwStart;rw<TheGrid.Rows.Count;rw++) 
			{
				try 
				{
					string cellName = TheGrid[rw,TheGrid.ColFixed+ PrjManualCalSLCols.ColName].ToString().Trim();
					object cellPrice = TheGrid[rw,TheGrid.ColFixed + PrjManualCalSLCols.ColPrice].ToString().Trim();
					string exp = formula.ToString();						 
					object ptag=CommonCSharp.Function.FormatToDouble(cellPrice,4);
					exp = exp.Replace(cellName,ptag.ToString());
					formula = exp;
				} 
				catch (Exception) 
				{

				}
			}
			// The substituted text is stored in the 计算式 column, not in the formula column, so the
			// user's formula stays as typed.
			TheGrid[row,TheGrid.ColFixed + PrjManualCalSLCols.ColCalBase,true] = formula;
		}

		public void FormulaChanged(BaseGrid grid,int row)
		{
			int  iCol = grid.ColFixed + PrjManualCalSLCols.ColFormula;
			int colIsPrice = grid.ColFixed + PrjManualCalSLCols.ColIsPrice;
			int colPrice = grid.ColFixed + PrjManualCalSLCols.ColPrice;
			// CalBase is the formula column here, so the text read below is the user's formula.
			int CalBase = grid.ColFixed + PrjManualCalSLCols.ColFormula;

			try
			{
				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

				bool tmp = false;
				// tmp holds the parent row's isbyhand flag; when it is true, no price is pushed to
				// the parent below.
				tmp = (bool)grid.ParentGrid[grid.ParentGrid.Row,grid.ParentGrid.ColFixed+PrjManualSLCols.isbyhand];
				object val=grid[row,CalBase];
				// The price is reset first, so an empty formula leaves it at 0.
				grid[row,colPrice] = 0;
				if( val.ToString().Trim().Length<=0) 
					return ;

				ReplaceConstAfterFormulaChanged(ref val,row);
				// The evaluator's result goes through double to decimal and is then rounded to two
				// decimals; for example, the substituted text 100*1.5 evaluates to 150.
				Decimal taxWagePrice = (decimal)(double)global::CustomFormula.CalcluteNormalExpress.Calclute(val.ToString());
				taxWagePrice = VbLibrary.WinUtility.RoundEx(taxWagePrice,2);
				grid[row,colPrice,true] = taxWagePrice;
				grid.GetCellRange(row,CalBase).StyleNew.BackColor = grid.Colors.CellBackNormal;

				val=grid.Rows[row][colIsPrice];
				if( (bool)val && !tmp)
					grid.ParentGrid[grid.ParentGrid.Row,grid.ParentGrid.ColFixed+PrjManualSLCols.Price,true] = grid.Rows[row][colPrice];
				Node n;
				// Sums are recalculated from the top-most ancestor of the edited row. AggreteNode
				// lists every node it changed in affected, and any of those marked IsPrice also
				// update the parent price.
				n = TreeFunction.GetTopMostParent(grid.Rows[row].Node as Node);
				System.Collections.ArrayList affected = new System.Collections.ArrayList();
				val=TheGrid.ParentGrid[TheGrid.ParentGrid.Row,TheGrid.ParentGrid.ColFixed + PrjManualSLCols.GljCode];
				if( !val.ToString().Trim().ToUpper().Equals("A5000"))
				{
					// Parent code A5000 uses AggreteA5000Sum, which leaves level-1 nodes out of
					// the total; all other codes use the plain sum.
					TreeFunction.AggreteNode(grid,n,colPrice,0,true,AggreteFunctionDefine.Sum,ref affected);
				}
				else
				{
					AggreteFunction func = new AggreteFunction(AggreteA5000Sum);
					TreeFunction.AggreteNode(grid,n,colPrice,0,true,func,ref affected);
				}
				for (int i=0;i<affected.Count;i++) 
				{
					Node node=(Node) affected[i];
					val=node.Row[colIsPrice];
					if( (bool)val && !tmp)
						grid.ParentGrid[grid.ParentGrid.Row,grid.ParentGrid.ColFixed+PrjManualSLCols.Price,true] = node.Row[colPrice];
				}
			}
			catch(Exception e)
			{
				// On a parse or evaluation failure the error is reported, a priced row zeroes the
				// parent price, and the formula cell is colored as an error until a later
				// successful evaluation restores the normal color.
				ZalbeRex.Function.ExceptionFinction.HandleOtherExption(e,null);
				object isPrice=grid[row,colIsPrice];
				if( (bool)isPrice)
					grid.ParentGrid[grid.ParentGrid.Row,grid.ParentGrid.ColFixed+PrjManualSLCols.Price,true] = 0;

				BaseForm.ShowGridTip(grid,VbLibrary.Resource.Items["FORMULA_CANOT_PARSED"],EnumStatusMode.Warring);
				grid.GetCellRange(row,CalBase).StyleNew.BackColor = grid.Colors.CellBackFormulaError;
				return;
			}
			finally
			{
				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
			}

		}


		/// <summary>
		/// Sums column col over the nodes in _rows, counting only nodes not at tree level 1. A null
		/// list yields 0, as does any exception outside the per-row handling.
		/// </summary>
		private static double AggreteA5000Sum(System.Collections.ArrayList _rows,int col,int colPercent)
		{
			if( _rows == null )
				return 0;

			try
			{
				int count = _rows.Count;
				double sum = 0;

				for(int i=0;i<count;i++)
				{
					Row r = ((Node)_rows[i]).Row;
					try
					{

						if( r.Node.Level!=1 )
						{
							double data = Double.Parse(r[col].ToString());
							sum+=data;
						}
						else
						{
							sum+=0;
						}
					}
					catch(Exception )
					{
						sum = 0;
					}
				}
				return sum;
			}
			catch(Exception e)
			{
				ZalbeRex.Function.ExceptionFinction.HandleOtherExption(e,null);
				return 0;
			}
		}


		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			base.OnBeforeShowGrid(grid);
			// Prices are displayed with two decimals.
			TheGrid.Cols[grid.ColFixed + PrjManualCalSLCols.ColPrice].Format = "0.00";
		}


		/// <summary>
		/// Makes IsPrice exclusive: the edited row is set to 1 and every other data row to 0,
		/// whatever value was entered. The parent row's Price is then copied from the edited row.
		/// </summary>
		private void IsPriceChanged(BaseGrid grid,RowColEventArgs e)
		{
			int CalBase = grid.ColFixed + PrjManualCalSLCols.ColFormula;
			int colIsPrice = grid.ColFixed + PrjManualCalSLCols.ColIsPrice;
			int colPrice = grid.ColFixed + PrjManualCalSLCols.ColPrice;

			for (int i=grid.Rows.Fixed;i<grid.Rows.Count;i++) 
			{
				if( i!= e.Row)
					grid[i,colIsPrice,true]= 0;
				else
					grid[i,colIsPrice,true]= 1;
			}
			grid.ParentGrid[grid.ParentGrid.Row,grid.ParentGrid.ColFixed + PrjManualSLCols.Price,true] = grid[e.Row,colPrice];
		}


		public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
		{
			int CalBase = grid.ColFixed + PrjManualCalSLCols.ColFormula;
			int colIsPrice = grid.ColFixed + PrjManualCalSLCols.ColIsPrice;
			int colPrice = grid.ColFixed + PrjManualCalSLCols.ColPrice;
			if( e.Col == CalBase )
			{

				// Because formulas can name other rows, a formula edit re-evaluates every data row
				// from top to bottom.
				for(int iRow=grid.Rows.Fixed;iRow<grid.Rows.Count;iRow++)
					FormulaChanged(grid,iRow);
			}

			if( e.Col == colIsPrice )
			{
				IsPriceChanged(grid,e);
			}
		}

		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			// When the parent row is priced by hand, every cell is read-only. Price, unit and 计算式
			// are always read-only, and formulas can be edited only on leaf nodes.
			if( (bool)grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjManualSLCols.isbyhand] )
				e.Cancel = true;

			int iCol = grid.ColFixed+PrjManualCalSLCols.ColPrice;
			if( e.Col == iCol )
				e.Cancel = true;

			iCol = grid.ColFixed + PrjManualCalSLCols.ColUnit;
			if(e.Col == iCol)
				e.Cancel= true;

			iCol = grid.ColFixed + PrjManualCalSLCols.ColFormula;
		    if( !TreeFunction.NodeIsLeaf(grid.Rows[e.Row].Node as Node) && e.Col == iCol)
				e.Cancel = true;
			if( e.Col == grid.ColFixed + PrjManualCalSLCols.ColCalBase)
				e.Cancel = true;

		}


		public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
		{
			decimal data = 0;
			try
			{

				if(e.Row<grid.Rows.Fixed || e.Row>=grid.Rows.Count) return;
				if(e.Col<0 || e.Col>=grid.Cols.Count) return;

				int col = e.Col - grid.ColFixed;
				if( col == PrjManualCalSLCols.ColPrice)
				{
					try
					{
						data = Decimal .Parse(grid[e.Row,e.Col].ToString());
					}
					catch
					{
						data = 0;
					}

					// Prices whose magnitude is under 0.0001, including cells that fail to parse,
					// are drawn blank instead of as 0.00.
					if(System.Math.Abs(data)<new Decimal(0.0001)) 
					{
						e.Text="";
                        return;
					}

				}
			}
			catch(Exception )
			{}

		}


	}
}
