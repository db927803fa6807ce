/*
 * Maps price-material calculation formula rows to stored procedures. One class holds fixed column
 * positions for those rows. The other, a PrjDataAccess subclass, builds an SqlCommand for select,
 * update, insert and delete on the inherited m_Connection. Update, insert and delete take their
 * parameters for the given row from ParameterDefine. Select takes no parameters and ignores its
 * argument.
 */
using System.Data;
using System.Data.SqlClient;
using ZalbeRex.Static;

namespace ZalbeRex.MaterialFormal
{
    /// <summary>
    /// Zero-based column positions; ItemID, ItemName and Unit match the three captions set in the
    /// constructor, in that order.
    /// </summary>
    public class PrjMaterialFormulaCols
    {
        public static readonly int ItemID = 0;
        public static readonly int ItemName = 1;
        public static readonly int Unit = 2; //单位
        public static readonly int SmallOrder = 3;   //是否为混合流水线材料              
    }
    public class PrjMaterialFormula : PrjDataAccess
    {

        public PrjMaterialFormula()
        {
            // The caption has no entry for SmallOrder.
            GridCaption = "ItemID|名称|单位";
            //指定重要列
            m_ColIdex = new ColIdexs();
            // Column 0 (ItemID) is registered as the row's ID column.
            m_ColIdex.ID = PrjMaterialFormulaCols.ItemID;
        }

        #region select

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand adCmd = new SqlCommand();
            adCmd.Connection = m_Connection;
            adCmd.CommandType = CommandType.StoredProcedure;
            // The row argument is not used, so every call selects the full set.
            adCmd.CommandText = "GS_PriceMaterialCalFormula_SelectAll";
            return adCmd;
        }
        #endregion

        #region Update
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand adCmd = new SqlCommand();
            adCmd.Connection = m_Connection;

            adCmd.CommandType = CommandType.StoredProcedure;
            adCmd.CommandText = "[DBO].[GS_PriceMaterialCalFormula_Update]".Trim();

            // Parameters are added in the order ParameterDefine returns them. The command is
            // returned without being run, so the caller executes it.
            SqlParameter[] prms = ParameterDefine.get_UPDATE_PriceMaterialFormula(row);
            for (int i = 0; i < prms.Length; i++)
                adCmd.Parameters.Add(prms[i]);

            return adCmd;
        }

        #endregion

        #region insert
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand adCmd = new SqlCommand();
            adCmd.Connection = m_Connection;

            adCmd.CommandType = CommandType.StoredProcedure;
            adCmd.CommandText = "[DBO].[GS_PriceMaterialCalFormula_Insert]";

            SqlParameter[] prms = ParameterDefine.get_INSERT_PriceMaterialFormula(row);
            for (int i = 0; i < prms.Length; i++)
                adCmd.Parameters.Add(prms[i]);

            return adCmd;
        }

        #endregion

        #region delete
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand adCmd = new SqlCommand();
            adCmd.Connection = m_Connection;

            adCmd.CommandType = CommandType.StoredProcedure;
            adCmd.CommandText = "[DBO].[GS_PriceMaterialCalFormula_Delete]";

            SqlParameter[] prms = ParameterDefine.get_DELETE_PriceMaterialFormula(row);
            for (int i = 0; i < prms.Length; i++)
                adCmd.Parameters.Add(prms[i]);

            return adCmd;
        }

        #endregion

    }
}
