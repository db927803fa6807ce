namespace ZalbeRex.PageControls.DFSCal
{
    /// <summary>
    /// 项目类型，与 FormItem._type 的取值相同(由数据库名前缀决定：SD→1，GS→2，其他→4)。
    /// Kept as int constants because FormItem compares them with its int _type.
    /// </summary>
    public class ItemType
    {
        /// <summary>
        /// 水电概算
        /// </summary>
        public const int MainDb = 1;
        /// <summary>
        /// 水利概算
        /// </summary>
        public const int SLDb_HYDRUAL = 2;
        /// <summary>
        /// 水电报价(风电、光伏)
        /// </summary>
        public const int SLDb_POWER_ELECTRIC = 4;
    }
}
