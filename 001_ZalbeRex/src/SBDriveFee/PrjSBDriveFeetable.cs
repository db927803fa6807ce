/*
 * Read-only table of equipment transport fee rates. The caption and the stored procedure both
 * depend on whether the project is the 2014 variant with RationSortID 500.
 */
using System.Data;
using System.Data.SqlClient;

namespace ZalbeRex.SBDriveFee

{
	public class PrjSBDriveFeetable:PrjDataAccess
	{
		public PrjSBDriveFeetable()
		{
		}
		
		public override string GridCaption
		{
			get
			{
				string retStr ="";
				// Two header rows are separated by \n; the 2014/500 variant labels road distances
				// as 100 km base and 20 km steps, where the other uses 50 km and 10 km.
				if( TheModule.m_PrjProperty.is2014 &&TheModule.m_PrjProperty.RationSortID == 500 )
					retStr="设备分类|铁路费率(%)|铁路费率(%)|公路费率(%)|公路费率(%)|公路直达基本费率(%)\n设备分类|基本运距1000km|每增运500km|基本运距100km|每增运20km|公路直达基本费率(%)";
				else
					retStr="设备分类|铁路费率(%)|铁路费率(%)|公路费率(%)|公路费率(%)|公路直达基本费率(%)\n设备分类|基本运距1000km|每增运500km|基本运距50km|每增运10km|公路直达基本费率(%)";
				return retStr;
			}
			set
			{
				// The getter always recomputes the caption, so a value assigned here only reaches
				// the base.
				base.GridCaption = value;
			}
		}
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection=m_Connection;
			cmd.CommandType= CommandType.StoredProcedure;
			// Uses the same condition as GridCaption, so the headers match the chosen procedure's
			// columns; no parameters are added.
			if( TheModule.m_PrjProperty.is2014 &&TheModule.m_PrjProperty.RationSortID == 500 )
				cmd.CommandText="GS_000SBDrivefee_Selecttbl2014";
			else
				cmd.CommandText="GS_000SBDrivefee_Selecttbl";
			
			return cmd;
		}
		public override void OnBeforeEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			base.OnBeforeEdit(grid, e);
			// Cancelling after the base handler runs means no cell can be edited, whatever the
			// base does.
			e.Cancel = true;
		}

	
	}

}
