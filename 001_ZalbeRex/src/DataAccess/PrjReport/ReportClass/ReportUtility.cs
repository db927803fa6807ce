/*
 * Builds the list of available reports by scanning a folder for assemblies. Each class whose
 * direct base is ReportBase is created with the given PrjModule as its only constructor argument,
 * and its template path is set to the same folder. Unless all reports are requested, reports whose
 * IsPrint flag is false are dropped. A fixed set of names is always excluded, and the result is
 * sorted by ReportName.
 */
using System;
using System.IO;
using System.Reflection;
using System.Data;
using System.Data.SqlClient;
using ZalbeRex.Function;
namespace ZalbeRex.DataAccess.PrjReport.ReportClass
{
	public class ReportUtility
	{
		public static ReportCollection GetReportList(string startPath,PrjModule module,bool isSHowAll)
		{
			ReportCollection rpts=new ReportCollection();
			object[] arr=new object[1];
			arr[0]=module;
			if(! Directory.Exists(startPath))
				return rpts;
			string[] files=Directory.GetFiles(startPath,"*.dll");
			if(files!=null)
			{
				for(int ii=0;ii<files.Length;ii++)
				{
					// Failures to load an assembly or read its types are swallowed, so one bad DLL
					// only loses its own reports.
					try
					{
						Assembly __assemble=Assembly.LoadFrom(files[ii]);
						Type[] tt=__assemble.GetTypes();
						Type target=Type.GetType("ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase");
						foreach(Type t in tt)
						{
							// Full type names are compared, so only direct subclasses match; a
							// class deriving through an intermediate report class is not picked
							// up.
							if(t.BaseType!=null && t.BaseType.ToString().Equals(target.ToString()))
							{
								try
								{
                                    // The array holds the module, so each report type needs a
                                    // constructor taking a PrjModule, or the inner catch skips it.
                                    object ob = Activator.CreateInstance(t, arr);
									if(ob!=null)
                                    {
                                        ReportBase rb = (ReportBase)ob;
                                        rb.SetPath(startPath);
                                        if(!isSHowAll)
                                        {
                                            // A missing row or NULL IsPrint makes the cast throw,
                                            // and the inner catch then drops that report.
                                            if (!((bool)module.ExecuteScalar(CommandType.Text, "select IsPrint from dbo.ItemReports where Name=@Name", new SqlParameter("@Name", rb.ToString()))))
                                            {
                                                continue;
                                            }
                                        }
                                        // These reports are left out of the list even when all
                                        // reports are requested.
                                        if (rb.ToString() == "3.11、建筑工程单价分析表(格式2)" ||rb.ToString()=="3.12、安装工程单价分析表(格式2)"||
								            rb.ToString()=="3.10、砂石料工序单价分析表(格式2)"||rb.ToString()=="2.1、建筑工程单价汇总表(1)"||rb.ToString()=="2.2、安装工程单价汇总表(1)"
								            ||rb.ToString()=="2.9、社会保障及企业计提费汇总表"||rb.ToString()=="3.04、混凝土及砂浆单价计算表"||rb.ToString()=="3.03、主要材料预算价格计算表"||
								            rb.ToString()=="3.05-1、建筑工程单价表(格式2)"||rb.ToString()=="3.09、施工用电价格计算书"||rb.ToString()=="1.2_2、总概算表(格式2)"||
								            rb.ToString()=="3.06-1、安装工程单价表(格式2)"||rb.ToString()=="3.09、施工用电价格计算书"||rb.ToString()=="1.2_2、总概算表(格式2)")
                                        {
                                            continue;
                                        }
                                        rpts.Add(ob);
                                    }
								}
								catch(Exception ex)
								{
								}
							}
						}
					}
					catch(Exception ex)
					{
					}
				}
			}
			// Sorting uses ReportBase.CompareTo, which orders by ReportName.
			rpts.Sort();
			return rpts;
		}
	}
}
