/*
 * Manages gljsemi records belonging to one rationsort: it reads them with a parameterized query
 * and writes them through stored procedures. New entries come from the NewGljCode dialog and are
 * tagged with the module's currently selected rationsort, so they belong to the list being viewed.
 * Deletion is never blocked by this class.
 */
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;

using ZalbeRex.Foundation;
using ZalbeRex.Function;
using C1.Win.C1FlexGrid;
namespace ZalbeRex.Foundation.PrjOther
{
	/// <summary>
	/// These positions are relative to ColFixed and match both the SELECT column order and the
	/// caption order.
	/// </summary>
	public class FPrjOtherCols
	{
		public static int ColGljCode=0;
		public static int ColName=1;
		public static int ColSpell=2;
		public static int ColUnit=3;
		public static int ColRationsort=4;

	}
	public class FPrjOther: PrjDataAccess
	{
        public FPrjOther()
        {
            GridCaption = "代号|名称|Spell|单位|rationsort";
        }
	    public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand sqlCommand = new SqlCommand();
			sqlCommand.Connection = m_FConnection;
			sqlCommand.CommandType = System.Data.CommandType.Text ;
			// The row argument is used as the rationsort value itself. For example, 5 selects
			// rationsort 5, and a null argument becomes -1 so the parameter always has a value.
			object rationsort= row==null?-1:row;
			sqlCommand.CommandText = "select  GljCode, Name, Spell, Unit,RationSort from gljsemi where rationsort=@rationsort";
			// AddWithValue infers the SQL type from the boxed value.
			sqlCommand.Parameters.AddWithValue("@rationsort", rationsort);

			return sqlCommand;
		}
		
		public override System.Data.SqlClient.SqlCommand  Get_UpdateCommand(object row)
		{
			SqlCommand sqlCommand = new SqlCommand();
			sqlCommand.Connection = m_FConnection;
			sqlCommand.CommandType = System.Data.CommandType.StoredProcedure ;
			sqlCommand.CommandText = "[dbo].[PR_GljSemi_Update]";

			SqlParameter[] p=ZalbeRex.Static.ParameterDefine.get_Update_Other_Foundation(row);            
			for(int i=0;i<p.Length;i++) sqlCommand.Parameters.Add(p[i]);

			return sqlCommand ;
		}
		
		public override System.Data.SqlClient.SqlCommand  Get_InsertCommand(object row)
		{
			SqlCommand sqlCommand = new SqlCommand();
			sqlCommand.Connection = m_FConnection;
			sqlCommand.CommandType = System.Data.CommandType.StoredProcedure ;
			sqlCommand.CommandText="[dbo].[PR_GljSemi_Insert]";
			SqlParameter[] p=ZalbeRex.Static.ParameterDefine.get_insert_Other_Foundation(row);            
			for(int i=0;i<p.Length;i++) sqlCommand.Parameters.Add(p[i]);

			return sqlCommand ;
		}
		
		public override System.Data.SqlClient.SqlCommand  Get_DeleteCommand(object row)
		{
			SqlCommand sqlCommand = new SqlCommand();
			sqlCommand.Connection = m_FConnection;
			sqlCommand.CommandType = System.Data.CommandType.StoredProcedure ;
			sqlCommand.CommandText="[dbo].[PR_GljSemi_Delete]";
			SqlParameter[] p=ZalbeRex.Static.ParameterDefine.get_delete_Other_Foundation(row);            
			for(int i=0;i<p.Length;i++) sqlCommand.Parameters.Add(p[i]);

			return sqlCommand ;
		}

		public override void OnBeforeEdit(BaseGrid grid,C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			base.OnBeforeEdit (grid,e);
		}

		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			base.OnBeforeShowGrid (grid);			
		}
		public override void OnBeforeInsertFromUI(System.Data.DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
		{
			// Only dRow is checked. _gridRow is read directly, and each of the five fields is
			// copied by the same relative index.
			if(dRow!=null)
			{
				dRow[FPrjOtherCols.ColGljCode]=_gridRow[colFixed+FPrjOtherCols.ColGljCode];
				dRow[FPrjOtherCols.ColRationsort]=_gridRow[colFixed+FPrjOtherCols.ColRationsort];
				dRow[FPrjOtherCols.ColName]=_gridRow[colFixed+FPrjOtherCols.ColName];
				dRow[FPrjOtherCols.ColUnit]=_gridRow[colFixed+FPrjOtherCols.ColUnit];                
				dRow[FPrjOtherCols.ColSpell]=_gridRow[colFixed+FPrjOtherCols.ColSpell];
			}
		}
        public override Row GetGridRowFromAddForm(BaseGrid grid, ref bool isAdd, ref bool isNeedGljcode)
        {
            isNeedGljcode = true;
            isAdd = true;
            // Stages the new entry in the last fixed row and returns it, or returns null when the
            // dialog is cancelled.
            Row gridNewRow = grid.Rows[grid.Rows.Fixed - 1];
            ZalbeRex.Foundation.Dialog.NewGljCode f = new ZalbeRex.Foundation.Dialog.NewGljCode(TheModuleFoundation, 64);
            f.ShowDialog();
            if (f.isCanAdd)
            {
                int colFixed = grid.ColFixed;
                gridNewRow[colFixed + FPrjOtherCols.ColGljCode] = f._gljcode;
                // Spell is not filled here, so a new row starts with whatever the staging row
                // holds in that column.
                gridNewRow[colFixed + FPrjOtherCols.ColRationsort] = TheModuleFoundation.WorldSelectRationsort;
                gridNewRow[colFixed + FPrjOtherCols.ColName] = f._name;
                gridNewRow[colFixed + FPrjOtherCols.ColUnit] = f._unit;
                return gridNewRow;
            }
            else return null;
        }
		public override void OnBeforeDelete(BaseGrid grid,int row,ref bool canDelete)
		{
			// The base class is still called, but its decision is overridden and deletion is
			// always allowed.
			base.OnBeforeDelete (grid,row,ref canDelete);
			canDelete=true;
		}
	}

}
