/*
 * PrjPropertyCols fixes the column positions of the project settings row, and PrjProperty exposes
 * each of those columns as a typed property over the inherited m_Row. When no row is loaded, most
 * getters return null, "", 0 or false, and otherwise convert the cell's text. Every setter quietly
 * does nothing without a row. Values set through the properties stay in m_Row until
 * Get_UpdateCommand builds the update stored-procedure call, whose parameters
 * ParameterDefine.get_UPDATE_PROPERTY takes from that same row. VerInfo is the exception: it reads
 * the database directly instead of the row.
 */
using System;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;
using ZalbeRex.Function;
using ZalbeRex.Static;
using System.Data.OleDb;

namespace ZalbeRex.PrjManage
{
    /// <summary>
    /// <para>标题：工程属性列索引</para>
    /// <para>创建日期:2010-9-16</para>
    /// </summary> 
    public class PrjPropertyCols
    {
        /// <summary>
        /// Positions in the settings row that every PrjProperty getter and setter indexes. They run
        /// from 0 to 30 with no gaps, so adding a column in the middle shifts each later index.
        /// </summary>
        public static readonly int ColItemName = 0;
        public static readonly int ColEditerName = 1;
        public static readonly int ColCheckerName = 2;
        public static readonly int ColEditerCode = 3;
        public static readonly int ColCheckerCode = 4;
        public static readonly int ColEditUnit = 5;
        public static readonly int ColEditTime = 6;
        public static readonly int ColBuildUnit = 7;
        public static readonly int ColCheckUnit = 8;
        public static readonly int ColConstructUnit = 9;
        public static readonly int ColWatchUnit = 10;
        public static readonly int ColItemPlace = 11;
        public static readonly int ColTotalFee = 12;
        public static readonly int ColRationSort = 13;
        public static readonly int ColManualNUm = 14;
        public static readonly int ColMaterialNum = 15;
        public static readonly int ColMachineNum = 16;
        public static readonly int ColLimitMaterialPrice = 17;
        public static readonly int ColMaterialCalFormula = 18;
        public static readonly int ColMemo =19;
        public static readonly int ColckbISGys = 20;
        public static readonly int ColGysNum = 21;
        public static readonly int ColGysNumMaterial = 22;
        public static readonly int ColGysNumMachine = 23;
        public static readonly int ColisShowGysNum = 24;
        public static readonly int ColRationSortID = 25;
        public static readonly int ColCalcluteUnit = 26;
        public static readonly int ColItemType = 27;
        public static readonly int ColJLfee = 28;
        public static readonly int ColDesignfee = 29;
        /// <summary>
        /// This is the highest index, so a loaded row with fewer than 31 columns makes any property
        /// that uses it throw from the DataRow indexer.
        /// </summary>
        public static readonly int Colis2014 = 30;

    }
    /// <summary>
    /// <para>标题：工程属性数据库操作类</para>
    /// <para>创建日期:2008-3-15</para>
    /// </summary> 
    public class PrjProperty : PrjDataAccess
    {
        #region 属性
        /// <summary>
        /// 工程名称
        /// </summary>
        public string PrjName
        {
            get
            {
                // DBNull.ToString gives an empty string, so an empty cell reads as "" and only a
                // missing row yields null.
                return this.m_Row == null ? null : this.m_Row[PrjPropertyCols.ColItemName].ToString();
            }
            set
            {
                // Without a loaded row the value is dropped with no error, and each setter below
                // follows this rule. Nothing reaches the database until Get_UpdateCommand runs.
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColItemName] = value;
            }
        }
        /// <summary>
        /// 编制人姓名
        /// </summary>
        public string EditerName
        {
            get
            {
                return this.m_Row == null ? null : this.m_Row[PrjPropertyCols.ColEditerName].ToString();
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColEditerName] = value;
            }
        }
        /// <summary>
        /// CheckerName, CheckerCode and the unit properties below read and write their own columns
        /// in the same way as PrjName.
        /// </summary>
        public string CheckerName
        {
            get
            {
                return this.m_Row == null ? null : this.m_Row[PrjPropertyCols.ColCheckerName].ToString();
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColCheckerName] = value;
            }
        }
        /// <summary>
        /// 编制人资格证
        /// </summary>
        public string EditerCode
        {
            get
            {
                return this.m_Row == null ? null : this.m_Row[PrjPropertyCols.ColEditerCode].ToString();
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColEditerCode] = value;
            }
        }
        public string CheckerCode
        {
            get
            {
                return this.m_Row == null ? null : this.m_Row[PrjPropertyCols.ColCheckerCode].ToString();
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColCheckerCode] = value;
            }
        }
        /// <summary>
        /// 编制单位
        /// </summary>
        public string EditUnit
        {
            get
            {
                return this.m_Row == null ? null : this.m_Row[PrjPropertyCols.ColEditUnit].ToString();
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColEditUnit] = value;
            }
        }
        /// <summary>
        /// 编制时间
        /// </summary>
        public string EditTime
        {
            get
            {
                // Removes every weekday name from the stored text. Spaces around a removed name
                // stay, so text that ends in a weekday keeps a trailing space.
                return this.m_Row == null ? null : this.m_Row[PrjPropertyCols.ColEditTime].ToString().Replace("星期二", "").Replace("星期一", "").Replace("星期三", "").Replace("星期四", "").Replace("星期五", "").Replace("星期六", "").Replace("星期日", "");
            }
            set
            {
                // Strips the same weekday names before storing. Replace is called on value
                // directly, so a null value throws instead of being stored.
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColEditTime] = value.Replace("星期二", "").Replace("星期一", "").Replace("星期三", "").Replace("星期四", "").Replace("星期五", "").Replace("星期六", "").Replace("星期日", "");
            }
        }
        /// <summary>
        /// 建设单位
        /// </summary>
        public string BuildUnit
        {
            get
            {
                return this.m_Row == null ? null : this.m_Row[PrjPropertyCols.ColBuildUnit].ToString();
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColBuildUnit] = value;
            }
        }
        public string CheckUnit
        {
            get
            {
                return this.m_Row == null ? null : this.m_Row[PrjPropertyCols.ColCheckUnit].ToString();
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColCheckUnit] = value;
            }
        }
        public string ConstructUnit
        {
            get
            {
                return this.m_Row == null ? null : this.m_Row[PrjPropertyCols.ColConstructUnit].ToString();
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColConstructUnit] = value;
            }
        }
        public string WatchUnit
        {
            get
            {
                return this.m_Row == null ? null : this.m_Row[PrjPropertyCols.ColWatchUnit].ToString();
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColWatchUnit] = value;
            }
        }
        /// <summary>
        /// The units a material row offers (砂石料 and new materials), separated by "|" as the
        /// material grid's unit list is.
        /// </summary>
        public string MaterialUnit
        {
            // The list is fixed and does not depend on m_Row, so it can be read before a row is
            // loaded.
            get { return "元|%|根|吨|t|tkm|m³|条"; }
        }
        /// <summary>
        /// 项目地点
        /// </summary>
        public string ItemPlace
        {
            get
            {
                return this.m_Row == null ? null : this.m_Row[PrjPropertyCols.ColItemPlace].ToString();
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColItemPlace] = value;
            }
        }
        /// <summary>
        /// 总造价
        /// </summary>
        public decimal TotalFee
        {
            get
            {
                // The cell text is parsed with the current culture. An empty (DBNull) cell makes
                // decimal.Parse throw a FormatException, so this column needs a number whenever a
                // row is loaded.
                return this.m_Row == null ? 0 : decimal.Parse(this.m_Row[PrjPropertyCols.ColTotalFee].ToString());
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColTotalFee] = value;
            }
        }
        /// <summary>
        /// 定额规则
        /// </summary>
        public string RationSort
        {
            get
            {
                // Returns "" rather than null when no row is loaded, unlike the other text
                // properties.
                return this.m_Row == null ? "" : this.m_Row[PrjPropertyCols.ColRationSort].ToString();
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColRationSort] = value;
            }
        }

        /// <summary>
        /// 定额规则ID
        /// </summary>
        public int RationSortID
        {
            get
            {
                // There is no row check and no setter. Reading this without a loaded row throws,
                // and the cell must hold an integer.
                return int.Parse(this.m_Row[PrjPropertyCols.ColRationSortID].ToString());
            }

        }
        /// <summary>
        /// 人工数量、暂列金额和计日工
        /// </summary>
        public decimal ManualNum
        {
            get
            {
                // Follows the same rule as TotalFee: 0 without a row, and an exception for an
                // empty or non-numeric cell.
                return this.m_Row == null ? 0 : decimal.Parse(this.m_Row[PrjPropertyCols.ColManualNUm].ToString());
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColManualNUm] = value;
            }
        }

        /// <summary>
        /// 材料总调增额
        /// </summary>
        public decimal MaterialNum
        {
            get
            {
                return this.m_Row == null ? 0 : decimal.Parse(this.m_Row[PrjPropertyCols.ColMaterialNum].ToString());
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColMaterialNum] = value;
            }
        }
        
        /// <summary>
        /// 机械总调增额
        /// </summary>
        public decimal MachineNum
        {
            get
            {
                return this.m_Row == null ? 0 : decimal.Parse(this.m_Row[PrjPropertyCols.ColMachineNum].ToString());
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColMachineNum] = value;
            }
        }

        /// <summary>
        /// 是否限定价格
        /// </summary>
        public bool LimitPrice
        {
            get
            {
                // && skips the parse when there is no row, giving false. bool.Parse accepts only
                // "True" or "False" in any letter case, which is what a stored bool's ToString
                // gives.
                return (this.m_Row != null && bool.Parse(this.m_Row[PrjPropertyCols.ColLimitMaterialPrice].ToString()));
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColLimitMaterialPrice] = value;
            }

        }

        /// <summary>
        /// 是否2014定额
        /// </summary>
        public bool is2014
        {
            get
            {
                // Follows the same pattern as LimitPrice, for column 30; an empty cell throws
                // rather than reading as false.
                return (this.m_Row != null && bool.Parse(this.m_Row[PrjPropertyCols.Colis2014].ToString()));
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.Colis2014] = value;
            }
        }


        /// <summary>
        /// 项目经理费用
        /// </summary>
        public decimal ItemJLFee
        {
            get
            {
                // ItemJLFee and ItemDesignFee follow the TotalFee rule for columns 28 and 29.
                return this.m_Row == null ? 0 : decimal.Parse(this.m_Row[PrjPropertyCols.ColJLfee].ToString());
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColJLfee] = value;
            }
        }

        /// <summary>
        /// 项目设计费用
        /// </summary>
        public decimal ItemDesignFee
        {
            get
            {
                return this.m_Row == null ? 0 : decimal.Parse(this.m_Row[PrjPropertyCols.ColDesignfee].ToString());
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColDesignfee] = value;
            }
        }

        /// <summary>
        /// 项目工种类型
        /// </summary>
        public int ItemEngineerType
        {
            get
            {
                // Uses int.Parse rather than decimal, so a stored value with a fractional part
                // throws.
                return this.m_Row == null ? 0 : int.Parse(this.m_Row[PrjPropertyCols.ColItemType].ToString());
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColItemType] = value;
            }
        }
        /// <summary>
        /// 显示供应商计算基础
        /// </summary>
        public bool isShowGysNum
        {
            get
            {
                // Reads column 24, which is separate from the ckbISGys flag in column 20, although
                // both summaries speak of showing the supplier basis.
                return (this.m_Row != null && bool.Parse(this.m_Row[PrjPropertyCols.ColisShowGysNum].ToString()));
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColisShowGysNum] = value;
            }
        }
        /// <summary>
        /// 供应商计算基础
        /// </summary>
        public decimal GysNum
        {
            get
            {
                // GysNum, GYSMaterialNum and GYSMachineNum each read their own column (21, 22 and
                // 23) under the TotalFee rule.
                return this.m_Row == null ? 0 : decimal.Parse(this.m_Row[PrjPropertyCols.ColGysNum].ToString());
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColGysNum] = value;

            }

        }
        /// <summary>
        /// 供应商材料计算基础
        /// </summary>
        public decimal GYSMaterialNum
        {
            get
            {
                return this.m_Row == null ? 0 : decimal.Parse(this.m_Row[PrjPropertyCols.ColGysNumMaterial].ToString());
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColGysNumMaterial] = value;

            }

        }
        /// <summary>
        /// 供应商机械计算基础
        /// </summary>
        public decimal GYSMachineNum
        {
            get
            {
                return this.m_Row == null ? 0 : decimal.Parse(this.m_Row[PrjPropertyCols.ColGysNumMachine].ToString());
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColGysNumMachine] = value;

            }

        }
        /// <summary>
        /// 主材计算公式
        /// </summary>
        public string MaterialCalFormula
        {
            get
            {
                // Returned as stored; an empty cell gives "", as with PrjName.
                return this.m_Row == null ? null : this.m_Row[PrjPropertyCols.ColMaterialCalFormula].ToString();
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColMaterialCalFormula] = value;
            }
        }
        /// <summary>
        /// 备注
        /// </summary>
        public string Memo
        {
            get
            {
                return this.m_Row == null ? null : this.m_Row[PrjPropertyCols.ColMemo].ToString();
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColMemo] = value;
            }
        }
        /// <summary>
        /// 是否显示供应商计算基础
        /// </summary>
        public bool ckbISGys
        {
            get
            {
                return (this.m_Row != null && bool.Parse(this.m_Row[PrjPropertyCols.ColckbISGys].ToString()));
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColckbISGys] = value;
            }
        }

        /// <summary>
        /// 台班取费基础单价日期
        /// </summary>
        public decimal CalcluteUnit
        {
            get
            {
                // Parsed as a decimal, so the cell must hold a number whenever a row is loaded.
                return this.m_Row == null ? 0 : decimal.Parse(this.m_Row[PrjPropertyCols.ColCalcluteUnit].ToString());
            }
            set
            {
                if (this.m_Row != null)
                    this.m_Row[PrjPropertyCols.ColCalcluteUnit] = value;
            }
        }

        /// <summary>
        /// 数据库版本
        /// </summary>
        public int VerInfo
        {
            get
            {
                // Queried on each read instead of taken from m_Row, so it shows the database value
                // even with no row loaded and ignores unsaved edits. The first value returned must
                // convert to an integer.
                return int.Parse(this.TheModule.ExecuteScalar(CommandType.Text, "SELECT VerInfo FROM ItemSetup").ToString());
            }
        }
        #endregion

        #region 功能函数

        public PrjProperty()
        {
        }



        /// <summary>
        /// 定义更新记录集的方法。该方法必须根据实际情况
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public override SqlCommand Get_SelectCommand(object row)
        {
            // The row argument is not used and no parameters are added.
            SqlCommand myCommand = new SqlCommand();
            myCommand.Connection = this.m_Connection;
            myCommand.CommandType = System.Data.CommandType.StoredProcedure;
            myCommand.CommandText = "[dbo].[GS_ItemSetup_Select]";
            myCommand.Connection = this.m_Connection;

            return myCommand;
        }
        /// <summary>
        /// 定义更新工程属性的方法。该方法必须根据实际情况
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public override SqlCommand Get_UpdateCommand(object row)
        {
            // The parameters come from m_Row, the row the properties above write into, not from
            // the row argument. Values must be set on that row before this command is built and
            // run.
            SqlCommand myCommand = new SqlCommand();
            //--更新
            myCommand.CommandType = System.Data.CommandType.StoredProcedure;
            myCommand.CommandText = "[dbo].[GS_ItemSetup_Update]";
            myCommand.Connection = this.m_Connection;
            SqlParameter[] myParams = ParameterDefine.get_UPDATE_PROPERTY(this.m_Row);
            for (int i = 0; i < myParams.Length; i++)
                myCommand.Parameters.Add(myParams[i]);
            return myCommand;
        }
        #endregion
    }
}
