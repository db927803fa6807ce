/*
 * Column indexes and data access for the foundation chapter tree grid. The command builders call
 * the chapter stored procedures, and update and insert also pass the module's currently selected
 * ration sort. A new row gets its TreeID from the next-id procedure and blank text columns, then
 * whatever the grid row maps onto it. The maximum tree level is read for the selected ration sort,
 * falling back to 1.
 */
using System.Data;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;


using ZalbeRex.Function;
using ZalbeRex.FetchFee;
using ZalbeRex.Static;

namespace ZalbeRex.Foundation.PrjFoundation
{
    /// <summary>
    /// Positions match the five captions set in the constructor.
    /// </summary>
    public class FPrjFoundationChapterCols
    {
        public static  int ColTreeID = 0;
        public static int ColTreeCode = 1;
        public static int ColName = 2;
        public static int ColRange = 3;
        public static int ColContent = 4;
    }


	public class FPrjFoundationChapter : PrjDataAccess
	{
		private int level = 1;

	
		public FPrjFoundationChapter():base()
		{
            GridCaption = "TreeID|TreeCode|章节名称|范围|内容";
            m_ColIdex = new ZalbeRex.ColIdexs();
            // Only the tree-code index is set, pointing at column 1.
            m_ColIdex.TreeCode = FPrjFoundationChapterCols.ColTreeCode;
        }
     
        public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand _Comm = new SqlCommand();
            _Comm.Connection = m_FConnection;
            _Comm.CommandType = CommandType.StoredProcedure;
            _Comm.CommandText = "dbo.PR_FoundationRationChapter_SelectAllWRationSortLogic";
            SqlParameter[] parm = ParameterDefine.get_SELECT_FoundationChapter_Foundation(row);
            for (int i = 0; i < parm.Length; i++)
                _Comm.Parameters.Add(parm[i]);
            return _Comm;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand _Comm = new SqlCommand();
            _Comm.Connection = m_FConnection;
            _Comm.CommandType = CommandType.StoredProcedure;
            _Comm.CommandText = "[dbo].[PR_FoundationRationChapter_Update]";
            // Update and insert take the module's current ration sort as well as the row.
            SqlParameter[] parm = ParameterDefine.get_UPDATE_FoundationChapter_Foundation(row, this.TheModuleFoundation.WorldSelectRationsort);
            for (int i = 0; i < parm.Length; i++)
                _Comm.Parameters.Add(parm[i]);
            return _Comm;
        }

        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand _Comm = new SqlCommand();
            _Comm.Connection = m_FConnection;
            _Comm.CommandType = CommandType.StoredProcedure;
            _Comm.CommandText = "[dbo].[PR_FoundationRationChapter_Insert]";
            SqlParameter[] parm = ParameterDefine.get_INSERT_FoundationChapter_Foundation(row, this.TheModuleFoundation.WorldSelectRationsort);
            for (int i = 0; i < parm.Length; i++)
                _Comm.Parameters.Add(parm[i]);
            return _Comm;
        }

        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand _Comm = new SqlCommand();
            _Comm.Connection = m_FConnection;
            _Comm.CommandType = CommandType.StoredProcedure;
            _Comm.CommandText = "[dbo].[PR_FoundationRationChapter_Delete]";
            SqlParameter[] parm = ParameterDefine.get_DELETE_FoundationChapter_Foundation(row);
            for (int i = 0; i < parm.Length; i++)
                _Comm.Parameters.Add(parm[i]);
            return _Comm;
        }

        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{

			// Adds no behaviour of its own; both this hook and the next defer to the base class.
			base.OnBeforeEdit (grid,e);
		}

		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			base.OnBeforeShowGrid (grid);

		}

		public override void OnBeforeInsertFromUI(DataRow dRow,Row _gridRow,  int colFixed, Row parentGridRow, int parentColFixed, object UserData)
		{
			if( dRow != null )
			{
                // Defaults go in first. MapC1Row2DataRow runs afterwards when a grid row exists,
                // so any column it writes overrides these values.
                dRow[FPrjFoundationChapterCols.ColTreeID] = GetMaxId();
                dRow[FPrjFoundationChapterCols.ColName] = ""; 
                dRow[FPrjFoundationChapterCols.ColRange] = "";
                dRow[FPrjFoundationChapterCols.ColContent] = "";
            }
			if ( _gridRow != null )
			{
				MapC1Row2DataRow(_gridRow,dRow,colFixed);
			}	
		}

		/// <summary>
		/// Asks the next-id procedure for an id; when the call yields null, 1 is returned instead.
		/// </summary>
		public object GetMaxId()
		{
			object r = 1;
            r = TheModuleFoundation.ExecuteScalar(System.Data.CommandType.StoredProcedure, "dbo.PR_FoundationRationChapter_NextId");
            if (r == null)
                r = 1;
            return r;
        }

		public override int GetMaxTreeLevel(BaseGrid grid)
		{	
			// Scoped to the module's selected ration sort. A null result gives one level; any
			// other result must be a boxed int for the cast to succeed.
			object _o = TheModuleFoundation.ExecuteScalar( CommandType.StoredProcedure , "dbo.PR_FoundationRationChapter_MaxLevel",
				new SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, false, 10, 0, "", DataRowVersion.Proposed, TheModuleFoundation.WorldSelectRationsort)
				);

			if( _o == null )
				return 1;
			return  (int)_o ;
		}
	}
}
