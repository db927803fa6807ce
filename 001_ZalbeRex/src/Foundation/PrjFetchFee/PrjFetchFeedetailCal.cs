/*
 * Drives the fee-detail grid that sits under the fee-sort grid. Selecting a parent row stores its
 * FeeSortID in m_FeeSortId, reloads this grid for it, and shows the parent's formula in the
 * control held in TheGrid.UserData. The four command builders call stored procedures, and inserts
 * carry the stored FeeSortID. Rate cells are editable and drawn only when the unit is "%". After
 * showing, editing, button edits and deletes, ValidFetchFee checks all names and calculation-base
 * formulas together against the known constants and paints faulty bases red. After an edit the
 * rate column is also summed up the tree.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using System.Collections.Specialized;
using System.Windows.Forms;

using ZalbeRex.Function;
using ZalbeRex.Static;
using ZalbeRex.FetchFee;

using C1.Win.C1FlexGrid;
using CustomFormula;

namespace ZalbeRex.Foundation.PrjFetchFee
{
	/// <summary>
	/// 取费计算
	/// </summary>
	public class PrjFetchFeedetailCal:PrjDataAccess
	{
		
		/// <summary>
		/// FeeSortID of the selected parent row; it stays -1 until a parent row is selected and is
		/// passed to every insert.
		/// </summary>
		private object m_FeeSortId = -1;

		public PrjFetchFeedetailCal()
		{
			// Eight captions; the ID and tree-code indexes point at the first two of these
			// columns.
			GridCaption = "TreeId|TreeCode|编号|名称|单位|计算基数|费率(%)|是否打印";
            // use for sort
            m_ColIdex = new ZalbeRex.ColIdexs();
            m_ColIdex.ID = 0;
            m_ColIdex.TreeCode = 1; 
	
		}
		
		//comments:on live column, the data is freeze
		public override int DataColFrozen { get { return 3; } }

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand _Comm = new SqlCommand();
            _Comm.Connection = m_FConnection;
            _Comm.CommandType = CommandType.StoredProcedure;
            _Comm.CommandText = "PR_FetchFee_SelectAllWFeeSortIDLogic";
            SqlParameter[] parm = ParameterDefine.get_SELECT_FeeDetail_Foundation(row);
            for (int i = 0; i < parm.Length; i++)
                _Comm.Parameters.Add(parm[i]);
            return _Comm;
        }
        
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand _Comm = new SqlCommand();
            _Comm.Connection = m_FConnection;
            _Comm.CommandType = CommandType.StoredProcedure;
            _Comm.CommandText = "PR_FetchFee_Delete";
            SqlParameter[] parm = ParameterDefine.get_Delete_FeeDetail_Foundation(row);
            for (int i = 0; i < parm.Length; i++)
                _Comm.Parameters.Add(parm[i]);
            return _Comm;
        }


         public override SqlCommand Get_InsertCommand(object row)
         {
             SqlCommand _Comm = new SqlCommand();
             _Comm.Connection = m_FConnection;

             _Comm.CommandType = CommandType.StoredProcedure;
             _Comm.CommandText = "PR_FetchFee_Insert";
             // New detail rows get m_FeeSortId as a parameter, i.e. the fee sort last selected in
             // the parent grid.
             SqlParameter[] parm = ParameterDefine.get_Insert_FeeDetail_Foundation(row, m_FeeSortId);
             for (int i = 0; i < parm.Length; i++)
                 _Comm.Parameters.Add(parm[i]);
             return _Comm;
         }
         

         public override SqlCommand Get_UpdateCommand(object row)
         {
             SqlCommand _Comm = new SqlCommand();
             _Comm.Connection = m_FConnection;
             _Comm.CommandType = CommandType.StoredProcedure;
             _Comm.CommandText = "PR_FetchFee_Update";
             SqlParameter[] parm = ParameterDefine.get_Update_FeeDetail_Foundation(row);
             for (int i = 0; i < parm.Length; i++)
                 _Comm.Parameters.Add(parm[i]);
             return _Comm;
         }

		public override void OnParentGrid_SelChange(BaseGrid grid,BaseGrid theGrid)
		{
			if( grid ==null ) 
				return ;
			// Ignores header rows and positions past the end, such as when the parent grid is
			// empty.
			if( grid.Row < grid.Rows.Fixed || grid.Row>=grid.Rows.Count ) 
				return ;
			Row _R = grid.Rows[grid.Row];
			// Parent cells are offset by the parent grid's fixed columns to reach data column 0.
			m_FeeSortId = _R[grid.Cols.Fixed + FPrjFetchFeeMainCols.ColFeeSortID];
			try
			{
				// Reloads this grid for the new fee sort before the formula text is copied; an
				// exception from either step goes to the shared handler.
				TheGrid.UpdateData(true,m_FeeSortId);

				Control	TheControl = (Control)TheGrid.UserData;
				TheControl.Text = _R[grid.Cols.Fixed + PrjFetchFeeCols.ColCalFormula].ToString();
			}
			catch (Exception ee)
			{
				ExceptionFinction.HandleOtherExption(ee);
			}			
		}

		public override void OnBeforeInsertFromUI(DataRow dRow,Row gridRow,  int colFixed, Row parentGridRow, int parentColFixed, object UserData)
		{
			if( dRow == null )
				return; 
			if (gridRow != null)
			{//从UI中找数据，转换为DataRow，插入新行
				// Defaults fill only cells the user left null: rate 100, unit 元, name 未命名. The
				// print flag is forced to 1 before the grid row is copied into the data row.
				if ( gridRow[colFixed + PrjFetchFeedetailCols.ColFee] == null )
					gridRow[colFixed + PrjFetchFeedetailCols.ColFee]  = 100;
				if ( gridRow[colFixed + PrjFetchFeedetailCols.ColUnit] == null )
					gridRow[colFixed + PrjFetchFeedetailCols.ColUnit]  = "元";
				if ( gridRow[colFixed + PrjFetchFeedetailCols.ColName] == null )
					gridRow[colFixed + PrjFetchFeedetailCols.ColName]  = "未命名";
				gridRow [PrjFetchFeedetailCols.ColIsShow + colFixed] = 1;
				MapC1Row2DataRow(gridRow, dRow, colFixed);
			}
			if (gridRow != null)
				gridRow [PrjFetchFeedetailCols.ColIsShow + colFixed] = 1;
		}

		public override void OnAfterDeleteRows(BaseGrid grid, int row)
		{
			base.OnAfterDeleteRows (grid, row);
            // Removing an item can break formulas that named it, so the whole group is rechecked.
            ValidFetchFee(grid);
		}
		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{			
			if( grid ==null ) 
				return ;
			if( grid.Row < grid.Rows.Fixed || grid.Row>=grid.Rows.Count ) 
				return ;

			int Col = e.Col - grid.Cols.Fixed ;

			// Both cells are addressed with the fixed-column offset. The unit check uses object
			// Equals, so the unit cell must hold the string "%" for the rate edit to go ahead.
			if( Col == PrjFetchFeedetailCols.ColFee )
				e.Cancel = !grid[e.Row, grid.Cols.Fixed + PrjFetchFeedetailCols.ColUnit].Equals("%");//百分比才允许改
		}
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            // A combo list starting with a pipe lets the user type as well as pick. "..." gives
            // the base column an ellipsis button, handled by OnCellButtonClick.
            grid.Cols[grid.Cols.Fixed + PrjFetchFeedetailCols.ColUnit].ComboList = "|元|%";
            grid.Cols[grid.Cols.Fixed + PrjFetchFeedetailCols.ColCalBase].ComboList = "...";

            // Validates once on display, so existing bad formulas are marked from the start.
            ValidFetchFee(grid);
        }

		public override void OnDrawOwnerCell(BaseGrid grid, C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e)
		{
            try
            {
                base.OnDrawOwnerCell(grid, e);
                if (grid == null)
                    return;

                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;

                int Col = e.Col - grid.Cols.Fixed;

                // Only the drawn text is cleared for non-percent rows; the stored rate stays in
                // the cell.
                if (Col == PrjFetchFeedetailCols.ColFee)
                {
                    if (e.Row >= grid.Rows.Fixed)
                    {
                        if (!grid[e.Row, grid.Cols.Fixed + PrjFetchFeedetailCols.ColUnit].Equals("%"))
                            e.Text = "";
                    }
                }
            }
            catch (Exception ee)
            {
                // Drawing errors go to the handler instead of escaping the paint event.
                ExceptionFinction.HandleOtherExption(ee, this); 
            }
           
		}
      
        /// <summary>
        /// Rebuilds the full formula group on each call. Every data row contributes its name and
        /// base, with null cells becoming empty strings. The constants come from
        /// PR_GljConst_SelectAll filtered by the formula constant sort. All base cells are reset to
        /// the normal colour first, so marks from an earlier check are removed. Any exception ends
        /// the check silently.
        /// </summary>
        private void ValidFetchFee(BaseGrid grid)
        {
            try
            {
                //大对象，校验
                CustomFormula.FormulaGroup _FormulaGroup = new FormulaGroup();
                for (int r = grid.Rows.Fixed; r < grid.Rows.Count; r++)
                {
                    string n = "";
                    string f = "" ;

                    if (grid[r, grid.ColFixed + PrjFetchFeedetailCols.ColName] != null)
                        n = grid[r, grid.ColFixed + PrjFetchFeedetailCols.ColName].ToString();

                    if (grid[r, grid.ColFixed + PrjFetchFeedetailCols.ColCalBase] != null)
                        f = grid[r, grid.ColFixed + PrjFetchFeedetailCols.ColCalBase].ToString();

                    _FormulaGroup.TheFormulas.Add(new CustomFormula.Formula(n, f));
                }


                // Constant names are added to TheConsts alongside the row formulas before the
                // group is checked.
                DataSet dtConsts = TheModuleFoundation.ExecuteDataset(CommandType.StoredProcedure, "[dbo].[PR_GljConst_SelectAll]",
                    new SqlParameter("@Sort", SqlDbType.Int, 4, ParameterDirection.Input, false, 10, 0, "", DataRowVersion.Proposed, ConstnFormula.ConstFormula));

                int count = dtConsts.Tables[0].Rows.Count;
                if (count > 0)
                {
                    for (int i = 0; i <= count - 1; i++)
                        _FormulaGroup.TheConsts.Add(dtConsts.Tables[0].Rows[i][ConsntCols.ColName].ToString());
                }
                string theFormulaError = null;

                //清空颜色
                for (int i = grid.Rows.Fixed; i < grid.Rows.Count; i++)
                    grid.GetCellRange(i, grid.ColFixed + PrjFetchFeedetailCols.ColCalBase).StyleNew.BackColor = grid.Colors.CellBackNormal;

                //取费出错，提示
                FormulaGroupError err = FormulaGroupOp.CheckFormulaGroupIsValid(_FormulaGroup, ref theFormulaError);
                if (err != FormulaGroupError.FE_OK)
                {
                    string str = "由于{0}项有{1}的错误，导致取费公式有误！";
                    str = String.Format(str, theFormulaError, err);
                    BaseForm.ShowGridTip(grid, str, EnumStatusMode.Warring);

                    // The tip names the failing item and the error kind. Each base whose trimmed
                    // text contains that item's text turns red: error item "A" reddens "A*0.1" and
                    // also "AB+1".
                    for (int i = grid.Rows.Fixed; i < grid.Rows.Count; i++)
                    {
                        string calBase = Convert.ToString(grid[i, grid.ColFixed + PrjFetchFeedetailCols.ColCalBase]);
                        if (calBase.Trim().IndexOf(theFormulaError) >= 0)
                            grid.GetCellRange(i, grid.ColFixed + PrjFetchFeedetailCols.ColCalBase).StyleNew.BackColor = System.Drawing.Color.Red;
                        else
                            grid.GetCellRange(i, grid.ColFixed + PrjFetchFeedetailCols.ColCalBase).StyleNew.BackColor = grid.Colors.CellBackNormal;
                    }
                }
            }
            catch (System.Exception)
            {
            }
        }


        public override void OnCellButtonClick(BaseGrid grid, RowColEventArgs e)
        {
            base.OnCellButtonClick(grid, e);
            // The dialog offers the grid's current names and starts from the cell's present text;
            // only OK writes the new formula back to the clicked cell.
            ZalbeRex.Dialog.DlgFormula.DlgFormula _dlgFormula = new ZalbeRex.Dialog.DlgFormula.DlgFormula();
            string _previousContent = "";
            if (grid[e.Row, e.Col] != null)
                _previousContent = grid[e.Row, e.Col].ToString();

            if (_dlgFormula.ShowDialog(getNamelist(grid), _previousContent, true, false) == DialogResult.OK)
                grid[e.Row, e.Col, true] = _dlgFormula.m_Formula;

            // Validation runs whether the dialog was accepted or cancelled.
            ValidFetchFee(grid);
            

        }



        /// <summary>
        /// Returns the distinct non-empty names in row order, keeping the first occurrence, for the
        /// formula dialog's list.
        /// </summary>
        public StringCollection getNamelist(BaseGrid grid)
        {
            //use for combobox dataselectlist
            StringCollection scTypeList = new StringCollection();

            for (int i = grid.Rows.Fixed; i <= grid.Rows.Count - 1; i++)
            {
                String s = "";
                if (grid[i, grid.Cols.Fixed + PrjFetchFeedetailCols.ColName] != null)
                    s = grid[i, grid.Cols.Fixed + PrjFetchFeedetailCols.ColName].ToString();
                if (s.Length > 0 && !scTypeList.Contains(s))
                    scTypeList.Add(s);
            }
            return scTypeList;
        }


        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
		{
            // Validation runs before the tree sum, so a formula edit is flagged even if the
            // aggregation below throws.
            ValidFetchFee(grid);
			AggreteMultiColsFunction _af = new AggreteMultiColsFunction(AggreteFunction);
			try
			{
		
				//这里仅更新费率项
				Node _nodeLeaf = grid.Rows[e.Row].Node;

				// Climbs from the edited row to its tree root. Only the rate column, with
				// AggreteFunction as the combiner, is then passed to TreeFunction.AggreteNode.
				_nodeLeaf = _nodeLeaf.GetNode( NodeTypeEnum.Root );
				if( _nodeLeaf == null ) 
					return;
				ArrayList	al = new ArrayList();
                TreeFunction.AggreteNode(grid, _nodeLeaf, new int[] { TheGrid.ColFixed + PrjFetchFeedetailCols.ColFee }, 0, true, _af, ref al);
			}
			catch (Exception ee)
			{
				throw ee;
			}
		}


        /// <summary>
        /// Combines the given child nodes. It returns the sum of their values in cols[0], or null
        /// when any child's unit isn't "%" or its base differs from the first child's. Example:
        /// children 5 and 3, both "%" with base "X", give {8}; a 元 child among them gives null.
        /// </summary>
        private double[] AggreteFunction(ArrayList _rows, int[] cols, int colPercent)
		{//only one col 
			double sum = 0;

            //确保都是节点CalBase和节点一样
            object	obj = ((Node)_rows[0]).Row[TheGrid.ColFixed + PrjFetchFeedetailCols.ColCalBase];
			for( int i = 0 ; i < _rows.Count; i ++)
			{	
				Row	row = ((Node)_rows[i]).Row;
				
                object objP = row[TheGrid.ColFixed + PrjFetchFeedetailCols.ColUnit];
				if(!"%".Equals( objP ) ) 
					return null;
				object objF = row[TheGrid.ColFixed + PrjFetchFeedetailCols.ColCalBase];
				if( objF == null || !objF.Equals(obj))
					return null;
				
                object tempObj = row[cols [0]];
                sum = CommonCSharp.Function.Add(sum, tempObj);
			}
			double[] dbs = new double[1]{sum};
            return dbs;
			

		}

    }
}
