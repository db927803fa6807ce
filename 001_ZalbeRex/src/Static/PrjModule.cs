/*
 * Builds lookup tables for selection lists. Each class fills a public ListDictionary in its
 * constructor, either from a query run through the given PrjModule's ExecuteDataset or from fixed
 * entries. ListDictionary keeps insertion order, so placeholder keys added first or last stay at
 * those ends of the list. A null DataSet leaves only the entries added before the query, and a
 * repeated key makes Add throw.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using System.Data.OleDb ; 
namespace ZalbeRex.Static 
{
	public class RationSort_MachineSL
	{
		public string CombList="";
		public IDictionary dic= new ListDictionary();
		/// <summary>
		/// Reads rationsorts in sortindex order after a -1 blank entry. The counter i also counts
		/// skipped rows. With n = 3, only the first three rows are examined and the fourth breaks
		/// the loop, even if some of the first three were filtered out. Rows below 500 and the row
		/// equal to oldrationsort are left out.
		/// </summary>
		public RationSort_MachineSL(PrjModule module, int oldrationsort)
		{
			DataSet DSet = module.ExecuteDataset( System.Data.CommandType.Text,"SELECT Rationsort, name FROM SDFOUNDATION..foundationRationSort  ORDER BY sortindex");
			dic.Add(-1,"    ");      
			int i=0;
			string str="";
			int n=0;
			n=VbLibrary.ADLL.G(str);
			if (DSet!=null)
			{
				foreach(DataRow r in DSet.Tables[0].Rows)
				{                
					i=i+1;
					if (i>n)
						break;
					if (int.Parse(r["Rationsort"].ToString())<500) continue;
					if (int.Parse(r["Rationsort"].ToString())==oldrationsort) continue;
					dic.Add(r["Rationsort"], r["name"]);

				}
			}
		}
	}
	public class EngineeListType
	{
		public static readonly int Foundation = 1;
		public static readonly int MachineFix = 2;
		public static readonly int SteelFix = 3;
		public static readonly int TempFee = 4;
		public static readonly int OtherFee = 5;
		public static readonly int EnvProtectEng=6;
		public static readonly int ConstructAndMove=7;

	}
	public class EngineePriceType
	{
		public string CombList="";
		public IDictionary dic= new ListDictionary();
		public EngineePriceType(PrjModule module)
		{
			dic.Add(-1,"");
			dic.Add(-2,"打印");
			DataSet DSet = module.ExecuteDataset( System.Data.CommandType.Text,"SELECT PriceType,TypeName FROM PriceType ORDER BY SmallOrder");
			if (DSet!=null)
			{
				foreach(DataRow r in DSet.Tables[0].Rows)
				{                
					dic.Add(r["PriceType"],r["TypeName"]);
				}
			}
			// -999 is added after the database rows, so it stays at the end of the list.
			dic.Add(-999,"...");
		}
	}
	public class ManualAreaDic
	{
		public IDictionary dic= new ListDictionary();
		public ManualAreaDic(PrjModule module, int RationSort)
		{
			// RationSort 90017 uses five fixed area classes keyed 1 to 5 and returns before any
			// query runs.
			if (RationSort==90017)
			{
				dic.Add(0,"");
				dic.Add(1,"一类地区");
				dic.Add(2,"二类地区");
				dic.Add(3,"三类地区");
				dic.Add(4,"四类地区");
				dic.Add(5,"五类地区");
				return;
			}
			string sql="SELECT AreaName, ID "+
				"FROM dbo.PriceManualArea    ORDER BY ID";
			sql=String.Format(sql,RationSort);
			DataSet DSet = module.ExecuteDataset( System.Data.CommandType.Text,sql);
			if (DSet!=null)
			{
				dic.Add(0,"");
				foreach(DataRow r in DSet.Tables[0].Rows)
				{                
					dic.Add(r["ID"],r["AreaName"]);
				}
			}
		}
	}
	public class ManualGradeDic
	{
		public IDictionary dic= new ListDictionary();
		public ManualGradeDic(PrjModule module, int RationSort)
		{
			// RationSort 90022 uses the fixed grade keys 14 to 17 instead of the query.
			if (RationSort==90022)
			{
				dic.Add(0,"");
				dic.Add(14,"高级熟练工");
				dic.Add(15,"熟练工");
				dic.Add(16,"半熟练工");
				dic.Add(17,"普工");
				return;
			}
			string sql="SELECT ID,Name "+
				"FROM dbo.PriceManualBase   ORDER BY ID ";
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

	public class EngineeType
	{
		public IDictionary dic= new ListDictionary();
		public EngineeType()
		{
			dic.Add(0,"");
			dic.Add(1,"枢纽工程");
			dic.Add(2,"引水工程及河道工程");
		}
	}

}
