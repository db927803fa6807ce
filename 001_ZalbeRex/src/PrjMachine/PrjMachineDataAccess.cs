/*
 * Shows the machine category list as a read-only grid. PrjMachineTreeCols gives the column
 * positions, and PrjMachineSort sets the matching captions, loads its rows through a stored
 * procedure that takes no parameters, and cancels every edit.
 */
using System.Windows.Forms;
using System.Data.SqlClient;

namespace ZalbeRex.PrjMachine
{
    /// <summary>
    /// <para>标题：机械类别列索引</para>
    /// <para>创建日期:2008-3-15</para>
    /// </summary> 
    public class PrjMachineTreeCols
    {
        public static int ColTreeID = 0;
        public static int ColTreeCode =1;
        public static int ColName =2;
        public static int ColItemPriceNum=3;
    }

    /// <summary>
    /// <para>标题：机械类别数据库操作类</para>
    /// <para>创建日期:2008-3-15</para>
    /// </summary> 
    public class PrjMachineSort:PrjDataAccess
    {
  
        #region 功能函数

        public PrjMachineSort()
        {
            // Four captions separated by "|", in the same order as the PrjMachineTreeCols indices
            // 0 to 3.
            this.GridCaption = "TreeID|TreeCode|机械分类|ItemPriceNum";
            // Maps the record ID to column 0 and the tree code to column 1, the same positions as
            // ColTreeID and ColTreeCode.
            this.m_ColIdex = new ColIdexs();
            this.m_ColIdex.ID = 0;
            this.m_ColIdex.TreeCode =1;
        }
        /// <summary>
        /// 定义更新记录集的方法。该方法必须根据实际情况
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public override SqlCommand Get_SelectCommand(object row)
        {
            // The row argument is not used and no parameters are added.
            SqlCommand myCommand = new SqlCommand();
            //--查询
            myCommand.Connection = this.m_Connection;
            myCommand.CommandType = System.Data.CommandType.StoredProcedure;
            myCommand.CommandText = "GS_Machine_SelectSort";
                
            return myCommand;
        }
        /// <summary>
        /// 编辑前进行检查
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public override void OnBeforeEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);
            // This is set after the base handler runs, so every cell edit is refused whatever the
            // base decided.
            e.Cancel = true;
        }
        #endregion
    }
}
