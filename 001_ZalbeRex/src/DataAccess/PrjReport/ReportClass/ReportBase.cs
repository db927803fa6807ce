/*
 * Base for report types that pair a template file with a named row in dbo.ItemReports. Each
 * instance is keyed by ReportName, and every database call passes that name to a stored procedure
 * or parameterized query through the PrjModule given at construction. The constructor reads the
 * stored sub-report order, and SetPath builds the template location. The other methods save and
 * load the template bytes, a serialized option object, an extra parameter string, the order and
 * export page information. Derived classes supply the names and template file and write the
 * workbook in WriteWorkSheet, and instances sort by ReportName.
 */
using System;
using AxCELL50Lib;
using System.Data ;
using System.Data.SqlClient ;
using ZalbeRex.Function;
using ZalbeRex.Static;
namespace ZalbeRex.DataAccess.PrjReport.ReportClass
{
	public abstract class ReportBase : IComparable
	{
		#region 成员变量
		/// <summary>
		/// Assigned in SetPath, and null until then unless a derived class sets it.
		/// </summary>
		protected  string _fileFullName;//模板文件的绝对路径
		protected abstract string ReportName{get;}//报表在数据库中的查询名称
		public abstract string ReportSortName{get;}//报表在数据库中的排序名称
		public abstract bool NeedSetFormat{get;}
		/// <summary>
		/// Loaded from the database in the constructor; SetSmallOrder writes a new value to the
		/// database but does not update this field.
		/// </summary>
		protected int _SmallOrder;//子报表生成顺序
		protected abstract string TempletFileName{get;}
		protected PrjModule _module;
		#endregion 成员变量
		#region 构造函数
		public ReportBase(PrjModule module)
		{
			_module=module;
			// This runs during construction, so the derived ReportName override is called before
			// the derived constructor body has run and must not depend on fields that body sets.
			_SmallOrder=GetSmallOrder();	
            
		}
		#endregion 构造函数
		#region 重写基类的方法
		public override string ToString()
		{
			return ReportName;
		}
		#endregion 重写基类的方法

		#region 数据访问方法
		public string TempletFileFullName
		{
			get{return _fileFullName;}
		}
		#endregion 数据访问方法
		#region 派生类实现的方法
		public void SetPath(string Path)
		{
			// Example: C:\Rpt gives C:\Rpt\ plus the template name, C:\Rpt\ is joined as is, and a
			// null or empty path leaves the bare template name.
			if(Path==null ||Path.Length==0)
				_fileFullName=TempletFileName;
			else if(Path.EndsWith(@"\"))
				_fileFullName=Path+TempletFileName;
			else
				_fileFullName=Path+@"\"+TempletFileName;
		}
		/// <summary>
		/// 设置该报表输出在数据库中的排序字段
		/// </summary>
		/// <param name="order"></param>
		public void SetSmallOrder(int order)
		{
			// The row is found by ReportName, and the returned scalar is ignored.
			_module.ExecuteScalar(CommandType.StoredProcedure, "[dbo].[GS_ItemReports_UpdateSmallOrder]",
				new SqlParameter("@Name",SqlDbType.VarChar,100,ParameterDirection.Input,false,0,0,"",DataRowVersion.Current,ReportName),
				new SqlParameter("@SmallOrder",SqlDbType.Int,4,ParameterDirection.Input,false, 10,0,"",DataRowVersion.Current,order)
				);
		}	
		/// <summary>
		/// 有整体设置出力格式时重载
		/// </summary>
		/// <returns></returns>
		public virtual bool SetReportFormat()
		{
			return false;
		}
		/// <summary>
		/// 在报表出力界面的“报表模型”类中显示的名称。如“总概算表(格式2)”的类名称都是总概算表
		/// </summary>
        public virtual string ReportModelSortName
        {
            get
            {

                return ReportName;
            }
        }
        /// <summary>
        /// 显示报表名称时表格报表的格式是否可以设置页码显示等
        /// </summary>
        public virtual bool ReportIsSetPage
        {
            get { 
                // True only for an exact match, so derived classes that override
                // ReportModelSortName with this shared group name all get page settings.
                if (ReportModelSortName=="单价分析表")
                    return true;
                else 
                    return false;
            }
        }
        private bool _IsBatchCreate = false;//当生成报表是批量输出 还是 报表全部
        public bool ReportIsBatchCreate
        {
            get { return _IsBatchCreate; }
            set { _IsBatchCreate = value; }
        }
		/// <summary>
		/// 生成报表工作簿时调用
		/// </summary>
		/// <param name="cell"></param>
		/// <returns></returns>
		public abstract bool WriteWorkSheet(AxCell cell,int beginSheetIndex,int endSheetIndex);
		#endregion 派生类实现的方法
		#region IComparable 成员

		public int CompareTo(object obj)
		{

			// A non-report argument, including null, is compared with the empty string, so any
			// report with a non-empty name sorts after it.
			if(obj is ReportBase)
			{
				ReportBase o=(ReportBase)obj;
				return ReportName.CompareTo(o.ReportName);
			}
			else
				return ReportName.CompareTo("");
		}

		#endregion
		#region 指定报表配置信息
		public void SaveReport(byte[] buffer)
		{
			try
			{
				_module.ExecuteScalar(CommandType.StoredProcedure,"[dbo].[GS_ItemReports_SaveReportFile]",
					new SqlParameter("@Name",SqlDbType.VarChar,100,ParameterDirection.Input,false,0,0,"",DataRowVersion.Current,ReportName),
					new SqlParameter("@ReportFile",SqlDbType.Image,buffer.Length,ParameterDirection.Input,false,0,0,"",DataRowVersion.Current,buffer)
					);
			}
			catch(Exception ex)
			{
				// Rethrows the original exception with its stack, so save failures reach the
				// caller, unlike OpenReport and LoadOption.
				throw;
			}
		}
		public byte[] OpenReport()
		{
			try
			{
				object obj=_module.ExecuteScalar(CommandType.StoredProcedure,"dbo.GS_ItemReports_OpenReportFile",new SqlParameter("@Name",SqlDbType.VarChar,100,ParameterDirection.Input,false,0,0,"",DataRowVersion.Current,ReportName));
				// A missing row and a NULL column both yield null, as does any exception, so
				// callers cannot tell an empty slot from a failed read.
				if(obj==null || obj.Equals(DBNull.Value))
					return null;
				return (byte [])obj;
			}
			catch(Exception ex)
			{
				return null;
			}
		}
		public object LoadOption()
		{
			try
			{
				object obj=_module.ExecuteScalar(CommandType.StoredProcedure,"dbo.GS_ItemReports_GetOption",
					new SqlParameter("@Name",SqlDbType.VarChar,100,ParameterDirection.Input,false,0,0,"",DataRowVersion.Current,ReportName));
				// Only a null result returns early; a DBNull fails the byte[] cast and the catch
				// turns it into null, as it does any deserialization error.
				if(obj==null)
					return null;

				byte [] buf=(byte[])obj;

				System.IO.MemoryStream ms=new System.IO.MemoryStream(buf);

				System.Runtime.Serialization.Formatters.Binary.BinaryFormatter bf=
					new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
				return bf.Deserialize(ms);
			}
			catch(Exception ex)
			{
				return null;
			}
		}
		public void SaveOption(object o)
		{
			System.Runtime.Serialization.Formatters.Binary.BinaryFormatter bf=
				new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
			System.IO.MemoryStream ms=new System.IO.MemoryStream();

			// LoadOption reverses this with the same formatter, so the stored object's type must
			// be serializable and loadable when read back.
			bf.Serialize(ms,o);

			byte [] buf=ms.GetBuffer();
            _module.ExecuteScalar(CommandType.StoredProcedure, "[dbo].[GS_ItemReports_SetOption]",
                new SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, false, 0, 0, "", DataRowVersion.Current, ReportName),
                new SqlParameter("@OptionObject", SqlDbType.Image, buf.Length, ParameterDirection.Input, false, 0, 0, "", DataRowVersion.Current, buf));
		}
		public string GeteOptionAddPar()
		{
			// Throws if no row has this Name, since Rows[0] is read directly; a NULL ParAdd
			// becomes an empty string through DBNull.ToString.
			object value= _module.ExecuteDataset(System.Data.CommandType.Text,"select ParAdd from  dbo.ItemReports where Name=@Name",
				new SqlParameter("@Name",ReportName)).Tables[0].Rows[0][0];
			return value.ToString();
		}
	
		public void SaveOptionAddPar(string o)
		{
            _module.ExecuteNonQuery(CommandType.Text, "update dbo.ItemReports set ParAdd =@ParAdd where Name=@Name",
                new SqlParameter("@ParAdd", o ?? ""),
                new SqlParameter("@Name", ReportName));
		}
		public int GetSmallOrder()
		{
			int order=0;
			try
			{
				// Any failure, such as a null result or a value that is not an integer, leaves
				// order at 0.
				order=int.Parse(_module.ExecuteScalar(CommandType.StoredProcedure,"[dbo].[GS_ItemReports_GetSmallOrder]",
					new SqlParameter("@Name",SqlDbType.VarChar,100,ParameterDirection.Input,false,0,0,"",DataRowVersion.Current,ReportName)
					).ToString());
			}
			catch(Exception ex)
			{
			}
			finally
			{
			}
			return order;
		}
		#endregion 指定报表配置信息
		#region 输出报表日志信息
		/// <summary>
		/// 设置导出报表信息，用于寻找跳页和跨页信息
		/// </summary>
		/// <param name="ExportReportname"></param>
		/// <param name="pagesum"></param>
		/// <param name="pageID"></param>
		/// <param name="isPrint"></param>
		public void SetReportInform(string ExportReportname,int pagesum,int pageID,bool isPrint)
		{
			// The flag is stored as 1 or 0.
			int isprint = 0;
            if (isPrint)
                isprint = 1;
			_module.ExecuteNonQuery(CommandType.Text,"update dbo.ItemReports set pagesum=@pagesum,PageBeginID=@PageBeginID,isprint=@isprint,exportFilename=@exportFilename where name=@name",
                new SqlParameter("@pagesum", pagesum),
                new SqlParameter("@PageBeginID", pageID),
                new SqlParameter("@isprint", isprint),
                new SqlParameter("@exportFilename", ExportReportname ?? ""),
                new SqlParameter("@name", ReportName));
		}
		#endregion 输出报表日志信息
	}
}
