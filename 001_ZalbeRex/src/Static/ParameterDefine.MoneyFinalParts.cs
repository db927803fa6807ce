using System;
using System.Data;
using System.Data.SqlClient;
using ZalbeRex.PrjMoneyYyear;
using ZalbeRex.prjfinalGYS;

namespace ZalbeRex.Static
{
	/// <summary>
	/// 参数定义的共享类，用于定义存储过程中的参数
	/// </summary>
	public partial class ParameterDefine
	{
		#region 工程造价过程中，用于定义存储过程中的参数的函数

        #region "10.8.2011 将机械和人工费的造价 放到新建的表的过程中"

        public static SqlParameter[] get_UPDATE_MoneyFinal_Machine(object row)
        {
            // A row that is not a DataRow throws InvalidCastException here. A null row passes the
            // cast and then fails at the first indexer with NullReferenceException.
            DataRow dr = (DataRow)row;
            // The source column is string.Empty, so a DataAdapter has no column to map. The value
            // read now is what gets sent, and DataRowVersion.Proposed does not pick another
            // version. A DBNull cell is passed through as DBNull, and the false nullable flag does
            // not stop it.
            SqlParameter[] Params ={
            new SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colTreeID]),
			                            new SqlParameter("@YP1", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP1]),
            new SqlParameter("@YP2", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP2]),
            new SqlParameter("@YP3", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP3]),
            new SqlParameter("@YP4", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP4]),
            new SqlParameter("@YP5", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP5]),
            new SqlParameter("@YP6", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP6]),
                            new SqlParameter("@YP7", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP7]),
            new SqlParameter("@YP8", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP8]),
            new SqlParameter("@YP9", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP9]),
            new SqlParameter("@YP10", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP10]),
            new SqlParameter("@YP11", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP11]),
            new SqlParameter("@YP12", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP12]),
            new SqlParameter("@YP13", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP13]),
                            new SqlParameter("@YP14", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP14]),
            new SqlParameter("@YP15", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP15]),
            new SqlParameter("@YP16", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP16]),
            new SqlParameter("@YP17", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP17]),
            new SqlParameter("@YP18", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP18]),
            new SqlParameter("@YP19", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP19]),
            new SqlParameter("@YP20", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP20]),
            new SqlParameter("@YP21", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP21]),
                            new SqlParameter("@YP22", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP22]),
            new SqlParameter("@YP23", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP23]),
            new SqlParameter("@YP24", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP24]),
            new SqlParameter("@YP25", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalMachineCol.colYP25]),
			                               };
            // A new array is returned on each call, so callers can reuse or change it without
            // affecting other calls.
            return Params;
        }
        /// <summary>
        /// Same 26-parameter layout as the machine method, but read through PrjMoneyFinalTimeCol.
        /// Both column classes must therefore expose colTreeID and colYP1 to colYP25. A missing
        /// column name makes the indexer throw ArgumentException.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MoneyFinal_Group(object row)
        {
            // Casting fails here the same way as in the machine method if the argument is not a
            // DataRow.
            DataRow dr = (DataRow)row;
            // The decimal size of 18 and the precision and scale of 0 are the same for every year
            // value. Any change to a year column's type in the table has to be reflected here for
            // all 25 entries.
            SqlParameter[] Params ={
            new SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colTreeID]),
			                            new SqlParameter("@YP1", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP1]),
            new SqlParameter("@YP2", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP2]),
            new SqlParameter("@YP3", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP3]),
            new SqlParameter("@YP4", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP4]),
            new SqlParameter("@YP5", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP5]),
            new SqlParameter("@YP6", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP6]),
                            new SqlParameter("@YP7", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP7]),
            new SqlParameter("@YP8", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP8]),
            new SqlParameter("@YP9", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP9]),
            new SqlParameter("@YP10", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP10]),
            new SqlParameter("@YP11", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP11]),
            new SqlParameter("@YP12", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP12]),
            new SqlParameter("@YP13", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP13]),
                            new SqlParameter("@YP14", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP14]),
            new SqlParameter("@YP15", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP15]),
            new SqlParameter("@YP16", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP16]),
            new SqlParameter("@YP17", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP17]),
            new SqlParameter("@YP18", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP18]),
            new SqlParameter("@YP19", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP19]),
            new SqlParameter("@YP20", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP20]),
            new SqlParameter("@YP21", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP21]),
                            new SqlParameter("@YP22", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP22]),
            new SqlParameter("@YP23", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP23]),
            new SqlParameter("@YP24", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP24]),
            new SqlParameter("@YP25", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyFinalTimeCol.colYP25]),
			                               };
            return Params;
        }
        #endregion
        #region 工程变动情况所使用的参数

        /// <summary>
        /// 定义存储过程中的参数
        /// </summary>
        public static SqlParameter[] get_UPDATE_MoneyFlowSetUp(object row)
        {
            // The row must come from a table that carries the PrjmoneyFlowSetUpCols columns. A row
            // from another table throws on the first missing column.
            DataRow dr = (DataRow)row;
            // Five integer settings. These are the same five parameter names as
            // get_UPDATE_MoneyYearinfoSL, but read through PrjmoneyFlowSetUpCols. A procedure
            // written for either method can take either array, provided both column classes keep
            // the same meaning.
            SqlParameter[] Params ={
			                             new SqlParameter("@level", SqlDbType.Int, 4, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjmoneyFlowSetUpCols.Collevel]),
			                             new SqlParameter("@yearsum", SqlDbType.Int, 4, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjmoneyFlowSetUpCols.Colyearsum]),
			                             new SqlParameter("@FoundationLevel", SqlDbType.Int, 4, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjmoneyFlowSetUpCols.ColFoundationLevel]),
			                             new SqlParameter("@PeopleLevel", SqlDbType.Int, 4, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjmoneyFlowSetUpCols.ColPeopleLevel]),
                                         new SqlParameter("@DependentLevel", SqlDbType.Int, 4, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjmoneyFlowSetUpCols.ColDependentLevel]),
			                         };
            return Params;
        }

        /// <summary>
        /// Builds the financing options for the final summary: four decimal percentages or fees,
        /// then three bit flags.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MoneyFinalinfoSL(object row)
        {
            // A row that is not a DataRow throws InvalidCastException here.
            DataRow dr = (DataRow)row;
            // @CaptionPercent is read from ColCaption and @BankMoneyPercent from ColbankMoney.
            // Parameter names and column names differ here, so look up the column class, not the
            // parameter name, when tracing a value. The three Bit parameters take whatever the
            // cell holds; a non-boolean value is only checked when the command runs.
            SqlParameter[] Params ={                                                                         	
                                      new SqlParameter("@CaptionPercent", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjAllGysinforSLCols.ColCaption]),
            new SqlParameter("@BankMoneyPercent", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjAllGysinforSLCols.ColbankMoney]),
            new SqlParameter("@basefeeP", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjAllGysinforSLCols.ColbaseFeeP]),
            new SqlParameter("@pricedifffee", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjAllGysinforSLCols.ColPriceDiffFee]),
            new SqlParameter("@IsByhand", SqlDbType.Bit, 1, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjAllGysinforSLCols.ColIsByhand]),
		                         new SqlParameter("@ComputeByMoneyYear", SqlDbType.Bit, 1, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjAllGysinforSLCols.ColComputeByMoneyYear]),
		                                                            new SqlParameter("@Gys2007NewWay", SqlDbType.Bit, 1, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjAllGysinforSLCols.ColGys2007NewWay]),  
			                         };
            // The array is built fresh on each call.
            return Params;
        }

        /// <summary>
        /// 定义存储过程中的参数
        /// </summary>
        public static SqlParameter[] get_UPDATE_MoneyYearinfoSL(object row)
        {
            // The row must be a DataRow whose table carries the PrjmoneyinformSLCols columns.
            DataRow dr = (DataRow)row;
            // Same five integer parameters, in the same order, as get_UPDATE_MoneyFlowSetUp. Keep
            // the two lists in step if the procedure signature changes.
            SqlParameter[] Params ={
			                             new SqlParameter("@level", SqlDbType.Int, 4, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjmoneyinformSLCols.Collevel]),
			                             new SqlParameter("@yearsum", SqlDbType.Int, 4, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjmoneyinformSLCols.Colyearsum]),
			                             new SqlParameter("@FoundationLevel", SqlDbType.Int, 4, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjmoneyinformSLCols.ColFoundationLevel]),
			                             new SqlParameter("@PeopleLevel", SqlDbType.Int, 4, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjmoneyinformSLCols.ColPeopleLevel]),
                                         new SqlParameter("@DependentLevel", SqlDbType.Int, 4, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjmoneyinformSLCols.ColDependentLevel])
			                         };
            // The array is built fresh on each call.
            return Params;
        }

        /// <summary>
        /// 工程变动情况
        /// </summary>
        public static SqlParameter[] get_UPDATE_MoneyPeopleMove(object row)
        {
            // The row must be a DataRow with every PrjMoneyPeopleMoveCols column present. Any
            // missing column throws ArgumentException before the array is built.
            DataRow dr = (DataRow)row;
            // The VarChar sizes here are treecode 100, code 50, name 100, formula 200, unit 20 and
            // memo 500. Because a Size is set, a longer string is cut to that length when sent.
            // For example, a 250-character formula arrives as its first 200 characters. Also,
            // VarChar is not Unicode, so characters outside the server code page may not survive.
            SqlParameter[] Params ={
			                             new SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyPeopleMoveCols.Coltreeid]),
			                             new SqlParameter("@totol", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyPeopleMoveCols.Coltotol]),
			                             new SqlParameter("@treecode", SqlDbType.VarChar, 100, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyPeopleMoveCols.Coltreecode]),
		                                        new SqlParameter("@code", SqlDbType.VarChar, 50, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyPeopleMoveCols.Colcode]),
				                                                            new SqlParameter("@name", SqlDbType.VarChar, 100, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyPeopleMoveCols.Colname]),
				                                        new SqlParameter("@formula", SqlDbType.VarChar, 200, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyPeopleMoveCols.Colformula]),
				                                        new SqlParameter("@unit", SqlDbType.VarChar, 20, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyPeopleMoveCols.ColUnit]),
				                                         new SqlParameter("@codesort", SqlDbType.Int, 4, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyPeopleMoveCols.Colcodesort]),
				                                        new SqlParameter("@memo", SqlDbType.VarChar, 500, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyPeopleMoveCols.Colmemo]),
				                                        new SqlParameter("@amount", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyPeopleMoveCols.Colamount]),
				                                        new SqlParameter("@price", SqlDbType.Decimal, 18, ParameterDirection.Input, false /* is nullable */, 0 /* byte precision */, 0 /* byte scale */, string.Empty, DataRowVersion.Proposed, dr[PrjMoneyPeopleMoveCols.Colprice])
			                         };
            // The array is built fresh on each call and holds the values as they were when it was
            // built.
            return Params;
        }
        #endregion
		#endregion
	}
}
