/*
 * Builds the SQL query that loads project rows for a grid, filtered by tree depth, ration sort and
 * sort id, with column positions shared through fixed indexes.
 */
using System;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;

namespace ZalbeRex.PageControls.StepGYS.dialog
{
    /// <summary>
    /// Indexes follow the order of the SELECT list and the grid caption.
    /// </summary>
    public class PrjinputModelCols
    {
        public static readonly  int treeid = 0;
        public static readonly int TreeCode = 1;
        public static readonly int Code = 2;
        public static readonly int Name = 3;
        public static readonly int Unit = 4;
    }
    public class PrjinputModel : PrjDataAccess
    {
        public PrjinputModel()
        {
            GridCaption = "treeid|treecode|编号|项目名称|单位";
            m_ColIdex = new ColIdexs();
            // Tells the base class which column holds the tree code.
            m_ColIdex.TreeCode = PrjinputModelCols.TreeCode; 
        }
        public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object par)
        {
            // par must be an object array holding the level at index 0 and the sort id at index 1.
            object[] objPar = (object[])par;

            SqlCommand t_Command = new SqlCommand();
            t_Command.Connection = this.m_Connection;
            t_Command.CommandType = CommandType.Text;
            // Depth is the TreeCode length divided by 4, so an 8-character code is level 2.
            t_Command.CommandText = @"SELECT treeid,TreeCode,Code,Name,Unit FROM "
                    + " SDFOUNDATION.DBO.ProjTable"
                +" where len(Treecode)/4<=@Level and rationsort=@RationSort and sortid=@SortId";
            t_Command.Parameters.AddWithValue("@Level", objPar[0].ToString());
            // A null ID is sent as DBNull.
            t_Command.Parameters.AddWithValue("@RationSort", (object)this.TheGlobalRationSort.ID ?? DBNull.Value);
            t_Command.Parameters.AddWithValue("@SortId", objPar[1].ToString());
                return t_Command;
        }
    }
}
