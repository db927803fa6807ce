/*
 * Builds SqlParameter arrays from DataRow cells, or from a plain code value, for insert, update,
 * delete and select commands on machine and material rows and on two fee-item trees. Every method
 * takes an object and returns a new array, so a caller can pick a builder by name and pass it a
 * row. Each value is read when the array is built and is not bound to a source column. Tree and
 * select builders add a fixed sort constant from DFS or DFSMachine, and that constant alone
 * separates data sets that share one parameter shape. Insert builders include an output id whose
 * Value is filled only after the command runs.
 */
using System.Data.SqlClient;
using System.Data;

using ZalbeRex.PrjDfShui;

namespace ZalbeRex.Static
{
    /// <summary>
    /// 参数化数据集参数定义
    /// </summary>
    public partial class ParameterDefine
    {
        #region 主材库
    /// <summary>
    /// 主材库
    /// 新增变量
    /// </summary>
    public static SqlParameter[] get_insert_DMachine(object row)
    {
        // The cast throws InvalidCastException when row is not a DataRow, and a null row passes
        // the cast but fails at the first indexer below.
        DataRow pR = (DataRow)row;
        // Each parameter uses the full constructor: name, type, size, direction, nullable,
        // precision 0, scale 0, empty source column, Default version, value. With no source
        // column, later edits to the row do not reach these parameters. A DBNull cell is sent as
        // SQL NULL. A string longer than its size of 20 is cut to that size when sent.
        SqlParameter[] sp = 
        {
				new SqlParameter("@id", SqlDbType.Int,4,ParameterDirection.Output,true, 0,0, "",DataRowVersion.Default,null),
            new SqlParameter("@MaterialCode", SqlDbType.NVarChar, 20,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.ColMaterialCode]),
            new SqlParameter("@name", SqlDbType.NVarChar, 20,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.Colname]),
            new SqlParameter("@unit", SqlDbType.NVarChar, 20,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.Colunit]),
            new SqlParameter("@MachineCode", SqlDbType.NVarChar, 20,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.ColMachineCode]),
            new SqlParameter("@numberGG", SqlDbType.Float,18,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.ColNumberGG]),
            new SqlParameter("@price", SqlDbType.Float, 18,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.Colprice]),
            new SqlParameter("@number", SqlDbType.Float, 18,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.Colnumber]),
            new SqlParameter("@sort", SqlDbType.Int,4,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.Colsort])
        };

        // SqlClient binds parameters by name, not by position, so these nine names must match the
        // ones the executing command declares.
        return sp;
    }
        #endregion 主材库
        #region 一般工程量清单
        /// <summary>
        /// 修改变量
        /// </summary>
        public static SqlParameter[] get_UPDATE_DTree(object row)
        {
            // Same cast rule as above: any argument that is not a DataRow throws here.
            DataRow pR = (DataRow)row;
            // Only price, the hand-entered flag and memo are sent, using PrjDNotgridCols keys.
            // Memo allows 1000 characters, the same width as memo in the tree updates below.
            SqlParameter[] sp = 
			{
				new SqlParameter("@price",SqlDbType.Float,18,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[  PrjDNotgridCols.Colprice]),
				new SqlParameter("@isbyhand",SqlDbType.Bit,1,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[  PrjDNotgridCols.ColIsByHand]),
				new SqlParameter("@memo",SqlDbType.NVarChar,1000,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[  PrjDNotgridCols.Colmemo])
			};

            // A new array is returned on every call, because one SqlParameter can belong to only
            // one SqlParameterCollection at a time.
            return sp;
        }
        #endregion 一般工程量清单
        #region 费用定额给排水
        #region 费用项目树
        /// <summary>
        /// 获取制定排序sort的变量
        /// </summary>
        /// <param name="row">不考虑该参数</param>
        /// <returns></returns>
        public static SqlParameter[] get_SELECT_FTree(object row)
        {
            // The row argument is ignored. The only input is the DFS.FCal sort constant, so every
            // call yields an equivalent one-element array.
            SqlParameter[] sp = 
			{
				new SqlParameter("@Sort",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,DFS.FCal)
			};

            // A fresh array each time keeps two commands from sharing the same parameter objects.
            return sp;
        }
        /// <summary>
        /// 新增变量
        /// </summary>
        public static SqlParameter[] get_INSERT_FTree(object row)
        {
            // The cast fails for anything but a DataRow, as in the other row-based builders.
            DataRow pR = (DataRow)row;
            // Integer division by 4 gives the level: "0001" gives 1 and "00010003" gives 2. A code
            // whose length is not a multiple of 4 is truncated, so six characters gives 1. An
            // empty or DBNull code, whose ToString is empty, gives 0.
            int level = pR[PrjFTreeCalCols.ColTreeCode].ToString().Length / 4; // 树节点层级：从1开始
            // @TreeID is an output whose null value is replaced after execution. The material code
            // column is sent under the name @GljCode, and @Sort is fixed to DFS.FCal, so the node
            // lands in that sort's tree.
            SqlParameter[] sp = 
			{
				new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Output,true,0,0,"",System.Data.DataRowVersion.Default,null),//单步式返回
				new SqlParameter("@Sort",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,DFS.FCal),
				new SqlParameter("@GljCode",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjFTreeCalCols.ColMaterialCode]),
				new SqlParameter("@TreeCode",SqlDbType.NVarChar,100,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjFTreeCalCols.ColTreeCode]),
				new SqlParameter("@Level",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,level)
			};

            // The caller gets the array back before execution, which lets it keep a reference to
            // the @TreeID output.
            return sp;
        }

        /// <summary>
        /// 修改变量
        /// </summary>
        public static SqlParameter[] get_UPDATE_FTree(object row)
        {
            // The row must carry its TreeId, because that is the only key sent to locate the node.
            DataRow pR = (DataRow)row;
            // The material code goes out as @MaterialCode here, where the insert uses @GljCode, so
            // the update and insert commands declare different names. @BasePriceNumber is an Int,
            // while the other numeric fields are Float.
            SqlParameter[] sp = 
			{
				new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjFTreeCalCols.ColTreeId]),
				new SqlParameter("@MaterialCode",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjFTreeCalCols.ColMaterialCode]),
				new SqlParameter("@Name",SqlDbType.NVarChar,100,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjFTreeCalCols.ColName]),
				new SqlParameter("@unit", SqlDbType.NVarChar,50,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjFTreeCalCols.ColUnit]),
				new SqlParameter("@price",SqlDbType.Float,18,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjFTreeCalCols.Colprice]),
				new SqlParameter("@SJPercent",SqlDbType.Float,18,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjFTreeCalCols.ColSJPercent]),
				new SqlParameter("@BasePriceNumber",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjFTreeCalCols.ColBasePriceNumber]),
				new SqlParameter("@baseandprice",SqlDbType.Float,18,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjFTreeCalCols.ColbaseAndPrice]),
				new SqlParameter("@basePrice",SqlDbType.Float,18,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjFTreeCalCols.ColBaseprice]),
				new SqlParameter("@isbyhand",SqlDbType.Bit,1,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjFTreeCalCols.ColIsByHand]),
				new SqlParameter("@memo",SqlDbType.NVarChar,1000,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjFTreeCalCols.ColMemo])
			};

            // Eleven parameters are returned. No sort is passed, so the node is located only by
            // @TreeID.
            return sp;
        }

        /// <summary>
        /// 删除
        /// </summary>
        public static SqlParameter[] get_delete_FTree(object row)
        {
            // Only the id cell is read, so other columns may be empty.
            DataRow pR = (DataRow)row;
            // The single @TreeID input comes from the row's TreeId column.
            SqlParameter[] sp = 
			{
				new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjFTreeCalCols.ColTreeId])
			};

            // Deleting needs nothing beyond this one-element array.
            return sp;
        }
        #endregion 费用项目树
        #region 费用项目子项--人材机
        #region 费用项目子项
        /// <summary>
        /// 费用项目子项--找到参数列
        /// </summary>
        public static SqlParameter[] get_SELECT_FPar(object row)
        {
            // Here row is not cast; any value whose ToString gives the code is accepted. Null
            // becomes the placeholder "unknow", while DBNull is not null and becomes an empty
            // string. A code longer than 20 characters is cut when sent.
            string MaterialCode = (row == null) ? "unknow" : row.ToString();
            // The sort is DFS.FCal, the same constant the FTree builders use, so the lookup stays
            // inside that data set.
            SqlParameter[] sp = 
			{
				new SqlParameter("@GljCode",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Default,MaterialCode),
				new SqlParameter("@Sort",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Default,DFS.FCal)
			};

            // The two-element array is returned without touching any shared state.
            return sp;
        }
        #endregion 费用项目子项
        #region 计算人工机械
        #region 机械材料
        /// <summary>
        /// 费用定额计算机械
        /// </summary>
        public static SqlParameter[] get_SELECT_FMachineKYJ(object row)
        {
            // The same null-to-"unknow" rule as get_SELECT_FPar applies, but the code is named
            // @MaterialCode rather than @GljCode.
            string MaterialCode = (row == null) ? "unknow" : row.ToString();
            // DFSMachine.KYJ is the only thing that sets this select apart from
            // get_SELECT_FMachineSB.
            SqlParameter[] sp = 
			{
				new SqlParameter("@MaterialCode",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Default,MaterialCode),
				new SqlParameter("@Sort",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Default,DFSMachine.KYJ)
			};

            // A new array is returned on each call.
            return sp;
        }
        /// <summary>
        /// 费用定额计算机械 -- 删除
        /// </summary>
        public static SqlParameter[] get_DELETE_FMachineKYJ(object row)
        {
            // The row must hold the record's id under PrjDMachineCalCols.ColID.
            DataRow pR = (DataRow)row;
            // The row is identified by @id alone.
            SqlParameter[] sp = 
			{
				new SqlParameter("@id",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Default, pR[PrjDMachineCalCols.ColID])
			};

            // Returns a one-element array.
            return sp;
        }
        /// <summary>
        /// 费用定额计算机械 -- 修改
        /// </summary>
        public static SqlParameter[] get_update_FMachineKYJ(object row)
        {
            // A non-DataRow argument throws here, before any parameter is built.
            DataRow pR = (DataRow)row;
            // Here @number is typed as Float, as in the insert methods, so fractional values pass.
            SqlParameter[] sp = 
			{
				new SqlParameter("@id",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Default, pR[PrjDMachineCalCols.ColID]),
				new SqlParameter("@number",SqlDbType.Float,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Default, pR[PrjDMachineCalCols.Colnumber]),
                new SqlParameter("@numberGG",SqlDbType.Float,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Default, pR[PrjDMachineCalCols.ColNumberGG])
			};

            // Only the id and the two quantities are sent, so name, unit, price and sort are left
            // to whatever the command does with them.
            return sp;
        }
        /// <summary>
        /// 费用定额计算机械 -- 新增
        /// </summary>
        public static SqlParameter[] get_insert_FMachineKYJ(object row)
        {
            // This method casts the same way and builds the same nine parameters as
            // get_insert_DMachine.
            DataRow pR = (DataRow)row;
            // @sort is read from the row's Colsort cell, not from DFSMachine.KYJ, so the row must
            // already carry the sort that get_SELECT_FMachineKYJ filters on.
            SqlParameter[] sp = 
			{
				new SqlParameter("@id", SqlDbType.Int,4,ParameterDirection.Output,true, 0,0, "",DataRowVersion.Default,null),
                new SqlParameter("@MaterialCode", SqlDbType.NVarChar, 20,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.ColMaterialCode]),
                new SqlParameter("@name", SqlDbType.NVarChar, 20,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.Colname]),
                new SqlParameter("@unit", SqlDbType.NVarChar, 20,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.Colunit]),
                new SqlParameter("@MachineCode", SqlDbType.NVarChar, 20,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.ColMachineCode]),
                new SqlParameter("@numberGG", SqlDbType.Float,18,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.ColNumberGG]),
                new SqlParameter("@price", SqlDbType.Float, 18,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.Colprice]),
                new SqlParameter("@number", SqlDbType.Float, 18,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.Colnumber]),
                new SqlParameter("@sort", SqlDbType.Int,4,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.Colsort])
			};

            // @id holds the new key only after execution.
            return sp;
        }

        #endregion 机械材料
        #region 设备材料
        /// <summary>
        /// 费用定额计算设备
        /// </summary>
        public static SqlParameter[] get_SELECT_FMachineSB(object row)
        {
            // The null rule is the same: a missing code becomes "unknow".
            string MaterialCode = (row == null) ? "unknow" : row.ToString();
            // DFSMachine.SB is the only difference from the KYJ select.
            SqlParameter[] sp = 
			{
				new SqlParameter("@MaterialCode",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Default,MaterialCode),
				new SqlParameter("@Sort",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Default,DFSMachine.SB)
			};

            // Returns a new array on each call.
            return sp;
        }
        /// <summary>
        /// 费用定额计算设备 -- 删除
        /// </summary>
        public static SqlParameter[] get_DELETE_FMachineSB(object row)
        {
            // The cast throws for any input that is not a DataRow.
            DataRow pR = (DataRow)row;
            // The delete key is read from ColID.
            SqlParameter[] sp = 
			{
				new SqlParameter("@id",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Default, pR[PrjDMachineCalCols.ColID])
			};

            // Returns a one-element array.
            return sp;
        }
        /// <summary>
        /// 费用定额计算设备 -- 修改
        /// </summary>
        public static SqlParameter[] get_update_FMachineSB(object row)
        {
            // The row needs its id, number and numberGG cells.
            DataRow pR = (DataRow)row;
            // Here @number is typed as Float, as in the insert methods, so fractional values pass.
            SqlParameter[] sp = 
			{
				new SqlParameter("@id",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",DataRowVersion.Default, pR[PrjDMachineCalCols.ColID]),
				new SqlParameter("@number",SqlDbType.Float,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Default, pR[PrjDMachineCalCols.Colnumber]),
                new SqlParameter("@numberGG",SqlDbType.Float,18,ParameterDirection.Input,true,0,0,"",DataRowVersion.Default, pR[PrjDMachineCalCols.ColNumberGG])
			};

            // Three parameters are returned, as in the KYJ update.
            return sp;
        }
        /// <summary>
        /// 费用定额计算设备 -- 新增
        /// </summary>
        public static SqlParameter[] get_insert_FMachineSB(object row)
        {
            // The cast and parameter list match get_insert_FMachineKYJ.
            DataRow pR = (DataRow)row;
            // @sort again comes from the row. To show up in the SB select, that cell must equal
            // the DFSMachine.SB sort.
            SqlParameter[] sp = 
			{
				new SqlParameter("@id", SqlDbType.Int,4,ParameterDirection.Output,true, 0,0, "",DataRowVersion.Default,null),
                new SqlParameter("@MaterialCode", SqlDbType.NVarChar, 20,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.ColMaterialCode]),
                new SqlParameter("@name", SqlDbType.NVarChar, 20,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.Colname]),
                new SqlParameter("@unit", SqlDbType.NVarChar, 20,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.Colunit]),
                new SqlParameter("@MachineCode", SqlDbType.NVarChar, 20,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.ColMachineCode]),
                new SqlParameter("@numberGG", SqlDbType.Float,18,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.ColNumberGG]),
                new SqlParameter("@price", SqlDbType.Float, 18,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.Colprice]),
                new SqlParameter("@number", SqlDbType.Float, 18,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.Colnumber]),
                new SqlParameter("@sort", SqlDbType.Int,4,ParameterDirection.Input /*索引式返回*/,true,0,0,"",DataRowVersion.Default,pR[PrjDMachineCalCols.Colsort])
			};

            // @id is an output and is filled only after execution.
            return sp;
        }
        #endregion 设备材料
        #endregion 计算人工机械
        #endregion 费用项目子项--人材机
        #endregion 费用定额给排水
        #region 设备定额工程
        #region 费用项目树
        #region 费用项目树
        /// <summary>
        /// 获取制定排序sort的变量
        /// </summary>
        /// <param name="row">不考虑该参数</param>
        /// <returns></returns>
        public static SqlParameter[] get_SELECT_STree(object row)
        {
            // The row argument is ignored. DFS.SCal separates this tree from the DFS.FCal tree.
            SqlParameter[] sp = 
			{
				new SqlParameter("@Sort",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,DFS.SCal)
			};

            // A new one-element array is returned on each call.
            return sp;
        }
        /// <summary>
        /// 新增变量
        /// </summary>
        public static SqlParameter[] get_INSERT_STree(object row)
        {
            // Column keys come from PrjSTreeCalCols, not from PrjFTreeCalCols.
            DataRow pR = (DataRow)row;
            // The level rule is the same as in get_INSERT_FTree: code length divided by 4 with
            // truncation, and 0 for an empty code.
            int level = pR[PrjSTreeCalCols.ColTreeCode].ToString().Length / 4; // 树节点层级：从1开始
            // This differs from get_INSERT_FTree only in its column keys and in the DFS.SCal sort.
            SqlParameter[] sp = 
			{
				new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Output,true,0,0,"",System.Data.DataRowVersion.Default,null),//单步式返回
				new SqlParameter("@Sort",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,DFS.SCal),
				new SqlParameter("@GljCode",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjSTreeCalCols.ColMaterialCode]),
				new SqlParameter("@TreeCode",SqlDbType.NVarChar,100,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjSTreeCalCols.ColTreeCode]),
				new SqlParameter("@Level",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,level)
			};

            // @TreeID holds the new id only after execution.
            return sp;
        }

        /// <summary>
        /// 修改变量
        /// </summary>
        public static SqlParameter[] get_UPDATE_STree(object row)
        {
            // The row must carry its TreeId.
            DataRow pR = (DataRow)row;
            // @basePrice and @baseandprice appear in the reverse order from get_UPDATE_FTree,
            // which does no harm because binding is by name. The trailing comma after @memo adds
            // no element, so the array still holds eleven parameters.
            SqlParameter[] sp = 
			{
				new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjSTreeCalCols.ColTreeId]),
				new SqlParameter("@MaterialCode",SqlDbType.NVarChar,20,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjSTreeCalCols.ColMaterialCode]),
				new SqlParameter("@Name",SqlDbType.NVarChar,100,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjSTreeCalCols.ColName]),
				new SqlParameter("@unit", SqlDbType.NVarChar,50,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjSTreeCalCols.ColUnit]),
				new SqlParameter("@price",SqlDbType.Float,18,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjSTreeCalCols.Colprice]),
				new SqlParameter("@SJPercent",SqlDbType.Float,18,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjSTreeCalCols.ColSJPercent]),
				new SqlParameter("@BasePriceNumber",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjSTreeCalCols.ColBasePriceNumber]),
				new SqlParameter("@basePrice",SqlDbType.Float,18,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjSTreeCalCols.ColBaseprice]),
				new SqlParameter("@baseandprice",SqlDbType.Float,18,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjSTreeCalCols.ColbaseAndPrice]),
				new SqlParameter("@isbyhand",SqlDbType.Bit,1,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjSTreeCalCols.ColIsByHand]),
				new SqlParameter("@memo",SqlDbType.NVarChar,1000,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjSTreeCalCols.ColMemo]),
				
			};

            // The returned array has the same names as the FTree update.
            return sp;
        }

        /// <summary>
        /// 删除
        /// </summary>
        public static SqlParameter[] get_delete_STree(object row)
        {
            // Only the TreeId cell is read.
            DataRow pR = (DataRow)row;
            // The single @TreeID input selects the node to delete.
            SqlParameter[] sp = 
			{
				new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",System.Data.DataRowVersion.Default,pR[PrjSTreeCalCols.ColTreeId])
			};

            // Returns a one-element array.
            return sp;
        }
        #endregion 费用项目树
        #endregion 费用项目树
        #endregion 设备定额工程
    }
}
