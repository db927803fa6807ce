/*
 * Reads and writes one yearly money-settings record held in m_Row, and builds the stored-procedure
 * commands that load and save it. Each integer property maps to a cell at a fixed position from
 * PrjmoneyinformSLCols. Getters return 0 when no row is bound and otherwise parse the cell's text,
 * so an empty or non-numeric cell throws; setters do nothing without a row.
 */
using System.Data;
using ZalbeRex.Function;

namespace ZalbeRex
{
	namespace prjfinalGYS 
	{
		/// <summary>
		/// Cell positions inside m_Row for the record's six values, starting with the ID at 0.
		/// </summary>
		public class PrjmoneyinformSLCols
		{
			public static int ColId = 0;
			public static int Colyearsum = 1;
			public static int Collevel = 2;
			public static int ColFoundationLevel = 3;
			public static int ColPeopleLevel = 4;
			public static int ColDependentLevel = 5;
			public PrjmoneyinformSLCols()
			{
			}
		}

		public class PrjmoneyinformSL : PrjDataAccess
		{		
			/// <summary>
			/// Every property follows this shape: a null m_Row reads as 0 and ignores writes, so
			/// callers cannot tell an unbound record from a stored zero.
			/// </summary>
			public int  GYSID
			{
				get
				{
					if(m_Row == null) return 0;
					return int.Parse(m_Row[PrjmoneyinformSLCols.ColId].ToString());
				}
				set
				{
					if(m_Row != null) m_Row[PrjmoneyinformSLCols.ColId] = value;
				}
			}


			public int  GYSyear
			{
				get
				{
					if(m_Row == null) return 0;
					return int.Parse(m_Row[PrjmoneyinformSLCols.Colyearsum].ToString());
				}
				set
				{
					if(m_Row != null) m_Row[PrjmoneyinformSLCols.Colyearsum] = value;
				}
			}


			public int  GYSlevel
			{
				get
				{
					if(m_Row == null) return 0;
					return int.Parse(m_Row[PrjmoneyinformSLCols.Collevel].ToString());
				}
				set
				{
					if(m_Row != null) m_Row[PrjmoneyinformSLCols.Collevel] = value;
				}
			}


			public int  FoundationLevel
			{
				get
				{
					if(m_Row == null) return 0;
					return int.Parse(m_Row[PrjmoneyinformSLCols.ColFoundationLevel].ToString());
				}
				set
				{
					if(m_Row != null) m_Row[PrjmoneyinformSLCols.ColFoundationLevel] = value;
				}
			}


			public int  PeopleLevel
			{
				get
				{
					if(m_Row == null) return 0;
					return int.Parse(m_Row[PrjmoneyinformSLCols.ColPeopleLevel].ToString());
				}
				set
				{
					if(m_Row != null) m_Row[PrjmoneyinformSLCols.ColPeopleLevel] = value;
				}
			}


			public int  DependentLevel
			{
				get
				{
					if(m_Row == null) return 0;
					return int.Parse(m_Row[PrjmoneyinformSLCols.ColDependentLevel].ToString());
				}
				set
				{
					if(m_Row != null) m_Row[PrjmoneyinformSLCols.ColDependentLevel] = value;
				}
			}


			public PrjmoneyinformSL()
			{
			}
			
			/// <summary>
			/// Loading takes no parameters: the row argument is not used, and
			/// GS_MoneyYearInfor_Select is called as it stands.
			/// </summary>
			public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
			{
				System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand();
				cmd.Connection = this.m_Connection;
				cmd.CommandType = System.Data.CommandType.StoredProcedure;
				cmd.CommandText = "[dbo].[GS_MoneyYearInfor_Select]";
				cmd.Connection = this.m_Connection;
				
				return cmd;
			}

			/// <summary>
			/// Saving passes the row to ParameterDefine.get_UPDATE_MoneyYearinfoSL and adds each
			/// resulting parameter, in the order returned, to GS_MoneyYearInfor_Update.
			/// </summary>
			public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row)
			{
				System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand();
				cmd.CommandType = System.Data.CommandType.StoredProcedure;
				cmd.CommandText = "[dbo].[GS_MoneyYearInfor_Update]";
				cmd.Connection = this.m_Connection;
				System.Data.SqlClient.SqlParameter[] pars = ZalbeRex.Static.ParameterDefine.get_UPDATE_MoneyYearinfoSL(row);
				for(int i=0;i<pars.Length;i++)
				{
					cmd.Parameters.Add(pars[i]);
				}				
				
				return cmd;
			}
		}
	}
}
