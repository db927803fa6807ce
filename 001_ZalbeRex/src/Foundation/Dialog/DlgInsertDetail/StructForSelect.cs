/*
 * Bundles parameters for the insert-detail dialog in eight public object fields that callers set
 * and read directly. Clone gives a caller its own holder so it can change fields without altering
 * the source instance.
 */
namespace ZalbeRex.Foundation.Dialog.DlgInsertDetail
{
    /// <summary>
    /// 添加定额dlg 表头参数
    /// </summary>
    public class StructForSelect
    {

        #region 定额参数

        public object gljCode;

        public object ISZero;

        public object selfTableGlJcode ;

        public object ISLike;

        public object TableName;

        public object SelectType;

        public object TableColGlj;

        public object SelWhere;

        #endregion


        /// <summary>
        /// 复制
        /// </summary>
        /// <returns></returns>
        public StructForSelect Clone()
        {
            // Copies each of the eight fields by assignment, so objects held in them are shared,
            // not duplicated. A field added later must also be copied here.
            StructForSelect tmpStruct = new StructForSelect();
            tmpStruct.gljCode = this.gljCode;
            tmpStruct.selfTableGlJcode = this.selfTableGlJcode;
            tmpStruct.ISZero = this.ISZero;
            tmpStruct.ISLike = this.ISLike;
            tmpStruct.TableName = this.TableName;
            tmpStruct.SelectType = this.SelectType;
            tmpStruct.TableColGlj = this.TableColGlj;
            tmpStruct.SelWhere = this.SelWhere;
            return tmpStruct;
        }
    }
}
