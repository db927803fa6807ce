/*
 * Drives the project's material price grid. GridCaption builds the column captions from the
 * formula item names in PriceMaterialCalFormula, and the Get_*Command methods return
 * stored-procedure commands for the grid's data access. The edit, draw and after-edit hooks use
 * the comma-separated MaterialCalFormula string in two ways: they lock the computed columns, and
 * they recompute those columns and the price through SQL expressions against PriceMaterial.
 * Selection in the parent sort grid reloads the rows, and FilterRows then narrows them using the
 * search controls held in TheGrid.UserData. Copy, paste, import and export move material rows and
 * formula definitions, and they generate new codes on the way.
 */
using System;
using System. Collections;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Text;
using System.Drawing;
using C1.Win.C1FlexGrid;

namespace ZalbeRex.PrjMaterialCal
{
	/// <summary>
	/// The grid columns and the underlying DataTable columns are addressed with the same
	/// PrjMaterialDetailCols indexes. Grid positions add ColFixed, while DataRow positions use the
	/// bare index.
	/// </summary>
	public class PrjMaterialDetail : PrjDataAccess
	{
		/// <summary>
		/// Pipe-separated column captions. GridCaption replaces the "###|" placeholder with the
		/// formula item names, so their order must follow the data columns.
		/// </summary>
		private string innerCaption="AllowDelete|TreeId|代号|名称|Spell|单位|###|DriveSortID|DriveFee|运杂费|价格|基价|是否主材|砂石料|NotAdjust|业主供材|原价依据|OrderPrice|isused";
		/// <summary>
		/// Cached formula item names, each followed by "|". A null value makes GridCaption reload
		/// them from the database, and ImportFile and the error path set it back to null.
		/// </summary>
		public string FormulaCaption=null;
		public PrjMaterialDetail()
		{
		}
		/// <summary>
		/// Columns up to the unit column stay frozen while the rate and price columns scroll.
		/// </summary>
		public override int DataColFrozen
		{
			get
			{
				return PrjMaterialDetailCols.ColUnit;
			}
		}
		public override string GridCaption
		{
			get
			{
				try
				{					
					string _Caption=null;
					// The database is read only while the cache is empty. Each ItemName in
					// SmallOrder order is appended with a trailing "|", so rows "A" and "B率" give
					// "A|B率|".
					if (FormulaCaption==null)
					{
						string strsql="select ItemName from PriceMaterialCalFormula order by SmallOrder";
						DataSet dsFormula = TheModule.ExecuteDataset(CommandType.Text, strsql);
						DataTable dt = dsFormula.Tables[0];
						FormulaCaption="";
						for (int i=0;i<dt.Rows.Count;i++)
							FormulaCaption+=dt.Rows[i][0].ToString().Trim()+"|";
					}
					if (FormulaCaption!=null)
					{
						// Item names ending in 率 get a "(%)" caption, so "B率|" becomes "B率(%)|".
						// Repeating this on later reads changes nothing, because "率(%)|" no longer
						// contains "率|".
						FormulaCaption=FormulaCaption.Replace("率|","率(%)|");
						_Caption=innerCaption.Replace("###|",FormulaCaption);
					}
					else
						_Caption=innerCaption.Replace("###|","");
					return _Caption;
				}
				catch (System.Exception ex)
				{
					// Clearing the cache makes the next read query again, and until then the
					// caption falls back to the base class value.
					FormulaCaption=null;
					ZalbeRex.Function.ExceptionFinction.HandleOtherExption(ex, this);
				}
				return base.GridCaption;
			}
		}
		
		public override PrjModule TheModule
		{
			set
			{
				// The column index holder is given the same module, so its indexes resolve against
				// the project now in use.
				base.TheModule = value;
				PrjMaterialDetailCols.TheModule = value;
			}
		}

		//SQL 字符串常量中的单引号转义
		private static string SqlEscape(object value)
		{
			// Doubles single quotes so the value can sit inside a '...' SQL literal. For example
			// a'b becomes a''b, and null becomes an empty string.
			return value == null ? "" : value.ToString().Replace("'", "''");
		}

		public override SqlCommand Get_SelectCommand(object row)
		{
			if (TheModule == null)
				PrjMaterialDetailCols.TheModule = TheModule;
			// The command uses this object's connection and gets its parameters from the row
			// through ParameterDefine. Delete and insert below follow the same pattern.
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = this.m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText = "GS_Material_select";

			SqlParameter[] parm=Static.ParameterDefine.get_SELECT_MATERIAL(row);
			for (int i=0;i<parm.Length;i++)
				cmd.Parameters.Add(parm[i]);
			return cmd;
		}

		public override SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = this.m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText = "GS_Material_delete";
			
			SqlParameter[] parm=Static.ParameterDefine.get_DELETE_MATERIAL(row);
			for (int i=0;i<parm.Length;i++)
				cmd.Parameters.Add(parm[i]);
			return cmd;
		}

		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = this.m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText = "GS_Material_update";
			
			// The parameter builder receives the module, the row, the formula column index and the
			// grid's fixed-column offset in this order.
			object[] par=new object[4]{this.TheModule,row,PrjMaterialDetailCols.ColItemFromFormula,this.TheGrid.ColFixed};
			SqlParameter[] parm=Static.ParameterDefine.get_UPDATE_MATERIAL(par);
			for (int i=0;i<parm.Length;i++)
				cmd.Parameters.Add(parm[i]);
			return cmd;
		}
		public override SqlCommand Get_InsertCommand(object row){
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = this.m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText = "GS_Material_Insert";
			
			SqlParameter[] parm=Static.ParameterDefine.get_INSERT_MATERIAL(row);
			for (int i=0;i<parm.Length;i++)
				cmd.Parameters.Add(parm[i]);
			return cmd;
		}
		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			base.OnBeforeShowGrid (grid);
			// In C1FlexGrid a ComboList that begins with "|" lets the user type values that are
			// not in the list. The "..." list on the fee-type column shows an ellipsis button that
			// raises OnCellButtonClick.
			grid.Cols[grid.ColFixed + PrjMaterialDetailCols.ColUnit].ComboList = "|元|%|根|吨|t|tkm|m³|条";
			grid.Cols[grid.ColFixed + PrjMaterialDetailCols.ColDriveSortFeeName].ComboList = "...";
			grid.Cols[grid.ColFixed + PrjMaterialDetailCols.ColMemo].ComboList = "||{购买的砂、石料、土料}|{商品混凝土}";
			//设置基础算法，基础算法数目是不定的

			string formula = TheModule.m_PrjProperty.MaterialCalFormula;
			// The formula string is a price expression followed by optional "Column=expression"
			// parts, all separated by commas. The bracketed form is replaced first so that no
			// brackets are left over. For example "a*b,Rate=[运杂费]*2" becomes "a*b" plus
			// "Rate=driveSortFee*2".
			formula = formula.Replace("[运杂费]", "driveSortFee").Replace("运杂费", "driveSortFee");
			string[] formulaList = formula.Split(new char[]{','});
			if (formulaList.Length > 1)
			{
				for (int i = 1; i < formulaList.Length; i++)
				{
					string[] itemList = formulaList[i].Split(new char[]{'='});
					// Only the data columns before ColUsed are searched. A column named on the
					// left of any "=" gets the Info back colour to mark it as computed.
					for (int j=grid.ColFixed;j<grid.ColFixed+PrjMaterialDetailCols.ColUsed ;j++)
						if (grid.Cols[j].Name.Equals(itemList[0]))
						{
							grid.Cols[j].Style.BackColor = SystemColors.Info;
							break;
						}
				}
			}
		}
		public override void  OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
		{
			try
			{
				base.OnDrawOwnerCell (grid, e);
				base.OnDrawOwnerCell(grid, e);
				if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
					return;
				if (e.Col < 0 || e.Col >= grid.Cols.Count)
					return;
				int col_1=e.Col-grid.ColFixed;
				// On the row header, rows whose AllowDelete flag is true are marked with a blue
				// "*". A value that cannot be cast to bool is treated as deletable.
				if (-1 == col_1)//是行头
				{
					bool del = false;
					try
					{
						del = (bool)grid[e.Row, grid.ColFixed+PrjMaterialDetailCols.ColAllowDelete];
					}
					catch (System.Exception ex)
					{
						ZalbeRex.Function.ExceptionFinction.HandleOtherExption(ex, null);
						del = true;
					}

					if (del)
					{
						e.Text = "*";
						e.Style = grid.Styles.Add("new");
						e.Style.ForeColor = Color.Blue;
					}
				}

				// The && binds tighter than ||, so this covers the columns after the unit up to
				// the drive fee, plus the limit price and price columns. In these columns a value
				// near zero, or one that cannot be parsed, is drawn blank.
				if (col_1 > PrjMaterialDetailCols.ColUnit && col_1 <= PrjMaterialDetailCols.ColDriveFee
					|| col_1 == PrjMaterialDetailCols.ColLimitPrice || col_1 ==PrjMaterialDetailCols.ColPrice)
				{
					double temp = 0;
					try
					{
						temp = Double.Parse((grid[e.Row, e.Col]).ToString());
					}
					catch (System.Exception)
					{}

					if (Math.Abs(temp) < 0.0000001)
						e.Text = "";
				}
				//如果是运杂费类型，并且等于不取运杂费，则运杂费显示为空
				if (col_1 == PrjMaterialDetailCols.ColDriveSortFeeName)
				{
					// The fee-type cell shows nothing for the "不取运杂费" type. For other types it
					// shows the drive fee value in place of the type name, unless the fee text is
					// exactly "0".
					string driveName = (grid[e.Row, e.Col]).ToString().Trim();
					if (driveName.Equals("不取运杂费"))
						e.Text = "";
					else    //其他运杂费类型，如果等于0就不显示0
					{
						string driveFee = grid[e.Row,PrjMaterialDetailCols.ColDriveFee+TheGrid.ColFixed].ToString().Trim();
						if (!driveFee.Equals("0"))
							e.Text = driveFee;
					}
				}

			}
			catch (System.Exception ex)
			{ 
				Function.ExceptionFinction.HandleBaseGridExption(grid,ex);
			}
		}

		//对于代号的编号有特殊的形式：为CV0001形式，由于支持插入的情况，所以需要该种处理
		private string getAutoGljCode()
		{
			// Reads digits 3 to 6 of the codes that start with CV, takes the highest and adds one.
			// If the maximum is "0041", the new code is "CV0042". When no CV code parses, num
			// stays 0 and the result is "CV0001".
			object obj = TheModule.ExecuteScalar(CommandType.Text,"SELECT max(RIGHT(LEFT(GljCode, 6), 4)) AS num " + 
																  " FROM PriceMaterial " + 
																  " WHERE (RIGHT(LEFT(GljCode, 6),4) BETWEEN '0000' and '9999' ) AND GljCode LIKE 'CV%'");
			int num = 0;
			try
			{
				num = int.Parse(obj.ToString());
			}
			catch(System.Exception ex)
			{
				Function.ExceptionFinction.HandleOtherExption(ex, null);
			}
			return "CV"+(num+1).ToString("0###");
		}

		/// <summary>
		/// Ignores a null parent grid or a selection on a fixed row. Otherwise it reloads the
		/// detail rows for the selected tree code and reapplies the current search filter.
		/// </summary>
		public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
		{
			if (grid==null)
				return;
			if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
				return;
			Row currentRow1 = grid.Rows[grid.Row];
			
			//更新TheGrid的过滤
			try
			{
				TheGrid.UpdateData(true,currentRow1[grid.ColFixed+PrjMaterialSortCols.ColTreeCode],null);
				FilterRows(TheGrid);
			}
			catch(System.Exception ex)
			{
				Function.ExceptionFinction.HandleOtherExption(ex, null);
			}
			
		}

		public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, Object UserData)
		{
			if (dRow!=null)
			{
				// Copies the code, tree, name and unit from the grid row into the data row, and
				// fills the remaining columns with the same defaults as GetGridRowFromAddForm. A
				// DriveSortID of -1 with an empty fee-type name is the pair that ClearFormulaItem
				// also writes.
				dRow[PrjMaterialDetailCols.ColGLjCode] = _gridRow[colFixed+PrjMaterialDetailCols.ColGLjCode];
				dRow[PrjMaterialDetailCols.ColTreeId] = _gridRow[colFixed+PrjMaterialDetailCols.ColTreeId];
				dRow[PrjMaterialDetailCols.ColName] = _gridRow[colFixed+PrjMaterialDetailCols.ColName];
				dRow[PrjMaterialDetailCols.ColUnit] = _gridRow[colFixed+PrjMaterialDetailCols.ColUnit];
				dRow[PrjMaterialDetailCols.ColIsMainMaterial] = 0;
				dRow[PrjMaterialDetailCols.ColAllowDelete] = 1;
				dRow[PrjMaterialDetailCols.ColDriveSortID] = -1;
				dRow[PrjMaterialDetailCols.MasterGive] = 0;
				dRow[PrjMaterialDetailCols.MasterGive2016] = 0;
				dRow[PrjMaterialDetailCols.ColSpell] = GetSpell(_gridRow[colFixed+PrjMaterialDetailCols.ColName]);
				dRow[PrjMaterialDetailCols.ColDriveFee] = 0;
				dRow[PrjMaterialDetailCols.ColDriveSortFeeName] = "";
				dRow[PrjMaterialDetailCols.ColLimitPrice] = 0;
				dRow[PrjMaterialDetailCols.ColMemo] = "";
				dRow[PrjMaterialDetailCols.ColPrice] = "";
				dRow[PrjMaterialDetailCols.MasterGive] = 0;
                dRow[PrjMaterialDetailCols.NotAdjust] = 0;
            }
		}

		public override Row GetGridRowFromAddForm(BaseGrid grid, ref bool isAdd, ref bool isNeedGljcode)
		{
			// Both flags are set to true whether or not the dialog succeeds. A null return is the
			// only sign that nothing was added.
			isNeedGljcode = true;
			isAdd = true;
            // The last fixed row acts as the staging row for the new entry, and the caller
            // receives that row.
            Row rIns = grid.Rows[grid.Rows.Fixed-1];
			ZalbeRex.Dialog.Common.NewGljCode win = new ZalbeRex.Dialog.Common.NewGljCode(TheModule,2);
			win.ShowDialog();
			if (win.isCanAdd)
			{
				//找到当前树节点ID
                object treeID = grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMaterialSortCols.ColTreeID];
				rIns[grid.ColFixed + PrjMaterialDetailCols.ColGLjCode] = win._gljcode;
				rIns[grid.ColFixed + PrjMaterialDetailCols.ColName] = win._name;
				rIns[grid.ColFixed + PrjMaterialDetailCols.ColUnit] = win._unit;
				rIns[grid.ColFixed + PrjMaterialDetailCols.ColAllowDelete] = 1;
				rIns[grid.ColFixed + PrjMaterialDetailCols.ColTreeId] = treeID;
				rIns[grid.ColFixed + PrjMaterialDetailCols.ColDriveSortID] = -1;
				rIns[grid.ColFixed + PrjMaterialDetailCols.ColIsMainMaterial] = 0;
				rIns[grid.ColFixed + PrjMaterialDetailCols.MasterGive] = 0;
				rIns[grid.ColFixed + PrjMaterialDetailCols.MasterGive2016] = 0;
				rIns[grid.ColFixed + PrjMaterialDetailCols.ColDriveFee] = 0;
				rIns[grid.ColFixed + PrjMaterialDetailCols.ColDriveSortFeeName] = "";
				rIns[grid.ColFixed + PrjMaterialDetailCols.ColLimitPrice] = 0;
				rIns[grid.ColFixed + PrjMaterialDetailCols.ColMemo] = "";
				rIns[grid.ColFixed + PrjMaterialDetailCols.ColPrice] = "";
				rIns[grid.ColFixed + PrjMaterialDetailCols.ColSpell] = GetSpell(win._name);
				rIns[grid.ColFixed + PrjMaterialDetailCols.NotAdjust] = 0;
				return rIns;
			}
			return null;
		}

		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			base.OnBeforeEdit (grid, e);
			
			if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
				return;
			if (e.Col < 0 || e.Col >= grid.Cols.Count)
				return;
			// The rules below run in order, and a later rule can override an earlier one. Editing
			// starts out limited to this set of columns.
			if (e.Col != grid.ColFixed + PrjMaterialDetailCols.ColIsMainMaterial &&
                e.Col != grid.ColFixed + PrjMaterialDetailCols.ColMemo &&
                e.Col != grid.ColFixed + PrjMaterialDetailCols.ColPrice &&
                e.Col != grid.ColFixed+ PrjMaterialDetailCols.ColLimitPrice&&
				e.Col != grid.ColFixed + PrjMaterialDetailCols.ColName &&
				e.Col != grid.ColFixed + PrjMaterialDetailCols.ColUnit &&
				e.Col != grid.ColFixed + PrjMaterialDetailCols.ColDriveSortFeeName
                && e.Col != grid.ColFixed + PrjMaterialDetailCols.NotAdjust
                && e.Col != grid.ColFixed + PrjMaterialDetailCols.MasterGive
                && e.Col != grid.ColFixed + PrjMaterialDetailCols.MasterGive2016
				&& e.Col != grid.ColFixed + PrjMaterialDetailCols.ColMemo)//只可修改该列
				e.Cancel = true;
				
			//特殊列处理，如果运杂费类型为不取运杂费，则运杂费不可编辑
			if (e.Col > grid.ColFixed + PrjMaterialDetailCols.ColUnit && 
				e.Col <= grid.ColFixed + PrjMaterialDetailCols.ColDriveSortID)
				e.Cancel = false;
			int driveSortNum;
			try
			{
				// When the fee type is -1, the drive fee and fee-type columns become editable. A
				// DriveSortID that does not parse skips this rule.
				driveSortNum = int.Parse((grid[e.Row, grid.ColFixed + PrjMaterialDetailCols.ColDriveSortID]).ToString());
				if (e.Col == grid.ColFixed + PrjMaterialDetailCols.ColDriveFee ||
					e.Col == grid.ColFixed + PrjMaterialDetailCols.ColDriveSortFeeName)
					if (driveSortNum == -1)
						e.Cancel = false;
			}
			catch (System.Exception){}

			// If the composition grid has details, every column except main material, memo, limit
			// price and name is locked again.
			if (e.Col != grid.ColFixed + PrjMaterialDetailCols.ColIsMainMaterial && 
				e.Col != grid.ColFixed + PrjMaterialDetailCols.ColMemo &&
				e.Col != grid.ColFixed + PrjMaterialDetailCols.ColLimitPrice &&
				e.Col != grid.ColFixed + PrjMaterialDetailCols.ColName &&
				ishavedetail())//只可修改该列
				e.Cancel = true;

			string formula = TheModule.m_PrjProperty.MaterialCalFormula;
			formula = formula.Replace("[运杂费]", "driveSortFee").Replace("运杂费", "driveSortFee");
			string[] formulaList = formula.Split(new char[]{','});
			if (formulaList.Length > 1)
			{
				for (int i = 1; i < formulaList.Length; i++)
				{
					string[] itemList = formulaList[i].Split(new char[]{'='});
					// Columns fed by a formula part can never be edited by hand.
					if (TheGrid.Cols[e.Col].Name.Equals(itemList[0]))
						e.Cancel = true;
				}
			}

			// Materials with the codes that isDFS checks can only have their limit price edited,
			// and this rule is applied last.
			if (isDFS())
			{
				if (e.Col!=grid.ColFixed + PrjMaterialDetailCols.ColLimitPrice)
					e.Cancel = true;
			}
		}

		//根据基础算法计算费率
		public  void calcluteItemFormula(int row)
		{
			try
			{
				// Works on TheGrid for the given row, using the material's code as the key of each
				// SQL query.
				BaseGrid grid = TheGrid;

				//得到各种费率或者单价计算公式
				string gljCode = (grid[row, grid.ColFixed + PrjMaterialDetailCols.ColGLjCode]).ToString();
				string formula = TheModule.m_PrjProperty.MaterialCalFormula;
				formula = formula.Replace("[运杂费]", "driveSortFee").Replace("运杂费", "driveSortFee");
				string[] formulaList = formula.Split(new char[]{','});
				
				// An empty or whitespace-only formula stops the method before any query runs.
				if (formula==null || formula.Trim().Length==0)
					return;
				
				if (formulaList.Length > 1)
				{
					for (int i = 1; i < formulaList.Length; i++)
					{
						// For each "Column=expression" part, the first matching data column gets
						// the value of the query "select expression from PriceMaterial" for this
						// code, rounded to 3 decimals.
						string[] itemList = formulaList[i].Split(new char[]{'='});
						for (int j=grid.ColFixed;j<grid.ColFixed+PrjMaterialDetailCols.ColUsed ;j++)
							if (grid.Cols[j].Name.Equals(itemList[0]))
							{
								int pos = formulaList[i].IndexOf(itemList[0],0);
								string sqlCal = @"select {0} from [DBO].[PriceMaterial] where [GljCode]    ='{1}'";
								sqlCal =  string.Format(sqlCal,
														formulaList[i].Substring(pos+1, formulaList[i].Length-pos-1),
														SqlEscape(gljCode));
								try
								{
									object calValue = TheModule.ExecuteScalar(CommandType.Text,sqlCal);
									grid[row, j, true] = Math.Round(decimal.Parse(calValue.ToString()),3);
									break;
								}
								catch(System.Exception)
								{}
							}
					}
				}

				//计算单价
				string sql = @"select {0} from [DBO].[PriceMaterial] where [GljCode]    ='{1}'";
				// The first part of the formula is the price expression. For example a result of
				// 12.34567 is written as 12.346.
				sql =  string.Format(sql,formulaList [0],SqlEscape(gljCode));
				object value = TheModule.ExecuteScalar(CommandType.Text,sql);
				grid[row, grid.ColFixed + PrjMaterialDetailCols.ColPrice, true] = Math.Round(decimal.Parse(value.ToString()),3);
			}
			catch(System.Exception ex)
			{
				Function.ExceptionFinction.HandleBaseGridExption(TheGrid,ex);
			}
		}

		//当编辑某单元格的时候，清除相关算法
		private void clearItemFormula(BaseGrid grid, RowColEventArgs e)
		{
			try
			{
				// Works on grid.Row and not on the edited row in e. When the current price is zero
				// or near zero, the rate columns are left as they are.
				double priceValue = double.Parse((grid[grid.Row,grid.ColFixed + PrjMaterialDetailCols.ColPrice]).ToString());
				if (Math.Abs(priceValue) < 0.0000001)
					return;
				// Zeroes every column after the unit up to, but not including, DriveSortID. These
				// are the formula-driven rate columns.
				for (int i = grid.ColFixed + PrjMaterialDetailCols.ColUnit+1; i < grid.ColFixed + PrjMaterialDetailCols.ColDriveSortID; i++)
					grid[grid.Row, i, true] = 0;
			}
			catch(System.Exception ex)
			{
				Function.ExceptionFinction.HandleBaseGridExption(TheGrid,ex);
			}
		}

		public override void AfterEdit(BaseGrid grid,RowColEventArgs e)
		{
			

			// A change in any rate or fee-type column recomputes the rates and the price. A change
			// in the price instead clears the rates.
			if (e.Col > grid.ColFixed + PrjMaterialDetailCols.ColUnit && 
				e.Col <=grid.ColFixed+PrjMaterialDetailCols.ColDriveSortID)
				calcluteItemFormula(e.Row);
			
			if (e.Col == grid.ColFixed + PrjMaterialDetailCols.ColPrice)
				clearItemFormula(grid, e);

			// When the MasterGive flag is set to true, the row is removed from the grid. A value
			// that cannot be parsed counts as false.
			if (e.Col == grid.ColFixed + PrjMaterialDetailCols.MasterGive)
			{
				bool isTrue = false;
				
				try
				{
					isTrue = bool.Parse((grid[e.Row, e.Col]).ToString());
				}
				catch (System.Exception)
				{
					isTrue = false;
				}
				if (isTrue)
					grid.RemoveItem(e.Row);//删除该项
			}
			if (e.Col == grid.ColFixed + PrjMaterialDetailCols.ColPrice)
			{
				//电缆特殊处理
				if ((grid[e.Row, grid.ColFixed + PrjMaterialDetailCols.ColGLjCode]).ToString().Equals("C103001"))
				{
					// When the price of C103001 changes, the database copies its price to codes
					// C103003 to C103009.
					string strsql="update dbo.PriceMaterial set price= (select price from dbo.PriceMaterial where gljcode='C103001') where gljcode in ('C103003','C103004','C103005','C103006','C103007','C103008','C103009')";
					TheModule.ExecuteNonQuery(CommandType.Text, strsql);
				}
				//单价的修改需要联动其他单价
				string sbCal = (grid[e.Row, grid.ColFixed + PrjMaterialDetailCols.ColMemo]).ToString().Trim() + "";
				//需要计算
				if (sbCal.StartsWith("[lg]"))
					computePriceOrOreignPricememo(grid, sbCal, grid.ColFixed + PrjMaterialDetailCols.ColMemo, 
						(grid[e.Row, e.Col]).ToString());
			}
				
			if (e.Col == grid.ColFixed + PrjMaterialDetailCols.ColMemo)
			{
				//其他计算式
				string sbCal_1 = (grid[e.Row, e.Col]).ToString().Trim() + "";
				// A memo edit that starts with "[zy]" evaluates the braces into the original-price
				// column, found by name. One that starts with "[lg]" evaluates them into the price
				// column.
				if (sbCal_1.StartsWith("[zy]"))
				{
					//找到原价的列名，原因是登陆系统需要原价的改动，导入系统不需要，不同权限时，相应列名也不同
					string realPriceColName = "";
					for (int i = 0; i < m_DataSet.Tables[0].Columns.Count; i++)
					{
						string colname = m_DataSet.Tables[0].Columns[i].ColumnName;
						if (colname.Trim().Equals("原价") || colname.Trim().Equals("材料原价") )
						{
							realPriceColName = colname;
							break;
						}
					}

					computePriceOrOreignPrice(grid, sbCal_1, -1, realPriceColName);
				}
				if (sbCal_1.StartsWith("[lg]"))
					computePriceOrOreignPrice(grid, sbCal_1, grid.ColFixed + PrjMaterialDetailCols.ColPrice, "");
			}

			// The grid column is mapped to the DataTable column by taking away ColFixed. An edit
			// to the original-price column is written back into the braces of a "[zy]" memo.
			string columnName = m_DataSet.Tables[0].Columns[e.Col-grid.ColFixed].ColumnName + "";
			//原价的修改
			if (columnName.Trim().Equals("原价") || columnName.Trim().Equals("材料原价"))
			{
				//单价的修改需要联动其他单价
				string sbCal = (grid[e.Row, grid.ColFixed + PrjMaterialDetailCols.ColMemo]).ToString().Trim() + "";
				if (sbCal.StartsWith("[zy]"))
					computePriceOrOreignPricememo(grid, sbCal, grid.ColFixed + PrjMaterialDetailCols.ColMemo, 
						(grid[e.Row, e.Col]).ToString());
			}
		}

		//计算单价的计算模式
		private void computePriceOrOreignPrice(BaseGrid grid, string calbase, int col, string colname)
		{
			double value = 0;
			//计算价格或者原价
			int indexBegin = calbase.IndexOf('{', 0);
			int indexEnd = calbase.IndexOf('}', 0);
			if (indexBegin < indexEnd & indexBegin > 0)
			{
				try
				{
					string splitStr = (calbase.Substring(indexBegin + 1, indexEnd - indexBegin - 1).Trim() + "");
					// Full-width brackets and operators are turned into ASCII before the
					// expression is evaluated. For example "[lg]{(2＋3)＊1.5}" evaluates to 7.5.
					splitStr = splitStr.Replace("（", "(").Replace("）", ")").Replace("＋", "+").Replace("－", "-");
					splitStr = splitStr.Replace("＊", "*").Replace("／", "/");
					if (splitStr.Trim().Length <= 0)
						value=0;
					else
						value = CustomFormula.CalcluteNormalExpress.Calclute(splitStr.ToString());
					value = Math.Round(value, 4);
					// The result is rounded to 4 decimals, and a zero result is never written. A
					// col of -1 means the target column is chosen by colname.
					if (Math.Abs(value) < 0.0000001)return;
					if(col==-1) grid[grid.Row, colname, true] = value;
					else grid[grid.Row, col, true] = value;
					
				}
				catch (System.Exception)
				{
				}
			}
		}
		//计算单价的计算模式
		private void computePriceOrOreignPricememo(BaseGrid grid, string calbase, int col, string memoStr)
		{
			//计算价格或者原价
			int indexBegin = calbase.IndexOf('{', 0);
			int indexEnd = calbase.IndexOf('}', 0);
			if (indexBegin < indexEnd & indexBegin > 0)
			{
				// Replaces the text between the braces with memoStr and writes the whole memo back
				// into col. For example "[zy]{1+2}" with "5.5" becomes "[zy]{5.5}". Nothing is
				// written when the braces are missing or out of order.
				calbase=calbase.Remove(indexBegin+1,indexEnd-indexBegin-1);
				calbase=calbase.Insert(indexBegin+1,memoStr);
				grid[grid.Row, col, true] = calbase;
			}
		}


		//清除费率算法
		public  void ClearFormulaItem(int row)
		{
			// Column indexes here are relative, so TheGrid.ColFixed is added on each write. The
			// rates become 0, the fee type -1 with an empty name, and the drive fee 0.
			for (int i = PrjMaterialDetailCols.ColUnit+1; i < PrjMaterialDetailCols.ColDriveSortID; i++)
				TheGrid[row, TheGrid.ColFixed + i] = 0;
			TheGrid[row, TheGrid.ColFixed + PrjMaterialDetailCols.ColDriveSortID] = -1;
			TheGrid[row, TheGrid.ColFixed + PrjMaterialDetailCols.ColDriveSortFeeName] = "";
			TheGrid[row, TheGrid.ColFixed + PrjMaterialDetailCols.ColDriveFee, true] = 0;
		}
		//运杂费类型选择
		public override void OnCellButtonClick(BaseGrid grid, RowColEventArgs e)
		{
			base.OnCellButtonClick (grid, e);
			if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
				return;
			if (e.Col < 0 || e.Col >= grid.Cols.Count)
				return;
			// The column aliases 代号, 运杂费名称 and 价格 must match the names that DoWhenClosed reads
			// from the dropdown. If the table is empty, no dropdown is shown.
			DataTable treeSource = TheModule.ExecuteDataset(CommandType.Text, @"select  [driveSortID]as 代号,[driveSortName] as 运杂费名称,[Price]as 价格 from  [DBO].[priceMaterialDriveSort] order  BY driveSortID").Tables[0];
			if (treeSource.Rows.Count<=0)
				return;
			int valueMember = grid.ColFixed+PrjMaterialDetailCols.ColDriveSortID;
			int displayMember = grid.ColFixed+PrjMaterialDetailCols.ColDriveSortFeeName;
			int parentMember = 0;

			// The dropdown is not modal. The grid is passed through ReservePar, and DoWhenClosed
			// writes back the selection when the dropdown closes.
			ZalbeRex.FlexMultiColumnDropDown.MultiColumnDropDown win = new ZalbeRex.FlexMultiColumnDropDown.MultiColumnDropDown(grid,treeSource, e.Row, displayMember, valueMember, parentMember,10);
			win.ReservePar = grid;
			win.TheWhenClosed  = new ZalbeRex.FlexMultiColumnDropDown.WhenClosed(DoWhenClosed);  
			win.Show(); 
		}	
		
		public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
		{
			base.OnBeforeDelete (grid, row, ref canDelete);
			bool allowDelete = false;
			int col = grid.ColFixed + PrjMaterialDetailCols.ColAllowDelete;
			try
			{
				// A false AllowDelete flag shows a warning and blocks the delete. If the value
				// cannot be cast to bool, canDelete keeps whatever the base class set.
				allowDelete = (bool)(grid[row,col]);
				if (!allowDelete)
					VbLibrary.Resource.ShowWarning("WAR_CANNOT_DELETE");
				canDelete = allowDelete;
			}
			catch (System.Exception ex)
			{
				ZalbeRex.Function.ExceptionFinction.HandleOtherExption(ex, null);
			}

		}
		private void DoWhenClosed ( object par, ZalbeRex.FlexMultiColumnDropDown.MultiColumnDropDown win)
		{
			BaseGrid grid = (BaseGrid)par;
			// Returns without writing when the dropdown has no grid. Otherwise the fee price, id
			// and name are written into the current row of the grid that was passed in.
			if(win.grid == null) return;

			grid[grid.Row, grid.ColFixed + PrjMaterialDetailCols.ColDriveFee,true] = win.grid["价格"];
			grid[grid.Row, grid.ColFixed + PrjMaterialDetailCols.ColDriveSortID,true] = win.grid["代号"];
			grid[grid.Row, grid.ColFixed + PrjMaterialDetailCols.ColDriveSortFeeName, true] = win.grid["运杂费名称"];
		}

		///<summary>
		///当运杂费的比率改变的时候，单价随之改变
		///</summary>
		public override void OnCellChanged(BaseGrid grid, int row, int col)
		{
			// Recomputes the row's rates and price whenever the drive fee column changes.
			if (col == grid.Cols.Fixed + PrjMaterialDetailCols.ColDriveFee)
				calcluteItemFormula(row);
		}

		#region 搜索部分代码

		/// <summary>
		/// A single builder is reused, and FilterRows clears it at the start of every call.
		/// </summary>
		private StringBuilder m_Filter = new StringBuilder();
		private void FilterRows(BaseGrid grid)
		{
			string isUsed="(Price>0) ";
			
			m_Filter.Length = 0;
			// UserData must hold five controls in this order: combo box, greater-than-zero check,
			// search text, fuzzy check and only-used check.
			Control[] cs = (Control[])TheGrid.UserData;
			ComboBox theCombox = (ComboBox)cs[0];
			CheckBox theBig0 = (CheckBox)cs[1];
			TextBox theQueryText = (TextBox)cs[2];
			CheckBox theFuzzy = (CheckBox)cs[3];
			CheckBox cbOnlyUsed = (CheckBox)cs[4];
			//对于每个树节点需要传回父节点的code
			string parentTreeCode = grid.ParentGrid[grid.ParentGrid.Row,grid.ParentGrid.ColFixed +PrjMaterialSortCols.ColTreeCode].ToString();
			// A parent tree code of length 4 adds no tree clause. For other codes the filter
			// covers every treeid whose treecode starts with the parent code, for example "treeid
			// in (5,6,7)".
			if (parentTreeCode.Trim().Length != 4 && 
				grid.ParentGrid.Row >= grid.ParentGrid.Rows.Fixed &&
				grid.ParentGrid.Row < grid.ParentGrid.Rows.Count)
			{
				string sql_1=" select treeid FROM [sdFoundation].. [GljMaterialSort] "+
							  " WHERE [treecode] IN (SELECT [treecode]FROM [sdFoundation].. [GljMaterialSort] "+
							  " WHERE LEFT([treecode], Len('{0}')) ='{0}') ";
				sql_1 = string.Format(sql_1,SqlEscape(parentTreeCode));

				DataTable dtType = TheModule.ExecuteDataset(CommandType.Text, sql_1).Tables[0];
				string strType="";
				for(int r = 0; r<dtType.Rows.Count; r++)
				{
					strType += dtType.Rows[r][0].ToString()+",";
				}
				strType = strType.Substring(0,strType.Length-1);
				m_Filter.Append("treeid in ("+strType+")");
			}
			//find the object name or object sql code
			if (theQueryText.Text.Trim().Length >0)
			{
				string sResult=theQueryText.Text.Trim();
				// The % and ' characters are removed from the search text. With the fuzzy option
				// "abc" becomes "%abc%", and spell, code or name may match.
				sResult=sResult.Replace("%","");
				sResult=sResult.Replace("'","");
				if (theFuzzy.Checked)
					sResult="%"+sResult+"%";
				if (parentTreeCode.Trim().Length != 4)
				{
					m_Filter.Append(" AND ( Spell LIKE '" + sResult +
						"' OR GljCode LIKE '" + sResult + 
						"' OR Name LIKE '" + sResult+ "' )");
				}
				else
				{
					m_Filter.Append(" ( Spell LIKE '" + sResult +
						"' OR GljCode LIKE '" + sResult + 
						"' OR Name LIKE '" + sResult+ "' )");
				}
			}
			////set checkbox only used
			if (theBig0.Checked)
				if (!m_Filter.ToString().Trim().Equals(""))
					m_Filter.Append(" and  isused=1");
				else
					m_Filter.Append(" isused=1");
			// The only-used check puts "(Price>0)" in front of any other clauses. For example
			// "(Price>0) AND (isused=1)".
			if (cbOnlyUsed.Checked)
			{
				string str=isUsed;
				if (!m_Filter.ToString().Trim().Equals(""))
					str+="AND ("+m_Filter.ToString()+")";
				_set.Tables[0].DefaultView.RowFilter =str;
			}
				
			else			
				_set.Tables[0].DefaultView.RowFilter = m_Filter.ToString();


		}
		/// <summary>
		/// Each of these UI handlers re-runs FilterRows on TheGrid, so every control change
		/// rebuilds the whole filter.
		/// </summary>
		public void CheckBoxBig0_CheckedChanged(object sender, System.EventArgs e)
		{
			FilterRows(TheGrid);
		}

		public void ComboBoxType_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			FilterRows(TheGrid);
		}

		public void CheckBoxSoSo_CheckedChanged(object sender, System.EventArgs e)
		{
			FilterRows(TheGrid);
		}

		public void txtResult_TextChanged(object sender, System.EventArgs e)
		{
			FilterRows(TheGrid);
		}

		public void CheckBoxOnlyUsed_CheckedChanged(object sender, System.EventArgs e)
		{
			FilterRows(TheGrid);
		}

		#endregion

		#region 复制粘贴操作

		public override void CopyTo(ref object copyToData)
		{
			base.CopyTo (ref copyToData);
			DataSet ds_1 = new DataSet();
			// The copy keeps the table's schema and only the rows from the top to the bottom of
			// the selection. If no rows are imported, copyToData keeps what the base class set.
			DataTable dt_1 = TheDataTable.Clone();
			ArrayList ar_1 = new ArrayList();

			for(int c = TheGrid.Selection.TopRow ; c <= TheGrid.Selection.BottomRow ; c++)
			{
				DataRowView dv_1 = (DataRowView)TheGrid.Rows[c].DataSource;
				//需要将当前的DataRow拷贝，否则当原表的RowState变成Unchanged或Deleted后，会产生错误
				dt_1.ImportRow(dv_1.Row);
			}
			
			if (dt_1.Rows.Count < 1)
				return;

			ds_1.Tables.Add(dt_1);
			copyToData = ds_1;
		}

		public override void PasteFrom(DataSet dt)
		{
			base.PasteFrom (dt);
			if (dt.Tables.Count <1 )
				return;		
			if (dt.Tables[0].Rows.Count <= 0 )
				return;
			
			foreach (DataRow dr in dt.Tables[0].Rows)
			{
				string gljcode_1 = dr[PrjMaterialDetailCols.ColGLjCode].ToString().Trim();
				string gljcodeNew = "";
				// A code containing "." loses its last two characters, and the highest two-digit
				// suffix among codes with that stem is raised by one. For example, with "C001.03"
				// present, "C001" pastes as "C001.04".
				if (gljcode_1.IndexOf(".",0) > 0 )
				{
					string sqlMax = "select max(right(replace(gljcode,' ',''),2)) from dbo.PriceMaterial where gljcode like '" + SqlEscape(gljcode_1.Remove(gljcode_1.Length - 2,2)) + "%'";
					object objMax = TheModule.ExecuteScalar( CommandType.Text , sqlMax);
					int maxNum = CommonCSharp.Function.ToInt(objMax,-1,false);
					maxNum++;
					gljcodeNew = gljcode_1.Remove(gljcode_1.Length - 2,2) + maxNum.ToString("0#");	
				}
				else
				{
					string sqlMax = "select max(right(replace(gljcode,' ',''),2)) from dbo.PriceMaterial where gljcode like '" + SqlEscape(gljcode_1) + ".%'";
					object objMax = TheModule.ExecuteScalar( CommandType.Text , sqlMax);
					// If ToInt returns -1, the increment gives a suffix of "00".
					int maxNum = CommonCSharp.Function.ToInt(objMax,-1,false);
					maxNum++;
					gljcodeNew = gljcode_1 + "." + maxNum.ToString("0#");
				}

				dr[PrjMaterialDetailCols.ColGLjCode] = gljcodeNew;
				dr[PrjMaterialDetailCols.ColAllowDelete] = true;
				// The row is first passed as Added, then AcceptChanges resets its state before it
				// is passed again as Modified.
				UpdateData(true, dr, DataRowState.Added);
				dr.AcceptChanges();
				UpdateData(true, dr, DataRowState.Modified);

				//复制、粘贴明细
				string sql_y="insert into dbo.PriceMaterialComp select '{0}',detailgljcode,numpercent from dbo.PriceMaterialComp where gljcode='{1}'";
				sql_y=string.Format(sql_y,SqlEscape(gljcodeNew),SqlEscape(gljcode_1));
				TheModule.ExecuteNonQuery(CommandType.Text, sql_y);
			}
				
		}
		#endregion
		
		#region 导入导出操作
		//导入文件
		public override bool ImportFile(int RationSort, int VerInfo,
							DataSet dt, int ImportOption)
		{
			//系统参数中初始化计算式
			string COMMAND_INSERT = @"INSERT INTO [PriceMaterialCalFormula]([ItemName], [Unit], [Smallorder]) VALUES('{0}','{1}','{2}')";
			string COMMAND_UPDATE = @"UPDATE [PriceMaterialCalFormula] SET [Unit]='{1}', [Smallorder]='{2}' WHERE [ItemName]='{0}'";
			string _insert = "";
			string _update = "";
			//将PriceMaterialCalFormula表记录先删去
			string SQLStr = @"delete FROM PriceMaterialCalFormula";
			TheModule.ExecuteNonQuery(CommandType.Text, SQLStr);
			SqlCommand insertCommand = new SqlCommand();
			insertCommand.CommandType = CommandType.Text;
			insertCommand.Connection = this.TheModule.Connection;
			SqlCommand updateCommand = new SqlCommand();
			updateCommand.CommandType = CommandType.Text;
			updateCommand.Connection = this.TheModule.Connection;
			object obj = null;
			foreach (DataRow dr in dt.Tables[0].Rows)
			{
				_insert = string.Format(COMMAND_INSERT, 
								SqlEscape(dr["ItemName"]), 
								SqlEscape(dr["Unit"]), 
								SqlEscape(dr["Smallorder"]));
				_update = string.Format(COMMAND_UPDATE, 
								SqlEscape(dr["ItemName"]), 
								SqlEscape(dr["Unit"]), 
								SqlEscape(dr["Smallorder"]));
				updateCommand.CommandText = _update;
				insertCommand.CommandText = _insert;
				// ImportRecord receives the insert and update for each row, and ImportOption is
				// passed by reference so that its value can carry over to later rows.
				Function.ImportExportFunction.ImportRecord(insertCommand, updateCommand, null, 
					ref ImportOption, ref obj);
			}
			// Clearing FormulaCaption makes the next caption read pick up the newly imported item
			// names before the grid reloads.
			PrjMaterialDetailCols.NeedRefresh = true;
			FormulaCaption = null;
            TheGrid.UpdateData(true, null,null);
				TheGrid.ColNumChanged( PrjMaterialDetailCols.ColUnit );
			
			// The statement has no WHERE clause, so every ItemSetup row receives the imported
			// formula from the first row of table 1.
			SQLStr = @"update ItemSetup "+
							  "set MaterialCalFormula='{0}'" ;
			SQLStr = string.Format(SQLStr, SqlEscape(dt.Tables[1].Rows[0]["MaterialCalFormula"]));
			TheModule.ExecuteNonQuery(CommandType.Text, SQLStr);

			//导入材料
			DialogResult dlgResult = MessageBox.Show("是否只导入单价大于0的材料？","询问",MessageBoxButtons.YesNo,MessageBoxIcon.Question);
			
			Cursor.Current = Cursors.WaitCursor;			
			
			Dialog.Special.ProgressBar pb = new ZalbeRex.Dialog.Special.ProgressBar();
			pb.SetTotal(dt.Tables[2].Rows.Count);
			pb.Show();
			Application.DoEvents();
              foreach (DataRow dr1 in dt.Tables[2].Rows)
			{
                pb.IncreasePos(1);
				double price=double.Parse(dr1[PrjMaterialDetailCols.ColPrice].ToString());
				// When the user answered Yes, materials whose price is zero or near zero are
				// skipped.
				if(dlgResult==System.Windows.Forms.DialogResult.Yes && Math.Abs(price)<0.000001)
					continue;
				// The insert command and the first update are built before GljCode is replaced by
				// the next CV code, and the second update is built after it.
				insertCommand=Get_InsertCommand(dr1);
				updateCommand=Get_UpdateCommand(dr1);
				dr1[PrjMaterialDetailCols.ColGLjCode]=getAutoGljCode();
				SqlCommand updateCommand1 = Get_UpdateCommand(dr1);
				Function.ImportExportFunction.ImportRecord(insertCommand, updateCommand, updateCommand1, 
					ref ImportOption, ref obj);
			}
			pb.Close();
              Cursor.Current = Cursors.Default;			
			return true;
		}
		//导出文件
		public override DataSet ExportFile(string exportDb)
		{
            if (exportDb == null || exportDb.Trim() == "")
                exportDb = TheModule.Connection.Database;
			try
			{
				// Returns three result sets in the order ImportFile reads them: formula items, the
				// ItemSetup formula, and the materials from GS_Material_Select with '0002'. When
				// exportDb is blank, the current connection's database is used.
				string commandStr = @"SELECT [ItemID], [ItemName], [Unit], [Smallorder] FROM {0}.[dbo].[PriceMaterialCalFormula];"+
									"SELECT MaterialCalFormula FROM {0}.[dbo].ItemSetup;" +
									"exec {0}.[DBO].[GS_Material_Select] '0002'";
				 
				commandStr=string.Format(commandStr,exportDb);
				System.Data.DataSet set = TheModule.ExecuteDataset(CommandType.Text,commandStr);
				return set;
			}
			finally
			{
			}
		}
		#endregion
		#region 主材库

		public bool ishavedetail()
		{
			// Returns true when the composition grid of m_prjMaterialComp has more than one row.
			// OnBeforeEdit uses this to lock most columns.
			int detail=TheModule.m_prjMaterialComp.TheGrid.Rows.Count;
			if(detail>1)
				return true;
			return false;		
		}
		

		public override void OnAfterGotoDetailClicked()
		{
			base.OnAfterGotoDetailClicked ();
			// The code and name of the current row are used to open a non-modal dialog with that
			// code's list and its selected price.
			object gljCode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMaterialDetailCols.ColGLjCode];
			string name = (TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMaterialDetailCols.ColName]).ToString();
			ZalbeRex.Dialog.dlgGljMate win = new ZalbeRex.Dialog.dlgGljMate(TheModule.m_PrjStepFundation.GetListInGlj(gljCode),
				TheModule.m_prjPriceFoundation.GetSelPrice(gljCode), TheModule, name);
			win.Show();
		}
		#endregion
		
		#region 电缆费

		public bool isDFS()
		{
			try
			{
                // Checks whether the current row's trimmed code starts with C110030, C110020 or
                // C110010. Any exception, such as an invalid current row, gives false.
                string code = (TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMaterialDetailCols.ColGLjCode]).ToString();
				if(code.Trim().StartsWith("C110030")||code.Trim().StartsWith("C110020")||code.Trim().StartsWith("C110010"))
				   return true;
				return false;
			}
			catch(Exception)
			{
				return false;
			}
		}


		public override void UpdateCommandsStatus()
		{
			base.UpdateCommandsStatus ();
			// For those codes, delete and copy are turned off, and so are insert fee, paste,
			// import, export, import other and add. Otherwise delete and copy follow whether the
			// selection is valid, and go-to-detail always does.
			bool isdfs=isDFS();
			bool enabled = TheGrid.IsSelectionValid();
			TheGrid.UIElement.COMM_DELETE.Enabled = isdfs?false:enabled;
			TheGrid.UIElement.COMM_INSTFEE.Enabled=!isdfs;
			TheGrid.UIElement.COMM_COPY.Enabled=isdfs?false:enabled;
			TheGrid.UIElement.COMM_PASTE.Enabled=!isdfs;
			TheGrid.UIElement.COMM_IMPORT.Enabled=!isdfs;
			TheGrid.UIElement.COMM_EXPORT.Enabled=!isdfs;
			TheGrid.UIElement.COMM_IMPORTOTHER.Enabled=!isdfs;
			TheGrid.UIElement.COMM_ADD.Enabled=!isdfs;
			TheGrid.UIElement.COMM_GOTODETAIL.Enabled=enabled;
		}
		#endregion
	}
}
