using System.Data.SqlClient;
using ZalbeRex.Static;

namespace ZalbeRex.PrjDfShui
{
    /// <summary>
    /// Data access for the diesel generator grid of the electricity price; rows belong to the
    /// electricity code C110010 and are tagged with sort DFSMachine.CYJ. Twin of PrjFMachineSBCal:
    /// the summed machine fee feeds the _EngineTotalFee parameter of the electricity price.
    /// </summary>
    public class PrjDMachineCal : PrjDfsMachineCal
    {
        /// <summary>
        /// 电价的工料机编号
        /// </summary>
        public static readonly string DGljCode = "C110010";

        public PrjDMachineCal()
            : base("ColID|ColMaterialCode|机械代号|机械名称|单位|额定容量|单价|数量|合价|sort")
        {
        }

        protected override SqlParameter[] SelectParameters(object row) { return ParameterDefine.get_SELECT_DMachine(row); }
        protected override SqlParameter[] DeleteParameters(object row) { return ParameterDefine.get_DELETE_DMachine(row); }
        protected override SqlParameter[] UpdateParameters(object row) { return ParameterDefine.get_update_DMachine(row); }
        protected override SqlParameter[] InsertParameters(object row) { return ParameterDefine.get_insert_DMachine(row); }
        protected override int MachineSort { get { return DFSMachine.CYJ; } }
        protected override string AddDialogName { get { return "添加柴油发电机"; } }
        protected override string MaterialCode(BaseGrid grid) { return DGljCode; }

        /// <summary>
        /// The electricity parameter grid: the page keeps it in UserData of the diesel grid.
        /// </summary>
        private BaseGrid ParGrid(BaseGrid grid)
        {
            BaseGrid par = grid == null ? null : grid.UserData as BaseGrid;
            if (par == null)
                par = TheModule.m_PrjDPar.TheGrid;
            return par;
        }

        /// <summary>
        /// 柴油发电机组(台)时总费用：写入电价参数 _EngineTotalFee，再重新计算电价
        /// </summary>
        public override void setParGrid(BaseGrid grid)
        {
            double fee = SumMachineHourFee(DGljCode);
            BaseGrid par = ParGrid(grid);
            if (par == null) return;
            int row = TheModule.m_PrjDPar.getRow("_EngineTotalFee", par);
            if (row >= par.Rows.Fixed)
                par[row, par.Cols.Fixed + PrjDParCalCols.ColFldEle_Num, true] = fee;
            TheModule.m_PrjDPar.ComputeDfee(par);
        }
    }
}
