/*
 * Typed list of reports whose indexer returns null for an out-of-range index and silently ignores
 * such assignments.
 */
using System;
using System.Collections;
namespace ZalbeRex.DataAccess.PrjReport.ReportClass
{
	public class ReportCollection:ArrayList
	{
		public new ReportBase this[int index]
		{
			get
			{
				if(index<0 ||index>=this.Count)
					return null;
				return (ReportBase) base[index];
			}
			set
			{
				if(index<0 ||index>=this.Count)
					return ;
				base[index]=value;
			}
		}
	}
}
