/*
 * Serves a tree-structured project step grid, filtered by the ration sort picked in a combo box
 * held in the grid's UserData. Insert, update, select and delete go through stored procedures
 * whose parameters come from ParameterDefine helpers; all but delete also take the module's
 * selected ration sort. Before the grid is first shown, the distinct units in projtable are read
 * once into _dtList and _UnitList to build the unit column's drop-down. Each new unit typed later
 * is appended to both that list and the drop-down. New rows are stamped with the combo's sort id
 * and blank text fields.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using System.Windows.Forms;

using System.Collections.Specialized;

namespace ZalbeRex.Foundation.PrjStepGys
{
	/// <summary>
	/// 项目表数据访问
	/// </summary>
	public class BasePrjStepGys : PrjDataAccess
	{
		public BasePrjStepGys()
		{
            GridCaption =
				"SortID|TreeID|TreeCode|编号|名称|单位|计算基础|单价|备注";
			m_ColIdex = new ColIdexs();
			// Rows are identified by the TreeID column and placed in the tree by the TreeCode
			// column.
			m_ColIdex.ID = PrjStepGysCols.colTreeID;
			m_ColIdex.TreeCode = PrjStepGysCols.colTreeCode;

		}

        public override int DataColFrozen
        {
            // Counting from the first data column, the five frozen columns are SortID, TreeID,
            // TreeCode, Code and Name (indices 0 to 4).
            get { return 5; }	// 冻结5列
        }
        #region 虚函数		
        public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
        {

            System.Data.SqlClient.SqlCommand _command = new System.Data.SqlClient.SqlCommand();
            _command.Connection = m_FConnection;
            _command.CommandType = CommandType.StoredProcedure;
            _command.CommandText = "PR_projtable_Select";

            // The row and the module's selected ration sort both feed the helper that builds the
            // parameters.
            SqlParameter[] p = ZalbeRex.Static.ParameterDefine.get_SELECT_SetpGys_Foundation(row, TheModuleFoundation.WorldSelectRationsort);
           
            foreach (SqlParameter sp in p)
                _command.Parameters.Add(sp);
            return _command;
        }

        public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row)
        {
            System.Data.SqlClient.SqlCommand _command = new System.Data.SqlClient.SqlCommand();
            _command.Connection = m_FConnection;
            _command.CommandType = CommandType.StoredProcedure;
            _command.CommandText = "[DBO].[PR_projtable_Update]".Trim();
            SqlParameter[] p = ZalbeRex.Static.ParameterDefine.get_UPDATE_StepGys_Foundation(row, TheModuleFoundation.WorldSelectRationsort);

            foreach (SqlParameter sp in p)
                _command.Parameters.Add(sp);
            return _command;
        }

        public override System.Data.SqlClient.SqlCommand Get_DeleteCommand(object row)
        {

            System.Data.SqlClient.SqlCommand _command = new System.Data.SqlClient.SqlCommand();
            _command.Connection = m_FConnection;
            _command.CommandType = CommandType.StoredProcedure;
            _command.CommandText = "[DBO].[PR_projtable_DELETE]";


            // Delete takes only the row, with no ration sort.
            SqlParameter[] p = ZalbeRex.Static.ParameterDefine.get_DELETE_StepGys_Foundation(row);
            foreach (SqlParameter sp in p)
                _command.Parameters.Add(sp);
            return _command;
        }

        public override System.Data.SqlClient.SqlCommand Get_InsertCommand(object row)
        {

            System.Data.SqlClient.SqlCommand _command = new System.Data.SqlClient.SqlCommand();
            _command.Connection = m_FConnection;

            _command.CommandType = CommandType.StoredProcedure;
            _command.CommandText = "[DBO].[PR_projtable_Insert]";

            SqlParameter[] p = ZalbeRex.Static.ParameterDefine.get_INSERT_SetpGys_Foundation(row, TheModuleFoundation.WorldSelectRationsort);

            foreach (SqlParameter sp in p)
                _command.Parameters.Add(sp);
            return _command;
        }
        #endregion


     

        #region 重写方法		
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            // Only edits to the unit column are handled. e.Col already includes the fixed columns,
            // so UpdateClist can index grid.Cols with it directly.
            if (e.Col == grid.ColFixed + PrjStepGysCols.colUnit)
            {
                UpdateClist(grid, grid[e.Row, e.Col].ToString(), _UnitList, e.Col);
            }
          
        }
        #endregion
        #region new initData (GridList,Combo)
        /// <summary>
        /// new ，Project（单位）列表绑定数据
        /// </summary>
        private StringCollection _UnitList;
        /// <summary>
        /// Distinct units read from projtable. It stays null until the first successful load, and
        /// OnBeforeShowGrid checks that to load only once.
        /// </summary>
        private DataTable _dtList = null;


        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
        {
            // The grid's UserData must hold the ration sort ComboBox with an item selected; that
            // item supplies the sort id for the new row.
            ComboBox cbo = (ComboBox)TheGrid.UserData;
            VbLibrary.CRationSort iRationSrt = (VbLibrary.CRationSort)cbo.Items[cbo.SelectedIndex];

            if (dRow != null)	// 界面没有创建dRow
            {
                dRow[PrjStepGysCols.colSortID] = iRationSrt.ID;
                dRow[PrjStepGysCols.colName] = "";
                dRow[PrjStepGysCols.colMemo] = "";
                dRow[PrjStepGysCols.colCalBase] = "";
                dRow[PrjStepGysCols.colCode] = "";
                dRow[PrjStepGysCols.colUnit] = "";
            }

            if (_gridRow != null)
                MapC1Row2DataRow(_gridRow, dRow, colFixed);       //重新定义映射关系
        }
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            //得到Projcol的里得到Combox的值，绑定Combox值
            if (_dtList == null)
            {
                // If the query fails, _dtList stays null, and the load is tried again the next
                // time the grid is shown.
                getdsList();
                // GetList runs even after a failed load, and then returns an empty list.
                _UnitList = GetList();
            }

            // Builds the drop-down text by appending each unit and a '|'. With units m and t, the
            // result is "||m|t|".
            string comboList = "||";
            foreach (string str in _UnitList)
            {
                comboList += str + "|";
            }

            grid.Cols[grid.ColFixed + PrjStepGysCols.colUnit].ComboList = comboList;
            //费用计算途径
            grid.Cols[grid.ColFixed + PrjStepGysCols.colCalBase].ComboList =
                "|||{投资合计}|{建安工作量}|{设备费}|{建设征地和移民安置}|{农村移民补偿}|{建安工作量}+{设备费}|{勘察设计费}";
            //费用计算内容
            grid.Cols[grid.ColFixed + PrjStepGysCols.colMemo].ComboList =
                "|||{勘察设计费}";
        }

        private void getdsList()
        {
            string sql = "SELECT DISTINCT(UNIT) FROM projtable ";
            try
            {
                // Any error is swallowed here; callers notice it only because _dtList is still
                // null.
                _dtList = TheModuleFoundation.ExecuteDataset(CommandType.Text, sql).Tables[0];

            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Collects the first column of each row. A null _dtList throws inside the try, which is
        /// caught, so the result is then empty.
        /// </summary>
        private StringCollection GetList()
        {
            StringCollection NewUnitList = new StringCollection();
            //得到项目表中的单位列
            try
            {
                foreach (DataRow item in _dtList.Rows)
                {
                    NewUnitList.Add(item[0].ToString());
                }

            }
            catch (Exception)
            {
            }

            return NewUnitList;
        }
        /// <summary>
        /// Adds NewList to sc and to the column's drop-down unless sc already holds an equal,
        /// case-sensitive string. isNewUnit is set to true when such a match is found.
        /// </summary>
        private void UpdateClist(BaseGrid grid, string NewList, StringCollection sc, int listCol)
        {
            bool isNewUnit = false;
            //如果是Item中已存在 则不再插入
            foreach (string item in sc)
            {
                if (item.Equals(NewList))
                {
                    isNewUnit = true;
                    break;
                }
            }
            //如果是Item中没有 则插入
            if (!isNewUnit)
            {
                sc.Add(NewList);
                // Appending keeps the trailing '|' form, so "||m|t|" plus kg becomes "||m|t|kg|".
                grid.Cols[listCol].ComboList = grid.Cols[listCol].ComboList + NewList + "|";
            }


        }
        #endregion 

        /// <summary>
        /// Asks the database for the deepest tree level, using the module's ration sort and the
        /// sort selected in the combo.
        /// </summary>
        public override int GetMaxTreeLevel(BaseGrid grid)
        {
            ComboBox cbo = (ComboBox)grid.UserData;
            VbLibrary.CRationSort iRationSrt = (VbLibrary.CRationSort)cbo.Items[cbo.SelectedIndex];

            object isValid = TheModuleFoundation.ExecuteScalar(CommandType.StoredProcedure, "dbo.PR_FoundationStep_MaxLevel",
                new SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, false, 10, 0, "", DataRowVersion.Default, TheModuleFoundation.WorldSelectRationsort),
                new SqlParameter("@Sortid", SqlDbType.Int, 4, ParameterDirection.Input, false, 10, 0, "", DataRowVersion.Default, iRationSrt.ID));

            // No result falls back to level 1. Otherwise the scalar must be a boxed int, because
            // it is unboxed directly.
            if (isValid == null) return 1;
            return (int)isValid;
        }
	}
}
