/*
 * Read-only grid of the material categories returned by a parameterless stored procedure.
 * m_ColIdex tells the base class that column 0 holds the ID and column 1 the TreeCode, matching
 * PrjMaterialSortCols.
 */
using System.Windows.Forms;
using System.Data ;
using System.Data.SqlClient ;
using ZalbeRex.Function;
using ZalbeRex.Static ;
namespace ZalbeRex.PrjMaterialCal
{
    public class PrjMaterialSortCols
    {
        public static int ColTreeID = 0;
        public static int ColTreeCode = 1;
        public static int ColGLjName = 2;
    }
    public class PrjMaterialSort : PrjDataAccess
    {

        #region 构造函数
        public PrjMaterialSort()
        {
            //初始化网格的标题
            GridCaption = "TreeID|TreeCode|材料分类";

            m_ColIdex = new ColIdexs();
            m_ColIdex.ID = 0;
            m_ColIdex.TreeCode = 1;

        }
        #endregion
        #region 自定义方法
        /// <summary>
        /// The row argument is ignored, so the full category list is loaded every time.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = base.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_Material_SelectSort";
            return cmd;
        }

        #endregion
        #region 重写方法自定义实现的方法

        /// <summary>
        /// Base logic runs first, and the edit is then cancelled whatever it decided.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);
            e.Cancel = true;//不允许修改分类
        }
        /// <summary>
        /// 重写该方法用于修改基类的OnBeforeShowGrid方法
        /// </summary>
        /// <param name="grid"></param>
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
        }

        #endregion
    }
}
