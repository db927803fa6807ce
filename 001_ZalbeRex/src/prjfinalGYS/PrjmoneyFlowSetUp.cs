/*
 * Maps one setup row to typed integers and builds the stored procedure commands that read and
 * write it. PrjmoneyFlowSetUpCols gives the cell index of each value. The properties of
 * PrjmoneyFlowSetUp read and write those cells in m_Row, the row held by the base class. The
 * select command takes no parameters, while the update command takes its parameters from the row
 * through ParameterDefine.
 */
using System.Data;
using System.Data.SqlClient;
using ZalbeRex.Static;

namespace ZalbeRex.prjfinalGYS
{
     public class PrjmoneyFlowSetUpCols
      {
          //ID
          public static int ColId = 0;
          //๏ฟฝ๏ฟฝ๏ฟฝ
          public static int Colyearsum = 1;
          /// <summary>
          /// Cells 2 to 5 hold the level values; these are positions in m_Row, not column names.
          /// </summary>
          public static int Collevel = 2;
          public static int ColFoundationLevel = 3;
          public static int ColPeopleLevel = 4;
          public static int ColDependentLevel =5;
      }
      public class PrjmoneyFlowSetUp : PrjDataAccess
      {

          #region ฮช๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ
          /// <summary>
          /// All six properties behave alike. With no current row, the getter returns 0 and the
          /// setter does nothing. Otherwise the cell text goes through int.Parse, so a DBNull or
          /// non-integer cell makes the getter throw.
          /// </summary>
          public int GYSID
          {
              get { return (m_Row == null) ? 0 : int.Parse(m_Row[PrjmoneyFlowSetUpCols.ColId].ToString()); }
              set { if (m_Row != null) m_Row[PrjmoneyFlowSetUpCols.ColId] = value; }
          }
          public int GYSyear
          {
              get { return (m_Row == null) ? 0 : int.Parse(m_Row[PrjmoneyFlowSetUpCols.Colyearsum].ToString()); }
              set { if (m_Row != null) m_Row[PrjmoneyFlowSetUpCols.Colyearsum] = value; }
          }
          public int GYSlevel
          {
              get { return (m_Row == null) ? 0 : int.Parse(m_Row[PrjmoneyFlowSetUpCols.Collevel].ToString()); }
              set { if (m_Row != null) m_Row[PrjmoneyFlowSetUpCols.Collevel] = value; }
          }
          public int FoundationLevel
          {
              get { return (m_Row == null) ? 0 : int.Parse(m_Row[PrjmoneyFlowSetUpCols.ColFoundationLevel].ToString()); }
              set { if (m_Row != null) m_Row[PrjmoneyFlowSetUpCols.ColFoundationLevel] = value; }
          }
          public int PeopleLevel
          {
              get { return (m_Row == null) ? 0 : int.Parse(m_Row[PrjmoneyFlowSetUpCols.ColPeopleLevel].ToString()); }
              set { if (m_Row != null) m_Row[PrjmoneyFlowSetUpCols.ColPeopleLevel] = value; }
          }
          public int DependentLevel
          {
              get { return (m_Row == null) ? 0 : int.Parse(m_Row[PrjmoneyFlowSetUpCols.ColDependentLevel].ToString()); }
              set { if (m_Row != null) m_Row[PrjmoneyFlowSetUpCols.ColDependentLevel] = value; }
          }
          #endregion

          public PrjmoneyFlowSetUp()
          {

          }
          /// <summary>
          /// The row argument is not used, and the command carries no parameters.
          /// </summary>
          public override SqlCommand Get_SelectCommand(object row)
          {
              SqlCommand command = new SqlCommand();

              command.Connection = m_Connection;
              command.CommandType = CommandType.StoredProcedure;
              command.CommandText = "[dbo].[GS_MoneyFlowSetUp_Select]";
              command.Connection = m_Connection;
              return command;
          }

          public override SqlCommand Get_UpdateCommand(object row)
          {
              SqlCommand command = new SqlCommand();

              command.CommandType = CommandType.StoredProcedure;
              command.CommandText = "[dbo].[GS_MoneyMoneyFlowSetUp_Update]";
              command.Connection = m_Connection;
              // Each SqlParameter is added one by one in the order of the array from
              // get_UPDATE_MoneyFlowSetUp.
              SqlParameter[] parameters = ParameterDefine.get_UPDATE_MoneyFlowSetUp(row);
              for (int i = 0; i < parameters.Length; i++)
                  command.Parameters.Add(parameters[i]);
              return command;
          }
      }
}
