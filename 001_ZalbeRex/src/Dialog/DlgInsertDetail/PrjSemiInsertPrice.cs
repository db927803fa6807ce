/*
 * Lists items from dbo.PriceSemi for a selection grid with five captioned columns.
 * PrjSemiInsertPriceCols gives the zero-based index of each column. The select query returns the
 * columns in that same order.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using ZalbeRex.Static;


namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// PrjSemiInsertPrice 的摘要说明。
	/// </summary>
	/// 
	public class PrjSemiInsertPriceCols
	{
		public static readonly int PriceID=0;
		public static readonly int PriceCode =1;
		public static readonly int Name =2;
		public static readonly int Price =3;
		public static readonly int Unit =4;
        public PrjSemiInsertPriceCols()
        {
        }
	}
	
	public class PrjSemiInsertPrice : PrjDataAccess
	{
		public PrjSemiInsertPrice()
		{			
			GridCaption = "PriceID|";	
			GridCaption += "编号|";	
			GridCaption += "名称|";	
			GridCaption += "单价|";	
			GridCaption +="单位";	
		}	

		public override SqlCommand Get_SelectCommand(Object row)
		{
			SqlCommand theCommand = new SqlCommand();
			theCommand.Connection = this.m_Connection;
			theCommand.CommandType = CommandType.Text;
			// The code, name and unit come from the table. The ID and price columns are the
			// constant 0 in every row. The row argument is not used.
			theCommand.CommandText = "SELECT 0,semicode,name,0,unit  from dbo.PriceSemi";

			return theCommand;
		}	


		
		

	}
}
