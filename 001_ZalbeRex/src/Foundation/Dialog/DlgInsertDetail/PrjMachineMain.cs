/*
 * Defines the column positions and captions for the machine list and the query that loads it for
 * the current ration sort. The seven indexes follow the SELECT column order, and the
 * pipe-separated caption string has one entry per column in that same order.
 */
using System.Data;
using System.Data.SqlClient;

namespace ZalbeRex.Foundation.Dialog.DlgInsertDetail
{
    /// <summary>
    /// PrjMachineMain 的摘要说明。
    /// </summary>
    public class PrjMachineMainCols
    {
        public static int GLJCode = 0;
        public static int Name = 1;
        public static int Spell = 2;
        public static int Unit = 3;
        public static int GGName = 4;
        public static int GGNumeric = 5;
        public static int Memo = 6;
    }
    public class PrjMachineMain : PrjDataAccess
    {
        public PrjMachineMain()
        {
            this.GridCaption = "代号|名称|Spell|单位|规格名称|规格|备注";
        }

        /// <summary>
        /// The row argument is ignored; the command uses the inherited connection and is returned
        /// unexecuted.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand CoNBase = new SqlCommand();
            CoNBase.Connection = m_FConnection;
            CoNBase.CommandType = System.Data.CommandType.Text;
            // The ration sort value is formatted straight into the text; a value of 3 gives Where
            // RationSort=3.
            string selMachine = "SELECT [GLJCode],[Name],[Spell],[unit], [numbersort], [number],[Memo] from dbo.gljMachine Where RationSort={0}";
            CoNBase.CommandText = string.Format(selMachine, TheModuleFoundation.WorldSelectRationsort);
            return CoNBase;
        }
    }
}
