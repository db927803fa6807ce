/*
 * Builds arrays of SqlParameter for an update of the stone-tree rows, for inserting, updating and
 * deleting SBDriveFee rows, and for inserting, updating, deleting and selecting Assort main and
 * detail rows. Every builder except the detail select casts its object argument to DataRow and
 * reads each value by a column-name constant from PrjStoneTreeCols, PrjSBDriveFeeCols,
 * PrjAssortMainCols or PrjAssortDetailCols, so the values are a snapshot taken at call time. Every
 * parameter is nullable, with an empty source column and the Current row version, so no
 * DataAdapter column mapping is involved and a DBNull cell is sent as NULL unless noted. The two
 * insert builders each add one output parameter that the caller reads back after running the
 * command. No state is shared between calls.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using ZalbeRex.PrjStone;
using ZalbeRex.SBDriveFee;
using ZalbeRex.PrjAssort;

namespace ZalbeRex.Static{
	public partial class ParameterDefine{

		#region SQLParameter
		#region 石材树
		/// <summary>
		/// The argument must be a non-null DataRow whose table has every PrjStoneTreeCols column
		/// read below; a missing column makes the indexer throw ArgumentException, and a row
		/// already in the Deleted state throws because the indexer reads the current version.
		/// </summary>
		public static SqlParameter[] get_UPDATE_StoneTree(object row)
		{
			// SqlClient binds these by name, so the order of the list does not matter, but each
			// name must match one the command declares; NVarChar sizes cap what is sent, so a
			// 60-character name is cut to the 50 characters given for @name.
			SqlParameter[] sqlpars={
									   new SqlParameter("@GljCode",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColGljCode]),
									   new SqlParameter("@Unit",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColUnit]),
									   new SqlParameter("@name",SqlDbType.NVarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColName]),
									   new SqlParameter("@price",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColPrice]),
									   new SqlParameter("@pricenum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColPricenum]),
									   new SqlParameter("@PriceQl",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColPriceQl]),
									   new SqlParameter("@memo",SqlDbType.NVarChar,500,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColMemo]),
									   new SqlParameter("@Amount",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColAmount]),
									   new SqlParameter("@QcNum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColQcNum]),
									   new SqlParameter("@Total",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColTotal]),
									   new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColTreeId]),
									   new SqlParameter("@PriceID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColPriceID]),
									   new SqlParameter("@PriceQlID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColPriceQlID]),
									   new SqlParameter("@TreeCode",SqlDbType.NVarChar,100,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColTreeCode]),
									   new SqlParameter("@UserCode",SqlDbType.NVarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColUserCode]),
									   new SqlParameter("@priceQLNum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColpriceQLNum]),
									   new SqlParameter("@PriceZSNum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColPriceZSNum]),
									   new SqlParameter("@pricecode",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColPriceCode]),
									   new SqlParameter("@priceqlcode",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColPriceQlcode]),
									   new SqlParameter("@totalpercent",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.Coltotalpercent]),
									   new SqlParameter("@LimitPrice",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColPriceLimit]),
									   new SqlParameter("@LimitTotal",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColLimitTotal]),
									   new SqlParameter("@LimitPriceQL",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjStoneTreeCols.ColPriceLimitQL]),
								   };
			// A new array is built on every call, which matters because one SqlParameter cannot
			// sit in two SqlParameterCollections at once; reusing an array across commands would
			// throw.
			return sqlpars;
		}
		#endregion

		#region 施工辅件_药要运费
		public static SqlParameter[] get_INSERT_SBDriveFee(object row){
			// The other fifteen parameters are inputs read from the row; @SBIsByhand is a Bit, so
			// its cell is expected to hold a boolean or DBNull.
			SqlParameter[] par={
								   new SqlParameter("@SBDriveID",SqlDbType.Int,4,ParameterDirection.Output,true,0,0,"",DataRowVersion.Current,null),
								   new  SqlParameter("@SBUserCode",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBUserCode]),
								   new SqlParameter("@SBName",SqlDbType.NVarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBName]),
								   new SqlParameter("@SBType",SqlDbType.NVarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBtype]),
								   new SqlParameter("@SBFrom",SqlDbType.NVarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBFrom]),

								   new SqlParameter("@SBFeeformula",SqlDbType.NVarChar,100,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBFeeformula]),
								   new SqlParameter("@SBfeeOther",SqlDbType.NVarChar,500,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBfeeOther]),
								   new SqlParameter("@SBTrainlength",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBTrainlength]),
								   new SqlParameter("@SBCarlength",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBCarlength]),
								   new SqlParameter("@SBCarAndTrain",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.coldSBCarAndTrain]),
								   new SqlParameter("@SBDriveBXFee",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBDriveBXFee]),
								   new SqlParameter("@SBBuyBGFee",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBBuyBGFee]),
								   new SqlParameter("@SBBigAddFee",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBBigAddFee]),
								   new SqlParameter("@SBnumforFee",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBnumforFee]),
								   
								   new SqlParameter("@SBIsByhand",SqlDbType.Bit,1,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.ColSBisByhand]),
								   new SqlParameter("@SBAllFee",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBAllFee]),
};
			// The caller keeps this array to read @SBDriveID after execution, since the output
			// value lives only on the parameter object.
			return par;
		}
		public static SqlParameter[] get_UPDATE_SBDriveFee(object row){
			// The two names and sizes must stay in step with the insert list if either is changed,
			// since both read the same PrjSBDriveFeeCols columns.
			SqlParameter[] par={
								   new SqlParameter("@SBDriveID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBDriveID]),
								   new  SqlParameter("@SBUserCode",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBUserCode]),
								   new SqlParameter("@SBName",SqlDbType.NVarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBName]),
								   new SqlParameter("@SBType",SqlDbType.NVarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBtype]),
								   new SqlParameter("@SBFrom",SqlDbType.NVarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBFrom]),

								   new SqlParameter("@SBFeeformula",SqlDbType.NVarChar,100,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBFeeformula]),
								   new SqlParameter("@SBfeeOther",SqlDbType.NVarChar,500,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBfeeOther]),
								   new SqlParameter("@SBTrainlength",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBTrainlength]),
								   new SqlParameter("@SBCarlength",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBCarlength]),
								   new SqlParameter("@SBCarAndTrain",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.coldSBCarAndTrain]),
								   new SqlParameter("@SBDriveBXFee",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBDriveBXFee]),
								   new SqlParameter("@SBBuyBGFee",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBBuyBGFee]),
								   new SqlParameter("@SBBigAddFee",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBBigAddFee]),
								   new SqlParameter("@SBnumforFee",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBnumforFee]),
								   
								   new SqlParameter("@SBIsByhand",SqlDbType.Bit,1,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.ColSBisByhand]),
								   new SqlParameter("@SBAllFee",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBAllFee]),
							   
							   };
			// Returned unchanged; no parameter here is Output, so nothing needs reading back.
			return par;
		}
		/// <summary>
		/// Only the id is sent, so the row can be otherwise incomplete, but it must still be
		/// readable.
		/// </summary>
		public static SqlParameter[] get_DELETE_SBDriveFee(object row){
			// Calling this after DataRow.Delete() would throw here, because reading the id uses
			// the current version, which a Deleted row no longer has.
			SqlParameter[] par={
								   new SqlParameter("@SBDriveID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,((DataRow)row)[PrjSBDriveFeeCols.colSBDriveID]),
							   };
			// A one-element array, built fresh like the others.
			return par;
		}
		#endregion
		#region 装配工艺
		public static SqlParameter[] get_INSERT_Assort(object row) {
			// The cast is done once and reused; an argument that is not a DataRow throws
			// InvalidCastException before any parameter is built.
			DataRow rud = (DataRow)row;
			// @GljCode is the only value converted to text first: DBNull.ToString() gives an empty
			// string, so a row with no code inserts '' rather than NULL, and a numeric cell such
			// as 105 is sent as "105".
			SqlParameter[] sqlpars = {
									   new SqlParameter("@treeid",SqlDbType.Int,4,ParameterDirection.Output,true,0,0,"",DataRowVersion.Current,null),
									   new SqlParameter("@treecode",SqlDbType.NVarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.treecode]),
									   new SqlParameter("@code",SqlDbType.NVarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.code]),									   
									   new SqlParameter("@GljCode",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.GljCode].ToString()+""),
                                       new SqlParameter("@Name",SqlDbType.NVarChar,100,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.Name]),
									   new SqlParameter("@Spell",SqlDbType.NVarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.Spell]),
									   new SqlParameter("@Unit",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.Unit]),
									   new SqlParameter("@numpercent",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.numpercent]),
									   new SqlParameter("@Price",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.Price]),
									   new SqlParameter("@LimitPrice",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.LimitPrice]),
									   new SqlParameter("@Memo",SqlDbType.NVarChar,200,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.Memo]),
									   new SqlParameter("@ToPrinter",SqlDbType.Bit,1,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.ToPrinter])
								   };
			// The caller must keep this array to read @treeid back.
			return sqlpars;
		}
		public static SqlParameter[] get_UPDATE_Assort(object row) {
			// Same cast rule as the insert: a non-DataRow argument throws InvalidCastException.
			DataRow rud = (DataRow)row;
			// Unlike the insert, @GljCode is passed raw here, so a DBNull code reaches the command
			// as NULL instead of empty text.
			SqlParameter[] sqlpars = {
									   new SqlParameter("@treecode",SqlDbType.NVarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.treecode]),
									   new SqlParameter("@code",SqlDbType.NVarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.code]),									   
									   new SqlParameter("@GljCode",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.GljCode]),
                                       new SqlParameter("@Name",SqlDbType.NVarChar,100,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.Name]),
									   new SqlParameter("@Spell",SqlDbType.NVarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.Spell]),
									   new SqlParameter("@Unit",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.Unit]),
									   new SqlParameter("@numpercent",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.numpercent]),
									   new SqlParameter("@Price",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.Price]),
									   new SqlParameter("@LimitPrice",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.LimitPrice]),
									   new SqlParameter("@Memo",SqlDbType.NVarChar,200,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.Memo]),
									   new SqlParameter("@ToPrinter",SqlDbType.Bit,1,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.ToPrinter])
								   };
			// Returned without any output parameter.
			return sqlpars;
		}
		/// <summary>
		/// Keys the delete on the GljCode cell alone.
		/// </summary>
		public static SqlParameter[] get_Delete_Assort(object row){
			// The row must not yet be in the Deleted state, or reading GljCode throws.
			DataRow rud=(DataRow)row;
			// A DBNull code is sent as NULL.
			SqlParameter[] pars={
									new SqlParameter("@GljCode",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortMainCols.GljCode])
								};
			// One-element array, built fresh on each call.
			return pars;
		}
		public static SqlParameter[] get_SELECT_AssortDetail(object row) {
			// A null reference is replaced by the literal text "unknown" so the parameter never
			// carries a null value; DBNull.Value is not null and passes through unchanged,
			// reaching the command as NULL.
			object rud=row==null?("unknown"):row;
			// The 20-character size still applies, so a longer string passed in is cut to its
			// first 20 characters.
			SqlParameter[] pars = {
									  new SqlParameter("@ParentGljCode",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud)
								  };
			// A new one-element array, as with the other builders.
			return pars;
		}
		/// <summary>
		/// Keys the delete on the pair of GljCode and DetailCode, both read from
		/// PrjAssortDetailCols columns of the detail row.
		/// </summary>
		public static SqlParameter[] get_Delete_AssortDetail(object row){
			// Throws InvalidCastException if the argument is not a DataRow, and the row must still
			// be readable, not in the Deleted state.
			DataRow rud=(DataRow)row;
			// Both values are needed together; either one as DBNull is sent as NULL.
			SqlParameter[] pars={
									new SqlParameter("@GljCode",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortDetailCols.GljCode]),
									new SqlParameter("@DetailCode",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,rud[PrjAssortDetailCols.DetailCode])
								};
			// Returned with no output parameter.
			return pars;
		}
		#endregion

		#endregion
	}
}
