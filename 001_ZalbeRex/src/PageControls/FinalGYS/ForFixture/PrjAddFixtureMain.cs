/*
 * Defines column positions for two grid layouts and a read-only tree grid page whose data comes
 * from one of two stored procedures, chosen by the sort id given to the constructor. The
 * constructor sets the caption and the ID and tree-code columns, Get_SelectCommand picks the
 * procedure, OnBeforeEdit blocks every edit, and OnBeforeShowGrid shows the tree.
 */
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using System.Data;

namespace ZalbeRex.PageControls.FinalGYS.ForFixture
{
    public class PrjAddFixtureMainCol
    {
        public static readonly int CalID = 0;
        public static readonly int Caltreecode = 1;
        public static readonly int Calcode = 2;
        public static readonly int Calname = 3;
        public static readonly int Caltotal = 4;//合同总价
        public static readonly int CalFixturetotal = 5;//总价
    }

    /// <summary>
    /// 在基建中插入设备行
    /// </summary>
    public class PrjAddFixtureMain : PrjDataAccess
    {
        public int _sortid;

        /// <summary>
        /// 分离设备和安装
        /// </summary>
        /// <param name="sortid">类型</param>
        public PrjAddFixtureMain(int sortid)
        {
            _sortid = sortid;
            // Six captions, matching the indexes 0 to 5 in PrjAddFixtureMainCol.
            GridCaption = "id|treecode|编号|项目名称|total|投资合计";
            // The order of the two replacements matters: for sortid 4 the caption becomes
            // "id|treecode|编号|项目名称|投资合计|FixtureT". Replacing "total" first would give two "投资合计"
            // captions, and both would then turn into "FixtureT".
            if (sortid == 4)
            {
                GridCaption = GridCaption.Replace("投资合计", "FixtureT");
                GridCaption = GridCaption.Replace("total", "投资合计");
            }
            // Tells the base class that column 0 holds the id and column 1 the tree code, as in
            // the caption.
            m_ColIdex = new ColIdexs();
            m_ColIdex.ID = 0;
            m_ColIdex.TreeCode = 1;

        }

        /// <summary>
        /// 返回数据库查询命令
        /// </summary>
        /// <param name="row">client's row</param>
        /// <returns></returns>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand MyCommand = new SqlCommand();
            MyCommand.Connection = m_Connection;
            MyCommand.CommandType = CommandType.StoredProcedure;
            // Only sortid 4 uses GS_MoneyYear_FixtureMain; any other value uses the _fix
            // procedure. No parameters are added, and row is not used.
            if (_sortid == 4)
                MyCommand.CommandText = "dbo.GS_MoneyYear_FixtureMain";       //数据库命令
            else
                MyCommand.CommandText = "dbo.GS_MoneyYear_FixtureMain_fix";       //数据库命令
            return MyCommand;

        }

        /// <summary>
        /// 确定是否可编辑，为每一个Grid进行定制
        /// </summary>
        /// <param name="grid">要处理的grid</param>
        /// <param name="e">GridEvent</param>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);
            // Set after the base call, so every cell stays read-only whatever the base decides.
            e.Cancel = true;
        }

        /// <summary>
        /// 在表格显示之前，对表格的格式化提供一个处理机会,设计在这个函数中，完成树表的建立
        /// </summary>
        /// <param name="grid">要被格式化处理的表格</param>
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            grid.Tree.Show(2);
        }
    }
    /// <summary>
    /// Twelve column positions; the tree id at 1 shifts tree code, code, name and total one place
    /// right of PrjAddFixtureMainCol.
    /// </summary>
    public class PrjAddFixtureinsertCol
    {
        public static readonly int CalID = 0;
        public static readonly int CaltreeID = 1;
        public static readonly int Caltreecode = 2;
        public static readonly int Calcode = 3;
        public static readonly int Calname = 4;
        public static readonly int Caltotal = 5;//合同总价
        public static readonly int CalFixtotal = 6;//预计总价
        public static readonly int Calisother = 7;
        public static readonly int Calsortid = 8;
        public static readonly int Calshow = 9;
        public static readonly int Calislink = 10;
        public static readonly int CalisSpecial = 11;

    }
}
