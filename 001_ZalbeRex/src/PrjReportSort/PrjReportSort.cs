/*
 * Read-only grid of report categories loaded by one parameterless stored procedure; m_ColIdex
 * marks column 0 as the ID and column 1 as the TreeCode, matching PrjReportSortCols.
 */
using System.Windows.Forms;
using System.Data ;
using System.Data.SqlClient;
using ZalbeRex.Function;
using C1.Win.C1FlexGrid;

namespace ZalbeRex.PrjReportSort
{
    public class PrjReportSortCols
    {
        public static int ColTreeID = 0;
        public static int ColTreeCode = 1;
        public static int ColName = 2;
    }
    public class PrjReportSort : PrjDataAccess
    {
        #region 构造函数
        public PrjReportSort()
        {
            //初始化网格的标题
            GridCaption = "TreeID|TreeCode|报表分类";

            m_ColIdex = new ColIdexs();
            m_ColIdex.ID = 0;
            m_ColIdex.TreeCode = 1;

        }
        #endregion
        #region 自定义方法
        /// <summary>
        /// Ignores the row argument and loads every category.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = base.m_Connection;

            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_Report_SELECT_Sort";

            return cmd;
        }
        #endregion
        #region 重写方法自定义实现的方法

        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.OnBeforeEdit(grid,e);
            // Every edit is cancelled after the base handler runs, whatever it decided.
            e.Cancel=true;
        }
        #endregion
    }
}
