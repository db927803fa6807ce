using System.Data.SqlClient;
using ZalbeRex.Static;

namespace ZalbeRex.PrjDfShui
{
    /// <summary>
    /// Data access for the pump grid under a water-price item; rows are keyed by the parent item's
    /// material code and tagged with sort DFSMachine.SB. Twin of PrjFMachineSBCal: the summed pump
    /// fee feeds the _BengMachineFee parameter of the water price.
    /// </summary>
    public class PrjSMachineSBCal : PrjDfsItemMachineCal
    {
        protected override SqlParameter[] SelectParameters(object row) { return ParameterDefine.get_SELECT_SMachineSB(row); }
        protected override SqlParameter[] DeleteParameters(object row) { return ParameterDefine.get_DELETE_SMachineSB(row); }
        protected override SqlParameter[] UpdateParameters(object row) { return ParameterDefine.get_update_SMachineSB(row); }
        protected override SqlParameter[] InsertParameters(object row) { return ParameterDefine.get_insert_SMachineSB(row); }
        protected override int MachineSort { get { return DFSMachine.SB; } }
        protected override string AddDialogName { get { return "添加水泵"; } }

        /// <summary>
        /// 支撑部分台班费
        /// </summary>
        /// <param name="grid"></param>
        public override void setParGrid(BaseGrid grid)
        {
            // Pushes the summed machine fee into the parameter grid's _BengMachineFee row,
            // then recomputes the unit fee from it.
            double fee = SumMachineHourFee(MaterialCode(grid));
            BaseGrid par = TheModule.m_PrjSpar.TheGrid;
            par[getRow("_BengMachineFee", par, PrjSParCalCols.ColFldEle_SPell),
                par.Cols.Fixed + PrjSParCalCols.ColFldEle_Num, true] = fee;

            TheModule.m_PrjSpar.SetWaterFee(par);
        }
    }
}
