/*
 * Static helpers that turn one row of money data into the SqlParameter arrays for updating,
 * deleting and inserting it. Each method takes the row as an object, casts it to DataRow and reads
 * each value by a column name from a column-name class. The result is an array that the caller
 * attaches to a command. Values are read when the method is called, so later edits to the row do
 * not reach an array already built. The methods share no state, so they can be called in any
 * order.
 */
using System.Data.SqlClient;
using System.Data;
using ZalbeRex;
using ZalbeRex.PrjMoneyYyear;
using ZalbeRex.prjfinalGYS;
using ZalbeRex.PageControls.FinalGYS.ForFixture;

namespace ZalbeRex.Static
{
    public partial class ParameterDefine
    {
        /// <summary>
        /// 根据树号更新费用
        /// </summary>
        public static SqlParameter[] get_UPDATE_MoneyYear(object row)
        {
            // The cast throws InvalidCastException if the argument is not a DataRow. A null
            // argument passes the cast but then throws NullReferenceException at the first column
            // read.
            DataRow r = (DataRow)row;
            // The array has 56 entries: SortID and TreeID as Int, 25 Y values and 25 YP values as
            // Float, then Memo, name, code and total. Every entry is an Input parameter with an
            // empty source column and no mapping, so the value comes only from the last
            // constructor argument read here. A DBNull in the row is passed as DBNull, and a
            // column name missing from the table makes the indexer throw. Memo reads colMemeo and
            // total reads coltotalMoney, so the parameter name and the column name differ there.
            SqlParameter[] parameters ={
	            new SqlParameter("@SortID",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colSortID]),
new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colTreeID]),
new SqlParameter("@Y1",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY1]),
new SqlParameter("@Y2",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY2]),
new SqlParameter("@Y3",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY3]),
new SqlParameter("@Y4",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY4]),
new SqlParameter("@Y5",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY5]),
new SqlParameter("@Y6",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY6]),
new SqlParameter("@Y7",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY7]),
new SqlParameter("@Y8",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY8]),
new SqlParameter("@Y9",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY9]),
new SqlParameter("@Y10",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY10]),
new SqlParameter("@Y11",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY11]),
new SqlParameter("@Y12",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY12]),
new SqlParameter("@Y13",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY13]),
new SqlParameter("@Y14",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY14]),
new SqlParameter("@Y15",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY15]),
new SqlParameter("@Y16",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY16]),
new SqlParameter("@Y17",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY17]),
new SqlParameter("@Y18",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY18]),
new SqlParameter("@Y19",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY19]),
new SqlParameter("@Y20",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY20]),
new SqlParameter("@Y21",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY21]),
new SqlParameter("@Y22",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY22]),
new SqlParameter("@Y23",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY23]),
new SqlParameter("@Y24",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY24]),
new SqlParameter("@Y25",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colY25]),
new SqlParameter("@YP1",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP1]),
new SqlParameter("@YP2",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP2]),
new SqlParameter("@YP3",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP3]),
new SqlParameter("@YP4",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP4]),
new SqlParameter("@YP5",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP5]),
new SqlParameter("@YP6",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP6]),
new SqlParameter("@YP7",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP7]),
new SqlParameter("@YP8",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP8]),
new SqlParameter("@YP9",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP9]),
new SqlParameter("@YP10",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP10]),
new SqlParameter("@YP11",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP11]),
new SqlParameter("@YP12",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP12]),
new SqlParameter("@YP13",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP13]),
new SqlParameter("@YP14",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP14]),
new SqlParameter("@YP15",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP15]),
new SqlParameter("@YP16",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP16]),
new SqlParameter("@YP17",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP17]),
new SqlParameter("@YP18",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP18]),
new SqlParameter("@YP19",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP19]),
new SqlParameter("@YP20",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP20]),
new SqlParameter("@YP21",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP21]),
new SqlParameter("@YP22",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP22]),
new SqlParameter("@YP23",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP23]),
new SqlParameter("@YP24",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP24]),
new SqlParameter("@YP25",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colYP25]),
new SqlParameter("@Memo",SqlDbType.VarChar,100,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colMemeo]),
new SqlParameter("@name",SqlDbType.VarChar,100,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colname]),
new SqlParameter("@code",SqlDbType.VarChar,20,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colcode]),
new SqlParameter("@total",SqlDbType.Float,18,ParameterDirection.Input,
							false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.coltotalMoney])
           };
            // Parameter names must match the names the executed SQL expects. Renaming one here
            // without renaming it there breaks the call.
            return parameters;

        }
        /// <summary>
        /// 根据级别修改费用系统合计和土建资金系数
        /// </summary>
        public static SqlParameter[] get_UPDATE_MoneyYearinfo(object row)
        {
            // This method reads its columns from PrjmoneyinformCols instead of PrjMoneyYyearCols,
            // so the row must come from a table that has those columns.
            DataRow r = (DataRow)row;
            // Five Int inputs: level, yearsum, FoundationLevel, PeopleLevel and DependentLevel.
            // Every value in the row is typed Int here, so yearsum is sent as an integer.
            SqlParameter[] parameters ={
	 
	        new SqlParameter("@level",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjmoneyinformCols.Collevel]),
            new SqlParameter("@yearsum",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjmoneyinformCols.Colyearsum]),
            new SqlParameter("@FoundationLevel",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjmoneyinformCols.ColFoundationLevel]),
            new SqlParameter("@PeopleLevel",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjmoneyinformCols.ColPeopleLevel]),
            new SqlParameter("@DependentLevel",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjmoneyinformCols.ColDependentLevel])
           };
            // The caller owns the returned array. Each call builds new SqlParameter objects.
            return parameters;
        }
        /// <summary>
        /// 根据树号删除费用
        /// </summary>
        public static SqlParameter[] get_DELETE_MoneyYear(object row)
        {
            // Same cast rules as the other methods: the argument must be a DataRow that holds the
            // SortID and TreeID columns.
            DataRow r = (DataRow)row;
            // Only SortID and TreeID are sent. They are the same two keys that
            // get_UPDATE_MoneyYear puts first, so a row that can be updated can also be deleted
            // with these values.
            SqlParameter[] parameters ={
	            new SqlParameter("@SortID",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colSortID]),
                new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjMoneyYyearCols.colTreeID])
              };
            // Both entries are Input. Nothing is read back after the command runs.
            return parameters;

        }
        /// <summary>
        /// 修改费用表中的一条记录
        /// </summary>
        public static SqlParameter[] get_UPDATE_MoneyYearinsert(object row)
        {
            // The row must contain the PrjAddFixtureinsertCol columns. This is a different column
            // set from the one get_UPDATE_MoneyYear uses.
            DataRow r = (DataRow)row;
            // Twelve inputs. The existing record id comes from CalID as Input, unlike the insert
            // method, where @id is Output. treecode, code and name are VarChar of size 100, so
            // longer strings are cut to 100 characters when sent. The four flags are Bit. Here
            // @sortid comes before @isother. A caller that finds a parameter by its position
            // rather than its name must use this order.
            SqlParameter[] parameters ={
	            new SqlParameter("@id",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.CalID]),
new SqlParameter("@treeid",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.CaltreeID]),
new SqlParameter("@treecode",SqlDbType.VarChar,100,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.Caltreecode]),
new SqlParameter("@code",SqlDbType.VarChar,100,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.Calcode]),
new SqlParameter("@name",SqlDbType.VarChar,100,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.Calname]),
new SqlParameter("@totalmoney",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.Caltotal]),
new SqlParameter("@fixtureMoney",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.CalFixtotal]),
new SqlParameter("@sortid",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.Calsortid]),
new SqlParameter("@isother",SqlDbType.Bit,1,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.Calisother]),
new SqlParameter("@isshow",SqlDbType.Bit,1,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.Calshow]),
new SqlParameter("@islink",SqlDbType.Bit,1,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.Calislink]),
 new SqlParameter("@isSpecial",SqlDbType.Bit,1,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.CalisSpecial])
              };
            // The array holds the row's values as they were at call time. If the row changes
            // afterwards, call the method again.
            return parameters;

        }
        /// <summary>
        /// 增加费用表中的一条记录
        /// </summary>
        public static SqlParameter[] get_INSERT_MoneyYearinsert(object row)
        {
            // Uses the same column set as get_UPDATE_MoneyYearinsert, except that CalID is not
            // read.
            DataRow r = (DataRow)row;
            // @id is the first entry and an Output parameter with a null value, so no id is taken
            // from the row. After the command runs, any value the database writes to @id can be
            // read from parameters[0].Value. The other eleven entries match the update method in
            // name and type, but @isother comes before @sortid here, so the two arrays differ from
            // the ninth position on.
            SqlParameter[] parameters ={
	            new SqlParameter("@id",SqlDbType.Int,4,ParameterDirection.Output,false,0,0,"",DataRowVersion.Default,null),
new SqlParameter("@treeid",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.CaltreeID]),
new SqlParameter("@treecode",SqlDbType.VarChar,100,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.Caltreecode]),
new SqlParameter("@code",SqlDbType.VarChar,100,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.Calcode]),
new SqlParameter("@name",SqlDbType.VarChar,100,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.Calname]),
new SqlParameter("@totalmoney",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.Caltotal]),
new SqlParameter("@fixtureMoney",SqlDbType.Float,18,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.CalFixtotal]),
new SqlParameter("@isother",SqlDbType.Bit,1,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.Calisother]),
new SqlParameter("@sortid",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.Calsortid]),
new SqlParameter("@isshow",SqlDbType.Bit,1,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.Calshow]),
new SqlParameter("@islink",SqlDbType.Bit,1,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.Calislink]),
new SqlParameter("@isSpecial",SqlDbType.Bit,1,ParameterDirection.Input,false,0,0,"",DataRowVersion.Default,r[PrjAddFixtureinsertCol.CalisSpecial])
              };
            // The caller should keep this array to read the Output @id after execution. A new call
            // to this method returns fresh parameters with no value set.
            return parameters;

        }

    }
}
