using System.Data.SqlClient;
using ZalbeRex.Static;

namespace ZalbeRex.PrjDfShui
{
    /// <summary>
    /// Data access for the air-compressor grid under a wind-price item; rows are keyed by the
    /// parent item's material code and tagged with sort DFSMachine.KYJ. Twin of PrjFMachineSBCal:
    /// the summed compressor fee feeds the _WindMachinefee parameter.
    /// </summary>
    public class PrjFMachineKYJCal : PrjDfsItemMachineCal
    {
        protected override SqlParameter[] SelectParameters(object row) { return ParameterDefine.get_SELECT_FMachineKYJ(row); }
        protected override SqlParameter[] DeleteParameters(object row) { return ParameterDefine.get_DELETE_FMachineKYJ(row); }
        protected override SqlParameter[] UpdateParameters(object row) { return ParameterDefine.get_update_FMachineKYJ(row); }
        protected override SqlParameter[] InsertParameters(object row) { return ParameterDefine.get_insert_FMachineKYJ(row); }
        protected override int MachineSort { get { return DFSMachine.KYJ; } }
        protected override string AddDialogName { get { return "添加空压机"; } }

        /// <summary>
        /// 支撑部分台班费
        /// </summary>
        /// <param name="grid"></param>
        public override void setParGrid(BaseGrid grid)
        {
            // Pushes the summed machine fee into the parameter grid's _WindMachinefee row,
            // then recomputes the unit fee from it.
            double fee = SumMachineHourFee(MaterialCode(grid));
            BaseGrid par = TheModule.m_PrjFpar.TheGrid;
            par[getRow("_WindMachinefee", par, PrjFParCalCols.ColFldEle_SPell),
                par.Cols.Fixed + PrjFParCalCols.ColFldEle_Num, true] = fee;

            TheModule.m_PrjFpar.SetWindFee(par);
        }
    }
}
