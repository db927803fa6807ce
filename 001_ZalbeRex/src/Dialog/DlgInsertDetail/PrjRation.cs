/*
 * Column indexes and a data-access class for ration rows, loaded with parameters from
 * ParameterDefine.get_SELECT_RationSort_Ration(row). OnRationDoubleClicked turns the grid's
 * current row into a table of rows to insert and records a multiplier for each in rowsAmount. It
 * reads m_DataSet.Tables[0], so data must already be loaded. It returns null for an out-of-range
 * row, a cancelled input dialog, or a NaN value.
 */
using System;
using System.Data;
using System.Data.SqlClient;

using CommonCSharp;
using ZalbeRex.Static;

namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// PrjRation 的摘要说明。
	/// </summary>
	public class PrjRationCols
	{	
		public static readonly int TreeID = 0;
		public static readonly int RationSort = 1;
		public static readonly int RationCode	= 2;
		public static readonly int Name	= 3;
		public static readonly int Spell = 4;
		public static readonly int Unit	= 5;
		public static readonly int NumberSort = 6;
		public static readonly int Number = 7;
	}
	public class PrjRation:PrjDataAccess
	{
		public PrjRation()
		{
			this.GridCaption = "TreeID|RationSort|定额编号|名称|Spell|单位|NumberSort|Number";
		}
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand tCmd = new SqlCommand();
			tCmd.Connection = this.m_Connection;
			tCmd.CommandType = CommandType.StoredProcedure;
			tCmd.CommandText = "[DBO].[GS_RationSort_Ration_Select]";
			SqlParameter[] pars = ParameterDefine.get_SELECT_RationSort_Ration(row);
			for(int i=0;i<pars.Length;i++)
				tCmd.Parameters.Add( pars[i] );
			return tCmd;
		}

		public System.Data.DataTable OnRationDoubleClicked(BaseGrid grid, ref System.Collections.Hashtable rowsAmount, bool NotGGXH)
		{
			// Fixed header rows and positions past the last row select nothing.
			if(grid.Row < grid.Rows.Fixed 
				|| grid.Row >= grid.Rows.Count)
				return null;

			string NumberSort = null;
			string dModel = null;
			// NumberSort and its Number are read only when the NumberSort cell is non-empty;
			// otherwise both stay null.
			if(grid[grid.Row, grid.ColFixed+PrjRationCols.NumberSort] != null 
				&& !"".Equals(grid[grid.Row, grid.ColFixed+PrjRationCols.NumberSort]))
			{
				NumberSort = grid[grid.Row, grid.ColFixed+PrjRationCols.NumberSort].ToString();
				dModel = grid[grid.Row, grid.ColFixed+PrjRationCols.Number].ToString();
			}
			string TreeID = grid[grid.Row, grid.ColFixed+PrjRationCols.TreeID].ToString();
			string GljCode = grid[grid.Row, grid.ColFixed+PrjRationCols.RationCode].ToString();

			DataTable Tbl = m_DataSet.Tables[0].Clone();
			// Single-row path: there is no NumberSort, NumberSort starts with "增", or NotGGXH is
			// set.
			if(NumberSort == null || NumberSort.Trim().Length <= 0 || NumberSort.StartsWith("增") || NotGGXH)
			{
				//根据定额编号,找到选中的定额
				DataRow drow_select = null;
				// The loop does not stop at a match, so the last row with the selected RationCode
				// is the one copied.
				foreach(DataRow row in this.m_DataSet.Tables[0].Rows)
				{
					if(GljCode.Equals(row["RationCode"].ToString()))
						drow_select = row;
				}

				DataRow dr = Tbl.NewRow();
				LocalFunction.CopySameRow2Row(drow_select, dr);
				Tbl.Rows.Add( dr );
				// Rows with no "增" prefix get an amount of 1.0, including the NotGGXH case with
				// any other NumberSort.
				if(NumberSort == null || !NumberSort.StartsWith("增"))
				{//不是增减系数
					rowsAmount[dr] = 1.0;
				}
				else
				{//增减系数
					DlgInputRationModel DlgInputModel = new DlgInputRationModel();
					DlgInputModel.labelCaption.Text += NumberSort;
					DlgInputModel.txtModel.Text = dModel;
					DlgInputModel.ShowDialog();
					if(System.Windows.Forms.DialogResult.OK != DlgInputModel.DialogResult)
						return null;
					// The amount is the entered Model against dModel through Function.Div; a NaN
					// result cancels the insert.
					double Rate = CommonCSharp.Function.Div(DlgInputModel.Model, dModel);
					if(Double.IsNaN(Rate))return null;
					rowsAmount[dr] = Rate;
				}
				return Tbl;
			}
			else
			{
				// Candidates share the selected TreeID, have a non-empty NumberSort and a numeric
				// Number. Among those, a row is kept when it has a "增" prefix, the selected
				// RationCode, or a Number differing from the selected one by at least 1e-6. If the
				// selected Number is not numeric, the last test passes for every row.
				DataTable dt = this.m_DataSet.Tables[0].Clone();
				foreach(DataRow row in this.m_DataSet.Tables[0].Rows)
				{
					if(!TreeID.Equals(row["TreeID"].ToString()))
						continue;
					if(row["NumberSort"] == null)
						continue;
					if(row["NumberSort"].ToString().Length <= 0)
						continue;
					double dModelRow = CommonCSharp.Function.ToDouble(row["Number"], Double.NaN);
					double dModelSelect = CommonCSharp.Function.ToDouble(dModel, Double.NaN);

					if(Double.IsNaN(dModelRow))continue;
					if(Double.IsNaN(dModelRow))continue;

					//是增减系数
					if(row["NumberSort"].ToString().StartsWith("增"))
					{dt.Rows.Add( row.ItemArray );continue;}
					//型号相同
					if(GljCode.Equals(row["RationCode"]))
					{dt.Rows.Add( row.ItemArray );continue;}

					if(!(Math.Abs(dModelRow - dModelSelect) < 1e-6))
					{dt.Rows.Add( row.ItemArray );continue;}
				}
				DlgInputRationModel DlgInputModel = new DlgInputRationModel();
				DlgInputModel.labelCaption.Text += NumberSort;
				DlgInputModel.txtModel.Text = dModel;
				DlgInputModel.ShowDialog();
				if(System.Windows.Forms.DialogResult.OK != DlgInputModel.DialogResult)
					return null;
				double dModelInput = DlgInputModel.Model;
				if(Double.IsNaN(dModelInput))
					return null;

				// The entered value, the candidate rows, the output table and rowsAmount are
				// handed over together, so Tbl and the amounts come back filled.
				LocalFunction.CalcluteInterpolateRows(dModelInput, dt.Rows, Tbl, ref rowsAmount);

				return Tbl;
			}
		}
	}
}
