using System.Windows.Forms;
namespace ZalbeRex.PrjMachine
{
    /// <summary>
    /// 部件明细列
    /// </summary>
    public class PrjMachineDetailCols
    {
        /// <summary>
        /// 工具及部件购置列编号
        /// </summary>
        public static int ColGLjCode = 0;
        /// <summary>
        /// 明细表编号
        /// </summary>
        public static int ColDetailCode = 1;
        /// <summary>
        /// 部件名称
        /// </summary>
        public static int ColName = 2;
        /// <summary>
        /// 皮带根数
        /// </summary>
        public static int ColbeltNumber = 3;
        /// <summary>
        /// 单位
        /// </summary>
        public static int ColUnit = 4;
        /// <summary>
        /// 原价
        /// </summary>
        public static int ColPrice = 5;
        /// <summary>
        /// 安全限价
        /// </summary>
        public static int ColLimitPrice = 6;
        /// <summary>
        /// 旧件台数
        /// </summary>
        public static int ColOldAmount = 7;
        /// <summary>
        /// 转化系数
        /// </summary>
        public static int ColChangeFormula = 8;
        /// <summary>
        /// 新件台数
        /// </summary>
        public static int ColNewAmount = 9;
        /// <summary>
        /// 部件类型
        /// </summary>
        public static int ColType = 10;
    }
}
