/*
 * Static helpers turn either a lookup key or a DataRow into a new array of SqlParameter objects
 * whose names, SQL types and sizes are meant to match the stored commands the caller runs; nothing
 * here opens a connection or executes a command. The select helpers accept any object, convert it
 * with ToString(), and substitute "unknow" when it is null. The insert, update and delete helpers
 * cast the argument to DataRow and read each value through the row's default version. Three
 * inserts declare an output parameter (@id, @GljId, @TreeID), so the caller reads the new key from
 * that element after execution. Every parameter has an empty source column, so the value set here
 * is the value sent.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using ZalbeRex.PrjDfShui;

namespace ZalbeRex.Static
{
    public partial class ParameterDefine
    {
       
        #region 定额
        //取得算法参数
        public static SqlParameter[] get_SELECT_SPar(object row)
        {
            // A null key becomes the literal "unknow", so the command gets a non-null string
            // rather than DBNull; any other object goes through ToString(), so an int 1001 becomes
            // "1001". Size 20 limits what is sent, so a longer key is cut to its first 20
            // characters.
            string GljCode=row==null?"unknow":row.ToString();
            // @Sort is not taken from the argument but read from DFS.SCal on every call, so each
            // result pairs the given code with that single sort value.
            SqlParameter[] cPara = 
		    {
			       new SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, GljCode),
			       new SqlParameter("@Sort", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, DFS.SCal)
		    };
            // A fresh array is built per call; a SqlParameter can sit in only one
            // SqlParameterCollection at a time, so reusing one array across commands would make
            // the second Add throw.
            return cPara;
        }
        //取得算法参数
        public static SqlParameter[] get_SELECT_SMachineSB(object row)
        {
            // Same null-to-"unknow" rule as the select above, but the key is sent as @MaterialCode
            // instead of @GljCode.
            string MaterialCode = row == null ? "unknow" : row.ToString();
            // @Sort here comes from DFSMachine.SB, so this select and the one above differ only in
            // the key's parameter name and this sort constant.
            SqlParameter[] cPara = 
		    {
			       new SqlParameter("@MaterialCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, MaterialCode),
			       new SqlParameter("@Sort", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, DFSMachine.SB)
		    };
            return cPara;
        }
        /// <summary>
        /// Delete parameters for a machine row: only the ID column is sent. The argument must be a
        /// DataRow; a null argument makes the indexer throw NullReferenceException, and any other
        /// type throws InvalidCastException at the cast.
        /// </summary>
        public static SqlParameter[] get_DELETE_SMachineSB(object row)
        {
            // The ID is read through the default version, and a row already marked Deleted in its
            // table has no current version, so the indexer would throw
            // DeletedRowInaccessibleException; the row has to be passed before Delete() is called
            // on it.
            DataRow dr = (DataRow)row;
            SqlParameter[] cPara = 
		    {
			       new SqlParameter("@id", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjDMachineCalCols.ColID])
			     
		    };
            return cPara;
        }
        /// <summary>
        /// Update parameters locate the machine row by its ID and carry only the two quantity
        /// columns, so edits to name, unit, price or code in the same row have no parameter here.
        /// </summary>
        public static SqlParameter[] get_update_SMachineSB(object row)
        {
            DataRow dr = (DataRow)row;
            // dr[column] without a version returns the proposed value while the row is inside
            // BeginEdit and the current value otherwise, so an edit not yet ended is still what
            // gets sent.
            SqlParameter[] cPara = 
		    {
			       new SqlParameter("@id", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjDMachineCalCols.ColID]),
                   new SqlParameter("@number", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjDMachineCalCols.Colnumber]),
                   new SqlParameter("@numberGG", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjDMachineCalCols.ColNumberGG])
			     
		    };
            return cPara;
        }
        public static SqlParameter[] get_insert_SMachineSB(object row)
        {
            DataRow dr = (DataRow)row;
            // @sort is read from the row's own column here, unlike the select above, which always
            // sends a fixed constant.
            SqlParameter[] cPara = 
		    {
			       new SqlParameter("@id", SqlDbType.Int, 4, ParameterDirection.Output, true, 0, 0, "", DataRowVersion.Proposed, null),
                   new SqlParameter("@MaterialCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjDMachineCalCols.ColMaterialCode]),
                   new SqlParameter("@name", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjDMachineCalCols.Colname]),
                   new SqlParameter("@unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjDMachineCalCols.Colunit]),
                   new SqlParameter("@MachineCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjDMachineCalCols.ColMachineCode]),
                   new SqlParameter("@numberGG", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjDMachineCalCols.ColNumberGG]),
                   new SqlParameter("@price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjDMachineCalCols.Colprice]),
                   new SqlParameter("@number", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjDMachineCalCols.Colnumber]),
                   new SqlParameter("@sort", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjDMachineCalCols.Colsort])
		     
		    };
            return cPara;
        }
        #endregion
        #region 附加工程
        /// <summary>
        /// 插入附加工程主表
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_INSERT_AppendRationMain(object row)
        {
            // The main append row is keyed by its code: the insert sends code, name and unit only
            // and has no output parameter, so the code must already be filled in the row before
            // this call.
            DataRow dr = (DataRow)row;
            // @Name allows 100 characters while code and unit allow 20; longer strings are cut to
            // those sizes when sent.
            SqlParameter[] cPara = 
		    {
			       new SqlParameter("@AppendRationCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.AppendRation.PrjAppendrationCols.ColAppendRationCode]),
			       new SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.AppendRation.PrjAppendrationCols.ColName]),
			       new SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.AppendRation.PrjAppendrationCols.ColUnit])
		    };
            return cPara;
        }
         /// <summary>
        /// 更新附加工程主表
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_UPDATE_AppenRationMain(object row)
        {
            // @AppendRationCode is read from the current column value and @AppendRationCodeOld
            // from the original value when the row has one.
            DataRow dr = (DataRow)row;
            // Example: a row loaded with code A1 and edited to A2 sends @AppendRationCode = A2 and
            // @AppendRationCodeOld = A1, so the command can find the stored row by its old code; a
            // row added since the last AcceptChanges has no Original version, so both parameters
            // carry A2.
            SqlParameter[] cPara = 
		    {
			       new SqlParameter("@AppendRationCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[(ZalbeRex.AppendRation.PrjAppendrationCols.ColAppendRationCode)]),
			       new SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.AppendRation.PrjAppendrationCols.ColName]),
			       new SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.AppendRation.PrjAppendrationCols.ColUnit]),
                   new SqlParameter("@AppendRationCodeOld", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed,  dr.HasVersion(DataRowVersion.Original) ? dr[ZalbeRex.AppendRation.PrjAppendrationCols.ColAppendRationCode, DataRowVersion.Original] : dr[ZalbeRex.AppendRation.PrjAppendrationCols.ColAppendRationCode])
		    };
            return cPara;
        }
        /// <summary>
        /// 删除附加工程主表
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_Delete_AppendRationMain(object row)
        {
            // As with the other deletes, the code is read from the default version, so the row
            // must not yet be marked Deleted or the indexer throws.
            DataRow dr = (DataRow)row;
            SqlParameter[] cPara = 
		    {
			       new SqlParameter("@AppendRationCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[(ZalbeRex.AppendRation.PrjAppendrationCols.ColAppendRationCode)])
		    };
            return cPara;
        }
        /// <summary>
        /// 查询附加工程明细
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_SELECT_appdrationdetail(object row)
        {
            // The local is named GljCode, but its value is sent as @AppendRationCode; null again
            // becomes "unknow".
            string GljCode = row == null ? "unknow" : row.ToString();
            SqlParameter[] cPara = 
		    {
			       new SqlParameter("@AppendRationCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, GljCode)
		    };
            return cPara;
        }
        /// <summary>
        /// 更新附加工程明细
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_UPDATE_appdrationdetail(object row)
        {
            // The detail row is located by @GljId alone; @AppendRationCode and @DetailCode, which
            // the insert sends, are absent here, so an update never passes them.
            DataRow dr = (DataRow)row;
            // @GljId and @GljType are typed Int, so the row's values must convert to integers;
            // that conversion happens when the command executes, not while this array is built.
            SqlParameter[] cPara = 
		    {
			       new SqlParameter("@GljId", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.AppendRation.PrjAppendrationDetailCols.ColGljId]),
			       new SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.AppendRation.PrjAppendrationDetailCols.ColUnit]),
			       new SqlParameter("@Amount", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.AppendRation.PrjAppendrationDetailCols.ColAmount]),
			       new SqlParameter("@GljType", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.AppendRation.PrjAppendrationDetailCols.ColGljType])
		    };
            return cPara;
        }
        /// <summary>
        /// 插入附加工程明细
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_INSERT_appdrationdetail(object row)
        {
            // Same DataRow precondition as the other row-based helpers; a row whose columns are
            // DBNull passes DBNull through unchanged.
            DataRow dr = (DataRow)row;
            // @GljId is the first element, declared Output with a null value, and carries the new
            // detail ID back after execution; @AppendRationCode ties the detail to the main row's
            // code and @DetailCode is copied as stored.
            SqlParameter[] cPara = 
		    {
			       new SqlParameter("@GljId", SqlDbType.Int, 4, ParameterDirection.Output, true, 0, 0, "", DataRowVersion.Proposed, null),
                   new SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.AppendRation.PrjAppendrationDetailCols.ColUnit]),
			       new SqlParameter("@Amount", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.AppendRation.PrjAppendrationDetailCols.ColAmount]),
			       new SqlParameter("@GljType", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.AppendRation.PrjAppendrationDetailCols.ColGljType]),
                   new SqlParameter("@AppendRationCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.AppendRation.PrjAppendrationDetailCols.ColAppendRationCode]),
                    new SqlParameter("@DetailCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.AppendRation.PrjAppendrationDetailCols.ColDetailCode])
		    };
            return cPara;
        }
        /// <summary>
        /// 删除附加工程明细
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_DELETE_appdrationdetail(object row)
        {
            // Only the detail's ID is sent; it is read from the default version, so the row must
            // not yet be marked Deleted.
            DataRow dr = (DataRow)row;
            SqlParameter[] cPara = 
		    {
			       new SqlParameter("@GljId", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.AppendRation.PrjAppendrationDetailCols.ColGljId])
		    };
            return cPara;
        }
        #endregion
        #region 石材树
        //更新石材主表
        public static SqlParameter[] get_UPDATE_StoneMain(object row)
        {
            // Update for a stone main row keyed by @GljCode. It sends @ismain as Bit, which the
            // insert below leaves out, while the insert sends @treeid, which this update leaves
            // out.
            DataRow dr = (DataRow)row;
            // @memo allows 200 characters and @name 50; a DBNull in @ismain is sent as SQL NULL
            // rather than false.
            SqlParameter[] cPara = 
		    {
			       new SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjStone.PrjStoneMainCols.ColGljCode]),
                   new SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjStone.PrjStoneMainCols.ColUnit]),
                   new SqlParameter("@name", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjStone.PrjStoneMainCols.ColName]),
                   new SqlParameter("@price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjStone.PrjStoneMainCols.ColPrice]),
                   new SqlParameter("@limitprice", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjStone.PrjStoneMainCols.ColLimitPrice]),
                   new SqlParameter("@ismain", SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjStone.PrjStoneMainCols.ColIsMain]),
                   new SqlParameter("@memo", SqlDbType.VarChar, 200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjStone.PrjStoneMainCols.ColMemo])
		    };
            return cPara;
        }
        public static SqlParameter[] get_INSERT_StoneMain(object row)
        {
            DataRow dr = (DataRow)row;
            SqlParameter[] cPara = 
		    {
			       new SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjStone.PrjStoneMainCols.ColGljCode]),
                   new SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjStone.PrjStoneMainCols.ColUnit]),
                   new SqlParameter("@name", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjStone.PrjStoneMainCols.ColName]),
                   new SqlParameter("@price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjStone.PrjStoneMainCols.ColPrice]),
                   new SqlParameter("@limitprice", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjStone.PrjStoneMainCols.ColLimitPrice]),
                   new SqlParameter("@memo", SqlDbType.VarChar, 200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjStone.PrjStoneMainCols.ColMemo]),
                   new SqlParameter("@treeid", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjStone.PrjStoneMainCols.colTreeid])
		    };
            return cPara;
        }
        // 删除石材主条目
        public static SqlParameter[] get_DELETE_StoneMain(object row)
        {
            // The stone main row is identified for deletion by its code alone, read from the
            // default version like the other deletes.
            DataRow dr = (DataRow)row;
            SqlParameter[] cPara = 
		    {
			       new SqlParameter("@Gljcode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[PrjStone.PrjStoneMainCols.ColGljCode])
		    };
            return cPara;
        }
        // 查询石材树
        public static SqlParameter[] get_SELECT_StoneTree(object row)
        {
            // Tree select key: null becomes "unknow" and the value is sent as @GljCode, like the
            // calc select but with no @Sort parameter.
            string GljCode = row == null ? "unknow" : row.ToString();
            SqlParameter[] cPara = 
		    {
			       new SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, GljCode)
		    };
            return cPara;
        }
        #region 插入 更新石材树
        // 删除石材树
        public static SqlParameter[] get_DELETE_StoneTree(object row)
        {
            // Tree nodes are deleted by the numeric ID in ColTreeId, not by code, unlike the stone
            // main delete above.
            DataRow dr = (DataRow)row;
            SqlParameter[] cPara = 
		    {
			       new SqlParameter("@treeid", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColTreeId])
		    };
            return cPara;
        }
        // 插入石材树
        public static SqlParameter[] get_INSERT_StoneTree(object row)
        {
            // The tree insert builds 23 parameters: 22 inputs copied from the row and one output.
            // @TreeID is that output and sits at index 10, not first as in the other inserts, so a
            // caller reading the new ID by position must use that index.
            DataRow dr = (DataRow)row;
            // Derived figures such as @Total, @totalpercent and @LimitTotal are sent exactly as
            // stored in the row; nothing here recomputes them, so the row has to hold up-to-date
            // values before this call. @TreeID starts as DBNull.Value, where the other outputs
            // start as null; either way the Value is replaced by whatever the command returns.
            SqlParameter[] cPara = 
		    {
			       new SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColGljCode]),
                    new SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColUnit]),
                    new SqlParameter("@name", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColName]),
                    new SqlParameter("@price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColPrice]),
                    new SqlParameter("@pricenum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColPricenum]),
                    new SqlParameter("@PriceQl", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColPriceQl]),
                    new SqlParameter("@memo", SqlDbType.VarChar, 500, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColMemo]),
                    new SqlParameter("@Amount", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColAmount]),
                    new SqlParameter("@QcNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColQcNum]),
                    new SqlParameter("@Total", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColTotal]),
                    new SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Output, true, 0, 0, "", DataRowVersion.Proposed, System.DBNull.Value),
                    new SqlParameter("@PriceID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColPriceID]),
                    new SqlParameter("@PriceQlID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColPriceQlID]),
                    new SqlParameter("@TreeCode", SqlDbType.VarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColTreeCode]),
                    new SqlParameter("@UserCode", SqlDbType.VarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColUserCode]),
                    new SqlParameter("@priceQLNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColpriceQLNum]),
                    new SqlParameter("@PriceZSNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColPriceZSNum]),
                    new SqlParameter("@pricecode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColPriceCode]),
                    new SqlParameter("@priceqlcode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColPriceQlcode]),
                    new SqlParameter("@totalpercent", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.Coltotalpercent]),
                    new SqlParameter("@LimitPrice", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColPriceLimit]),
                    new SqlParameter("@LimitTotal", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColLimitTotal]),
                   new SqlParameter("@LimitPriceQL", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, dr[ZalbeRex.PrjStone.PrjStoneTreeCols.ColPriceLimitQL])
		    };
            // The array is new on each call, so a caller can safely write the returned @TreeID
            // back into the row without touching parameters built for another row.
            return cPara;
        }
        #endregion
        #endregion
    }
}
