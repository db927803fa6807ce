using System.Windows.Forms;

namespace ZalbeRex.Dialog.DlgInsertDetail
{
    /// <summary>
    /// Holds the settings for one lookup query, which the dialog copies through Clone. Every field
    /// starts as null.
    /// </summary>
    public class StructForSelect
    {
        public object gljCode = null;
        public object ISZero = null;
        public object selfTableGlJcode = null;
        public object ISLike = null;
        public object TableName = null;
        public object SelectType = null;
        public object TableColGlj = null;
        public object SelWhere = null;

        /// <summary>
        /// Copies each field into a new instance so one query setting can be changed without
        /// touching the other. The copy is shallow: the fields are objects, so a mutable value
        /// stays shared by both copies. A field added to this class must also be copied here, or
        /// the clone silently leaves it null.
        /// </summary>
        public StructForSelect Clone()
        {
            StructForSelect re = new StructForSelect();
            re.gljCode = this.gljCode;
            re.selfTableGlJcode = this.selfTableGlJcode;
            re.ISZero = this.ISZero;
            re.ISLike = this.ISLike;
            re.TableName = this.TableName;
            re.SelectType = this.SelectType;
            re.TableColGlj = this.TableColGlj;
            re.SelWhere = this.SelWhere;

            return re;
        }
    }

    /// <summary>
    /// 构建已选择项(已选择项UI展示的控制)
    /// </summary>
    public class StructSelectedColsFilter
    {
        /// <summary>
        /// 编码
        /// </summary>
        public bool ShowID =true;
        /// <summary>
        /// 名称
        /// </summary>
        public bool ShowName = true;
        /// <summary>
        /// 单位
        /// </summary>
        public bool ShowUnit = true;
        /// <summary>
        /// 单价
        /// </summary>
        public bool ShowPrice = true;
        /// <summary>
        /// 金额
        /// </summary>
        public bool ShowAmount = true;
        /// <summary>
        /// 是否代购
        /// </summary>
        public bool ShowType = true;
        /// <summary>
        /// 发单人
        /// </summary>
        public bool ShowEdrl = true;
    }

    /// <summary>
    /// Page values are bits that combine with bitwise OR into one mask, and a page is tested with
    /// AND. For example, Meterial | Machine gives 6, and (6 &amp; Machine) != 0 shows the machine
    /// page.
    /// </summary>
    public class ShowPageFlag
    {
        /// <summary>
        /// 手写
        /// </summary>
        public static readonly int Manual = 1;
        /// <summary>
        /// 材料
        /// </summary>
        public static readonly int Meterial = 2;
        /// <summary>
        /// 机械
        /// </summary>
        public static readonly int Machine = 4;
        /// <summary>
        /// 半成品库
        /// </summary>
        public static readonly int Semi = 16;
        /// <summary>
        /// 工料机配比
        /// </summary>
        public static readonly int FoundationRation = 32;
        /// <summary>
        /// 辅助材料配比
        /// </summary>
        public static readonly int AppendRation = 64;
        /// <summary>
        /// 分供商
        /// </summary>
        public static readonly int SubPrice = 128;
        /// <summary>
        /// 按规格型号取价
        /// </summary>
        public static readonly int Assort = 8;
        /// <summary>
        /// 其他
        /// </summary>
        public static readonly int Other = 256;
    }
}
