/*
 * Wraps one data row, held in the inherited m_Row, in typed properties that read and write cells
 * by the fixed positions in PrjOfficeAndouseCols. Each getter returns null or 0 while no row is
 * set, and each setter then does nothing. The class also builds the stored-procedure commands for
 * reading and updating this data on the inherited m_Connection, and it does not run them.
 */
using System.Data.SqlClient;
using System.Data;
using System.Windows.Forms;
using ZalbeRex.Dialog;
using ZalbeRex.Static;


namespace ZalbeRex.Dialog.DlgOfficeAndHouse
{
    /// <summary>
    /// Cell positions used by every property below, so the order must match the column order of the
    /// rows placed in m_Row; position 0 holds the id.
    /// </summary>
    public class PrjOfficeAndouseCols
    {
        public static readonly int colID = 0;
        public static readonly int colA = 1;
        public static readonly int colU = 2;
        public static readonly int colP = 3;
        public static readonly int colN = 4;
        public static readonly int colL = 5;
        public static readonly int colK1 = 6;
        public static readonly int colK2 = 7;
        public static readonly int colK3 = 8;
    }

    public class PrjOfficeAndouse : ZalbeRex.PrjDataAccess
    {
        public string colA
        {
            get
            {
                // Returns the cell's text form, so a numeric cell also comes back as text.
                return m_Row == null ? null : m_Row[PrjOfficeAndouseCols.colA].ToString();
            }
            set
            {
                if (m_Row != null)
                    m_Row[PrjOfficeAndouseCols.colA] = value;
            }
        }
        public decimal colU
        {
            get
            {
                // Parses the cell's text form with decimal.Parse, so a cell whose text is not a
                // decimal number throws FormatException instead of returning 0.
                return m_Row == null ? 0 : decimal.Parse(m_Row[PrjOfficeAndouseCols.colU].ToString());
            }
            set
            {
                if (m_Row != null)
                    m_Row[PrjOfficeAndouseCols.colU] = value;
            }
        }
        public decimal colP
        {
            get
            {
                return m_Row == null ? 0 : decimal.Parse(m_Row[PrjOfficeAndouseCols.colP].ToString());
            }
            set
            {
                if (m_Row != null)
                    m_Row[PrjOfficeAndouseCols.colP] = value;
            }
        }
        public decimal colL
        {
            get
            {
                return m_Row == null ? 0 : decimal.Parse(m_Row[PrjOfficeAndouseCols.colL].ToString());
            }
            set
            {
                if (m_Row != null)
                    m_Row[PrjOfficeAndouseCols.colL] = value;
            }
        }
        public decimal colK1
        {
            get
            {
                return m_Row == null ? 0 : decimal.Parse(m_Row[PrjOfficeAndouseCols.colK1].ToString());
            }
            set
            {
                if (m_Row != null)
                    m_Row[PrjOfficeAndouseCols.colK1] = value;
            }
        }
        public decimal colK2
        {
            get
            {
                return m_Row == null ? 0 : decimal.Parse(m_Row[PrjOfficeAndouseCols.colK2].ToString());
            }
            set
            {
                if (m_Row != null)
                    m_Row[PrjOfficeAndouseCols.colK2] = value;
            }
        }
        public decimal colK3
        {
            get
            {
                return m_Row == null ? 0 : decimal.Parse(m_Row[PrjOfficeAndouseCols.colK3].ToString());
            }
            set
            {
                if (m_Row != null)
                    m_Row[PrjOfficeAndouseCols.colK3] = value;
            }
        }
        public int colN
        {
            get
            {
                // Parsed with int.Parse, so text such as 3.5 throws rather than being rounded.
                return m_Row == null ? 0 : int.Parse(m_Row[PrjOfficeAndouseCols.colN].ToString());
            }
            set
            {
                if (m_Row != null)
                    m_Row[PrjOfficeAndouseCols.colN] = value;
            }
        }

        public PrjOfficeAndouse()
        {
            // Nine labels separated by |, one for each position in PrjOfficeAndouseCols, in the
            // same order.
            GridCaption = "id|A|B|C|D|E|F|G|H";
        }

        /// <summary>
        /// Builds a stored-procedure call with no parameters on m_Connection and returns it for the
        /// caller to run.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand sqlCmd = new SqlCommand();
            sqlCmd.Connection = m_Connection;
            sqlCmd.CommandType = CommandType.StoredProcedure;
            sqlCmd.CommandText = "[dbo].[GS_PriceTableComputeOfficeFee_Select]";

            sqlCmd.Connection = m_Connection;
            return sqlCmd;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand sqlCmd = new SqlCommand();
            sqlCmd.CommandType = CommandType.StoredProcedure;
            sqlCmd.CommandText = "[dbo].[GS_PriceTableComputeOfficeFee_Update]";

            sqlCmd.Connection = m_Connection;

            // Parameter values are taken from m_Row, so the current row must be set before this
            // call. Each parameter is added in array order.
            SqlParameter[] paras = ParameterDefine.get_UPDATE_OfficeFee(m_Row);
            for (int i = 0; i < paras.Length; i++)
                sqlCmd.Parameters.Add(paras[i]);
            return sqlCmd;
        }
    }
}
