using System.Data;
namespace ZalbeRex.Static
{
    /// <summary>
    /// Identifies which sheet a clipboard payload was copied from, so a paste can be matched to a
    /// compatible target. Values are grouped by range: 1-4 for the general tables, 5-25 for budget
    /// analysis and quota compilation, and 101 and up for base-quota templates. Values 17-19 are
    /// not assigned, so new members should take an unused number rather than reuse one.
    /// </summary>
    public enum ClipBoardFormatEnum
    {
        /// <summary>
        /// 无
        /// </summary>
        None = 0,
        /// <summary>
        /// 主表
        /// </summary>
        ManualMain = 1,
        /// <summary>
        /// 从表
        /// </summary>
        ManualDetail = 2,
        /// <summary>
        /// 材料表
        /// </summary>
        MaterialDetail = 3,
        /// <summary>
        /// 机械从表
        /// </summary>
        MachineMain = 4,

        #region 建设单位预算分析

        /// <summary>
        /// 建设单位预算表单价站
        /// </summary>
        EngineePrice = 5,
        /// <summary>
        /// 建设单位预算表定额站
        /// </summary>
        EngineeRation = 6,
        /// <summary>
        /// 实体类Stone
        /// </summary>
        Stone =7,
        /// <summary>
        /// 材料库
        /// </summary>
        Assort =8,

        #endregion 建设单位预算分析

        #region 概算定额编制

        /// <summary>
        /// 取土费计算
        /// </summary>
        FetchFee = 9,
        /// <summary>
        /// 附加定额
        /// </summary>
        AppentRation =10,
        /// <summary>
        /// 土石方价差
        /// </summary>
        SBDriveFee =11,
        /// <summary>
        /// 材料价差
        /// </summary>
        MaterialDriveFee =12,
        /// <summary>
        /// 材料费分析_施工机械台班或交通先用的材料 
        /// </summary>
        MaterialDFS_F = 13,
        /// <summary>
        /// 材料费分析_仪器仪表消耗性材料
        /// </summary>
        MaterialDFS_S = 14,
        /// <summary>
        /// 石料场单价概算总表
        /// </summary>
        StoneTree = 15,
        /// <summary>
        /// 02000 工程划分和工程量计算
        /// </summary>
        StepGYS = 16,
        /// <summary>
        /// 02000 工程划分和工程量计算附料
        /// </summary>
        StepGYSStellFix =20,
        /// <summary>
        /// 02000 机械附料
        /// </summary>
        StepGYSmachineFix = 21,
        /// <summary>
        /// 02000 工程划分和工程量计算附料
        /// </summary>
        StepGYSfoundation = 22,
        /// <summary>
        /// 02000 临时工程及工料定额
        /// </summary>
        StepGYStempFee =23,
        /// <summary>
        /// 02000 附加费用
        /// </summary>
        StepGYSDepend =24,
        /// <summary>
        /// 02000 电力费用
        /// </summary>
        StepGYSE =25,
        #endregion 概算定额编制

        #region 基础定额剪贴板编码

        /// <summary>
        /// 机械基础定额剪贴板 
        /// </summary>
        MachineDetailFoundation =101,
        /// <summary>
        /// 工程定额剪贴板 
        /// </summary>
        RationDetailFoundation =102,
        /// <summary>
        /// 材料库
        /// </summary>
        AssortDetailFoundation =103,
        /// <summary>
        /// 取土费计算模板
        /// </summary>
        FetchFeeFoundation =104,

        #endregion 基础定额剪贴板编码

    }

    /// <summary>
    /// Describes the shape of the clipboard content rather than its source sheet. DataSet is the
    /// only member and starts at 1, so a default value of 0 matches no member and can be told apart
    /// from a real payload.
    /// </summary>
    public enum ClipBoardObjectTypeEnum
    {
        /// <summary>
        /// 多个相同实体的组合T[]
        /// </summary>
        DataSet = 1,
    }
}
