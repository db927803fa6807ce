/*
 * Maps a year-information row to typed integers and builds the commands that read and write it.
 * PrjmoneyinformCols gives six cell positions. Prjmoneyinform wraps each one as an int property
 * over the base class's m_Row. Its commands call GS_MoneyYearInfor_Select, which has no
 * parameters, and GS_MoneyYearInfor_Update, whose parameters are built from the row.
 */
using System.Data;
using System.Data.SqlClient;
using ZalbeRex.Static;

namespace ZalbeRex.prjfinalGYS
{
    public class PrjmoneyinformCols
    {
        //ID
        public static int ColId = 0;
        //๏ฟฝ๏ฟฝ๏ฟฝ
        public static int Colyearsum = 1;
        /// <summary>
        /// Indexes 2 to 5 match PrjmoneyFlowSetUpCols in value, but they are separate static
        /// fields, so changing one set does not change the other.
        /// </summary>
        public static int Collevel = 2;
        public static int ColFoundationLevel = 3;
        public static int ColPeopleLevel = 4;
        public static int ColDependentLevel = 5;
    }
    public class Prjmoneyinform : PrjDataAccess
    {

        #region ฮช๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ
        /// <summary>
        /// With no current row, each getter returns 0 and each setter ignores the write. With a
        /// row, the cell is read through ToString and int.Parse, so a DBNull or non-numeric cell
        /// throws.
        /// </summary>
        public int GYSID
        {
            get { return (m_Row == null) ? 0 : int.Parse(m_Row[PrjmoneyinformCols.ColId].ToString()); }
            set { if (m_Row != null) m_Row[PrjmoneyinformCols.ColId] = value; }
        }
        public int GYSyear
        {
            get { return (m_Row == null) ? 0 : int.Parse(m_Row[PrjmoneyinformCols.Colyearsum].ToString()); }
            set { if (m_Row != null) m_Row[PrjmoneyinformCols.Colyearsum] = value; }
        }
        public int GYSlevel
        {
            get { return (m_Row == null) ? 0 : int.Parse(m_Row[PrjmoneyinformCols.Collevel].ToString()); }
            set { if (m_Row != null) m_Row[PrjmoneyinformCols.Collevel] = value; }
        }
        public int FoundationLevel
        {
            get { return (m_Row == null) ? 0 : int.Parse(m_Row[PrjmoneyinformCols.ColFoundationLevel].ToString()); }
            set { if (m_Row != null) m_Row[PrjmoneyinformCols.ColFoundationLevel] = value; }
        }
        public int PeopleLevel
        {
            get { return (m_Row == null) ? 0 : int.Parse(m_Row[PrjmoneyinformCols.ColPeopleLevel].ToString()); }
            set { if (m_Row != null) m_Row[PrjmoneyinformCols.ColPeopleLevel] = value; }
        }
        public int DependentLevel
        {
            get { return (m_Row == null) ? 0 : int.Parse(m_Row[PrjmoneyinformCols.ColDependentLevel].ToString()); }
            set { if (m_Row != null) m_Row[PrjmoneyinformCols.ColDependentLevel] = value; }
        }
        #endregion

        public Prjmoneyinform()
        {

        }
        /// <summary>
        /// The row argument is not used here.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand command = new SqlCommand();

            command.Connection = m_Connection;
            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "[dbo].[GS_MoneyYearInfor_Select]";
            command.Connection = m_Connection;
            return command;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand command = new SqlCommand();

            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "[dbo].[GS_MoneyYearInfor_Update]";
            command.Connection = m_Connection;
            // ParameterDefine.get_UPDATE_MoneyYearinfo builds the parameters from the row, and
            // they are added in array order.
            SqlParameter[] parameters = ParameterDefine.get_UPDATE_MoneyYearinfo(row);
            for (int i = 0; i < parameters.Length; i++)
                command.Parameters.Add(parameters[i]);
            return command;
        }
    }
}
