/*
 * Builds the stored-procedure commands for loading and saving this tree grid's rows, and
 * recomputes totals when the grid changes. Every command runs on the shared m_Connection, and each
 * insert, update and delete command takes its parameters from ParameterDefine. After an edit to
 * the price or time column, a row deletion, or a node upgrade or degrade, the base handler runs
 * first. Then computeBaseD runs a stored procedure on the server, and the grid reloads with
 * UpdateData so it shows the recomputed values.
 */
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using ZalbeRex;
using ZalbeRex.Static;
using VbLibrary;
using C1.Win.C1Command;
namespace ZalbeRex.Dialog.DlgBaseDPrice
{
	public class PrjBaseDPriceTree:PrjDataAccess
	{
		public PrjBaseDPriceTree()
			: base()
		{
			// Pipe-separated header text, one caption per grid column, six in all.
			GridCaption = "TreeID|TreeCode|名称|时间|价格|备注";
			m_ColIdex=new ColIdexs();
			m_ColIdex.TreeCode=PrjBaseDPriceTreeCols.TreeCode;
			m_ColIdex.ID=PrjBaseDPriceTreeCols.TreeID;
		}
		
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand Cmd=new SqlCommand();
			Cmd.Connection = m_Connection;
			Cmd.CommandType = CommandType.StoredProcedure; 
			// No parameters are added, so the row argument is ignored and the procedure decides
			// which rows come back.
			Cmd.CommandText = "DBO.GS_PriceMaterialDFSBaseD_select";
			return Cmd;
		}
		public override SqlCommand Get_InsertCommand(object row)
		{
			SqlCommand Cmd=new SqlCommand();
			Cmd.Connection = m_Connection;
			Cmd.CommandType = CommandType.StoredProcedure; 
			Cmd.CommandText = "DBO.GS_PriceMaterialDFSBaseD_insert"; 
			SqlParameter[] p=ParameterDefine.get_insert_DBaseFee(row);
			for(int i=0;i<p.Length;i++)Cmd.Parameters.Add(p[i]);
			return Cmd;
		}
		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand Cmd=new SqlCommand();
			Cmd.Connection = m_Connection;
			Cmd.CommandType = CommandType.StoredProcedure; 
			Cmd.CommandText = "DBO.GS_PriceMaterialDFSBaseD_Update"; 
			SqlParameter[] p=ParameterDefine.get_UPDATE_DBaseFee(row);
			for(int i=0;i<p.Length;i++)Cmd.Parameters.Add(p[i]);
			return Cmd;
		}
		public override SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand Cmd=new SqlCommand();
			Cmd.Connection = m_Connection;
			Cmd.CommandType = CommandType.StoredProcedure; 
			Cmd.CommandText = "DBO.GS_PriceMaterialDFSBaseD_Delete"; 
			SqlParameter[] p=ParameterDefine.get_delete_DBaseFee(row);
			for(int i=0;i<p.Length;i++)Cmd.Parameters.Add(p[i]);
			return Cmd;
		}

		public override int DataColFrozen
		{
			get
			{
				return 1;
			}
		}

		public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
		{
			base.AfterEdit(grid, e);
			// e.Col counts the fixed columns, so ColFixed is added to each data column index
			// before comparing.
			if (e.Col == grid.ColFixed + PrjBaseDPriceTreeCols.price||
				e.Col == grid.ColFixed + PrjBaseDPriceTreeCols.timeamount)
			{
				computeBaseD();
				grid.UpdateData(true, null, null);
			}
		}
		
		public override void OnAfterDeleteRows(BaseGrid grid, int row)
		{
			base.OnAfterDeleteRows (grid, row);
			computeBaseD();
			grid.UpdateData(true, null, null);
		}
	
		public override void OnAfterNodeDegrade(BaseGrid grid, ClickEventArgs e)
		{
			base.OnAfterNodeDegrade (grid, e);
			computeBaseD();
			grid.UpdateData(true, null, null);
		}

		public override void OnAfterNodeUpgrade(BaseGrid grid, ClickEventArgs e)
		{
			base.OnAfterNodeUpgrade (grid, e);
			computeBaseD();
			grid.UpdateData(true, null, null);
		}


		public void computeBaseD()
		{
			// Runs with no parameters, so the recompute does not depend on the edited row.
			TheModule.ExecuteNonQuery(CommandType.StoredProcedure,
				"Gs_PrjDFSBaseD_Compute");
		}
	}
}
