/*
 * Fills a four-column grid by calling the parameterless GS_Sub_Price_Select stored procedure on
 * m_Connection. The row argument is ignored. PrjSubpriceCols gives the zero-based index of each
 * column: ID, number, name and unit.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using ZalbeRex.Static;


namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// PrjSubPrice 的摘要说明。
	/// </summary>
	/// 
	public class PrjSubpriceCols
	{
		public static readonly int RationID=0;
		public static readonly int RationCode =1;
		public static readonly int Name =2;
		public static readonly int Unit =3;
        public PrjSubpriceCols()
        {
        }
	}
	
	public class PrjSubPrice : PrjDataAccess
	{
		public PrjSubPrice()
		{			
			GridCaption = "RationID|";	
			GridCaption += "定额号|";
			GridCaption += "名称|";	
			GridCaption +="单位";		
		}	

		public override SqlCommand Get_SelectCommand(Object row)
		{
			SqlCommand theCommand = new SqlCommand();
			theCommand.Connection = this.m_Connection;
			theCommand.CommandType = CommandType.StoredProcedure;
			theCommand.CommandText = "GS_Sub_Price_Select";
			return theCommand;
		}	


		
		

	}
}
