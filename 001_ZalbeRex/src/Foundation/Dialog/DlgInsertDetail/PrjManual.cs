/*
 * Supplies the labour list: five column indexes, matching captions, and a query limited to the
 * current ration sort. Index order, caption order and SELECT column order must stay aligned, as
 * each index names a position in the loaded rows.
 */
using System.Data;
using System.Data.SqlClient;

namespace ZalbeRex.Foundation.Dialog.DlgInsertDetail
{
    /// <summary>
    /// PrjMain 的摘要说明。
    /// </summary>
    public class PrjManualCols
    {
        public readonly static int GljCode = 0;
        public readonly static int Name = 1;
        public readonly static int Spell = 2;
        public readonly static int Unit = 3;
        public readonly static int Memo = 4;
    }
    public class PrjManual : PrjDataAccess
    {
        public PrjManual()
        {
            GridCaption = "编号|名称|Spell|单位|备注";
        }

        /// <summary>
        /// Ignores row; builds an unexecuted text command on the inherited connection, with the
        /// ration sort placed into the WHERE clause by string.Format.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand CoNB = new SqlCommand();
            CoNB.Connection = m_FConnection;
            CoNB.CommandType = System.Data.CommandType.Text;
            string selLab = "SELECT [GljCode],[Name],[Spell],[Unit], [Memo] FROM GljManual WHERE RationSort={0}";
            CoNB.CommandText = string.Format(selLab, TheModuleFoundation.WorldSelectRationsort);
            return CoNB;
        }
    }
}
