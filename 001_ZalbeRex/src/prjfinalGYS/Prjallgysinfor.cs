/*
 * Maps one row of the supplier summary data to typed properties by fixed column index, and builds
 * the stored-procedure commands that read and write that data. PrjAllGysinforCols holds the
 * indices. PrjAllGysinfor reads and writes through the m_Row it inherits, turning cell text into
 * int, decimal or bool. When no row is bound, getters return defaults and setters do nothing. The
 * select command takes no parameters, and the update command binds parameters that ParameterDefine
 * builds from the row. Both commands run on whatever the inherited m_Connection holds when they
 * are built.
 */
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using ZalbeRex.Static;
namespace ZalbeRex.prjfinalGYS
{
    //负责对物资供应商汇总表(行数据)的处理
    public class PrjAllGysinforCols
    {
        /// <summary>
        /// Indices 0 to 14 are consecutive, and each one names a single cell of the row that
        /// PrjAllGysinfor indexes into, so their order must match that row's layout.
        /// </summary>
        public static int ColId = 0;
        public static int ColCaption = 1;
        public static int ColbankMoney = 2;
        public static int ColbaseFeeP = 3;
        public static int ColPriceDiffFee = 4;
        public static int ColIsByhand = 5;//是否手工设置
        public static int Colcaptionmoney = 6;//单位应该支付金额
        public static int Colcomputeid = 7;//计算偏差方法
        public static int Colmachinenumber = 8;//此供应商的机组数量
        public static int ColBaseFeePeople = 9;//基金统一支付人(2007GYS)
        public static int ColComputeByMoneyYear = 10; //按合同额、年限计算偏差
        //以下为2005年往年结算栏目定义
        public static int ColbaseFeeD = 11;
        public static int ColOtherGiveFee = 12;
        public static int ColPriceDiffYear = 13; //年降低系数（2005GYS)
        public static int ColGys2007NewWay = 14; //物资供应商2007改革
    }
    public class PrjAllGysinfor : PrjDataAccess
    {
        public int GYSID
        {
            // Every getter converts the cell to text and parses it, so a cell whose text
            // int.Parse, decimal.Parse or bool.Parse rejects throws FormatException; int and
            // decimal parsing also follow the current culture. With no row bound, the getter
            // returns a default and the setter silently does nothing.
            get { return m_Row == null ? 0 : int.Parse(m_Row[PrjAllGysinforCols.ColId].ToString()); }
            set { if (m_Row != null) m_Row[PrjAllGysinforCols.ColId] = value; }
        }
        public decimal GYScaption//容量(2007年改革)
        {
            get { return m_Row == null ? 0 : decimal.Parse(m_Row[PrjAllGysinforCols.ColCaption].ToString()); }
            set { if (m_Row != null) m_Row[PrjAllGysinforCols.ColCaption] = value; }
        }
        public decimal GYSbankNum//承兑汇票款（2007年改革）
        {
            get { return m_Row == null ? 0 : decimal.Parse(m_Row[PrjAllGysinforCols.ColbankMoney].ToString()); }
            set { if (m_Row != null) m_Row[PrjAllGysinforCols.ColbankMoney] = value; }
        }
        public decimal baseFeeP//基金统一支付基金
        {
            get { return m_Row == null ? 0 : decimal.Parse(m_Row[PrjAllGysinforCols.ColbaseFeeP].ToString()); }
            set { if (m_Row != null) m_Row[PrjAllGysinforCols.ColbaseFeeP] = value; }
        }
        public decimal PriceDiffFee//供应商应得偏差付款
        {
            get { return m_Row == null ? 0 : decimal.Parse(m_Row[PrjAllGysinforCols.ColPriceDiffFee].ToString()); }
            set { if (m_Row != null) m_Row[PrjAllGysinforCols.ColPriceDiffFee] = value; }
        }
        public decimal BaseFeePeople//除包（股公司）最终付款方（2007gys）
        {
            get { return m_Row == null ? 0 : decimal.Parse(m_Row[PrjAllGysinforCols.ColBaseFeePeople].ToString()); }
            set { if (m_Row != null) m_Row[PrjAllGysinforCols.ColBaseFeePeople] = value; }
        }
        public bool GYSByhand//是否手工设置
        {
            // bool.Parse accepts only "True" or "False", ignoring case and surrounding whitespace,
            // which is the text a stored bool yields from ToString.
            get { return m_Row == null ? false : bool.Parse(m_Row[PrjAllGysinforCols.ColIsByhand].ToString()); }
            set { if (m_Row != null) m_Row[PrjAllGysinforCols.ColIsByhand] = value; }
        }
        public decimal GYScaptionmoney//单位应该实际支付金额
        {
            get { return m_Row == null ? 0 : decimal.Parse(m_Row[PrjAllGysinforCols.Colcaptionmoney].ToString()); }
            set { if (m_Row != null) m_Row[PrjAllGysinforCols.Colcaptionmoney] = value; }
        }
        public int GYScomputeid//偏差计算算法
        {
            // Unlike the amount getters, this one falls back to 1 rather than 0 when no row is
            // bound; GYSPriceDiffFeeYear does the same.
            get { return m_Row == null ? 1 : int.Parse(m_Row[PrjAllGysinforCols.Colcomputeid].ToString()); }
            set { if (m_Row != null) m_Row[PrjAllGysinforCols.Colcomputeid] = value; }
        }
        public int GYSmachinenumber//供应商机组数量
        {
            get { return m_Row == null ? 0 : int.Parse(m_Row[PrjAllGysinforCols.Colmachinenumber].ToString()); }
            set { if (m_Row != null) m_Row[PrjAllGysinforCols.Colmachinenumber] = value; }
        }
        public bool ComputeByMoneyYear//供应商偏差计算是否按照合同额计算
        {
            get { return m_Row == null ? false : bool.Parse(m_Row[PrjAllGysinforCols.ColComputeByMoneyYear].ToString()); }
            set { if (m_Row != null) m_Row[PrjAllGysinforCols.ColComputeByMoneyYear] = value; }
        }
        public bool GYS200NewWay//是否按照2007年改革方案计算
        {
            get { return m_Row == null ? false : bool.Parse(m_Row[PrjAllGysinforCols.ColGys2007NewWay].ToString()); }
            set { if (m_Row != null) m_Row[PrjAllGysinforCols.ColGys2007NewWay] = value; }
        }
        public decimal baseFeeD//基金统一首次付款（2005）
        {
            get { return m_Row == null ? 0 : decimal.Parse(m_Row[PrjAllGysinforCols.ColbaseFeeD].ToString()); }
            set { if (m_Row != null) m_Row[PrjAllGysinforCols.ColbaseFeeD] = value; }
        }
        public decimal OtherGivefee//购方/服务公司赠送款（2005Gys）
        {
            get { return m_Row == null ? 0 : decimal.Parse(m_Row[PrjAllGysinforCols.ColOtherGiveFee].ToString()); }
            set { if (m_Row != null) m_Row[PrjAllGysinforCols.ColOtherGiveFee] = value; }
        }
        public int GYSPriceDiffFeeYear//供应商偏差付款年份
        {
            get { return m_Row == null ? 1 : int.Parse(m_Row[PrjAllGysinforCols.ColPriceDiffYear].ToString()); }
            set { if (m_Row != null) m_Row[PrjAllGysinforCols.ColPriceDiffYear] = value; }
        }
        /// <summary>
        /// Builds a parameterless call to the select stored procedure on m_Connection; the row
        /// argument is not used, so every call yields an equivalent command.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
        {
            System.Data.SqlClient.SqlCommand mySql = new System.Data.SqlClient.SqlCommand();
            mySql.Connection = m_Connection;
            mySql.CommandType = CommandType.StoredProcedure;
            mySql.CommandText = "[dbo].[GS_MoneyFinalInfor_Select]";
            mySql.Connection = m_Connection;
            return mySql;
        }
        /// <summary>
        /// Builds the update stored-procedure call, taking its parameters from
        /// ParameterDefine.get_UPDATE_MoneyFinalinfo for the given row.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row)
        {
            System.Data.SqlClient.SqlCommand mySql = new System.Data.SqlClient.SqlCommand();
            mySql.CommandType = CommandType.StoredProcedure;
            mySql.CommandText = "[dbo].[GS_MoneyFinalInfor_Update]";
            mySql.Connection = m_Connection;
            SqlParameter[] mytestPars = ParameterDefine.get_UPDATE_MoneyFinalinfo(row);
            // A SqlParameter can belong to only one SqlParameterCollection, so Add throws if any
            // returned parameter is already attached to another command.
            foreach (SqlParameter mypars in mytestPars)
            {
                mySql.Parameters.Add(mypars);
            }
            return mySql;
        }
    }
}
