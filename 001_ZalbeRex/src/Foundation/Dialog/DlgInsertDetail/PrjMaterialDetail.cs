/*
 * Column layout, captions and query for the material list. Unlike the machine and labour lists,
 * the query reads every row of GljMaterial with no ration-sort condition, and it includes a Price
 * column. The eight indexes, the eight captions and the SELECT order correspond position by
 * position.
 */
using System.Data;
using System.Data.SqlClient;

namespace ZalbeRex.Foundation.Dialog.DlgInsertDetail
{
    /// <summary>
    /// PrjMaterialDetail 的摘要说明。
    /// </summary>
    public class PrjMaterialDetailCols
    {
        public static int ColGLjCode = 0;
        public static int ColName = 1;
        public static int ColNameNew = 2;
        public static int ColNameSort = 3;
        public static int ColSpell = 4;
        public static int ColUnit = 5;
        public static int ColPrice = 6;
        public static int ColMemo = 7;
    }
    public class PrjMaterialDetail : PrjDataAccess
    {
        public PrjMaterialDetail()
        {
            this.GridCaption = "代号|名称|材料类别|型号|Spell|单位|价格|备注";
        }

        /// <summary>
        /// row is not used; the returned command is not executed here and selects the whole table
        /// each time.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand CoNDetail = new SqlCommand();
            CoNDetail.Connection = m_FConnection;

            CoNDetail.CommandType = System.Data.CommandType.Text;
            CoNDetail.CommandText = "SELECT [GljCode], [Name], [namenew],[namesort],[Spell],[Unit],[Price],[memo] "
                + "FROM dbo.GljMaterial";
            return CoNDetail;
        }
    }
}
