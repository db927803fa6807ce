/*
 * Turns values held in an ADO.NET DataRow or an ArrayList into new arrays of typed SqlParameter
 * input parameters for money-flow and final-figure commands against SQL Server. Four builders cast
 * their object argument to a DataRow and read each value through a column constant from a nested
 * column class. The select builder instead parses two integer keys from an ArrayList and uses
 * -9000 for both when either parse fails. The builders share no state, and each call returns new
 * parameter objects for the caller to attach to its own command.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;

using ZalbeRex;
using ZalbeRex.PageControls.FinalGYS.ForFixture;

namespace ZalbeRex.Static
{
    public partial class ParameterDefine
    {
        /// <summary>
        /// Builds two integer parameters, treeid then sortid, from a DataRow read through the
        /// PrjAddFixtureinsertCol column constants.
        /// </summary>
        public static SqlParameter[] get_DELETE_MoneyYearinsert(object row)
        {
            // A non-DataRow argument fails this cast with InvalidCastException before any
            // parameter is made. A null argument passes the cast and then throws
            // NullReferenceException at the first indexer.
            System.Data.DataRow dr = (System.Data.DataRow)row;
            SqlParameter[] ret;
            // Every parameter in this file uses the ten-argument constructor: name, type, size,
            // input direction, nullable flag, precision 0, scale 0, empty source column, Proposed
            // version, then the value. With an empty source column, the parameter holds the value
            // read from the row at this moment, so the row must already contain its final values
            // when the builder runs. A column holding DBNull.Value is sent as SQL NULL.
            SqlParameter[] parms1 = {
                                        new SqlParameter("@treeid",SqlDbType.Int,4,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjAddFixtureinsertCol.CaltreeID]),
                                        new SqlParameter("@sortid",SqlDbType.Int,4,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjAddFixtureinsertCol.Calsortid])
                                    };
            // Each call builds a fresh array and fresh SqlParameter objects. This matters because
            // one SqlParameter can belong to only one parameter collection at a time, so reusing
            // an array across commands would throw.
            ret = parms1;
            return ret;
        }

        /// <summary>
        /// Unlike the row-based builders, this one takes an ArrayList with the sort id at index 0
        /// and the tree id at index 1. It emits them in that order, which is the reverse of the
        /// delete builder's treeid-then-sortid order.
        /// </summary>
        public static SqlParameter[] get_SELECT_MoneyFlow(object row)
        {
            // The cast sits outside the try block. A non-ArrayList argument therefore throws
            // InvalidCastException to the caller, while a null list only fails when indexed inside
            // the try and is caught there.
            ArrayList param = (ArrayList)row;
            // Both keys start at -9000, and that value is sent whenever parsing does not complete
            // for both items.
            int Sortid = -9000;
            int TreeID= -9000;
            // Any exception in this block lands in the catch. That includes a list with fewer than
            // two items, a null item, text such as "12.5" or "abc", and a number beyond the int
            // range such as "3000000000". Items are converted with ToString first, so a boxed int
            // 5 parses as 5, and surrounding spaces such as " 7 " are accepted.
            try
            {
                Sortid = int.Parse(param[0].ToString());
                // If this second parse fails after the first has succeeded, the catch below still
                // resets both keys. For example, items "5" and "x" give -9000 and -9000, never 5
                // and -9000.
                TreeID= int.Parse(param[1].ToString());
            }
            catch (Exception)
            {
                // Resetting both keeps the pair consistent. The exception is swallowed, so a
                // caller only sees bad input as -9000 values reaching the query.
                Sortid = -9000;
                TreeID = -9000;

            }
            SqlParameter[] ret;
            // The values here are plain ints, so neither parameter can be DBNull, unlike in the
            // row-based builders.
            SqlParameter[] parms1 = {
                                        new SqlParameter("@sortid",SqlDbType.Int,4,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,Sortid),
                                        new SqlParameter("@treeid",SqlDbType.Int,4,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,TreeID)
                                    };
            // The array order is sortid then treeid; anything that binds by position rather than
            // by name depends on that order.
            ret = parms1;
            return ret;
        }

        /// <summary>
        /// Maps one row of money-flow detail columns, read through
        /// PrjMoneyYyear.PrjMoneyFlowDetailCols, to 33 input parameters. These are SortID and
        /// TreeID, 25 decimals YP1 to YP25, then Memo, name, code, the decimal SomePercent and the
        /// ints FixtureComYear and moneysort.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MoneyFlow(object row)
        {
            // The cast behaves as in the delete builder: a wrong type throws InvalidCastException,
            // and null fails at the first indexer.
            System.Data.DataRow dr = (System.Data.DataRow)row;
            SqlParameter[] ret;
            // The decimal parameters keep size 18 with precision and scale 0. The VarChar ones cap
            // Memo and name at 100 characters and code at 20, and SqlClient cuts longer input
            // strings to the declared size rather than failing. Each column value is taken as the
            // row holds it, so a DBNull in any YP column goes to the server as NULL, not zero.
            SqlParameter[] parms1 = {
                                        new SqlParameter("@SortID",SqlDbType.Int,4,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colSortID]),
                                        new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colTreeID]),
                                        new SqlParameter("@YP1",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP1]),
                                        new SqlParameter("@YP2",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP2]),
                                        new SqlParameter("@YP3",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP3]),
                                        new SqlParameter("@YP4",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP4]),
                                        new SqlParameter("@YP5",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP5]),
                                        new SqlParameter("@YP6",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP6]),
                                        new SqlParameter("@YP7",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP7]),
                                        new SqlParameter("@YP8",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP8]),
                                        new SqlParameter("@YP9",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP9]),
                                        new SqlParameter("@YP10",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP10]),
                                        new SqlParameter("@YP11",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP11]),
                                        new SqlParameter("@YP12",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP12]),
                                        new SqlParameter("@YP13",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP13]),
                                        new SqlParameter("@YP14",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP14]),
                                        new SqlParameter("@YP15",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP15]),
                                        new SqlParameter("@YP16",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP16]),
                                        new SqlParameter("@YP17",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP17]),
                                        new SqlParameter("@YP18",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP18]),
                                        new SqlParameter("@YP19",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP19]),
                                        new SqlParameter("@YP20",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP20]),
                                        new SqlParameter("@YP21",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP21]),
                                        new SqlParameter("@YP22",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP22]),
                                        new SqlParameter("@YP23",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP23]),
                                        new SqlParameter("@YP24",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP24]),
                                        new SqlParameter("@YP25",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP25]),
                                        new SqlParameter("@Memo",SqlDbType.VarChar,100,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colMemo]),
                                        new SqlParameter("@name",SqlDbType.VarChar,100,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colname]),
                                        new SqlParameter("@code",SqlDbType.VarChar,20,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colcode]),
                                        new SqlParameter("@SomePercent",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colSomeperccent]),
                                        new SqlParameter("@FixtureComYear",SqlDbType.Int,4,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colfitureyear]),
                                        new SqlParameter("@moneysort",SqlDbType.Int,4,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFlowDetailCols.colmoneysort])
                                    };
            // The returned array follows declaration order, with the key pair first as SortID then
            // TreeID, the same order as the select builder.
            ret = parms1;
            return ret;
        }

        /// <summary>
        /// Maps one row of prjfinalGYS.PrjAllGysinforCols to 14 input parameters: nine decimals,
        /// two ints (machinenumber and computeid) and three Bit flags. No tree or sort id is among
        /// them, so whatever identifies the target row must come from elsewhere in the command.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MoneyFinalinfo(object row)
        {
            // As in the other row builders, the argument must be a DataRow containing every column
            // named below. A missing column makes the indexer throw before the array is returned.
            System.Data.DataRow dr = (System.Data.DataRow)row;
            SqlParameter[] ret;
            // The Bit parameters carry whatever the row holds for ComputeByMoneyYear, IsByhand and
            // Gys2007NewWay: a bool is sent as 0 or 1, and DBNull as NULL. Several parameter names
            // differ from their column constants, for example @GysPriceDiffYear comes from
            // ColPriceDiffYear and @CaptionPercent from ColCaption, so renaming either side means
            // checking the other.
            SqlParameter[] parms1 = {
                                        new SqlParameter("@CaptionPercent",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[prjfinalGYS.PrjAllGysinforCols.ColCaption]),
                                        new SqlParameter("@BankMoneyPercent",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[prjfinalGYS.PrjAllGysinforCols.ColbankMoney]),
                                        new SqlParameter("@basefeeP",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[prjfinalGYS.PrjAllGysinforCols.ColbaseFeeP]),
                                        new SqlParameter("@pricedifffee",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[prjfinalGYS.PrjAllGysinforCols.ColPriceDiffFee]),
                                        new SqlParameter("@captionmoney",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[prjfinalGYS.PrjAllGysinforCols.Colcaptionmoney]),
                                        new SqlParameter("@machinenumber",SqlDbType.Int,4,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[prjfinalGYS.PrjAllGysinforCols.Colmachinenumber]),
                                        new SqlParameter("@computeid",SqlDbType.Int,4,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[prjfinalGYS.PrjAllGysinforCols.Colcomputeid]),
                                        new SqlParameter("@ComputeByMoneyYear",SqlDbType.Bit,1,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[prjfinalGYS.PrjAllGysinforCols.ColComputeByMoneyYear]),
                                        new SqlParameter("@IsByhand",SqlDbType.Bit,1,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[prjfinalGYS.PrjAllGysinforCols.ColIsByhand]),
                                        new SqlParameter("@BaseFeePeople",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[prjfinalGYS.PrjAllGysinforCols.ColBaseFeePeople]),
                                        new SqlParameter("@OtherGiveFee",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[prjfinalGYS.PrjAllGysinforCols.ColOtherGiveFee]),
                                        new SqlParameter("@BaseFeeD",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[prjfinalGYS.PrjAllGysinforCols.ColbaseFeeD]),
                                        new SqlParameter("@GysPriceDiffYear",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[prjfinalGYS.PrjAllGysinforCols.ColPriceDiffYear]),
                                        new SqlParameter("@Gys2007NewWay",SqlDbType.Bit,1,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[prjfinalGYS.PrjAllGysinforCols.ColGys2007NewWay])
                                    };
            // The array keeps the declaration order, ending with the three flag-style fields and
            // the two fee values between them.
            ret = parms1;
            return ret;
        }

        /// <summary>
        /// Maps one row of PrjMoneyYyear.PrjMoneyFinalCol to 30 parameters: TreeID, YP1 to YP25,
        /// Memo, name, usercode and total. Unlike the flow builder it sends no SortID, so TreeID is
        /// the only id in the array.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MoneyFinal(object row)
        {
            // The same cast rules apply here: a wrong type throws InvalidCastException, and a null
            // argument fails at the first indexer.
            System.Data.DataRow dr = (System.Data.DataRow)row;
            SqlParameter[] ret;
            // The column read through colcode is sent as @usercode here but as @code by the flow
            // builder, so the two statements expect different parameter names for their code
            // value. The last parameter, @total, comes from coltotalMoney and is a decimal like
            // the YP values.
            SqlParameter[] parms1 = {
                                        new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colTreeID]),
                                        new SqlParameter("@YP1",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP1]),
                                        new SqlParameter("@YP2",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP2]),
                                        new SqlParameter("@YP3",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP3]),
                                        new SqlParameter("@YP4",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP4]),
                                        new SqlParameter("@YP5",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP5]),
                                        new SqlParameter("@YP6",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP6]),
                                        new SqlParameter("@YP7",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP7]),
                                        new SqlParameter("@YP8",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP8]),
                                        new SqlParameter("@YP9",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP9]),
                                        new SqlParameter("@YP10",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP10]),
                                        new SqlParameter("@YP11",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP11]),
                                        new SqlParameter("@YP12",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP12]),
                                        new SqlParameter("@YP13",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP13]),
                                        new SqlParameter("@YP14",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP14]),
                                        new SqlParameter("@YP15",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP15]),
                                        new SqlParameter("@YP16",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP16]),
                                        new SqlParameter("@YP17",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP17]),
                                        new SqlParameter("@YP18",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP18]),
                                        new SqlParameter("@YP19",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP19]),
                                        new SqlParameter("@YP20",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP20]),
                                        new SqlParameter("@YP21",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP21]),
                                        new SqlParameter("@YP22",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP22]),
                                        new SqlParameter("@YP23",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP23]),
                                        new SqlParameter("@YP24",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP24]),
                                        new SqlParameter("@YP25",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colYP25]),
                                        new SqlParameter("@Memo",SqlDbType.VarChar,100,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colMemo]),
                                        new SqlParameter("@name",SqlDbType.VarChar,100,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colname]),
                                        new SqlParameter("@usercode",SqlDbType.VarChar,20,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.colcode]),
                                        new SqlParameter("@total",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,dr[PrjMoneyYyear.PrjMoneyFinalCol.coltotalMoney])
                                    };
            // As with every builder here, the caller receives new parameter objects, so the result
            // can be added to a fresh command each time.
            ret = parms1;
            return ret;
        }

    }
}
