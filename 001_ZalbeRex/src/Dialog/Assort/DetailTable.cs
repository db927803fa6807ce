/*
 * Defines the column positions and data source of an assort detail grid. Its rows come from a
 * stored procedure called with the global ration sort ID and an assort code, and they reload
 * whenever the parent grid's selection changes.
 */
using System;
using System.Data;
using System.Data.SqlClient;
namespace ZalbeRex.Dialog.Assort
{
	/// <summary>
	///Cols 的摘要说明。
	/// </summary>
	public class PrjAssortDetailCols
	{
		/// <summary>
		/// These positions follow the column order of GridCaption.
		/// </summary>
		static public readonly int AssortCode = 0;
		static public readonly int DetailCode = 1;
		static public readonly int Name = 2;
		static public readonly int Unit = 3;
		static public readonly int Amount = 4;
	}
	public class PrjAssortDetail:PrjDataAccess
	{
		public PrjAssortDetail()
		{
			GridCaption="AssortCode|材料代号|名称|单位|数量";
		}
		public override SqlCommand Get_SelectCommand(object row)
		{
			// A null row is replaced with "Unknown", so @AssortCode never receives null.
			row = row==null?"Unknown":row;
			SqlCommand cmd = new SqlCommand();
			cmd.Connection=m_Connection;
			cmd.CommandType=CommandType.StoredProcedure;
			cmd.CommandText="SDFOUNDATION..PR_GljAssortDetail_SelectAllWLogic";
			SqlParameter param1=new SqlParameter("@RationSort",SqlDbType.Int,10,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,TheGlobalRationSort.ID);
			SqlParameter param2=new SqlParameter("@AssortCode",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,row);
			cmd.Parameters.Add(param1);
			cmd.Parameters.Add(param2);
			return cmd;
		}
		public override void OnParentGrid_SelChange(BaseGrid parendGrid,BaseGrid theGrid)
		{
			try
			{
				if(!parendGrid.IsSelectionValid() )
				{
					// Clears every non-fixed row but keeps the headers; with Fixed=1 and Count=5
					// it removes 4 rows starting at index 1.
					this.TheGrid.Rows.RemoveRange(this.TheGrid.Rows.Fixed,this.TheGrid.Rows.Count-this.TheGrid.Rows.Fixed);
					return;
				}
				base.OnParentGrid_SelChange (parendGrid, theGrid);
				// The assort code is read from the parent's current row at ColFixed plus the
				// GljCode offset.
				object row = parendGrid[parendGrid.Row,parendGrid.ColFixed+PrjPrjAssortMainCols.GljCode];
				TheGrid.UpdateData(true,row,null);
			}
			catch(Exception ex)
			{
				// Exceptions go to the shared handler with this object as context and do not
				// propagate out of the selection event.
				ZalbeRex.Function.ExceptionFinction.HandleOtherExption(ex,this);
			}

		}
	}
}
