/*
 * Exposes one row of final-calculation parameters through typed properties and names the
 * procedures that load and save it; PrjMoneyFinalSL.getPars reads from the same select procedure.
 * PrjAllGysinforSLCols gives each value's zero-based position in m_Row. While m_Row is null,
 * getters return 0 or false and setters do nothing; otherwise getters parse the cell's text and
 * setters write into the row.
 */
using System.Data;
using System.Windows.Forms;
using System.Data.SqlClient;
using ZalbeRex;
using ZalbeRex.Static;
namespace ZalbeRex.prjfinalGYS
{   
    public class PrjAllGysinforSLCols
    {
        public  static int ColId = 0;
        public  static int ColCaption = 1;
        public  static int ColbankMoney = 2;
        public  static int ColbaseFeeP = 3;
        public  static int ColPriceDiffFee = 4;
        public  static int ColIsByhand = 5;
        public static int ColComputeByMoneyYear = 6;
        public static int ColGys2007NewWay = 7;
    }
    public class PrjAllGysinforSL : PrjDataAccess
    {
        public int GYSID
        {
            get
            {
                // Getters convert through ToString, so a DBNull cell yields an empty string and
                // int.Parse or decimal.Parse throws a FormatException.
                return m_Row == null ? 0 : int.Parse(m_Row[PrjAllGysinforSLCols.ColId].ToString());
            }
            set
            {
                if (m_Row != null)
                    m_Row[PrjAllGysinforSLCols.ColId] = value;
            }

        }
        public decimal GYScaption
        {
            get
            {
                return m_Row == null ? 0 : decimal.Parse(m_Row[PrjAllGysinforSLCols.ColCaption].ToString());
            }
            set
            {
                if (m_Row != null)
                    m_Row[PrjAllGysinforSLCols.ColCaption] = value;
            }
        }
        public decimal GYSbankNum
        {
            get
            {
                return m_Row == null ? 0 : decimal.Parse(m_Row[PrjAllGysinforSLCols.ColbankMoney].ToString());
            }
            set
            {
                if (m_Row != null)
                    m_Row[PrjAllGysinforSLCols.ColbankMoney] = value;
            }
        }
        public decimal baseFeeP
        {
            get
            {
                return m_Row == null ? 0 : decimal.Parse(m_Row[PrjAllGysinforSLCols.ColbaseFeeP].ToString());
            }
            set
            {
                if (m_Row != null)
                    m_Row[PrjAllGysinforSLCols.ColbaseFeeP] = value;
            }
        }
        public decimal PriceDiffFee
        {
            get
            {
                return m_Row == null ? 0 : decimal.Parse(m_Row[PrjAllGysinforSLCols.ColPriceDiffFee].ToString());
            }
            set
            {
                if (m_Row != null)
                    m_Row[PrjAllGysinforSLCols.ColPriceDiffFee] = value;
            }
        }
        public bool GYSByhand
        {
            get
            {
                // bool.Parse accepts only "True" or "False" text in any letter case, so the cell
                // must hold a boolean rather than a number such as 1.
                return m_Row == null ? false : bool.Parse(m_Row[PrjAllGysinforSLCols.ColIsByhand].ToString());
            }
            set
            {
                if (m_Row != null)
                    m_Row[PrjAllGysinforSLCols.ColIsByhand] = value;
            }
        }
        /// <summary>
        /// PrjMoneyFinalSL's compute methods use ComputeByMoneyYear, read there by column name, to
        /// choose between base-amount rules.
        /// </summary>
        public bool ComputeByMoneyYear
        {
            get
            {
                return m_Row == null ? false : bool.Parse(m_Row[PrjAllGysinforSLCols.ColComputeByMoneyYear].ToString());
            }
            set
            {
                if (m_Row != null)
                    m_Row[PrjAllGysinforSLCols.ColComputeByMoneyYear] = value;
            }
        }
        public bool GYS200NewWay
        {
            get
            {
                return m_Row == null ? false : bool.Parse(m_Row[PrjAllGysinforSLCols.ColGys2007NewWay].ToString());
            }
            set
            {
                if (m_Row != null)
                    m_Row[PrjAllGysinforSLCols.ColGys2007NewWay] = value;
            }
        }
        #region 数据库职能操作(抽象成员重写)

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand mSelectCommand = new SqlCommand();
            mSelectCommand.Connection = m_Connection;
            mSelectCommand.CommandType = CommandType.StoredProcedure;
            // Ignores row and adds no parameters.
            mSelectCommand.CommandText = "[dbo].[GS_MoneyFinalInfor_Select]";
            mSelectCommand.Connection = m_Connection;
           
            return mSelectCommand;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand mUpdateCommand = new SqlCommand();
            mUpdateCommand.CommandType = CommandType.StoredProcedure;
            mUpdateCommand.CommandText = "[dbo].[GS_MoneyFinalInfor_Update]";
            mUpdateCommand.Connection = m_Connection;
            // Parameters come from ParameterDefine.get_UPDATE_MoneyFinalinfoSL for the row being
            // saved.
            SqlParameter[] parameters = ParameterDefine.get_UPDATE_MoneyFinalinfoSL(row);
            for (int i = 0; i < parameters.Length; i++)
            {
                mUpdateCommand.Parameters.Add(parameters[i]);
            }
           
            return mUpdateCommand;
        }
        #endregion
    }
}
