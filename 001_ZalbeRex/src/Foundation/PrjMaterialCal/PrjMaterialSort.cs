/*
 * Defines column positions for the material-category grid and the data-access class behind it.
 * That grid is the parent of FPrjMaterialDetail, which reads its TreeID and TreeCode columns from
 * the selected row. Select, insert, update and delete all use stored procedures. A new category
 * gets its id from the server before the grid values are copied in.
 */
using System.Data;
using System.Data.SqlClient;

using ZalbeRex.Function;

using ZalbeRex.Static;

namespace ZalbeRex.Foundation.PrjMaterialCal
{
	/// <summary>
	/// These indices are relative to the first non-fixed column and follow the caption order
	/// TreeID, TreeCode, name.
	/// </summary>
	public class FPrjMaterialSortCols
	{
		public static int ColTreeID=0;
		public static int ColTreeCode=1;
		public static int ColGLjName=2;
	}
	public class FPrjMaterialSort:PrjDataAccess
	{
        public FPrjMaterialSort()
        {
            GridCaption = "TreeID|TreeCode|材料分类";
            m_ColIdex = new ColIdexs();
            // Records which column holds the tree code in m_ColIdex.
            m_ColIdex.TreeCode = FPrjMaterialSortCols.ColTreeCode;
        }
		/// <summary>
		/// Has no parameters, so every category is loaded at once.
		/// </summary>
		public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand sqlCommand = new SqlCommand();
			sqlCommand.Connection = m_FConnection;
			sqlCommand.CommandType = System.Data.CommandType.StoredProcedure ;
			sqlCommand.CommandText = "dbo.PR_GljMaterialSort_SelectAll";
			
			return sqlCommand;
		}
		
		public override System.Data.SqlClient.SqlCommand  Get_UpdateCommand(object row)
		{
			SqlCommand sqlCommand = new SqlCommand();
			sqlCommand.Connection = m_FConnection;
			sqlCommand.CommandType = System.Data.CommandType.StoredProcedure ;
			sqlCommand.CommandText = "[dbo].[PR_GljMaterialSort_Update]"; 

			SqlParameter[] p=ParameterDefine.get_UPDATE_MATERIALSort_Foundation(row);            
			for(int i=0;i<p.Length;i++) sqlCommand.Parameters.Add(p[i]);

			return sqlCommand ;
		}
		
		public override System.Data.SqlClient.SqlCommand  Get_InsertCommand(object row)
		{
			SqlCommand sqlCommand = new SqlCommand();
			sqlCommand.Connection = m_FConnection;
			sqlCommand.CommandType = System.Data.CommandType.StoredProcedure ;
			sqlCommand.CommandText = "[dbo].[PR_GljMaterialSort_Insert]"; 

			SqlParameter[] p=ParameterDefine.get_INSERT_MATERIALSort_Foundation(row);            
			for(int i=0;i<p.Length;i++) sqlCommand.Parameters.Add(p[i]);

			return sqlCommand ;
		}
		public override System.Data.SqlClient.SqlCommand  Get_DeleteCommand(object row)
		{
			SqlCommand sqlCommand = new SqlCommand();
			sqlCommand.Connection = m_FConnection;
			sqlCommand.CommandType = System.Data.CommandType.StoredProcedure;
			sqlCommand.CommandText = "[dbo].[PR_GljMaterialSort_Delete]";

			SqlParameter[] p=ParameterDefine.get_DELETE_MATERIALSort_Foundation(row);            
			for(int i=0;i<p.Length;i++) sqlCommand.Parameters.Add(p[i]);

			return sqlCommand ;
		}

		public override void OnBeforeEdit(BaseGrid grid,C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			base.OnBeforeEdit(grid,e);
		}

		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			base.OnBeforeShowGrid (grid);
		}
		public override void OnBeforeInsertFromUI(System.Data.DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
		{   
			// The id is assigned first, and then MapC1Row2DataRow copies the grid row's columns
			// into the DataRow.
			if(dRow!=null) dRow[FPrjMaterialSortCols.ColTreeID]=GetMaxId();        	
			if(_gridRow!=null)MapC1Row2DataRow(_gridRow,dRow,colFixed);			
		}
		public object GetMaxId()
		{			
			// Returns the scalar as an object without conversion, so whatever the procedure yields
			// goes straight into the TreeID cell.
			return TheModuleFoundation.ExecuteScalar(CommandType.StoredProcedure,"dbo.PR_GljMaterialSort_NextId");
		}
	}

}
