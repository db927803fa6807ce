/*
 * Builds the SqlParameter arrays for database commands on assort details, price entries, price
 * rations and ration details. Each method takes one loosely typed argument, which is a DataRow, an
 * object[] or a bare key depending on the method, and reads the named columns from it through the
 * column-constant classes. Every call returns a fresh array, and the caller hands it to a command.
 * The insert methods for prices and rations include an output key that the caller reads back after
 * execution, and the matching update and delete methods then expect that key to be in the row. The
 * only state shared between methods is the session user name in FoundationConnstr.UserName, which
 * the price inserts and updates and the ration insert read at call time.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using ZalbeRex.PrjAssort;
using ZalbeRex.EngineePrice;
using VbLibrary.DataLayer;

namespace ZalbeRex.Static {
    /// <summary>
    /// 参数定义
    /// </summary>
    public partial class ParameterDefine {
        /// <summary>
        /// Each SqlParameter here gets an empty source column, so a data adapter maps nothing from
        /// it; the value passed last in the constructor is what gets sent. Fields that hold DBNull
        /// in the row go out as SQL NULL.
        /// </summary>
        public static SqlParameter[] get_INSERT_AssortDetail(object row) {
            // The argument must be a DataRow. Any other object throws InvalidCastException at this
            // cast.
            DataRow curRow = (DataRow)row;

            // Insert and update of an assort detail send the same nine parameters. A change to one
            // list usually has to be made in the other as well.
            return new SqlParameter[]
			{
				new SqlParameter("@GljCode",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjAssortDetailCols.GljCode]),
				new SqlParameter("@DetailCode",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjAssortDetailCols.DetailCode]),
				new SqlParameter("@Name",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjAssortDetailCols.Name]),
				new SqlParameter("@Unit",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjAssortDetailCols.Unit]),
				new SqlParameter("@Price",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjAssortDetailCols.Price]),
				new SqlParameter("@LimitPrice",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjAssortDetailCols.LimitPrice]),
				new SqlParameter("@OldAmount",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjAssortDetailCols.OldAmount]),
				new SqlParameter("@ChangeFormula",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjAssortDetailCols.ChangeFormula]),
				new SqlParameter("@NewAmount",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjAssortDetailCols.NewAmount])
			};
        }
        /// <summary>
        /// No parameter carries an original column value, because every indexer read returns the
        /// current value. If GljCode or DetailCode was edited in the row, only the new values reach
        /// the command.
        /// </summary>
        public static SqlParameter[] get_UPDATE_AssortDetail(object row) {
            // A null argument passes this cast and then throws NullReferenceException at the first
            // column read below.
            DataRow curRow = (DataRow)row;

            // VarChar sizes cap what is sent. For example, a 60-character Name is cut to 50
            // characters by SqlClient before the command runs. Decimal parameters have precision
            // and scale 0, so the value's own precision and scale are used and the size of 9 does
            // not round anything.
            return new SqlParameter[]
			{
				new SqlParameter("@GljCode",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjAssortDetailCols.GljCode]),
				new SqlParameter("@DetailCode",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjAssortDetailCols.DetailCode]),
				new SqlParameter("@Name",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjAssortDetailCols.Name]),
				new SqlParameter("@Unit",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjAssortDetailCols.Unit]),
				new SqlParameter("@Price",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjAssortDetailCols.Price]),
				new SqlParameter("@LimitPrice",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjAssortDetailCols.LimitPrice]),
				new SqlParameter("@OldAmount",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjAssortDetailCols.OldAmount]),
				new SqlParameter("@ChangeFormula",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjAssortDetailCols.ChangeFormula]),
				new SqlParameter("@NewAmount",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjAssortDetailCols.NewAmount])
			};
        }

        /// <summary>
        /// The argument must be an object[] with at least two elements: the price sort at index 0
        /// and the user name at index 1. Nothing is checked, so a null or shorter array throws
        /// before any parameter is built.
        /// </summary>
        public static SqlParameter[] get_SELECT_Price(object row) {
            object[] objs = (object[])row;
            // Both elements are passed on unconverted. A non-numeric value at index 0 is only
            // rejected when the command executes and SqlClient converts it to Int, not while this
            // array is built.
            object objPriceSort = objs[0];
            object UserName = objs[1];

            return new SqlParameter[]
			{
				new SqlParameter("@PriceSort",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,objPriceSort),
				new SqlParameter("@UserName",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,UserName)
			};
        }
        public static SqlParameter[] get_INSERT_Price(object row) {
            // The row's table must contain every PrjPriceCols column read below. A missing column
            // throws ArgumentException while the array is being built.
            DataRow curRow = (DataRow)row;

            // The current user name is trimmed before it is sent, so stored names carry no outer
            // spaces.
            string _UserName = FoundationConnstr.UserName.Trim();
            // @UserName comes from the session and not from the row's own UserName column, so
            // whatever that column holds is ignored on insert.
            return new SqlParameter[]
			{
				new SqlParameter("@UserName",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed, _UserName),
				new SqlParameter("@PriceCode",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceCols.PriceCode]),
				new SqlParameter("@Name",SqlDbType.VarChar,200,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceCols.Name]),
				new SqlParameter("@Unit",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceCols.Unit]),
				new SqlParameter("@Price",SqlDbType.Decimal,19,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceCols.Price]),
				new SqlParameter("@FeeSortID",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceCols.FeeSortID]),
				new SqlParameter("@ConstructPlan",SqlDbType.VarChar,500,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceCols.ConstructPlan]),
				new SqlParameter("@PriceID",SqlDbType.Int,9,ParameterDirection.Output,true,0,0,"",DataRowVersion.Proposed,DBNull.Value),//输出
				new SqlParameter("@PriceSort",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceCols.PriceSort])
			};
        }
        public static SqlParameter[] get_UPDATE_Price(object row) {
            DataRow curRow = (DataRow)row;

            string _UserName = FoundationConnstr.UserName.Trim();
            // Parameters are matched by name when the command is a stored procedure, so the order
            // here differs from the insert without harm. @smallorder is sent only by this method.
            return new SqlParameter[]
			{
				new SqlParameter("@UpdatorName",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,FoundationConnstr.UserName),
				new SqlParameter("@UserName",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,_UserName),
				new SqlParameter("@PriceCode",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceCols.PriceCode]),
				new SqlParameter("@Name",SqlDbType.VarChar,200,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceCols.Name]),
				new SqlParameter("@Unit",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceCols.Unit]),
				new SqlParameter("@Price",SqlDbType.Decimal,19,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceCols.Price]),
				new SqlParameter("@FeeSortID",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceCols.FeeSortID]),
				new SqlParameter("@ConstructPlan",SqlDbType.VarChar,500,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceCols.ConstructPlan]),
				new SqlParameter("@PriceID",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceCols.PriceID]),
				new SqlParameter("@PriceSort",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceCols.PriceSort]),
				new SqlParameter("@smallorder",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceCols.SmallOrder])
			};
        }
        public static SqlParameter[] get_DELETE_Price(object row) {
            DataRow curRow = (DataRow)row;

            string _UserName = FoundationConnstr.UserName.Trim();
            // A DBNull in PriceID or UserName reaches the command as NULL, not as an error raised
            // here.
            return new SqlParameter[]
			{
				new SqlParameter("@UserName",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceCols.UserName]),
				new SqlParameter("@PriceID",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceCols.PriceID])
			};
        }
        /// <summary>
        /// The argument is either null or an object[] with an int PriceID at index 0 and a string
        /// user name at index 1. Unboxing with (int) needs an exact Int32, so a long or decimal
        /// there throws InvalidCastException.
        /// </summary>
        public static SqlParameter[] get_SELECT_PriceRation(object row) {
            // Casting null to object[] does not throw; it yields null. That is what lets the null
            // check below run instead of failing here.
            object[] objs = (object[])row;

            // If no array is passed, the query runs with PriceID -999 and an empty user name.
            // Callers that pass null rely on these fixed values.
            int PriceID = -999;
            string UserName = "";
            // Only a null array gets the defaults. A non-null array with fewer than two elements
            // throws IndexOutOfRangeException at the reads below.
            if(objs != null) {
                // Unboxing needs a boxed Int32. For example, a value taken from a column typed
                // Int64 throws InvalidCastException here, even when the number fits.
                PriceID = (int)(objs[0]);
                UserName = (string)(objs[1]);
            }

            return new SqlParameter[]
			{
				new SqlParameter("@PriceID",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,PriceID),
				new SqlParameter("@UserName",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,UserName)
			};
        }
        public static SqlParameter[] get_INSERT_PriceRation(object row) {
            DataRow curRow = (DataRow)row;

            string _UserName = FoundationConnstr.UserName.Trim();
            // @SubPrice is a Bit, so the row's SubPrice column is sent as true or false, or as
            // NULL when it holds DBNull.
            return new SqlParameter[]
			{
				new SqlParameter("@PriceID",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.PriceID]),
				new SqlParameter("@UserName",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,_UserName),
				new SqlParameter("@ChangeFormula",SqlDbType.VarChar,100,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.ChangeFormula]),
				new SqlParameter("@Amount",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.Amount]),
				new SqlParameter("@RationCode",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.RationCode]),
				new SqlParameter("@Name",SqlDbType.VarChar,200,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.Name]),
				new SqlParameter("@Unit",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.Unit]),
				new SqlParameter("@ManualNum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.ManualNum]),
				new SqlParameter("@MaterialNum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.MaterialNum]),
				new SqlParameter("@MachineNum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.MachineNum]),
				new SqlParameter("@Memo",SqlDbType.VarChar,100,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.Memo]),
				new SqlParameter("@SubPrice",SqlDbType.Bit,1,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.SubPrice]),
				new SqlParameter("@RationID",SqlDbType.Int,9,ParameterDirection.Output,true,0,0,"",DataRowVersion.Proposed,null),//输出
                
			};
        }
        /// <summary>
        /// Unlike the insert, the user name arrives as an argument and is sent exactly as passed:
        /// no trimming, no cast and no session lookup. Callers decide which name is written on
        /// update.
        /// </summary>
        public static SqlParameter[] get_UPDATE_PriceRation(object row, object _UserName) {
            DataRow curRow = (DataRow)row;

            // @RationID is an input here, read from the row. The row must already carry the key
            // that the insert's output parameter returned, and PriceID together with RationID
            // gives the update its target.
            return new SqlParameter[]
			{
				new SqlParameter("@PriceID",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.PriceID]),
				new SqlParameter("@UserName",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,_UserName),
				new SqlParameter("@ChangeFormula",SqlDbType.VarChar,100,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.ChangeFormula]),
				new SqlParameter("@Amount",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.Amount]),
				new SqlParameter("@RationCode",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.RationCode]),
				new SqlParameter("@Name",SqlDbType.VarChar,200,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.Name]),
				new SqlParameter("@Unit",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.Unit]),
				new SqlParameter("@ManualNum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.ManualNum]),
				new SqlParameter("@MaterialNum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.MaterialNum]),
				new SqlParameter("@MachineNum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.MachineNum]),
				new SqlParameter("@Memo",SqlDbType.VarChar,100,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.Memo]),
				new SqlParameter("@SubPrice",SqlDbType.Bit,1,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.SubPrice]),
				new SqlParameter("@RationID",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjPriceRationCols.RationID]),
           
			};
        }
        /// <summary>
        /// A quota entry is identified by both PriceID and RationID. Both are read from the row as
        /// they stand, so a DBNull in either one reaches the command as NULL.
        /// </summary>
        public static SqlParameter[] get_DELETE_PriceRation(object row) {
            DataRow curRow = (DataRow)row;
            // Both keys are read before the array is built, so a missing column throws
            // ArgumentException before any parameter exists.
            object objPriceID = curRow[PrjPriceRationCols.PriceID];
            object objRationID = curRow[PrjPriceRationCols.RationID];

            return new SqlParameter[]
			{
				new SqlParameter("@PriceID",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,objPriceID),			
				new SqlParameter("@RationID",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,objRationID),
			};
        }
        /// <summary>
        /// The argument is the RationID value itself, not a DataRow or an array.
        /// </summary>
        public static SqlParameter[] get_SELECT_PriceRationDetail(object row) {
            // A null argument becomes int.MinValue (-2147483648), so the Int parameter still
            // carries a number instead of NULL. Any non-null value is passed unchanged. For
            // example, a string "12" is converted to Int only when the command executes.
            object RationID = row == null ? (object)int.MinValue : row;

            return new SqlParameter[]
			{
				new SqlParameter("@RationID",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,RationID)
			};
        }
        /// <summary>
        /// The row must come from a table with the PrjRationFetailCols columns. All twelve values
        /// are read as they stand, and DBNull in any of them becomes SQL NULL.
        /// </summary>
        public static SqlParameter[] get_UPDATE_PriceRationDetail(object row) {
            DataRow curRow = (DataRow)row;

            // Decimal parameters here use size 18 with precision and scale 0, so each value is
            // sent with the precision and scale it has in the row. VarChar values longer than
            // their size, for example a Memo of more than 100 characters, are truncated by
            // SqlClient when sent.
            return new SqlParameter[]
           {					
				new SqlParameter("@SmallOrder",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjRationFetailCols.SmallOrder]),
				new SqlParameter("@GljID",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjRationFetailCols.GljId]),
				new SqlParameter("@GljCode",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjRationFetailCols.GljCode]),
				new SqlParameter("@unit",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjRationFetailCols.Unit]),
				new SqlParameter("@Price",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjRationFetailCols.Price]),
				new SqlParameter("@LimitPrice",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjRationFetailCols.LimitPrice]),
				new SqlParameter("@OldAmount",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjRationFetailCols.OldAmount]),
				new SqlParameter("@ChangeFormula",SqlDbType.VarChar,100,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjRationFetailCols.ChangeFormula]),
				new SqlParameter("@NewAmount",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjRationFetailCols.NewAmount]),
				new SqlParameter("@FeeRate",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjRationFetailCols.FeeRate]),
				new SqlParameter("@Memo",SqlDbType.VarChar,100,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjRationFetailCols.Memo]),
				new SqlParameter("@GljSort",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,curRow[PrjRationFetailCols.GljSort]) 
            };

        }
    }
}
