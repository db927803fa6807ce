/*
 * Backs the category tree grid for GljAssortSort that acts as the parent of the GljAssort detail
 * grid. Insert, update, delete and select go through stored procedures, with update and insert
 * scoped to WorldSelectRationsort. New rows get their TreeID from a next-id procedure.
 * FPrjAssortSortCols gives the column positions that the detail grid also reads from this grid's
 * current row.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using ZalbeRex.Static;
namespace ZalbeRex.Foundation.PrjAssort
{
    /// <summary>
    /// Zero-based data-column indexes in the caption's order (TreeID, TreeCode, name). They are
    /// public static fields and are not readonly.
    /// </summary>
    public class FPrjAssortSortCols
    { 
	    public static int ColTreeID = 0;
	    public static int ColTreeCode   = 1;
        public static int ColGLjName = 2;
    }
    public class FPrjAssortSort : PrjDataAccess
    {
        #region 自动生成的方法
        public FPrjAssortSort()
        {
            GridCaption = "TreeID|TreeCode|配合比分类";
            // Registers which column holds the tree code in m_ColIdex, the index set kept by the
            // base class.
            m_ColIdex = new ColIdexs();
             m_ColIdex.TreeCode = FPrjAssortSortCols.ColTreeCode;
        }

         public override SqlCommand Get_SelectCommand(object row)
         {
             SqlCommand cmd = new SqlCommand();
             cmd.Connection = m_FConnection;
             cmd.CommandType = CommandType.StoredProcedure;
             cmd.CommandText = "dbo.PR_GljAssortSort_SelectAllWRationSortLogic";
             SqlParameter[] selectParam = ParameterDefine.get_SELECT_AssortSort_Foundation(row);
             for (int i = 0; i < selectParam.Length; i++)
             {
                 cmd.Parameters.Add(selectParam[i]);
             }
             return cmd;
         }
         
         public override SqlCommand Get_UpdateCommand(object row)
         {
             SqlCommand cmd = new SqlCommand();
             cmd.Connection = m_FConnection;
             cmd.CommandType = CommandType.StoredProcedure;
             cmd.CommandText = "[dbo].[PR_GljAssortSort_Update]";
             // Update and insert pass WorldSelectRationsort; select and delete pass only the row.
             SqlParameter[] updateParam = ParameterDefine.get_UPDATE_AssortSort_Foundation(row, TheModuleFoundation.WorldSelectRationsort);
             for (int i = 0; i < updateParam.Length; i++)
             {
                 cmd.Parameters.Add(updateParam[i]);
             }
             return cmd;
         }

         public override SqlCommand Get_InsertCommand(object row)
         {
             SqlCommand cmd = new SqlCommand();
             cmd.Connection = m_FConnection;
             cmd.CommandType = CommandType.StoredProcedure;
             cmd.CommandText = "[dbo].[PR_GljAssortSort_Insert]";
             SqlParameter[] insertParam = ParameterDefine.get_INSERT_AssortSort_Foundation(row, TheModuleFoundation.WorldSelectRationsort);
             for (int i = 0; i < insertParam.Length; i++)
             {
                 cmd.Parameters.Add(insertParam[i]);
             }
             return cmd;
         }

         public override SqlCommand Get_DeleteCommand(object row)
         {
             SqlCommand cmd = new SqlCommand();
             cmd.Connection = m_FConnection;
             cmd.CommandType = CommandType.StoredProcedure;
             cmd.CommandText = "[dbo].[PR_GljAssortSort_Delete]";
             SqlParameter[] deleteParam = ParameterDefine.get_DELETE_AssortSort_Foundation(row);
             for (int i = 0; i < deleteParam.Length; i++)
             {
                 cmd.Parameters.Add(deleteParam[i]);
             }
             return cmd;
         }

         public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
         {
             base.OnBeforeEdit(grid, e);
         }

         public override void OnBeforeShowGrid(BaseGrid grid)
         {
             base.OnBeforeShowGrid(grid);
         }

         //添加新行
         public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
         {
             if (dRow != null)
             {
                // Each new row gets its TreeID from the database through GetMaxId, which is one
                // procedure call per insert, and starts with an empty name.
                dRow[FPrjAssortSortCols.ColTreeID] = this.GetMaxId();
                dRow[FPrjAssortSortCols.ColGLjName] = "";
             }
             // When a grid row is supplied, its values are mapped onto dRow after the defaults
             // above are set.
             if (_gridRow != null)
                 this.MapC1Row2DataRow(_gridRow, dRow, colFixed);  
         }

         public override int GetMaxTreeLevel(BaseGrid grid)
         {
             // The RationSort parameter is an Int (size 4, precision 10, scale 0) set to the
             // current ration sort.
             object objLevel = TheModuleFoundation.ExecuteScalar(CommandType.StoredProcedure, "dbo.PR_GljAssortSort_MaxLevel", new SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, false, ((byte)(10)), ((byte)(0)), "", DataRowVersion.Proposed, TheModuleFoundation.WorldSelectRationsort));
             // A null or DBNull result gives 1 level. Any other result is cast straight to int, so
             // the procedure must return an int.
             if (objLevel == null || objLevel.Equals(System.DBNull.Value))
                 return 1;
             else
                 return (int)objLevel;
         }
         public object GetMaxId()
         {
             // Returns the procedure's raw scalar object without converting it; the caller stores
             // it directly in the TreeID column.
             return TheModuleFoundation.ExecuteScalar(CommandType.StoredProcedure, "dbo.PR_GljAssortSort_NextId");
         }

        #endregion 自动生成的方法
        #region 自定义方法
     #endregion 自定义方法
    }
}
