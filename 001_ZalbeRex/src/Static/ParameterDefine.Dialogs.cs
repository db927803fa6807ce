/*
 * Builds SqlParameter arrays for the insert, update and delete commands behind several dialog
 * grids. Each method reads one DataRow and copies its column values into parameters whose names
 * match the database command's arguments. Every method takes the row as object, casts it with as,
 * and reads each value once while building the array, so later edits to the row do not reach an
 * array already returned. Insert builders declare the key as an Output parameter with no value,
 * for the database to fill. Update builders send that key as Input from the row, and delete
 * builders send only the key. No state is shared between calls, and each call returns a new array.
 */
using System;
using System.Data.SqlClient;
using System.Data ;



namespace ZalbeRex
{
    namespace Static

    {
        public partial class ParameterDefine
        {

            #region 竞价分析里面调拨运输费用的用工用量统计表格
            public static SqlParameter[] get_INSERT_MoneyPeopleMove(object row)
            {
                // If row is not a DataRow, or is null, the as cast yields null. The first indexer
                // access below then throws NullReferenceException rather than an
                // InvalidCastException. The same holds in every builder in this class.
                DataRow CurRow = row as DataRow;
                // The constructor arguments are name, type, size, direction, IsNullable,
                // precision, scale, source column, source version and value. Because source column
                // is null, the Proposed source version only matters if a caller later sets
                // SourceColumn for a data adapter. The value is read once from the row's default
                // version: the proposed value while the row is in an edit, and the current one
                // otherwise. A column holding DBNull is sent as SQL NULL, and the false IsNullable
                // flag does not stop that, since SqlClient does not validate values against it.
                SqlParameter[] para = new SqlParameter[]
			{
				new SqlParameter("@TreeID", SqlDbType.Int,4, ParameterDirection.Output,false, 0, 0,null,DataRowVersion.Proposed, null),
				new SqlParameter("@totol", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Coltotol]),
				new SqlParameter("@code", SqlDbType.NVarChar,50, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colcode]),
				new SqlParameter("@unit", SqlDbType.NVarChar,20, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[PrjMoneyYyear.PrjMoneyPeopleMoveCols.ColUnit]),
				new SqlParameter("@treecode", SqlDbType.NVarChar,100, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Coltreecode]),
				new SqlParameter("@name", SqlDbType.NVarChar,100, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colname]),
				new SqlParameter("@formula", SqlDbType.NVarChar,200, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colformula]),
				new SqlParameter("@memo", SqlDbType.NVarChar,500, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colmemo]),
				new SqlParameter("@amount", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colamount]),
				new SqlParameter("@price", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colprice]),
				new SqlParameter("@codesort", SqlDbType.Int,4, ParameterDirection.Input,false,0, 0, null, DataRowVersion.Proposed, CurRow[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colcodesort])
			};

                return para;
            }
            public static SqlParameter[] get_DELETE_MoneyPeopleMove(object row)
            {
                DataRow CurRow = row as DataRow;
                SqlParameter[] para = new SqlParameter[]
			{
				new SqlParameter("@TreeID", SqlDbType.Int,4, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Coltreeid]),

			};

                return para;
            }
            #endregion

            #region 计算工程机械使用费
            public static SqlParameter[] get_UPDATE_Machine_firstFee(object row)
            {
                // Column keys for this grid come from Dialog.PrjComputeMachineFeeCol; a key
                // missing from the row's table makes the indexer throw before any parameter is
                // returned.
                DataRow CurRow = row as DataRow;
                SqlParameter[] para = new SqlParameter[]
			    {
				    new SqlParameter("@price", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.PrjComputeMachineFeeCol.price]),
				    new SqlParameter("@usedOldPercent", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.PrjComputeMachineFeeCol.usedOldPercent]),
				    new SqlParameter("@yearUsed", SqlDbType.Int,4, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.PrjComputeMachineFeeCol.yearUsed]),
				    new SqlParameter("@WorkTimePerYear", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.PrjComputeMachineFeeCol.WorkTimePerYear]),
				    new SqlParameter("@LifeWorkTime", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.PrjComputeMachineFeeCol.LifeWorkTime]),
				    new SqlParameter("@BaseUsedOldFee", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.PrjComputeMachineFeeCol.BaseUsedOldFee]),
				    new SqlParameter("@RepariFee", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.PrjComputeMachineFeeCol.RepariFee]),
				    new SqlParameter("@BigRepairTimes", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.PrjComputeMachineFeeCol.BigRepairTimes]),
				    new SqlParameter("@RepairFeePercentOnetime", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.PrjComputeMachineFeeCol.RepairFeePercentOnetime]),
				    new SqlParameter("@RepairFeePercentAllTime", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.PrjComputeMachineFeeCol.RepairFeePercentAllTime]),
				    new SqlParameter("@ChangeMachineFee", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.PrjComputeMachineFeeCol.ChangeMachineFee]),
				    new SqlParameter("@ChangeMachineFeePercent", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.PrjComputeMachineFeeCol.ChangeMachineFeePercent]),
				    new SqlParameter("@FixAndUnFixFee", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.PrjComputeMachineFeeCol.FixAndUnFixFee]),
				    new SqlParameter("@FixAndUnFixFeePercent", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.PrjComputeMachineFeeCol.FixAndUnFixFeePercent]),
				    new SqlParameter("@FirstFee", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.PrjComputeMachineFeeCol.FirstFee]),
				    new SqlParameter("@gljcode", SqlDbType.NVarChar,20, ParameterDirection.Input,true,0, 0, null, DataRowVersion.Proposed, CurRow[Dialog.PrjComputeMachineFeeCol.gljcode])
			    };

                return para;
            }
            #endregion

            #region 计算基本费用——办公家具费
            public static SqlParameter[] get_UPDATE_OfficeFee(object row)
            {
                DataRow CurRow = row as DataRow;
                SqlParameter[] para = new SqlParameter[]
			    {
				    new SqlParameter("@colU", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgOfficeAndHouse.PrjOfficeAndouseCols.colU]),
				    new SqlParameter("@colP", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgOfficeAndHouse.PrjOfficeAndouseCols.colP]),
				    new SqlParameter("@colN", SqlDbType.Int,4, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgOfficeAndHouse.PrjOfficeAndouseCols.colN]),
				    new SqlParameter("@colL", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgOfficeAndHouse.PrjOfficeAndouseCols.colL]),
				    new SqlParameter("@colK1", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgOfficeAndHouse.PrjOfficeAndouseCols.colK1]),
				    new SqlParameter("@colK2", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgOfficeAndHouse.PrjOfficeAndouseCols.colK2]),
				    new SqlParameter("@colK3", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgOfficeAndHouse.PrjOfficeAndouseCols.colK3]),
				    new SqlParameter("@colA", SqlDbType.NVarChar,20, ParameterDirection.Input,true,0, 0, null, DataRowVersion.Proposed, CurRow[Dialog.DlgOfficeAndHouse.PrjOfficeAndouseCols.colA])
			    };

                return para;
            }
            #endregion

            #region 工程类别使用信息表格
            public static SqlParameter[] get_UPDATE_DBaseFee(object row)
            {
                DataRow CurRow = row as DataRow;
                SqlParameter[] para = new SqlParameter[]
			    {
				    new SqlParameter("@TreeID", SqlDbType.Int,4, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgBaseDPrice.PrjBaseDPriceTreeCols.TreeID]),
				    new SqlParameter("@treecode", SqlDbType.NVarChar,100, ParameterDirection.Input,false,0, 0, null, DataRowVersion.Proposed,CurRow[Dialog.DlgBaseDPrice.PrjBaseDPriceTreeCols.TreeCode]),
				    new SqlParameter("@name", SqlDbType.NVarChar,100, ParameterDirection.Input,false,0, 0, null, DataRowVersion.Proposed,CurRow[Dialog.DlgBaseDPrice.PrjBaseDPriceTreeCols.Name]),
				    new SqlParameter("@memo", SqlDbType.NVarChar,500, ParameterDirection.Input,false,0, 0, null, DataRowVersion.Proposed,CurRow[Dialog.DlgBaseDPrice.PrjBaseDPriceTreeCols.memo]),
				    new SqlParameter("@timeamount", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgBaseDPrice.PrjBaseDPriceTreeCols.timeamount]),
				    new SqlParameter("@price", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgBaseDPrice.PrjBaseDPriceTreeCols.price])
			    };

                return para;
            }
            public static SqlParameter[] get_insert_DBaseFee(object row)
            {
                DataRow CurRow = row as DataRow;
                SqlParameter[] para = new SqlParameter[]
			    {
				    new SqlParameter("@TreeID", SqlDbType.Int,4, ParameterDirection.Output,false, 0, 0,null,DataRowVersion.Proposed, null),
				    new SqlParameter("@treecode", SqlDbType.NVarChar,100, ParameterDirection.Input,false,0, 0, null, DataRowVersion.Proposed,CurRow[Dialog.DlgBaseDPrice.PrjBaseDPriceTreeCols.TreeCode]),
				    new SqlParameter("@name", SqlDbType.NVarChar,100, ParameterDirection.Input,false,0, 0, null, DataRowVersion.Proposed,CurRow[Dialog.DlgBaseDPrice.PrjBaseDPriceTreeCols.Name]),
				    new SqlParameter("@memo", SqlDbType.NVarChar,500, ParameterDirection.Input,false,0, 0, null, DataRowVersion.Proposed,CurRow[Dialog.DlgBaseDPrice.PrjBaseDPriceTreeCols.memo]),
				    new SqlParameter("@timeamount", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgBaseDPrice.PrjBaseDPriceTreeCols.timeamount]),
				    new SqlParameter("@price", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgBaseDPrice.PrjBaseDPriceTreeCols.price])
			    };

                return para;
            }
            public static SqlParameter[] get_delete_DBaseFee(object row)
            {
                DataRow CurRow = row as DataRow;
                SqlParameter[] para = new SqlParameter[]
			    {
				    new SqlParameter("@TreeID", SqlDbType.Int,4, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgBaseDPrice.PrjBaseDPriceTreeCols.TreeID]),
			    };

                return para;
            }
            #endregion

            #region 计算不计费用的主要材料费和机械费
            public static SqlParameter[] get_UPDATE_PriceNoFeeMaterial(object row)
            {
                DataRow CurRow = row as DataRow;
                SqlParameter[] para = new SqlParameter[]
			    {
				    new SqlParameter("@TreeID", SqlDbType.Int,4, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgNoFeeMaterial.PrjNoFeeMaterialTreeCols.TreeID]),
				    new SqlParameter("@treecode", SqlDbType.NVarChar,100, ParameterDirection.Input,false,0, 0, null, DataRowVersion.Proposed,CurRow[Dialog.DlgNoFeeMaterial.PrjNoFeeMaterialTreeCols.TreeCode]),
				    new SqlParameter("@name", SqlDbType.NVarChar,100, ParameterDirection.Input,false,0, 0, null, DataRowVersion.Proposed,CurRow[Dialog.DlgNoFeeMaterial.PrjNoFeeMaterialTreeCols.Name]),
				    new SqlParameter("@memo", SqlDbType.NVarChar,500, ParameterDirection.Input,false,0, 0, null, DataRowVersion.Proposed,CurRow[Dialog.DlgNoFeeMaterial.PrjNoFeeMaterialTreeCols.memo]),
				    new SqlParameter("@amount", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgNoFeeMaterial.PrjNoFeeMaterialTreeCols.amount]),
				    new SqlParameter("@price", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgNoFeeMaterial.PrjNoFeeMaterialTreeCols.price]),
				    new SqlParameter("@total", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgNoFeeMaterial.PrjNoFeeMaterialTreeCols.total])
			    };

                return para;
            }
            public static SqlParameter[] get_insert_PriceNoFeeMaterial(object row)
            {
                DataRow CurRow = row as DataRow;
                SqlParameter[] para = new SqlParameter[]
			    {
				    new SqlParameter("@TreeID", SqlDbType.Int,4, ParameterDirection.Output,false, 0, 0,null,DataRowVersion.Proposed, null),
				    new SqlParameter("@treecode", SqlDbType.NVarChar,100, ParameterDirection.Input,false,0, 0, null, DataRowVersion.Proposed,CurRow[Dialog.DlgNoFeeMaterial.PrjNoFeeMaterialTreeCols.TreeCode]),
				    new SqlParameter("@name", SqlDbType.NVarChar,100, ParameterDirection.Input,false,0, 0, null, DataRowVersion.Proposed,CurRow[Dialog.DlgNoFeeMaterial.PrjNoFeeMaterialTreeCols.Name]),
				    new SqlParameter("@memo", SqlDbType.NVarChar,500, ParameterDirection.Input,false,0, 0, null, DataRowVersion.Proposed,CurRow[Dialog.DlgNoFeeMaterial.PrjNoFeeMaterialTreeCols.memo]),
				    new SqlParameter("@amount", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgNoFeeMaterial.PrjNoFeeMaterialTreeCols.amount]),
				    new SqlParameter("@price", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgNoFeeMaterial.PrjNoFeeMaterialTreeCols.price]),
				    new SqlParameter("@total", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgNoFeeMaterial.PrjNoFeeMaterialTreeCols.total]),
				    new SqlParameter("@rationID", SqlDbType.Int,4, ParameterDirection.Input,false,0, 0, null, DataRowVersion.Proposed,CurRow[Dialog.DlgNoFeeMaterial.PrjNoFeeMaterialTreeCols.rationid])
			    };

                return para;
            }
            public static SqlParameter[] get_delete_PriceNoFeeMaterial(object row)
            {
                DataRow CurRow = row as DataRow;
                SqlParameter[] para = new SqlParameter[]
			    {
				    new SqlParameter("@TreeID", SqlDbType.Int,4, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.DlgNoFeeMaterial.PrjNoFeeMaterialTreeCols.TreeID]),

			    };

                return para;
            }
            #endregion

            #region 换算明细子表-仪器仪表换算明细
            public static SqlParameter[] get_UPDATE_MachineChangeSort(object row)
            {
                DataRow CurRow = row as DataRow;
                SqlParameter[] para = new SqlParameter[]
                {
                    new SqlParameter("@RationSortOld", SqlDbType.Int,4, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.ChangeMachine.ChangeMachineMainCols.RationSortOld]),
                    new SqlParameter("@ChangeName", SqlDbType.NVarChar,100, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.ChangeMachine.ChangeMachineMainCols.ChanegName]),
                    new SqlParameter("@RationSortNew", SqlDbType.Int,4, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.ChangeMachine.ChangeMachineMainCols.RationSortnew]),
                    new SqlParameter("@memo", SqlDbType.NVarChar,500, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.ChangeMachine.ChangeMachineMainCols.memo]),
                    new SqlParameter("@ChangeSort", SqlDbType.Int,4, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.ChangeMachine.ChangeMachineMainCols.ID])
			    };

                return para;
            }
            public static SqlParameter[] get_INSERT_MachineChangeSort(object row)
            {
                DataRow CurRow = row as DataRow;
                SqlParameter[] para = new SqlParameter[]
                {
                    new SqlParameter("@RationSortOld", SqlDbType.Int,4, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.ChangeMachine.ChangeMachineMainCols.RationSortOld]),
                    new SqlParameter("@ChangeName", SqlDbType.NVarChar,100, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.ChangeMachine.ChangeMachineMainCols.ChanegName]),
                    new SqlParameter("@RationSortNew", SqlDbType.Int,4, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.ChangeMachine.ChangeMachineMainCols.RationSortnew]),
                    new SqlParameter("@memo", SqlDbType.NVarChar,500, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.ChangeMachine.ChangeMachineMainCols.memo]),
                    new SqlParameter("@ChangeSort", SqlDbType.Int,4, ParameterDirection.Output,false, 0, 0,null,DataRowVersion.Proposed, null)

			    };

                return para;
            }
            public static SqlParameter[] get_DELETE_MachineChangeSort(object row)
            {
                DataRow CurRow = row as DataRow;
                SqlParameter[] para = new SqlParameter[]
			    {
				    new SqlParameter("@ChangeSort", SqlDbType.Int,4, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.ChangeMachine.ChangeMachineMainCols.ID]),

			    };
                return para;
            }
            #endregion

            #region 台班编制 换算明细中总换算子表 json F8 赋值
            public static SqlParameter[] get_UPDATE_MachineChangeMain(object row)
            {
                DataRow CurRow = row as DataRow;
                SqlParameter[] para = new SqlParameter[]
                {
                    new SqlParameter("@gljcodenew", SqlDbType.NVarChar,50, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.ChangeMachine.ChangeMachinedetailCols.Gljcodenew]),
                    new SqlParameter("@id", SqlDbType.Int,4, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, CurRow[Dialog.ChangeMachine.ChangeMachinedetailCols.ID])
                   };
                return para;
            }
            #endregion
        }
    }
}
