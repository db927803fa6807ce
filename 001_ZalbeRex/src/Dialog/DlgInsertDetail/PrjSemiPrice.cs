/*
 * Fills a five-column grid by calling the parameterless GS_SemiPrice_Select stored procedure on
 * m_Connection. PrjSemiPriceCols holds the zero-based index of each column: ID, code, name, price
 * and unit.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using ZalbeRex.Static;


namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// PrjSemiPrice 的摘要说明。
	/// </summary>
	/// 
	public class PrjSemiPriceCols
	{
		public static readonly int PriceID=0;
		public static readonly int PriceCode =1;
		public static readonly int Name =2;
		public static readonly int Price =3;
		public static readonly int Unit =4;
        public PrjSemiPriceCols()
        {
        }
	}
	
	public class PrjSemiPrice : PrjDataAccess
	{
		public PrjSemiPrice()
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
			theCommand.CommandType = CommandType.StoredProcedure;
			// No parameters are added, so the row argument has no effect on the result.
			theCommand.CommandText = "GS_SemiPrice_Select";
			return theCommand;
		}	


		
		

	}
}
