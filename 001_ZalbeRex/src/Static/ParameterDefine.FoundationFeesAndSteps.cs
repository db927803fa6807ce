/*
 * Builds SqlParameter arrays for commands on assort details, fee main and fee detail rows, step
 * list rows and ration manage rows, with one static method per query or change. Builders that take
 * a DataRow cast the object argument and index it with the column-name constants, so a null or
 * non-DataRow argument throws, and a null cell is sent as DBNull.Value. Select builders take plain
 * key values instead, and some put a fixed value such as 1 or -1 in place of a missing key. Insert
 * builders for fee main, fee detail and step rows add an Output parameter, left null here, that
 * the executed command fills and the caller reads back from the array; the matching update and
 * delete builders take an id of the same name from the row.
 */
using System;
using System.Data.SqlClient ;
using System.Data ;

using ZalbeRex.Foundation.PrjAssort;
using ZalbeRex.Foundation.PrjFetchFee;
using ZalbeRex.Foundation.PrjStepGys;
using ZalbeRex.Foundation.Dialog;

namespace ZalbeRex.Static {
    //此类为静态参数定义
	public partial class ParameterDefine
	{	    

        //料价关系中点击工料机库的查询
        public static SqlParameter[] get_SELECT_AssortDetail_Foundation(object row, object rationsort) {
            // With no row, @AssortCode is the literal text "unknown" rather than a database null.
            // Otherwise the argument must be a DataRow, and the code is its ColGljCode cell.
            // @RationSort gets rationsort unchanged, null included.
            object value = "unknown";
            if (row != null) {
                DataRow dr = (DataRow)row;
                value = dr[FPrjAssortMainCols.ColGljCode];
            }

            // Each SqlParameter here uses the constructor taking name, type, size, direction,
            // nullable flag, precision, scale, source column, source version and value, in that
            // order. The source column is empty and the value is set directly, so no DataAdapter
            // column mapping applies and the last argument is what the command sends;
            // DataRowVersion.Proposed only matters for such mapping.
            SqlParameter[] prams = {
				 new SqlParameter("@RationSort"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, rationsort),
				new SqlParameter( "@AssortCode"
					, SqlDbType.VarChar
					, 20 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, value)				
			  };
            return prams;
        }
        //料价关系中点击工料机库的FPrjAssortDetai
        public static SqlParameter[] get_UPDATE_AssortDetail_Foundation(object row, object rationsort)
        {
            // Example: a row loaded with material code A1 and edited to B2 sends @AssortCode B2
            // and @AssortCodeold A1. A row added since the last AcceptChanges has no original
            // version, so both parameters carry its current code. These values come from the
            // detail-table columns, unlike the select builder, which reads the assort-main column.
            DataRow dr = (DataRow)row;
            // @AssortCode and @AssortCodeold are both read from the same material column of the
            // row; @AssortCodeold takes the original version when the row has one.
            SqlParameter[] prams = {
                new SqlParameter( "@AssortCode"
					, SqlDbType.VarChar
					, 100 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjAssortDetailCols.ColGLjCode]),
                new SqlParameter( "@DetailCode"
					, SqlDbType.VarChar
					, 100 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjAssortDetailCols.ColDetailCode]),
				 new SqlParameter( "@Unit"
					, SqlDbType.VarChar
					, 100 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjAssortDetailCols.ColUnit]), 
                 new SqlParameter( "@Amount"
					, SqlDbType.Decimal
					, 18 // size
					, ParameterDirection.Input
					, false // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjAssortDetailCols.ColAmount]),
                 new SqlParameter( "@AssortCodeold"
					, SqlDbType.VarChar
					, 100 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr.HasVersion(DataRowVersion.Original) ? dr[FPrjAssortDetailCols.ColGLjCode, DataRowVersion.Original] : dr[FPrjAssortDetailCols.ColGLjCode]),
				 new SqlParameter("@RationSort"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, true // is nullable
					, 10 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, rationsort)
			};
            return prams;
        }
        //料价关系中点击工料机库的插入FPrjAssortDetail
        public static SqlParameter[] get_INSERT_AssortDetail_Foundation(object row, object rationsort) {
            // Sends the material code, detail code, unit and amount from the row plus the caller's
            // rationsort, the same values as the update builder minus the old code. Nothing is
            // declared Output, so there is no key to read back after this insert.
            DataRow dr = (DataRow)row;
            SqlParameter[] prams = {
                new SqlParameter( "@AssortCode"
					, SqlDbType.VarChar
					, 100 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjAssortDetailCols.ColGLjCode]),
                new SqlParameter( "@DetailCode"
					, SqlDbType.VarChar
					, 100 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjAssortDetailCols.ColDetailCode]),
				 new SqlParameter( "@Unit"
					, SqlDbType.VarChar
					, 100 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjAssortDetailCols.ColUnit]), 
                 new SqlParameter( "@Amount"
					, SqlDbType.Decimal
					, 18 // size
					, ParameterDirection.Input
					, false // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjAssortDetailCols.ColAmount]),
				 new SqlParameter("@RationSort"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, true // is nullable
					, 10 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, rationsort)
			};
            return prams;
        }
        //料价关系中点击工料机库的删除FPrjAssortDetail
        public static SqlParameter[] get_DELETE_AssortDetail_Foundation(object row, object rationsort) {
            // Sends only the material code and detail code from the row, with the caller's
            // rationsort; unit and amount are left out. The cells are read in their current
            // version, so the row must not already be marked Deleted, because a deleted row's
            // current values cannot be read.
            DataRow dr = (DataRow)row;
            SqlParameter[] prams ={
                new SqlParameter( "@AssortCode"
					, SqlDbType.VarChar
					, 100 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjAssortDetailCols.ColGLjCode]),
                new SqlParameter( "@DetailCode"
					, SqlDbType.VarChar
					, 100 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjAssortDetailCols.ColDetailCode]),
				new SqlParameter("@RationSort"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, true // is nullable
					, 10 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, rationsort)
			};
            return prams;
        }


        public static SqlParameter[] get_Select_FeeMain_Foundation( object row) {
            // Here the argument is the ration sort value itself, not a DataRow, and a null is
            // replaced by a database null.
            object para_value = row == null ? DBNull.Value : row;
            // Unlike the fee detail select, no cast is tried here: any non-null object goes
            // through as is and must convert to an int when the command runs.
            SqlParameter[] prams = {
				new SqlParameter("@RationSort"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, para_value)
			};
            return prams;
        }
        //费用主表
        public static SqlParameter[] get_Insert_FeeMain_Foundation(object row, object rationsort) {
            // @FeeSortID, the second entry, is an Output with a null value; after execution
            // prams[1].Value holds what the command set. The fee sort text and the formula come
            // from the row, and @RationSort comes from the caller.
            DataRow dr = (DataRow)row;
            SqlParameter[] prams = {
				new SqlParameter("@RationSort"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, rationsort),
				new SqlParameter("@FeeSortID"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Output
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, null),
				new SqlParameter("@FeeSort"
					, SqlDbType.VarChar
					, 50 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjFetchFeeMainCols.ColFeeSort]),
                 new SqlParameter("@CalFormula"
					, SqlDbType.VarChar
					, 200 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjFetchFeeMainCols.ColCalFormula])
			};
            return prams;
        }
        //费用更新主表
        public static SqlParameter[] get_Update_FeeMain_Foundation(object row) {
            // Sends the row's ColFeeSortID as an input, along with the fee sort text and the
            // formula. No ration sort is included, unlike the insert builder.
            DataRow dr = (DataRow)row;
            SqlParameter[] prams = {
				new SqlParameter("@FeeSortID"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjFetchFeeMainCols.ColFeeSortID]),
				new SqlParameter("@FeeSort"
					, SqlDbType.VarChar
					, 50 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjFetchFeeMainCols.ColFeeSort]),
                 new SqlParameter("@CalFormula"
					, SqlDbType.VarChar
					, 200 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjFetchFeeMainCols.ColCalFormula])
			};
            return prams;
        }
        //费用删除主表
        public static SqlParameter[] get_Delete_FeeMain_Foundation(object row) {
            // Sends only the row's ColFeeSortID. The cell is read in its current version, so the
            // row must not yet be marked Deleted.
            DataRow dr = (DataRow)row;
            SqlParameter[] prams = {
				new SqlParameter("@FeeSortID"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjFetchFeeMainCols.ColFeeSortID])
			};
            return prams;
        }
        //费用详细表查询
        public static SqlParameter[] get_SELECT_FeeDetail_Foundation(object row) {
            // The unboxing cast succeeds only for a boxed int. Example: 7 gives @FeeSortID 7,
            // while null, a boxed long 7L or the string "7" throw. The empty catch swallows the
            // exception and -1 is sent, so a bad key reaches the command as -1 rather than as an
            // error.
            int para_value = -1;
            try {
                para_value =(int) row;
            } catch (Exception) {                
            }
            SqlParameter[] prams = {
				new SqlParameter("@FeeSortID"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, para_value)

			};
            return prams;
        }
        //费用详细表插入
        public static SqlParameter[] get_Insert_FeeDetail_Foundation(object row, object FeeSortId) {
            // @TreeID is the first entry, an Output left null whose value the caller reads from
            // prams[0].Value after execution. @FeeSortID comes from the FeeSortId argument, not
            // from the row. Tree code, user code, name, calculation base, unit, fee and the
            // @IsShow bit all come from the row's columns.
            DataRow dr = (DataRow)row;
            SqlParameter[] prams = {
				new SqlParameter("@TreeID"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Output
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, null),
				new SqlParameter("@FeeSortID"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, FeeSortId),
				new SqlParameter("@TreeCode"
					, SqlDbType.VarChar
					, 100 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjFetchFeedetailCols.ColTreeCode]),
				 new SqlParameter("@UserCode"
					, SqlDbType.VarChar
					, 50 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjFetchFeedetailCols.ColUserCode]),
				 new SqlParameter("@Name"
					, SqlDbType.VarChar
					, 50 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjFetchFeedetailCols.ColName]),
                 new SqlParameter("@CalBase"
					, SqlDbType.VarChar
					, 200 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjFetchFeedetailCols.ColCalBase]),
				new SqlParameter("@Unit"
					, SqlDbType.VarChar
					, 20 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjFetchFeedetailCols.ColUnit]),
			new SqlParameter("@Fee"
					, SqlDbType.Decimal
					, 18 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjFetchFeedetailCols.ColFee]),
				new SqlParameter("@IsShow"
					, SqlDbType.Bit
					, 1 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjFetchFeedetailCols.ColIsShow])
			};
            return prams;
        }
        //费用详细表更新
        public static SqlParameter[] get_Update_FeeDetail_Foundation(object row) {
            // Sends the same row values as the insert builder, in the same order, except that
            // @TreeID is an input read from ColTreeID. There is no @FeeSortID, so an update does
            // not carry the fee sort.
            DataRow dr = (DataRow)row;
            SqlParameter[] prams = {
				new SqlParameter("@TreeID"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjFetchFeedetailCols.ColTreeID]),
				new SqlParameter("@TreeCode"
					, SqlDbType.VarChar
					, 100 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjFetchFeedetailCols.ColTreeCode]),
				 new SqlParameter("@UserCode"
					, SqlDbType.VarChar
					, 50 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjFetchFeedetailCols.ColUserCode]),
				 new SqlParameter("@Name"
					, SqlDbType.VarChar
					, 50 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjFetchFeedetailCols.ColName]),
                 new SqlParameter("@CalBase"
					, SqlDbType.VarChar
					, 200 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjFetchFeedetailCols.ColCalBase]),
				new SqlParameter("@Unit"
					, SqlDbType.VarChar
					, 20 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjFetchFeedetailCols.ColUnit]),
			new SqlParameter("@Fee"
					, SqlDbType.Decimal
					, 18 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjFetchFeedetailCols.ColFee]),
				new SqlParameter("@IsShow"
					, SqlDbType.Bit
					, 1 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjFetchFeedetailCols.ColIsShow])
			};
            return prams;
        }
        public static SqlParameter[] get_Delete_FeeDetail_Foundation(object row) {
            // Sends only ColTreeID from the row. It reads the current version, so the row must not
            // already be marked Deleted.
            DataRow dr = (DataRow)row;
            SqlParameter[] prams = {
				new SqlParameter("@TreeID"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjFetchFeedetailCols.ColTreeID])
			};
            return prams;
        }
        //分步清单
        public static SqlParameter[] get_SELECT_SetpGys_Foundation( object row, object Rationsort) {
            // Here row is a sort id value, not a DataRow: null becomes a boxed 1, anything else
            // passes through, and Rationsort passes through even when null. The cast to object
            // lets the conditional mix a boxed int with the object argument. Example: (null, 3)
            // gives @SortID 1 and @RationSort 3; (4, 3) gives 4 and 3.
            object para_v1 = row == null ? (object)1 : row;
            SqlParameter[] prams = {
				new SqlParameter("@SortID"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, para_v1),
				new SqlParameter("@RationSort"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, Rationsort)
			};
            return prams;
        }

        public static SqlParameter[] get_INSERT_SetpGys_Foundation(object row, object Rationsort)
        {
            // @TreeID, first in the array, is an Output left null and read back from
            // prams[0].Value after execution. @RationSort comes from the caller and every other
            // value from the row. @SortID and @TreeCode are flagged not nullable, while the
            // remaining row values may arrive as DBNull.Value.
            DataRow dr = (DataRow)row;
            SqlParameter[] prams = {
				new SqlParameter("@TreeID"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Output
					, false // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, null),
				new SqlParameter("@RationSort"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, Rationsort),
				new SqlParameter("@SortID"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, false // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjStepGysCols.colSortID]),
				new SqlParameter("@TreeCode"
					, SqlDbType.VarChar
					, 50 // size
					, ParameterDirection.Input
					, false // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjStepGysCols.colTreeCode]),
				new SqlParameter("@Code"
					, SqlDbType.VarChar
					, 10 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjStepGysCols.colCode]),
				new SqlParameter("@Name"
					, SqlDbType.VarChar
					, 50 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjStepGysCols.colName]),
                new SqlParameter("@Unit"
					, SqlDbType.VarChar
					, 10 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjStepGysCols.colUnit]),
				new SqlParameter("@CalBase"
					, SqlDbType.VarChar
					, 200 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjStepGysCols.colCalBase]),
			    new SqlParameter("@Price"
					, SqlDbType.Decimal
					, 18 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjStepGysCols.colPrice]),
				new SqlParameter("@Memo"
					, SqlDbType.VarChar
					, 100 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjStepGysCols.colMemo])
			};
            return prams;
        }
        public static SqlParameter[] get_DELETE_StepGys_Foundation(object row) {
            // Sends only ColTreeID from the row, read in its current version, so the row must not
            // already be marked Deleted.
            DataRow dr = (DataRow)row;
            SqlParameter[] prams = {
				new SqlParameter("@TreeID"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, false // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjStepGysCols.colTreeID])
			};
            return prams;
        }
        public static SqlParameter[] get_UPDATE_StepGys_Foundation(object row, object Rationsort) {
            // Uses the insert builder's parameters in the same order and with the same sizes,
            // except that @TreeID is an input taken from ColTreeID rather than an output.
            DataRow dr = (DataRow)row;
            SqlParameter[] prams = {
				new SqlParameter("@TreeID"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, false // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjStepGysCols.colTreeID]),
				new SqlParameter("@RationSort"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, Rationsort),
				new SqlParameter("@SortID"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, false // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjStepGysCols.colSortID]),
				new SqlParameter("@TreeCode"
					, SqlDbType.VarChar
					, 50 // size
					, ParameterDirection.Input
					, false // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjStepGysCols.colTreeCode]),
				new SqlParameter("@Code"
					, SqlDbType.VarChar
					, 10 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjStepGysCols.colCode]),
				new SqlParameter("@Name"
					, SqlDbType.VarChar
					, 50 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjStepGysCols.colName]),
                new SqlParameter("@Unit"
					, SqlDbType.VarChar
					, 10 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjStepGysCols.colUnit]),
				new SqlParameter("@CalBase"
					, SqlDbType.VarChar
					, 200 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjStepGysCols.colCalBase]),
			    new SqlParameter("@Price"
					, SqlDbType.Decimal
					, 18 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjStepGysCols.colPrice]),
				new SqlParameter("@Memo"
					, SqlDbType.VarChar
					, 100 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[PrjStepGysCols.colMemo])
			};
            return prams;
        }
        public static SqlParameter[] get_UPDATE_RationManage_Foundation(object row,object rationsort) {
            // All four values, @RationSort included, are read from the row's ration manage
            // columns. Name and memo are declared with size 500, wider than any other text
            // parameter in this class.
            DataRow dr = (DataRow)row;
            SqlParameter[] prams = {
				new SqlParameter("@Name"
					, SqlDbType.VarChar
					, 500 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjRationManageListCols.ColName]),
				new SqlParameter("@Memo"
					, SqlDbType.VarChar
					, 500 // size
					, ParameterDirection.Input
					, true // is nullable
					, 0 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjRationManageListCols.ColMemo]),
				new SqlParameter("@SortIndex"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, true // is nullable
					, 10 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjRationManageListCols.ColSortIndex]),
				 new SqlParameter("@RationSort"
					, SqlDbType.Int
					, 4 // size
					, ParameterDirection.Input
					, true // is nullable
					, 10 // nudPrecision
					, 0 // nudScale
					, ""
					, DataRowVersion.Proposed
					, dr[FPrjRationManageListCols.ColRationSort])
			};
            return prams;
        }



    }
}
