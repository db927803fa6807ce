using System;
using System.Data;
using System.Data.SqlClient;

using C1.Win.C1FlexGrid;
using ZalbeRex;
using ZalbeRex.Dialog;

namespace MagicLocalLibrary.MagicGridGlobal
{
	/// <summary>
	/// The adjustment schemes (调整方案) of the current ration sort, the parent grid of
	/// PrjRationChangeWay in DlgRationChangeAction. The schemes are kept by the ration-library tool
	/// (PrjRationChangeMain_admin); in a project they are only chosen, never edited, so this grid
	/// only reads them, through the same database-qualified procedure, on the project connection.
	/// </summary>
	public class PrjRationChangeMain : PrjDataAccess
	{
		public PrjRationChangeMain()
		{
			// The column order follows PrjRationChangeMainCol.
			GridCaption = "sort|编号|调整方案|备注";
			m_ColIdex = new ColIdexs();
			m_ColIdex.ID = (int)PrjRationChangeMainCol.CalMainID;
		}

		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = this.m_Connection;
			cmd.CommandType = CommandType.Text;
			cmd.CommandText = "exec SDfoundation.dbo.PR_Foundation_RationChange_SelectMain @RationSort";
			cmd.Parameters.Add(new SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, true, 10, 0, "", DataRowVersion.Proposed, TheGlobalRationSort.ID));
			return cmd;
		}

		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			// The schemes are read-only here; the choice is made in the way grid below.
			e.Cancel = true;
		}
	}
}
