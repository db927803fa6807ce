/*
 * Holds the page names as static string fields, each ending in "_平台", so pages such as
 * StepGsControl take their names from here. Some fields share a value, so a value alone does not
 * always tell which field it came from.
 */
using System;
using System.Drawing.Drawing2D;

namespace ZalbeRex.Foundation.Enum
{
    /// <summary>
    /// String constants naming the pages, not an enum. StepGsControl builds its grid name by
    /// appending "_Grid" to StepGYS. Being static readonly rather than const, the values are read
    /// at run time and not copied into calling code.
    /// </summary>
    public class EnumPageName       //定义枚举变量
    {
        public static readonly string Property="项目属性_平台";
        public static readonly string ManualCal = "人工单价_平台";
        public static readonly string MaterialCal = "材料单价_平台";
        public static readonly string MachineCal = "机械单价_平台";
        public static readonly string DFSCal = "电风水_平台";
        public static readonly string Assort = "配合比_平台";
        public static readonly string EngineePrice = "工程单价_平台";
        public static readonly string Appendration = "补充定额_平台";
        public static readonly string FetchFee = "取费管理_平台";
        public static readonly string SSL = "砂石料_平台";
        public static readonly string SBDriveFee = "设备运杂费_平台";
        public static readonly string StepGYS = "分部概算_平台";
        public static readonly string StepGYSFoundation = "建筑工程清单_平台";
        public static readonly string StepGYSMachineFix = "机电设备及安装工程清单_平台";
        public static readonly string StepGYSStellFix = "金属结构设备及安装工程清单_平台";
        public static readonly string StepGYSTempFee = "施工临时工程_平台";
        public static readonly string StepGYSOtherFee = "独立费用_平台";
        public static readonly string StepGYSEnvProtectEng = "环境保护工程_平台";
        public static readonly string StepGYSConstructAndMove = "建设征地和移民投资_平台";
        public static readonly string BasePrice = "基础单价_平台";
        /// <summary>
        /// Same text as EngineePrice, so comparing a page name with either field matches both.
        /// </summary>
        public static readonly string AllEngineerPrice = "工程单价_平台";
        public static readonly string FinalGYS = "概算汇总_平台";
        public static readonly string MoneyYear = "分年度投资_平台";
        public static readonly string MoneyFlow = "资金流量_平台";
        public static readonly string peopleMove = "移民环境投资_平台";
        public static readonly string AllGYS = "总概算_平台";
        public static readonly string Report = "报表输出_平台";
        /// <summary>
        /// Same text as Report, so the two cannot be told apart by value.
        /// </summary>
        public static readonly string Other = "报表输出_平台";
        public static readonly string Foundation = "定额管理_平台";
        public static readonly string RationChange = "定额调整_平台";

        /// <summary>
        /// All members are static, so an instance carries nothing.
        /// </summary>
        public EnumPageName() {}
    }
}
