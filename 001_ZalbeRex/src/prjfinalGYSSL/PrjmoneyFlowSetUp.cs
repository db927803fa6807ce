/*
 * Wraps one money-flow setup record held in m_Row, exposing integer properties over cells at
 * positions from PrjmoneyFlowSetUpCols. Getters return 0 without a row and throw on cell text that
 * is not an integer, while setters are skipped when no row is bound. Loading calls
 * GS_MoneyFlowSetUp_Select with no parameters, and saving calls GS_MoneyMoneyFlowSetUp_Update with
 * parameters built from the row by ParameterDefine.get_UPDATE_MoneyFlowSetUp.
 */
using System.Data;
using ZalbeRex.Function;

namespace ZalbeRex
{
	namespace prjfinalGYSSL 
	{
		public class PrjmoneyFlowSetUp : PrjDataAccess
		{		
			/// <summary>
			/// A null m_Row reads as 0 and ignores writes here and in every property below, so an
			/// unbound record looks the same as one holding zeros.
			/// </summary>
			public int  GYSID
			{
				get
				{
					if(m_Row == null) return 0;
					return int.Parse(m_Row[PrjmoneyFlowSetUpCols.ColId].ToString());
				}
				set
				{
					if(m_Row != null) m_Row[PrjmoneyFlowSetUpCols.ColId] = value;
				}
			}


			public int  GYSyear
			{
				get
				{
					if(m_Row == null) return 0;
					return int.Parse(m_Row[PrjmoneyFlowSetUpCols.Colyearsum].ToString());
				}
				set
				{
					if(m_Row != null) m_Row[PrjmoneyFlowSetUpCols.Colyearsum] = value;
				}
			}


			public int  GYSlevel
			{
				get
				{
					if(m_Row == null) return 0;
					return int.Parse(m_Row[PrjmoneyFlowSetUpCols.Collevel].ToString());
				}
				set
				{
					if(m_Row != null) m_Row[PrjmoneyFlowSetUpCols.Collevel] = value;
				}
			}


			public int  FoundationLevel
			{
				get
				{
					if(m_Row == null) return 0;
					return int.Parse(m_Row[PrjmoneyFlowSetUpCols.ColFoundationLevel].ToString());
				}
				set
				{
					if(m_Row != null) m_Row[PrjmoneyFlowSetUpCols.ColFoundationLevel] = value;
				}
			}


			public int  PeopleLevel
			{
				get
				{
					if(m_Row == null) return 0;
					return int.Parse(m_Row[PrjmoneyFlowSetUpCols.ColPeopleLevel].ToString());
				}
				set
				{
					if(m_Row != null) m_Row[PrjmoneyFlowSetUpCols.ColPeopleLevel] = value;
				}
			}


			public int  DependentLevel
			{
				get
				{
					if(m_Row == null) return 0;
					return int.Parse(m_Row[PrjmoneyFlowSetUpCols.ColDependentLevel].ToString());
				}
				set
				{
					if(m_Row != null) m_Row[PrjmoneyFlowSetUpCols.ColDependentLevel] = value;
				}
			}


			public PrjmoneyFlowSetUp()
			{
			}
			
			/// <summary>
			/// The row argument is not used; the select procedure is called without parameters.
			/// </summary>
			public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
			{
				System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand();
				cmd.Connection = this.m_Connection;
				cmd.CommandType = System.Data.CommandType.StoredProcedure;
				cmd.CommandText = "[dbo].[GS_MoneyFlowSetUp_Select]";
				cmd.Connection = this.m_Connection;
				
				return cmd;
			}

			/// <summary>
			/// Parameters for GS_MoneyMoneyFlowSetUp_Update come entirely from ParameterDefine and
			/// are added in the order it returns them.
			/// </summary>
			public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row)
			{
				System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand();
				cmd.CommandType = System.Data.CommandType.StoredProcedure;
				cmd.CommandText = "[dbo].[GS_MoneyMoneyFlowSetUp_Update]";
				cmd.Connection = this.m_Connection;
				System.Data.SqlClient.SqlParameter[] pars = ZalbeRex.Static.ParameterDefine.get_UPDATE_MoneyFlowSetUp(row);
				for(int i=0;i<pars.Length;i++)
				{
					cmd.Parameters.Add(pars[i]);
				}				
				
				return cmd;
			}
		}

	}
}
