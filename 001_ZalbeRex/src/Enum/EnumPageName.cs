using System;

namespace ZalbeRex.Enum
{
    ///<summary> 
    /// 界面标签名
    /// </summary>
    public class EnumPageName
    {
        /// <summary>
        /// 项目属性 标签名
        /// </summary>
        public static readonly string Property = "项目属性";
        /// <summary>
        /// 基础单价 人工费 标签名
        /// </summary>
        public static readonly string ManualCal = "人工单价";
        /// <summary>
        /// 基础单价 人工费 标签名
        /// </summary>
        public static readonly string ManualCalSD = "人工单价水电";
        /// <summary>
        /// 基础单价 人工费 标签名
        /// </summary>
        public static readonly string ManualCalFD = "人工单价风电";
        /// <summary>
        /// 基础单价 人工费 标签名
        /// </summary>
        public static readonly string ManualCalGF = "人工单价光伏";
        /// <summary>
        /// 基础单价 材料料价格
        /// </summary>
        public static readonly string MaterialCal = "材料单价";
        /// <summary>
        /// 基础单价 材料运杂费
        /// </summary>
        public static readonly string MaterialDriveCal = "材料运杂费";
        /// <summary>
        /// 基础单价 机械单价 标签名
        /// </summary>
        public static readonly string MachineCal = "机械单价";
        /// <summary>
        /// 基础单价 电风水
        /// </summary>
        public static readonly string DFSCal = "电风水";
        /// <summary>
        /// 基础单价 配合比 标签名
        /// </summary>
        public static readonly string Assort = "配合比";
        /// <summary>
        /// 工程单价
        /// </summary> 
        public static readonly string EngineePrice = "工程单价";
        /// <summary>
        /// 工程单价 补充定额计算 标签名
        /// </summary>
        public static readonly string Appendration = "补充定额";
        /// <summary>
        /// 工程单价 取费管理 标签名
        /// </summary>        
        public static readonly string FetchFee = "取费管理";
        /// <summary>
        /// 砂石料工序单价
        /// </summary> 
        public static readonly string SSL = "砂石料";
        /// <summary>
        /// 设备运杂费
        /// </summary> 
        public static readonly string SBDriveFee = "设备运杂费";
        /// <summary>
        /// 分部概算
        /// </summary> 
        public static readonly string StepGYS = "分部概算";
        /// <summary>
        /// 水力发电工程枢纽建筑物 建筑工程
        /// </summary>
        public static readonly string StepGYSFoundation = "建筑工程";
        /// <summary>
        /// 水力发电工程列支机电设备及安装工程
        /// </summary>
        public static readonly string StepGYSMachineFix = "机电设备及安装工程";
        /// <summary>
        /// 水力发电工程列支金属结构设备及安装工程
        /// </summary>
        public static readonly string StepGYSStellFix = "金属结构设备及安装工程";
        /// <summary>
        /// 水力发电工程列支临时工程
        /// </summary>
        public static readonly string StepGYSTempFee = "施工临时工程";
        /// <summary>
        /// 水力发电工程列支独立费用
        /// </summary>
        public static readonly string StepGYSOtherFee = "独立费用";
        /// <summary>
        /// 水力发电工程列支环境保护工程(含水土保持工程)
        /// </summary>
        public static readonly string StepGYSEnvProtectEng = "环境保护工程";
        /// <summary>
        /// 水力发电工程列支枢纽建筑物(建设征地和移民安置投资)
        /// </summary>
        public static readonly string StepGYSConstructAndMove = "建设征地和移民投资";
        /// <summary>
        /// 水力发电工程列支基础单价
        /// </summary>
        public static readonly string BasePrice = "基础单价";
        /// <summary>
        /// 水力发电工程列支工程单价
        /// </summary>
        public static readonly string AllEngineerPrice = "工程单价";
        /// <summary>
        /// 水力发电工程列支概算汇总
        /// </summary>
        public static readonly string FinalGYS = "概算汇总";
        /// <summary>
        /// 水力发电工程列支分年度投资
        /// </summary>
        public static readonly string MoneyYear = "分年度投资";
        /// <summary>
        /// 水力发电工程列支资金流量
        /// </summary>
        public static readonly string MoneyFlow = "资金流量";
        /// <summary>
        /// 水力发电工程列支移民环境投资
        /// </summary>
        public static readonly string peopleMove = "移民环境投资";
        /// <summary>
        /// 水力发电工程列支总概算
        /// </summary>
        public static readonly string AllGYS = "总概算";
        /// <summary>
        /// 报表输出
        /// </summary>
        public static readonly string Report = "报表输出";
        /// <summary>
        /// 方案比选
        /// </summary>
        public static readonly string ItemCompare = "方案比选";
    }
}
