/*
 * Builds arrays of SqlParameter from DataRow values, each array sized and named for one database
 * command on project properties, fee groups, fee details or manual entries. Every method is static
 * and shares no state, so they can be called in any order. Each copies values out of the row when
 * it is called, so edits made to the row afterwards are not seen by an array already built. Two
 * insert builders put an Output parameter first that execution fills in, which the caller reads
 * back afterwards.
 */
namespace ZalbeRex.Static
{
	using ZalbeRex.FetchFee;
	using ZalbeRex.PrjManage;
	using ZalbeRex.PrjManualCal;
	using System;
	using System.Data;
	using System.Data.SqlClient;

	public partial class ParameterDefine
	{
		public static SqlParameter[] get_UPDATE_PROPERTY(DataRow _row)
		{
			// Every parameter has an empty source column, so the value passed in the constructor
			// is what gets sent and DataRowVersion.Proposed has no effect on it. A DBNull in the
			// row is sent as SQL NULL. For VarChar parameters the size caps what is sent: a
			// 120-character ItemName goes out as its first 100 characters.
			return new SqlParameter[]
				       {
					       new SqlParameter("@ItemName", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColItemName]),
					       new SqlParameter("@EditerName", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColEditerName]),
					       new SqlParameter("@CheckerName", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColCheckerName]),
					       new SqlParameter("@EditerCode", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColEditerCode]),
					       new SqlParameter("@CheckerCode", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColCheckerCode]),
					       new SqlParameter("@EditUnit", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColEditUnit]),
					       new SqlParameter("@EditTime", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColEditTime]),
					       new SqlParameter("@BuildUnit", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColBuildUnit]),
					       new SqlParameter("@CheckUnit", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColCheckUnit]),
					       new SqlParameter("@ConstructUnit", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColConstructUnit]),
					       new SqlParameter("@WatchUnit", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColWatchUnit]),
					       new SqlParameter("@ItemPlace", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColItemPlace]),
					       new SqlParameter("@TotalFee", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColTotalFee]),
					       new SqlParameter("@ManualNum", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColManualNUm]),
					       new SqlParameter("@MaterialNum", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColMaterialNum]),
					       new SqlParameter("@MachineNum", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColMachineNum]),
					       new SqlParameter("@LimitMaterialPrice", SqlDbType.Bit, 1, ParameterDirection.Input, true, 1, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColLimitMaterialPrice]),
					       new SqlParameter("@MaterialCalFormula", SqlDbType.VarChar, 250, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColMaterialCalFormula]),
					       new SqlParameter("@Memo", SqlDbType.VarChar, 2000, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColMemo]),
					       new SqlParameter("@GysNum", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColGysNum]),
					       new SqlParameter("@ISGys", SqlDbType.Bit, 1, ParameterDirection.Input, true, 1, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColckbISGys]),
					       new SqlParameter("@CalcluteUnit", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColCalcluteUnit]),
					       new SqlParameter("@isShowGysNum", SqlDbType.Bit, 1, ParameterDirection.Input, true, 1, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColisShowGysNum]),
					       new SqlParameter("@GysNumMaterial", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColGysNumMaterial]),
					       new SqlParameter("@GysNumMachine", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColGysNumMachine]),
					       new SqlParameter("@ItemEngineerType", SqlDbType.Int, 4, ParameterDirection.Input, true, 1, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColItemType]),
					       new SqlParameter("@ItemJLFee", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColJLfee]),
					       new SqlParameter("@ItemDesignFee", SqlDbType.Decimal, 9, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.ColDesignfee]),
					       new SqlParameter("@is2014", SqlDbType.Bit, 1, ParameterDirection.Input, true, 1, 0, "", DataRowVersion.Proposed, _row[PrjPropertyCols.Colis2014])
				       };
		}

		/// <summary>
		/// Builds the single key parameter for selecting the fee details of one fee group. The
		/// argument is a bare key value rather than a row.
		/// </summary>
		public static SqlParameter[] get_SELECT_FeeDetail(object row)
		{
			// Holds the key, or -1 when the argument cannot be read as an int.
			int value;
			try
			{
				// Unboxing needs a boxed Int32 exactly. A boxed 5 gives 5, but 5L, "5", a decimal
				// or DBNull throw InvalidCastException, and null throws NullReferenceException.
				value = (int)row;
			}
			catch (Exception)
			{
				// Both failures land here, so the query runs with @FeeSortID = -1 instead of
				// raising an error. Any caller testing for "no key" must look for -1.
				value = -1;
			}
			// The array always has exactly one element, whether or not the cast succeeded.
			return new SqlParameter[]
				{new SqlParameter("@FeeSortID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, value)};
		}

		public static SqlParameter[] get_Insert_FeeDetail(object row)
		{
			// A non-DataRow argument throws InvalidCastException here. A null argument passes the
			// cast and fails at the first indexer below.
			DataRow dataRow = (DataRow)row;
			// @TreeID is an Output parameter with a null value, and the command sets it. The
			// caller has to keep this array to read @TreeID after execution, for example to write
			// the new id back into the row before the row is updated or deleted.
			return new SqlParameter[]
				       {
					       new SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Output, true, 0, 0, "", DataRowVersion.Proposed, null),
					       new SqlParameter("@FeeSortID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeedetailCols.ColFeeSortID]),
					       new SqlParameter("@TreeCode", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeedetailCols.ColTreeCode]),
					       new SqlParameter("@UserCode", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeedetailCols.ColUserCode]),
					       new SqlParameter("@Name", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeedetailCols.ColName]),
					       new SqlParameter("@CalBase", SqlDbType.VarChar, 200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeedetailCols.ColCalBase]),
					       new SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeedetailCols.ColUnit]),
					       new SqlParameter("@Fee", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeedetailCols.ColFee]),
					       new SqlParameter("@IsShow", SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeedetailCols.ColIsShow])
				       };
		}

		public static SqlParameter[] get_Update_FeeDetail(object row)
		{
			DataRow dataRow = (DataRow)row;
			// @TreeID is an Input here and is read from the row, so the row must already hold the
			// id the database assigned. A DBNull id makes the command match by NULL.
			return new SqlParameter[]
				       {
					       new SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeedetailCols.ColTreeID]),
					       new SqlParameter("@TreeCode", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeedetailCols.ColTreeCode]),
					       new SqlParameter("@UserCode", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeedetailCols.ColUserCode]),
					       new SqlParameter("@Name", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeedetailCols.ColName]),
					       new SqlParameter("@CalBase", SqlDbType.VarChar, 200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeedetailCols.ColCalBase]),
					       new SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeedetailCols.ColUnit]),
					       new SqlParameter("@Fee", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeedetailCols.ColFee]),
					       new SqlParameter("@IsShow", SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeedetailCols.ColIsShow])
				       };
		}

		/// <summary>
		/// Builds the one-parameter delete key for a fee-detail row. It uses the same TreeID column
		/// as the update.
		/// </summary>
		public static SqlParameter[] get_Delete_FeeDetail(object row)
		{
			DataRow dataRow = (DataRow)row;
			return new SqlParameter[]
				{new SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeedetailCols.ColTreeID])};
		}

		/// <summary>
		/// Builds the insert parameters for a fee group: its name, its formula and three decimal
		/// amounts.
		/// </summary>
		public static SqlParameter[] get_Insert_FeeMain(object row)
		{
			DataRow dataRow = (DataRow)row;
			// @FeeSortID is an Output with a null value, filled by the command.
			// get_Update_FeeMain, get_Delete_FeeMain and get_SELECT_FeeDetail all take that id
			// later, so it must be copied back from this array into the row or handed to the
			// caller.
			return new SqlParameter[]
				       {
					       new SqlParameter("@FeeSortID", SqlDbType.Int, 4, ParameterDirection.Output, true, 0, 0, "", DataRowVersion.Proposed, null),
					       new SqlParameter("@FeeSort", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeeCols.ColFeeSort]),
					       new SqlParameter("@CalFormula", SqlDbType.VarChar, 200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeeCols.ColCalFormula]),
					       new SqlParameter("@ManualNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeeCols.ColManualNum]),
					       new SqlParameter("@MaterialNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeeCols.ColMaterialNum]),
					       new SqlParameter("@MachineNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeeCols.ColMachineNum])
				       };
		}

		/// <summary>
		/// Builds the update parameters with the same five value fields as the insert. The key is
		/// now an Input read from the row's ColFeeSortID.
		/// </summary>
		public static SqlParameter[] get_Update_FeeMain(object row)
		{
			DataRow dataRow = (DataRow)row;
			// The ordering matches get_Insert_FeeMain except for the direction of @FeeSortID. A
			// field added to one of the two will be missing from the other unless it is added in
			// both places.
			return new SqlParameter[]
				       {
					       new SqlParameter("@FeeSortID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeeCols.ColFeeSortID]),
					       new SqlParameter("@FeeSort", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeeCols.ColFeeSort]),
					       new SqlParameter("@CalFormula", SqlDbType.VarChar, 200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeeCols.ColCalFormula]),
					       new SqlParameter("@ManualNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeeCols.ColManualNum]),
					       new SqlParameter("@MaterialNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeeCols.ColMaterialNum]),
					       new SqlParameter("@MachineNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeeCols.ColMachineNum])
				       };
		}

		/// <summary>
		/// Builds the delete key for a fee group from ColFeeSortID. Only the group's id is sent
		/// here; no parameter for its fee details is built.
		/// </summary>
		public static SqlParameter[] get_Delete_FeeMain(object row)
		{
			DataRow dataRow = (DataRow)row;
			return new SqlParameter[]
				{new SqlParameter("@FeeSortID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjFetchFeeCols.ColFeeSortID])};
		}

		public static SqlParameter[] get_UPDATE_MANUAL(object row)
		{
			DataRow dataRow = (DataRow)row;
			// @AllowDelete is declared with size 0 here and size 1 in the insert. Bit is a
			// fixed-size type, so the value sent is the same either way.
			SqlParameter[] result = new SqlParameter[]
				                        {
					                        new SqlParameter("@AllowDelete", SqlDbType.Bit, 0, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.AllowDelete]),
					                        new SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.GljCode]),
					                        new SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.Name]),
					                        new SqlParameter("@Spell", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.Spell]),
					                        new SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.Unit]),
					                        new SqlParameter("@Price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.Price]),
					                        new SqlParameter("@AreaKind", SqlDbType.Int, 10, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.AreaKind]),
					                        new SqlParameter("@EngineeType", SqlDbType.Int, 10, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.EngineeType]),
					                        new SqlParameter("@Grade", SqlDbType.Int, 10, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.Grade]),
					                        new SqlParameter("@LimitPrice", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.LimitPrice]),
					                        new SqlParameter("@Memo", SqlDbType.VarChar, 200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.Memo]),
					                        new SqlParameter("@isbyhand", SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.isbyhand])
				                        };

			// The array is returned as built. Its parameters follow a different order from the
			// insert, with Unit and Price before AreaKind, so any code that reads them by position
			// must use the order of this method.
			return result;
		}

		/// <summary>
		/// Builds the delete key for a manual entry from GljCode. GljCode is a VarChar(20), so a
		/// code longer than 20 characters is cut to its first 20 before matching.
		/// </summary>
		public static SqlParameter[] get_DELETE_MANUAL(object row)
		{
			DataRow dataRow = (DataRow)row;
			return new SqlParameter[]
				{new SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.GljCode])};
		}

		public static SqlParameter[] get_INSERT_MANUAL(object row)
		{
			DataRow dataRow = (DataRow)row;
			// No Output parameter is present. The entry's key is @GljCode, supplied by the row
			// itself, so the caller has no generated id to read back after executing.
			return new SqlParameter[]
				       {
					       new SqlParameter("@AllowDelete", SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.AllowDelete]),
					       new SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.GljCode]),
					       new SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.Name]),
					       new SqlParameter("@Spell", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.Spell]),
					       new SqlParameter("@AreaKind", SqlDbType.Int, 10, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.AreaKind]),
					       new SqlParameter("@EngineeType", SqlDbType.Int, 10, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.EngineeType]),
					       new SqlParameter("@Grade", SqlDbType.Int, 10, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.Grade]),
					       new SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.Unit]),
					       new SqlParameter("@Price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.Price]),
					       new SqlParameter("@LimitPrice", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.LimitPrice]),
					       new SqlParameter("@Memo", SqlDbType.VarChar, 200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dataRow[PrjManualCols.Memo])
				       };
		}
	}
}
