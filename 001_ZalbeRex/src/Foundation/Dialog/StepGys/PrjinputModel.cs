/*
 * Loads ProjTable rows for a tree-coded list: column indexes matching the SELECT order, captions
 * in that order, and a query filtered by tree depth, sort id and ration sort. The constructor
 * records column 1 as the tree-code column in the inherited column map.
 */
using System.Data;
using System.Data.SqlClient;


namespace ZalbeRex.Foundation.Dialog.StepGys
{
    public class PrjinputModelCols
    {
        public static readonly int treeid = 0;
        public static readonly int TreeCode = 1;
        public static readonly int Code = 2;
        public static readonly int Name = 3;
        public static readonly int Unit = 4;
        public static readonly int calbase = 5;
        public static readonly int price = 6;
        public static readonly int memo = 7;
    }

    public class PrjinputModel : PrjDataAccess
    {

        public PrjinputModel()
        {
            GridCaption = "treeid|treecode|编号|项目名称|单位|计算基础|单价|备注";
            // A fresh column map is created, and only its TreeCode entry is set here.
            m_ColIdex = new ColIdexs();

            m_ColIdex.TreeCode = PrjinputModelCols.TreeCode;

        }


        public override SqlCommand Get_SelectCommand(object par)
        {
            object[] obj = (object[])par;
            SqlCommand CoN = new SqlCommand();
            CoN.Connection = m_FConnection;
            CoN.CommandType = CommandType.Text;

            // par must be an object[] of at least three items: [0] minimum depth, [1] sortid, [2]
            // rationsort. Depth is LEN(TreeCode)/4 using integer division; codes of depth 1 are
            // excluded. Example: with [0]=2, an 8-character code (depth 2) is kept and a
            // 4-character one is dropped.
            CoN.CommandText = "SELECT treeid,TreeCode,Code,Name,Unit,calbase,price,memo FROM  ProjTable where len(treecode)/4<>1 and len(Treecode)/4>="
                + obj[0].ToString()+" and rationsort= "+obj[2].ToString()+" and sortid="+obj[1].ToString();

            return CoN;
        }
    }

}
