/*
 * Foundation-side lookup tables. The area and grade classes query rows for one RationSort through
 * PrjModuleFoundation.ExecuteDataset, while the engineering-type classes hold fixed entries.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using System.Data.OleDb ; 
namespace ZalbeRex.Static 
{
	public class ManualAreaDicFoundation
	{
		public IDictionary dic= new ListDictionary();
		public ManualAreaDicFoundation(PrjModuleFoundation module, int RationSort)
		{             
			string sql="SELECT AreaName, ID "+
				"FROM dbo.PriceManualArea  WHERE (RationSort = {0}) ORDER BY ID ";
			// String.Format puts RationSort into the WHERE clause, so for 90017 the filter reads
			// RationSort = 90017.
			sql=String.Format(sql,RationSort);

			DataSet DSet = module.ExecuteDataset( System.Data.CommandType.Text,sql);
			if (DSet!=null)
			{
				// The blank key 0 is added only when a DataSet comes back, so a null result leaves
				// the dictionary empty.
				dic.Add(0,"");
				foreach(DataRow r in DSet.Tables[0].Rows)
				{                
					dic.Add(r["ID"],r["AreaName"]);
				}
			}
		}
	}
	public class ManualGradeDicFoundation
	{
		public IDictionary dic= new ListDictionary();
		public ManualGradeDicFoundation(PrjModuleFoundation module, int RationSort)
		{
			string sql="SELECT ID,Name "+
					   "FROM dbo.PriceManualBase  WHERE (RationSort = {0}) ORDER BY ID";
			sql=String.Format(sql,RationSort);
			DataSet DSet = module.ExecuteDataset( System.Data.CommandType.Text,sql);
			if (DSet!=null)
			{
				dic.Add(0,"");
				foreach(DataRow r in DSet.Tables[0].Rows)
				{                
					dic.Add(r["ID"],r["Name"]);
				}
			}
		}
	}

	public class EngineeTypeFoundation
	{
		public IDictionary dic= new ListDictionary();
		public EngineeTypeFoundation()
		{
			dic.Add(0,"");
			dic.Add(1,"枢纽工程");
			dic.Add(2,"引水工程及河道工程");
		}
	}

	public class EngineeTypeFee
	{
		public IDictionary dic= new ListDictionary();
		/// <summary>
		/// Unlike the other fixed lists, key 0 is a real entry here rather than a blank, and the
		/// keys run from 0 to 6.
		/// </summary>
		public EngineeTypeFee()
		{
			dic.Add(0,"枢纽工程(大型)");
			dic.Add(1,"枢纽工程(中型)");
			dic.Add(2,"枢纽工程(小型)");
			dic.Add(3,"河道工程(大型)");
			dic.Add(4,"河道工程(中型)");
			dic.Add(5,"河道工程(小型)");
			dic.Add(6,"田间工程");
		}
	}

}
