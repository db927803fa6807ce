/*
 * Holds per-column visibility switches for the insert-detail dialog, plus bit flags naming which
 * pages to show. The visibility switches start true, so every column is shown until a caller
 * clears one.
 */
using System;

namespace ZalbeRex.Foundation.Dialog.DlgInsertDetail
{
    /// <summary>
    /// 插入定额右侧 选择列  定额表右侧选择列过滤器。包含支队了过滤器中选择过滤器的列
    /// </summary>
    public class StructSelectedColsFilter
    {
        /// <summary>
        /// Each switch defaults to true; a new instance shows all seven columns.
        /// </summary>
        public Boolean ShowID = true;
        public Boolean ShowName = true;
        public Boolean ShowUnit = true;
        public Boolean ShowPrice = true;
        public Boolean ShowAmount = true;
        public Boolean ShowType = true;
        public Boolean ShowEdrl = true;
    }

    /// <summary>
    /// src和引入源定额插入定额标志，显示取自细目点击时选中页的显示，src则所对应的所有页都显示
    /// </summary>
    public class ShowPageFlag
    {
        /// <summary>
        /// Each flag is a distinct power of two, so pages combine with bitwise OR and are tested
        /// with AND. Example: Manual | Machine = 5, and (5 &amp; Machine) != 0 shows the machine
        /// page.
        /// </summary>
        public static readonly int Manual = 1;
        public static readonly int Meterial = 2;
        public static readonly int Machine = 4;
        public static readonly int Assort = 8;
        public static readonly int Semi = 16;
        public static readonly int FoundationRation = 32;
        public static readonly int AppendRation = 64;
        public static readonly int SubPrice = 128;
        public static readonly int Other = 256;
    }
}
