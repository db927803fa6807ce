using System;
using System.Data;
using System.Data.SqlClient;

using ZalbeRex.Static;
using ZalbeRex.Function;

using C1.Win.C1FlexGrid;

namespace ZalbeRex.Foundation.PrjManualCal
{
	/// <summary>
	/// Labour entries (GljManual) of the ration book selected in the library tool. The grid is the
	/// parent of the labour price detail tree (FPrjManualCal).
	/// </summary>
	public class FPrjManual : PrjDataAccess
	{
		public FPrjManual()
			: base()
		{
			// Nine captions in FPrjManualCols order; the Latin ones are hidden columns.
			GridCaption = "RationSort|代号|名称|Spell|地区系数|工程类别|级别|单位|备注";
		}

		/// <summary>
		/// Keeps the sort, code and name visible while scrolling.
		/// </summary>
		public override int DataColFrozen
		{
			get { return 3; }
		}

		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand selectCMD = new SqlCommand();
			selectCMD.Connection = m_FConnection;
			selectCMD.CommandType = CommandType.StoredProcedure;
			selectCMD.CommandText = "dbo.PR_GljManual_SelectAllWRationSortLogic";

			// The page passes the selected ration book itself as the select argument.
			SqlParameter[] parameters = ParameterDefine.get_SELECT_MANUAL_Foundation(row);
			for (int i = 0; i < parameters.Length; ++i)
				selectCMD.Parameters.Add(parameters[i]);
			return selectCMD;
		}

		public override SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand selectCMD = new SqlCommand();
			selectCMD.Connection = m_FConnection;
			selectCMD.CommandType = CommandType.StoredProcedure;
			selectCMD.CommandText = "dbo.PR_GljManual_Delete";

			SqlParameter[] parameters = ParameterDefine.get_DELETE_MANUAL_Foundation(row);
			for (int i = 0; i < parameters.Length; ++i)
				selectCMD.Parameters.Add(parameters[i]);
			return selectCMD;
		}

		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand selectCMD = new SqlCommand();
			selectCMD.Connection = m_FConnection;
			selectCMD.CommandType = CommandType.StoredProcedure;
			selectCMD.CommandText = "[dbo].[PR_GljManual_Update]";

			SqlParameter[] parameters = ParameterDefine.get_UPDATE_MANUAL_Foundation(row);
			for (int i = 0; i < parameters.Length; ++i)
				selectCMD.Parameters.Add(parameters[i]);
			return selectCMD;
		}

		public override SqlCommand Get_InsertCommand(object row)
		{
			SqlCommand selectCMD = new SqlCommand();
			selectCMD.Connection = m_FConnection;
			selectCMD.CommandType = CommandType.StoredProcedure;
			selectCMD.CommandText = "[dbo].[PR_GljManual_Insert]";

			SqlParameter[] parameters = ParameterDefine.get_INSERT_MANUAL_Foundation(row);
			for (int i = 0; i < parameters.Length; ++i)
				selectCMD.Parameters.Add(parameters[i]);
			return selectCMD;
		}

		public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed,
			Row parentGridRow, int parentColFixed, object UserData)
		{
			if (dRow != null)
			{
				// A new labour entry always belongs to the ration book being edited.
				dRow[FPrjManualCols.Rationsort] = TheModuleFoundation.WorldSelectRationsort;
				dRow[FPrjManualCols.GljCode] = _gridRow[colFixed + FPrjManualCols.GljCode];
				dRow[FPrjManualCols.Name] = _gridRow[colFixed + FPrjManualCols.Name];
				dRow[FPrjManualCols.Spell] = _gridRow[colFixed + FPrjManualCols.Spell];
				dRow[FPrjManualCols.AreaKind] = _gridRow[colFixed + FPrjManualCols.AreaKind];
				dRow[FPrjManualCols.EngineeType] = _gridRow[colFixed + FPrjManualCols.EngineeType];
				dRow[FPrjManualCols.Grade] = _gridRow[colFixed + FPrjManualCols.Grade];
				dRow[FPrjManualCols.Unit] = _gridRow[colFixed + FPrjManualCols.Unit];
				dRow[FPrjManualCols.Memo] = _gridRow[colFixed + FPrjManualCols.Memo];
			}
		}

		/// <summary>
		/// Asks for the code, name and unit of the new labour entry and fills the last fixed row
		/// as the template; area, type and grade start at 0 (blank). Returns null when the dialog
		/// does not allow the add.
		/// </summary>
		public override Row GetGridRowFromAddForm(BaseGrid grid, ref bool isAdd, ref bool isNeedGljcode)
		{
			isNeedGljcode = true;
			isAdd = true;
			Row gridRow = grid.Rows[grid.Rows.Fixed - 1];

			ZalbeRex.Foundation.Dialog.NewGljCode ctForm = new ZalbeRex.Foundation.Dialog.NewGljCode(TheModuleFoundation, 1);
			ctForm.ShowDialog();

			if (ctForm.isCanAdd)
			{
				int colFixed = grid.ColFixed;
				gridRow[colFixed + FPrjManualCols.Rationsort] = TheModuleFoundation.WorldSelectRationsort;
				gridRow[colFixed + FPrjManualCols.GljCode] = ctForm._gljcode;
				gridRow[colFixed + FPrjManualCols.Name] = ctForm._name;
				gridRow[colFixed + FPrjManualCols.Unit] = ctForm._unit;
				gridRow[colFixed + FPrjManualCols.AreaKind] = 0;
				gridRow[colFixed + FPrjManualCols.EngineeType] = 0;
				gridRow[colFixed + FPrjManualCols.Grade] = 0;
				gridRow[colFixed + FPrjManualCols.Memo] = "";
				return gridRow;
			}
			else
				return null;
		}

		/// <summary>
		/// The area and grade lists are those of the selected ration book, the type list is the
		/// fixed one; each shows names instead of the stored numbers.
		/// </summary>
		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			base.OnBeforeShowGrid(grid);
			grid.Cols[grid.ColFixed + FPrjManualCols.Unit].ComboList = "工日|工时|组班|组日|%|元|元/人年";

			int rationSort = TheModuleFoundation.WorldSelectRationsort;
			ManualAreaDicFoundation areaDic = new ManualAreaDicFoundation(TheModuleFoundation, rationSort);
			grid.Cols[grid.ColFixed + FPrjManualCols.AreaKind].DataMap = areaDic.dic;
			grid.Cols[grid.ColFixed + FPrjManualCols.AreaKind].TextAlign = TextAlignEnum.LeftCenter;

			ManualGradeDicFoundation gradeDic = new ManualGradeDicFoundation(TheModuleFoundation, rationSort);
			grid.Cols[grid.ColFixed + FPrjManualCols.Grade].DataMap = gradeDic.dic;
			grid.Cols[grid.ColFixed + FPrjManualCols.Grade].TextAlign = TextAlignEnum.LeftCenter;

			EngineeTypeFoundation typeDic = new EngineeTypeFoundation();
			grid.Cols[grid.ColFixed + FPrjManualCols.EngineeType].DataMap = typeDic.dic;
			grid.Cols[grid.ColFixed + FPrjManualCols.EngineeType].TextAlign = TextAlignEnum.LeftCenter;
		}

		/// <summary>
		/// The sort and the code are the key of the entry and the spell is worked out from the
		/// name, so these three cannot be typed in.
		/// </summary>
		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			if (e.Col == grid.ColFixed + FPrjManualCols.Rationsort
				|| e.Col == grid.ColFixed + FPrjManualCols.GljCode
				|| e.Col == grid.ColFixed + FPrjManualCols.Spell)
				e.Cancel = true;
		}

		public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
		{
			base.OnBeforeDelete(grid, row, ref canDelete);
			canDelete = true;
		}
	}
}
