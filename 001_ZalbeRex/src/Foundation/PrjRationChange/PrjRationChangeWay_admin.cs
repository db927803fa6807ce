/*
 * Loads and edits the rows of a child grid tied to the row picked in a parent grid, through four
 * stored procedures. Selecting a parent row copies its main id into _mainId and reloads this grid,
 * so the select and insert commands send that id as @mainid, while update and delete key only on
 * the row's change-way id. New rows start with an empty name and a zero number, and the id column
 * cannot be edited. Numbers near zero draw blank, and adding is allowed only while the parent grid
 * has a valid selection.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using System.Windows.Forms;

namespace ZalbeRex.Foundation.PrjRationChange
{
    /// <summary>
    /// 费用计入方式。
    /// </summary>
    public class PrjRationChangeWay_admin:PrjDataAccess
    {
        public object _mainId = -1 ;
       
        public PrjRationChangeWay_admin()
        {
            GridCaption = "代号|mainid|sort|名称|算量";
            m_ColIdex = new ColIdexs() ;
            // The row id is read from data column 0.
            m_ColIdex.ID = 0;
            
        }

        #region 虚函数


        /// <summary>
        /// Reads _mainId when called, so the parent selection must be stored first, or the -1
        /// default is sent.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
        {
            System.Data.SqlClient.SqlCommand _command = new System.Data.SqlClient.SqlCommand();
            _command.Connection = m_FConnection;

            _command.CommandType = CommandType.StoredProcedure;
            _command.CommandText = "dbo.PR_Foundation_RationChange_SelectWay";

            SqlParameter[] p = 
			{
				new SqlParameter("@mainid", SqlDbType.Int, 4, ParameterDirection.Input, true, 10, 0, "", DataRowVersion.Default, _mainId )
				
			};

            foreach (SqlParameter sp in p)
                _command.Parameters.Add(sp);

            return _command;
        }


        /// <summary>
        /// Sends the row's id, name and number. The id picks the row to change, and _mainId is not
        /// passed, so an update cannot move a row to another parent.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row)
        {

            System.Data.SqlClient.SqlCommand _command = new System.Data.SqlClient.SqlCommand();
            _command.Connection = m_FConnection;
            _command.CommandType = CommandType.StoredProcedure;
            _command.CommandText = "dbo.PR_Foundation_RationChange_UpdateWay";

            DataRow dRow = (DataRow)row;

            SqlParameter[] p = 
			{
                new SqlParameter("@changewayid", SqlDbType.Int, 4, ParameterDirection.Input, true, 10, 0, "", DataRowVersion.Default,dRow[PrjRationChangeWayCol_admin.colchangewayid] ),
				new SqlParameter("@wayname", SqlDbType.VarChar,200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, dRow[PrjRationChangeWayCol_admin.Calwayname] ),
				new SqlParameter("@number", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 10, 0, "", DataRowVersion.Default,dRow[PrjRationChangeWayCol_admin.calnumber] ),
			};


            foreach (SqlParameter sp in p)
                _command.Parameters.Add(sp);

            return _command;

        }

        /// <summary>
        /// Deletion needs only the row's change-way id.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_DeleteCommand(object row)
        {
            System.Data.SqlClient.SqlCommand _command = new System.Data.SqlClient.SqlCommand();
            _command.Connection = m_FConnection;
            _command.CommandType = CommandType.StoredProcedure;
            _command.CommandText = "dbo.PR_Foundation_RationChange_deleteWay";

            DataRow dRow = (DataRow)row;

            SqlParameter[] p = 
			{
				new SqlParameter("@changewayid", SqlDbType.Int, 4, ParameterDirection.Input, true, 10, 0, "", DataRowVersion.Default,dRow[PrjRationChangeWayCol_admin.colchangewayid] ),
				
			};


            foreach (SqlParameter sp in p)
                _command.Parameters.Add(sp);


            return _command;

        }

        public override System.Data.SqlClient.SqlCommand Get_InsertCommand(object row)
        {
            System.Data.SqlClient.SqlCommand _command = new System.Data.SqlClient.SqlCommand();
            _command.Connection = m_FConnection;
            _command.CommandType = CommandType.StoredProcedure;
            _command.CommandText = "dbo.PR_Foundation_RationChange_insertWay";

            DataRow dRow = (DataRow)row;

            SqlParameter[] p = 
			{
				
				new SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, true, 10, 0, "", DataRowVersion.Default,TheModuleFoundation.WorldSelectRationsort  ),
                new SqlParameter("@changewayid", SqlDbType.Int, 4, ParameterDirection.Output, true, 10, 0, "", DataRowVersion.Default,null  ),
				new SqlParameter("@wayname", SqlDbType.VarChar,200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, dRow[PrjRationChangeWayCol_admin.Calwayname] ),
				new SqlParameter("@number", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 10, 0, "", DataRowVersion.Default,dRow[PrjRationChangeWayCol_admin.calnumber] ),
                new SqlParameter("@mainid", SqlDbType.Int, 4, ParameterDirection.Input, true, 10, 0, "", DataRowVersion.Default, _mainId ),

			};


            foreach (SqlParameter sp in p)
                _command.Parameters.Add(sp);
            return _command;


        }
        #endregion


        #region 重写方法
        /// <summary>
        /// Runs when the parent grid's selection moves, and keeps this grid showing only that
        /// parent's entries.
        /// </summary>
        public override void OnParentGrid_SelChange(BaseGrid parendGrid, BaseGrid theGrid)
        {
            base.OnParentGrid_SelChange(parendGrid, theGrid);
            if (parendGrid == null)
                return;

            // Skips fixed rows and positions past the end. For example, with one fixed row, Row 0
            // or Row equal to Rows.Count leaves _mainId and this grid unchanged.
            if (parendGrid.Row < parendGrid.Rows.Fixed || parendGrid.Row >= parendGrid.Rows.Count)
                return;
            // The main id column is offset by the parent grid's fixed columns.
            _mainId =parendGrid[parendGrid.Row,parendGrid.ColFixed+ PrjRationChangeMainCol_admin.CalMainID] ;
            // Reloads only after _mainId is set, so the select command picks up the new parent id.
            theGrid.UpdateData(true, null, null);
        }


        /// <summary>
        /// Gives a new row an empty name and a zero number in both the grid row and the data row.
        /// Either may be null and is then skipped.
        /// </summary>
        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
        {
            if (_gridRow != null)
            {
                _gridRow[colFixed + PrjRationChangeWayCol_admin.Calwayname] = "";
                _gridRow[colFixed + PrjRationChangeWayCol_admin.calnumber] = 0;

            }
            if (dRow != null)	// 界面没有创建dRow
            {
                dRow[PrjRationChangeWayCol_admin.Calwayname] = "";
                dRow[PrjRationChangeWayCol_admin.calnumber] = 0;
            }
        }


        /// <summary>
        /// 绘制格子
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {

            base.OnDrawOwnerCell(grid, e);
            try
            {
                // In the number column, values within 0.0001 of zero, such as 0 or -0.00005, draw
                // as an empty cell, while 0.5 still shows.
                if ((e.Col == grid.ColFixed + PrjRationChangeWayCol_admin.calnumber)
                       && (Math.Abs(CommonCSharp.Function.ToDouble(grid[e.Row, e.Col], 0, false)) < 0.0001))
                    e.Text = "";
            }
            catch (Exception )
            {
                // If reading or converting the cell throws, the cell keeps the text the base
                // drawing gave it.
                return;
            }

        }


        /// <summary>
        /// 编辑之前，设置某些列不可编辑
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);
            // The id column's grid position is offset by the fixed columns, as every column lookup
            // in this class is.
            if (e.Col == grid.ColFixed + PrjRationChangeWayCol_admin.colchangewayid)	// 代号 不可编辑
                e.Cancel = true;
        }


        public override void UpdateCommandsStatus()
        {
            // The base status runs first, so the Add command's state set after it takes precedence
            // over whatever the base chose.
            base.UpdateCommandsStatus();

            // 设置添加按钮的状态，仅仅基于(父)表的选择结果
            TheGrid.UIElement.COMM_ADD.Enabled = TheGrid.ParentGrid.IsSelectionValid();
        }
        #endregion


    }
}
