/*
 * Drives a tree-shaped grid that sets up to twenty cost schemes for the same project items side by
 * side, and writes each change back to the ProjTableCompare table. One flag, ColShowType from
 * ProjTableComparShowType, picks both the caption layout in GridCaption and the select script in
 * Get_SelectCommand, so the two are always chosen as a pair. OnBeforeShowGrid adds cell buttons,
 * and colsShow hides unselected schemes and field groups by setting their widths to zero.
 * OnBeforeEdit decides which cells may be typed into. OnCellButtonClick and AfterEdit then update
 * rows keyed by treeid and CompareID, and SqlNumber and SqlText turn cell values into SQL literal
 * text.
 */
using System;
using System.Data;
using System.Globalization;
using ZalbeRex.Function;
using C1.Win.C1FlexGrid;
using System.Windows.Forms;
using System.Data.SqlClient;
using VbLibrary;
using ZalbeRex.Dialog;

namespace ZalbeRex.PrjTableCompare
{
    /// <summary>
    /// 计算项目方案比选表的列索引
    /// </summary>
    public class PrjTableCompareCols
    {
        /// <summary>
        /// Holds the fixed column indexes of the DataTable: 0 to 6 are row keys and text fields, 7
        /// to 186 are the 180 scheme columns, and 187 is the memo. The captions split those 180
        /// columns into 20 schemes of 9 fields each.
        /// </summary>
        public static readonly int SortID = 0;//排序ID
        public static readonly int TreeID = 1;//树ID
        public static readonly int TreeCode = 2;//层次码
        public static readonly int Code = 3;//编号
        public static readonly int Name = 4;//名称
        public static readonly int Unit = 5;//单位
        public static readonly int GGxh = 6;//规格型号
        /// <summary>
        /// The code always adds the grid offset c1 (1) to this value, so grid column 8 is the first
        /// scheme column that the loops touch.
        /// </summary>
        public static readonly int col001 = 7;//数量
        public static readonly int col002 = 8;//单价
        public static readonly int col003 = 9;//金额
        public static readonly int col004 = 10;//设备费
        public static readonly int col005 = 11;//安装费
        public static readonly int col006 = 12;//其中人工费
        public static readonly int col007 = 13;//其中材料费
        public static readonly int col008 = 14;//其中机械费
        public static readonly int col009 = 15;//其中管理费
        public static readonly int col010 = 16;//公式/数量
        public static readonly int col011 = 17;//数量
        public static readonly int col012 = 18;//单价
        public static readonly int col013 = 19;//金额
        public static readonly int col014 = 20;//设备费
        public static readonly int col015 = 21;//安装费
        public static readonly int col016 = 22;//其中人工费
        public static readonly int col017 = 23;//其中材料费
        public static readonly int col018 = 24;//其中机械费
        public static readonly int col019 = 25;//其中管理费
        public static readonly int col020 = 26;//公式/数量
        public static readonly int col021 = 27;//数量
        public static readonly int col022 = 28;//单价
        public static readonly int col023 = 29;//金额
        public static readonly int col024 = 30;//设备费
        public static readonly int col025 = 31;//安装费
        public static readonly int col026 = 32;//其中人工费
        public static readonly int col027 = 33;//其中材料费
        public static readonly int col028 = 34;//其中机械费
        public static readonly int col029 = 35;//其中管理费
        public static readonly int col030 = 36;//公式/数量
        public static readonly int col031 = 37;//数量
        public static readonly int col032 = 38;//单价
        public static readonly int col033 = 39;//金额
        public static readonly int col034 = 40;//设备费
        public static readonly int col035 = 41;//安装费
        public static readonly int col036 = 42;//其中人工费
        public static readonly int col037 = 43;//其中材料费
        public static readonly int col038 = 44;//其中机械费
        public static readonly int col039 = 45;//其中管理费
        public static readonly int col040 = 46;//公式/数量
        public static readonly int col041 = 47;//数量
        public static readonly int col042 = 48;//单价
        public static readonly int col043 = 49;//金额
        public static readonly int col044 = 50;//设备费
        public static readonly int col045 = 51;//安装费
        public static readonly int col046 = 52;//其中人工费
        public static readonly int col047 = 53;//其中材料费
        public static readonly int col048 = 54;//其中机械费
        public static readonly int col049 = 55;//其中管理费
        public static readonly int col050 = 56;//公式/数量
        public static readonly int col051 = 57;//数量
        public static readonly int col052 = 58;//单价
        public static readonly int col053 = 59;//金额
        public static readonly int col054 = 60;//设备费
        public static readonly int col055 = 61;//安装费
        public static readonly int col056 = 62;//其中人工费
        public static readonly int col057 = 63;//其中材料费
        public static readonly int col058 = 64;//其中机械费
        public static readonly int col059 = 65;//其中管理费
        public static readonly int col060 = 66;//公式/数量
        public static readonly int col061 = 67;//数量
        public static readonly int col062 = 68;//单价
        public static readonly int col063 = 69;//金额
        public static readonly int col064 = 70;//设备费
        public static readonly int col065 = 71;//安装费
        public static readonly int col066 = 72;//其中人工费
        public static readonly int col067 = 73;//其中材料费
        public static readonly int col068 = 74;//其中机械费
        public static readonly int col069 = 75;//其中管理费
        public static readonly int col070 = 76;//公式/数量
        public static readonly int col071 = 77;//数量
        public static readonly int col072 = 78;//单价
        public static readonly int col073 = 79;//金额
        public static readonly int col074 = 80;//设备费
        public static readonly int col075 = 81;//安装费
        public static readonly int col076 = 82;//其中人工费
        public static readonly int col077 = 83;//其中材料费
        public static readonly int col078 = 84;//其中机械费
        public static readonly int col079 = 85;//其中管理费
        public static readonly int col080 = 86;//公式/数量
        public static readonly int col081 = 87;//数量
        public static readonly int col082 = 88;//单价
        public static readonly int col083 = 89;//金额
        public static readonly int col084 = 90;//设备费
        public static readonly int col085 = 91;//安装费
        public static readonly int col086 = 92;//其中人工费
        public static readonly int col087 = 93;//其中材料费
        public static readonly int col088 = 94;//其中机械费
        public static readonly int col089 = 95;//其中管理费
        public static readonly int col090 = 96;//公式/数量
        public static readonly int col091 = 97;//数量
        public static readonly int col092 = 98;//单价
        public static readonly int col093 = 99;//金额
        public static readonly int col094 = 100;//设备费
        public static readonly int col095 = 101;//安装费
        public static readonly int col096 = 102;//其中人工费
        public static readonly int col097 = 103;//其中材料费
        public static readonly int col098 = 104;//其中机械费
        public static readonly int col099 = 105;//其中管理费
        public static readonly int col100 = 106;//公式/数量
        public static readonly int col101 = 107;//数量
        public static readonly int col102 = 108;//单价
        public static readonly int col103 = 109;//金额
        public static readonly int col104 = 110;//设备费
        public static readonly int col105 = 111;//安装费
        public static readonly int col106 = 112;//其中人工费
        public static readonly int col107 = 113;//其中材料费
        public static readonly int col108 = 114;//其中机械费
        public static readonly int col109 = 115;//其中管理费
        public static readonly int col110 = 116;//公式/数量
        public static readonly int col111 = 117;//数量
        public static readonly int col112 = 118;//单价
        public static readonly int col113 = 119;//金额
        public static readonly int col114 = 120;//设备费
        public static readonly int col115 = 121;//安装费
        public static readonly int col116 = 122;//其中人工费
        public static readonly int col117 = 123;//其中材料费
        public static readonly int col118 = 124;//其中机械费
        public static readonly int col119 = 125;//其中管理费
        public static readonly int col120 = 126;//公式/数量
        public static readonly int col121 = 127;//数量
        public static readonly int col122 = 128;//单价
        public static readonly int col123 = 129;//金额
        public static readonly int col124 = 130;//设备费
        public static readonly int col125 = 131;//安装费
        public static readonly int col126 = 132;//其中人工费
        public static readonly int col127 = 133;//其中材料费
        public static readonly int col128 = 134;//其中机械费
        public static readonly int col129 = 135;//其中管理费
        public static readonly int col130 = 136;//公式/数量
        public static readonly int col131 = 137;//数量
        public static readonly int col132 = 138;//单价
        public static readonly int col133 = 139;//金额
        public static readonly int col134 = 140;//设备费
        public static readonly int col135 = 141;//安装费
        public static readonly int col136 = 142;//其中人工费
        public static readonly int col137 = 143;//其中材料费
        public static readonly int col138 = 144;//其中机械费
        public static readonly int col139 = 145;//其中管理费
        public static readonly int col140 = 146;//公式/数量
        public static readonly int col141 = 147;//数量
        public static readonly int col142 = 148;//单价
        public static readonly int col143 = 149;//金额
        public static readonly int col144 = 150;//设备费
        public static readonly int col145 = 151;//安装费
        public static readonly int col146 = 152;//其中人工费
        public static readonly int col147 = 153;//其中材料费
        public static readonly int col148 = 154;//其中机械费
        public static readonly int col149 = 155;//其中管理费
        public static readonly int col150 = 156;//公式/数量
        public static readonly int col151 = 157;//数量
        public static readonly int col152 = 158;//单价
        public static readonly int col153 = 159;//金额
        public static readonly int col154 = 160;//设备费
        public static readonly int col155 = 161;//安装费
        public static readonly int col156 = 162;//其中人工费
        public static readonly int col157 = 163;//其中材料费
        public static readonly int col158 = 164;//其中机械费
        public static readonly int col159 = 165;//其中管理费
        public static readonly int col160 = 166;//公式/数量
        public static readonly int col161 = 167;//数量
        public static readonly int col162 = 168;//单价
        public static readonly int col163 = 169;//金额
        public static readonly int col164 = 170;//设备费
        public static readonly int col165 = 171;//安装费
        public static readonly int col166 = 172;//其中人工费
        public static readonly int col167 = 173;//其中材料费
        public static readonly int col168 = 174;//其中机械费
        public static readonly int col169 = 175;//其中管理费
        public static readonly int col170 = 176;//公式/数量
        public static readonly int col171 = 177;//数量
        public static readonly int col172 = 178;//单价
        public static readonly int col173 = 179;//金额
        public static readonly int col174 = 180;//设备费
        public static readonly int col175 = 181;//安装费
        public static readonly int col176 = 182;//其中人工费
        public static readonly int col177 = 183;//其中材料费
        public static readonly int col178 = 184;//其中机械费
        public static readonly int col179 = 185;//其中管理费
        public static readonly int col180 = 186;//公式/数量
        /// <summary>
        /// The loops use this index, plus c1, as an exclusive upper bound, so the memo column never
        /// gets a button and is never hidden by colsShow.
        /// </summary>
        public static readonly int colmemo = 187;//备注
        /// <summary>
        /// Every member is static, so this constructor does nothing and the class is only read
        /// through its fields.
        /// </summary>
        public PrjTableCompareCols()
        {
        }

    }

    /// <summary>
    /// Hooks into the PrjDataAccess grid lifecycle for the scheme comparison table, using
    /// PrjTableCompareCols for fixed positions and DataTable column-name prefixes plus a two-digit
    /// scheme suffix for everything else.
    /// </summary>
    public class PrjTableCompare : PrjDataAccess
    {
        public PrjTableCompare()
            : base()
        {
            // Tells the base class which data columns hold the tree node id and the tree code, so
            // it can build the hierarchy from TreeID (1) and TreeCode (2).
            this.m_ColIdex = new ColIdexs();

            this.m_ColIdex.ID = (int)PrjTableCompareCols.TreeID;
            this.m_ColIdex.TreeCode = (int)PrjTableCompareCols.TreeCode;

        }

        /// <summary>
        /// 列标题
        /// </summary>
        public override string GridCaption
        {
            get
            {

                // The show type is read again on every access rather than cached, so a changed
                // setting takes effect on the next caption request. The table must hold a row,
                // because the result is cast straight to int.
                string sql = "select top 1  ColShowType from ProjTableComparShowType  ";
                int iocol0iocol1j = (int)TheModule.ExecuteScalar(CommandType.Text, sql);  //

                // Layout 1 groups columns by scheme. The first header row repeats each scheme name
                // nine times, and the second row lists the nine fields under it, for 7 + 20×9 + 1
                // = 188 captions, matching colmemo.
                string captiod001 = "SortID|treeid|TreeCode|编号|名称|单位|GGxh|方案01|方案01|方案01|方案01|方案01|方案01|方案01|方案01|方案01|方案02|方案02|方案02|方案02|方案02|方案02|方案02|方案02|方案02|方案03|方案03|方案03|方案03|方案03|方案03|方案03|方案03|方案03|方案04|方案04|方案04|方案04|方案04|方案04|方案04|方案04|方案04|方案05|方案05|方案05|方案05|方案05|方案05|方案05|方案05|方案05|方案06|方案06|方案06|方案06|方案06|方案06|方案06|方案06|方案06|方案07|方案07|方案07|方案07|方案07|方案07|方案07|方案07|方案07|方案08|方案08|方案08|方案08|方案08|方案08|方案08|方案08|方案08|方案09|方案09|方案09|方案09|方案09|方案09|方案09|方案09|方案09|方案10|方案10|方案10|方案10|方案10|方案10|方案10|方案10|方案10|方案11|方案11|方案11|方案11|方案11|方案11|方案11|方案11|方案11|方案12|方案12|方案12|方案12|方案12|方案12|方案12|方案12|方案12|方案13|方案13|方案13|方案13|方案13|方案13|方案13|方案13|方案13|方案14|方案14|方案14|方案14|方案14|方案14|方案14|方案14|方案14|方案15|方案15|方案15|方案15|方案15|方案15|方案15|方案15|方案15|方案16|方案16|方案16|方案16|方案16|方案16|方案16|方案16|方案16|方案17|方案17|方案17|方案17|方案17|方案17|方案17|方案17|方案17|方案18|方案18|方案18|方案18|方案18|方案18|方案18|方案18|方案18|方案19|方案19|方案19|方案19|方案19|方案19|方案19|方案19|方案19|方案20|方案20|方案20|方案20|方案20|方案20|方案20|方案20|方案20|备注" +
                    "\n" + "SortID|treeid|TreeCode|编号|名称|单位|GGxh|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|公式|数量|设备费|建安单价|设备合计|建安合计|设备运杂费率|单价编号|混凝土|备注";

                // Every other layout groups columns by field. The first row repeats each field
                // name twenty times, and the second lists schemes 01 to 20 under it. For example,
                // the quantity of scheme 03 is the third caption of the second block of twenty.
                string captiod002 = "SortID|treeid|TreeCode|编号|名称|单位|GGxh|公式|公式|公式|公式|公式|公式|公式|公式|公式|公式|公式|公式|公式|公式|公式|公式|公式|公式|公式|公式|数量|数量|数量|数量|数量|数量|数量|数量|数量|数量|数量|数量|数量|数量|数量|数量|数量|数量|数量|数量|设备费|设备费|设备费|设备费|设备费|设备费|设备费|设备费|设备费|设备费|设备费|设备费|设备费|设备费|设备费|设备费|设备费|设备费|设备费|设备费|建安单价|建安单价|建安单价|建安单价|建安单价|建安单价|建安单价|建安单价|建安单价|建安单价|建安单价|建安单价|建安单价|建安单价|建安单价|建安单价|建安单价|建安单价|建安单价|建安单价|设备合计|设备合计|设备合计|设备合计|设备合计|设备合计|设备合计|设备合计|设备合计|设备合计|设备合计|设备合计|设备合计|设备合计|设备合计|设备合计|设备合计|设备合计|设备合计|设备合计|建安合计|建安合计|建安合计|建安合计|建安合计|建安合计|建安合计|建安合计|建安合计|建安合计|建安合计|建安合计|建安合计|建安合计|建安合计|建安合计|建安合计|建安合计|建安合计|建安合计|设备运杂费率|设备运杂费率|设备运杂费率|设备运杂费率|设备运杂费率|设备运杂费率|设备运杂费率|设备运杂费率|设备运杂费率|设备运杂费率|设备运杂费率|设备运杂费率|设备运杂费率|设备运杂费率|设备运杂费率|设备运杂费率|设备运杂费率|设备运杂费率|设备运杂费率|设备运杂费率|单价编号|单价编号|单价编号|单价编号|单价编号|单价编号|单价编号|单价编号|单价编号|单价编号|单价编号|单价编号|单价编号|单价编号|单价编号|单价编号|单价编号|单价编号|单价编号|单价编号|混凝土|混凝土|混凝土|混凝土|混凝土|混凝土|混凝土|混凝土|混凝土|混凝土|混凝土|混凝土|混凝土|混凝土|混凝土|混凝土|混凝土|混凝土|混凝土|混凝土|备注" +
                    "\n" + "SortID|treeid|TreeCode|编号|名称|单位|GGxh|方案01|方案02|方案03|方案04|方案05|方案06|方案07|方案08|方案09|方案10|方案11|方案12|方案13|方案14|方案15|方案16|方案17|方案18|方案19|方案20|方案01|方案02|方案03|方案04|方案05|方案06|方案07|方案08|方案09|方案10|方案11|方案12|方案13|方案14|方案15|方案16|方案17|方案18|方案19|方案20|方案01|方案02|方案03|方案04|方案05|方案06|方案07|方案08|方案09|方案10|方案11|方案12|方案13|方案14|方案15|方案16|方案17|方案18|方案19|方案20|方案01|方案02|方案03|方案04|方案05|方案06|方案07|方案08|方案09|方案10|方案11|方案12|方案13|方案14|方案15|方案16|方案17|方案18|方案19|方案20|方案01|方案02|方案03|方案04|方案05|方案06|方案07|方案08|方案09|方案10|方案11|方案12|方案13|方案14|方案15|方案16|方案17|方案18|方案19|方案20|方案01|方案02|方案03|方案04|方案05|方案06|方案07|方案08|方案09|方案10|方案11|方案12|方案13|方案14|方案15|方案16|方案17|方案18|方案19|方案20|方案01|方案02|方案03|方案04|方案05|方案06|方案07|方案08|方案09|方案10|方案11|方案12|方案13|方案14|方案15|方案16|方案17|方案18|方案19|方案20|方案01|方案02|方案03|方案04|方案05|方案06|方案07|方案08|方案09|方案10|方案11|方案12|方案13|方案14|方案15|方案16|方案17|方案18|方案19|方案20|方案01|方案02|方案03|方案04|方案05|方案06|方案07|方案08|方案09|方案10|方案11|方案12|方案13|方案14|方案15|方案16|方案17|方案18|方案19|方案20|备注";
                // Rows in each caption string are split by "\n" and cells by "|". Any value other
                // than 1 falls through to the field-grouped layout.
                if (iocol0iocol1j == 1)
                    return captiod001;
                else
                    return captiod002;


            }
        }

        public override int DataColFrozen
        {
            // Matches the grid.Cols.Frozen = 6 set in OnBeforeShowGrid.
            get { return 6; }
        }

        /// <summary>
        /// 取得SelectCommand语句
        /// </summary>
        /// <returns></returns>
        public override SqlCommand Get_SelectCommand(object row)
        {

            // The command is only built here, not executed. It runs on the base class connection
            // m_Connection.
            SqlCommand command = new SqlCommand();
            command.Connection = this.m_Connection;
            command.CommandType = CommandType.Text;

            string sql = "select top 1 ColShowType from ProjTableComparShowType  ";
            // Uses the same query and cast as GridCaption, so the query and the captions follow
            // the same flag.
            int iocol0iocol1j = (int)TheModule.ExecuteScalar(CommandType.Text, sql);

            


            string scrip001 = Resource.Items["201505_ItemCompare_Select"];
            string scrip002 = Resource.Items["201505_ItemCompare_Select01"];
            // Flag 1 takes the script keyed with the Select01 suffix, and any other value takes
            // the plain Select key. The column order each script returns has to match the caption
            // layout picked for the same flag.
            if (iocol0iocol1j == 1)
                command.CommandText = Resource.Items["201505_ItemCompare_Select01"];
            else
                command.CommandText = Resource.Items["201505_ItemCompare_Select"];
            
            return command;
        }

        /// <summary>
        /// 控件显示数据前的处理
        /// </summary>
        /// <param name="grid"></param>
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            // The base class runs first, so the freeze and button settings below are applied on
            // top of whatever it sets up.
            base.OnBeforeShowGrid(grid);

            grid.Cols.Frozen = 6;

            // c1 is the offset between grid and DataTable columns: grid column n shows data column
            // n − 1. The same value is repeated as a local in each method below.
            int c1 = 1;

            int begincol = c1 + PrjTableCompareCols.col001; //取需要隐藏列的列值范围的最小值

            DataTable tableData = this.TheDataTable;
            // Walks grid columns 8 to 187, which are data columns 7 to 186, so only scheme columns
            // are checked.
            for (int col = begincol; col < c1 + PrjTableCompareCols.colmemo; col++)
            {
                // A ComboList of "..." makes C1FlexGrid draw an ellipsis button in the cell.
                // Clicking it raises the cell-button event handled by OnCellButtonClick, which
                // matches the same three prefixes.
                if((tableData.Columns[col - c1].ColumnName.ToLower().StartsWith("sbdriveid"))
                    ||(tableData.Columns[col - c1].ColumnName.ToLower().StartsWith("assortamountcode"))
                    ||(tableData.Columns[col - c1].ColumnName.ToLower().StartsWith("pricecode")))
                        grid.Cols[col].ComboList = "...";
            }
        }

        /// <summary>
        /// 按方案选择与列显示设置隐藏列
        /// </summary>
        /// <param name="grid"></param>
        public void colsShow(C1.Win.C1FlexGrid.C1FlexGrid grid)
        {
          // Every step sits inside this try. Any exception, such as an empty show-type table
          // making Rows[0] throw, ends the method quietly with only the hiding done so far.
          try
           
            {
                
             int c1 = 1;

            int begincol = c1 + PrjTableCompareCols.col001; //取需要隐藏列的列值范围的最小值

            // One batch of three SELECTs fills three tables in this order: unselected scheme ids
            // ordered by orderid, the show-type flag, and the ids of field groups switched off.
            string sql = "select CompareID,IsSel from dbo.ProjTableComparePar where IsSel<>1 order by orderid " +
                    "  select top 1 ColShowType from ProjTableComparShowType  " +
                    "select ID from dbo.ProjTableComparaColsShow where ISshow<>1 ";
            DataSet ds = TheModule.ExecuteDataset(CommandType.Text, sql);
            DataTable ColsComo = ds.Tables[0];
            DataTable table = ds.Tables[1];
            DataTable iosID = ds.Tables[2];


            DataTable tableData = this.TheDataTable;

            // Uses the show type from the batch, so this method does not depend on the GridCaption
            // query.
            int iocol0iocol1j = (int)table.Rows[0][0];

            // In the scheme-grouped layout, each scheme owns nine neighbouring columns.
            if (iocol0iocol1j == 1)
            {
                // Fewer than 20 unselected rows means at least one scheme stays in view, so only
                // the listed schemes are hidden.
                if(ColsComo.Rows.Count <20)
                    {for (int iocolindex = 0; iocolindex <= (ColsComo.Rows.Count - 1); iocolindex++)
                        {
                        int iocol = (int)ColsComo.Rows[iocolindex][0];
                    
                        for (int col = begincol; col < c1 + PrjTableCompareCols.colmemo; col++)
                        {
                            // Hides the nine columns whose offset from begincol falls in
                            // [(id−1)×9, id×9). For CompareID 3, offsets 18 to 26 give grid
                            // columns 26 to 34.
                            if ((col - begincol >= (iocol - 1) * 9) && (col - begincol < (iocol * 9)))
                            {
                                grid.Cols[col].Width = 0;
                            }
                        }
                    }      
                    }else
                {
                    // With 20 or more unselected rows, everything after the first nine scheme
                    // columns is hidden, so the first nine columns stay visible.
                    for (int col = begincol+9; col < c1 + PrjTableCompareCols.colmemo; col++)
                    {
                        
                                grid.Cols[col].Width = 0;
                            
                    }              
                    
                }

                
                
                
            }
            else
            {
                 // In the field-grouped layout, one scheme's columns are spread across nine blocks
                 // of twenty.
                 if(ColsComo.Rows.Count <20)
                {
                 for (int iocol = 0; iocol < 9; iocol++)
                 {
                     for (int iocolindex = 0; iocolindex <= (ColsComo.Rows.Count - 1); iocolindex++)
                     {
                         int iocol1 =(int) ColsComo.Rows[iocolindex][0];
                         // The column for field block f and scheme id k is begincol + f×20 + k −
                         // 1. For scheme 3 in block 1, that is 8 + 20 + 2 = 30.
                         grid.Cols[iocol * 20 + iocol1 + begincol - 1].Width = 0; 
                     }
                 }

                 }else
                 {  
                     
                        // Same fallback as the scheme-grouped case: only begincol through
                        // begincol+8 keep their width.
                        for (int col = begincol+9; col < c1 + PrjTableCompareCols.colmemo; col++)
                    {
                                grid.Cols[col].Width = 0;
                            
                    }   
                     
                 }
            }




            // Every scheme column is checked against every switched-off group id. Ids other than
            // 1, 2, 4 and 8 have no effect. This method only ever sets widths to zero and nothing
            // here gives a width back.
            for (int col = begincol; col < c1 + PrjTableCompareCols.colmemo; col++)
            {


                for (int colid = 0; colid <= (iosID.Rows.Count - 1); colid++)
                {
                    int colids =(int) iosID.Rows[colid]["id"];
                
                    if (colids ==1)
                {
                    // Group 1 covers the quantity-style columns named amount and calbase.
                    if (tableData.Columns[col - c1].ColumnName.ToLower().StartsWith("amount") ||
                        tableData.Columns[col - c1].ColumnName.ToLower().StartsWith("calbase"))
                    {
                        grid.Cols[col].Width = 0;
                    }
                }else if (colids ==2)
                {
                    // Group 2 matches by prefix, so any column whose name starts with "price",
                    // including pricecode and priceid, is hidden along with fixtureprice.
                    if (tableData.Columns[col - c1].ColumnName.ToLower().StartsWith("price") ||
                        tableData.Columns[col - c1].ColumnName.ToLower().StartsWith("fixtureprice"))
                    {
                        grid.Cols[col].Width = 0;
                    }
                }else if(colids ==4)
                {
                    // Group 4 hides the sbdriveid button columns.
                    if (tableData.Columns[col - c1].ColumnName.ToLower().StartsWith("sbdriveid") )                
                    {
                        grid.Cols[col].Width = 0;
                    }

                }
                else if (colids == 8)
                {
                    // Group 8 hides the assortamountcode button columns.
                    if (tableData.Columns[col - c1].ColumnName.ToLower().StartsWith("assortamountcode"))
                    {
                        grid.Cols[col].Width = 0;
                    }
                }   
            
                
                    
                }


             
            
            }
          }
          
          catch (Exception)
          {
              

              
          }
        }

        /// <summary>
        /// 编辑之前（判断此行是否可编辑）
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            // e.Col is a grid column, so the data column name is read at e.Col − c1.
            int c1 = 1;
            DataTable tableData = this.TheDataTable;
            // Code, name, unit and the computed amount and total columns are never typed into
            // directly. The amount values come from the assort dialog in OnCellButtonClick.
            if (tableData.Columns[e.Col - c1].ColumnName.ToLower().StartsWith("code") ||//编号
               tableData.Columns[e.Col - c1].ColumnName.ToLower().StartsWith("name") ||//名称
               tableData.Columns[e.Col - c1].ColumnName.ToLower().StartsWith("unit") ||//单位
               tableData.Columns[e.Col - c1].ColumnName.ToLower().StartsWith("fixturetotal")||
                tableData.Columns[e.Col - c1].ColumnName.ToLower().StartsWith("amount") ||
                tableData.Columns[e.Col - c1].ColumnName.ToLower().StartsWith("total") )//取消编辑

            {
                e.Cancel = true;
            }

            // Only leaf rows can be edited. The branches below only ever set Cancel to true, so a
            // cancel from the check above always stands.
            if (!IshaveNoSon(grid.Rows[e.Row]))
            {
                e.Cancel = true;
            }
            else if (tableData.Columns[e.Col - c1].ColumnName.ToLower().StartsWith("price") //强制取消除预算单价方案编辑
                && !tableData.Columns[e.Col - c1].ColumnName.ToLower().StartsWith("pricecode"))
            {
                string tempid01 = "";
                tempid01 = tableData.Columns[e.Col - c1].ColumnName.ToLower().Substring(5, 2);
                string pricecode = (string)grid[e.Row, tableData.Columns.IndexOf("pricecode" + tempid01) + c1];
                // A non-empty code means the price came from the price dialog, so typing over it
                // is refused.
                if (pricecode != "") //如果方案编号不为空则强制取消方案比较表价格编辑
                    e.Cancel = true;
            }
            else if (tableData.Columns[e.Col - c1].ColumnName.ToLower().StartsWith("fixtureprice"))//强制取消除预算单价方案编辑
            {
                string tempid01 = "";
                // "fixtureprice" is twelve letters, so "fixtureprice07" yields "07" and the check
                // reads "sbdriveid07".
                tempid01 = tableData.Columns[e.Col - c1].ColumnName.ToLower().Substring(12, 2);

                int sbdrivecode = (int)grid[e.Row, tableData.Columns.IndexOf("sbdriveid" + tempid01) + c1];
                // An SBdriveID of -1 marks a fixture price with no freight selection. Any other id
                // locks the cell.
                if (sbdrivecode != -1) //如果方案编号不为空则强制取消方案比较表价格编辑
                    e.Cancel = true;
            }
            else if (tableData.Columns[e.Col - c1].ColumnName.ToLower().StartsWith("calbase"))
            {
                string tempid01 = "";
                // "calbase" is seven letters, so "calbase12" checks "AssortAmountCode12".
                // DataColumnCollection lookups fall back to a case-insensitive match, so the
                // mixed-case name still finds the column.
                tempid01 = tableData.Columns[e.Col - c1].ColumnName.ToLower().Substring(7, 2);

                string sbdrivecode = (string)grid[e.Row, tableData.Columns.IndexOf("AssortAmountCode" + tempid01) + c1];
                if (sbdrivecode != "") //如果方案编号不为空则强制取消方案比较表价格编辑
                    e.Cancel = true;
            }





        }

        /// <summary>
        /// Delegates to TreeFunction.NodeIsLeaf with the row's tree node. OnBeforeEdit lets an edit
        /// through only when this returns true.
        /// </summary>
        private bool IshaveNoSon(Row row)
        {
            return TreeFunction.NodeIsLeaf(row.Node);
        }

        /// <summary>
        /// Reports whether a row counts as a freight row for the scheme whose sbdriveid column
        /// index is passed. OnCellButtonClick uses it to refuse unit-price picks on such rows.
        /// </summary>
        private bool IsDriveFee(Row row, int col)
        {


            int pricecode = -1;

            // The cell is converted with -1 as the fallback, so an empty or non-numeric id is
            // treated as no selection.
            pricecode = CommonCSharp.Function.ToInt(row[col], -1, false);

            // Name and unit are read at TheGrid.ColFixed plus the fixed index, not at c1, so the
            // row matches only when the name is exactly 运杂费 and the unit is exactly %.
            bool driveFee = ("运杂费".Equals(row[this.TheGrid.ColFixed + PrjTableCompareCols.Name])
                            && "%".Equals(row[this.TheGrid.ColFixed + PrjTableCompareCols.Unit]));

            // A selected freight id of 0 or more wins outright. For example, SBdriveID 5 returns
            // true, -1 on a 运杂费/% row returns true, and -1 on any other row returns false.
            return (pricecode > -1) ? true : driveFee;

        }

        /// <summary>
        /// 转义SQL字符串中的单引号
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        private static string SqlText(object value)
        {
            // Doubles each single quote so the text can sit inside '...' in the formatted UPDATE
            // statements. O'Neil becomes O''Neil, and null gives an empty string through
            // Convert.ToString.
            return Convert.ToString(value).Replace("'", "''");
        }

        /// <summary>
        /// 将数值转换为SQL数字文本
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        private static string SqlNumber(object value)
        {
            // Formats with the invariant culture and trims, so "  12.50 " becomes "12.50" whatever
            // the thread culture is.
            string text = Convert.ToString(value, CultureInfo.InvariantCulture).Trim();
            // Float style accepts a sign, a decimal point and an exponent, so "1e3" parses as
            // 1000. Empty or non-numeric text throws FormatException, so only parsed numbers reach
            // the SQL text.
            decimal number = decimal.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture);
            // Printing back with the invariant culture always uses a dot as the decimal separator.
            // Decimal keeps trailing zeros, so 12.50 stays "12.50".
            return number.ToString(CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// 单元格按钮点击
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public override void OnCellButtonClick(BaseGrid grid, RowColEventArgs e)
        {

            // The base handler runs first, and the three prefix branches below then act only on
            // scheme button columns.
            base.OnCellButtonClick(grid, e);
            int c1 = 1;

            int begincol = c1 + PrjTableCompareCols.col001; //取需要隐藏列的列值范围的最小值

            DataTable tableData = this.TheDataTable;

            // Unit and name are passed to each dialog, and the tree id picks the row to update.
            // The cast expects text in the unit and name cells.
            string str_proje_unit = (string)grid[e.Row, c1 + PrjTableCompareCols.Unit];
            string proje_name = (string)grid[e.Row, c1 + PrjTableCompareCols.Name];
            object id = grid[e.Row, c1 + PrjTableCompareCols.TreeID];
            if (tableData.Columns[e.Col - c1].ColumnName.ToLower().StartsWith("sbdriveid"))
            {
                string tempid01 = "";


                // "sbdriveid" is nine letters, so "sbdriveid04" gives "04". int.Parse turns that
                // into CompareID 4.
                tempid01 = tableData.Columns[e.Col - c1].ColumnName.ToLower().Substring(9, 2);

                dlgItemCompareSelsbdriveid drivefeeSel = new dlgItemCompareSelsbdriveid(this.TheModule, str_proje_unit, proje_name, 1);
                drivefeeSel.ShowDialog();
                // Each dialog reports a SelPriceID of -2 when closed without a choice, and then
                // nothing is written.
                if (drivefeeSel.SelPriceID == -2)  //点取消
                    return;

                string strsql = "Update ProjTableCompare set FixturePrice={0}, SBdriveID= {1} " +
                    " where treeid={2} and CompareID={3}";
                // The scheme's fixture price and freight id are written for this tree id and
                // CompareID. Both values go through SqlNumber, so non-numeric dialog output throws
                // before the statement runs.
                strsql = string.Format(strsql, SqlNumber(drivefeeSel.SelPrice), SqlNumber(drivefeeSel.SelDriveID), SqlNumber(id), int.Parse(tempid01));
                TheModule.ExecuteNonQuery(CommandType.Text, strsql);

                // The grid is updated only after ExecuteNonQuery returns, so a failed update
                // leaves the cells unchanged.
                grid[e.Row, tableData.Columns.IndexOf("FixturePrice" + tempid01) + c1] = drivefeeSel.SelPrice;
                grid[e.Row, tableData.Columns.IndexOf("SBdriveID" + tempid01) + c1] = drivefeeSel.SelDriveID;

            }
            else if (tableData.Columns[e.Col - c1].ColumnName.ToLower().StartsWith("assortamountcode"))
            {
                string tempid01 = "";


                // "assortamountcode" is sixteen letters, so the suffix starts at index 16.
                tempid01 = tableData.Columns[e.Col - c1].ColumnName.ToLower().Substring(16, 2);

                dlgItemCompareSelAssort assortSel = new dlgItemCompareSelAssort(this.TheModule, str_proje_unit, proje_name, 1);
                assortSel.ShowDialog();
                if (assortSel.SelPriceID == -2)  //点取消
                    return;

                // The selected amount is written as both the numeric amount and the calbase text,
                // so the two columns hold the same value after a pick.
                string strsql = "Update ProjTableCompare set amount={0},AssortAmountCode='{1}',calbase='{2}' where treeid={3} and CompareID={4}";
                strsql = string.Format(strsql, SqlNumber(assortSel.SelAmount), SqlText(assortSel.SelCode), SqlText(assortSel.SelAmount), SqlNumber(id), int.Parse(tempid01));
                TheModule.ExecuteNonQuery(CommandType.Text, strsql);

                // Mirrors the three stored values into the grid so the row matches the database
                // without a reload.
                grid[e.Row, tableData.Columns.IndexOf("calbase" + tempid01) + c1] = assortSel.SelAmount;
                grid[e.Row, tableData.Columns.IndexOf("amount" + tempid01) + c1] = assortSel.SelAmount;
                grid[e.Row, tableData.Columns.IndexOf("assortamountcode" + tempid01) + c1] = assortSel.SelCode;

            }

           
            else if (tableData.Columns[e.Col - c1].ColumnName.ToLower().StartsWith("pricecode"))
            {
                string temp = "";


                // "pricecode" is nine letters, so "pricecode09" gives scheme "09".
                temp = tableData.Columns[e.Col - c1].ColumnName.ToLower().Substring(9, 2);

                int driveColIndex = tableData.Columns.IndexOf("sbdriveid" + temp) + c1;
                // The freight check reads the same scheme's sbdriveid column, so a row is blocked
                // per scheme, not across all schemes.
                if (IsDriveFee(grid.Rows[e.Row], driveColIndex))
                {
                    MessageBox.Show("运杂费数据行不能选择单价！", "警告！");
                    return;
                }
                dlgItemCompareSelPricde priceSel = new dlgItemCompareSelPricde(this.TheModule, str_proje_unit, proje_name, 1);
                priceSel.ShowDialog();

                if (priceSel.SelPriceID == -2)  //点取消
                    return;

                string strsql = "Update ProjTableCompare set priceid={0},price={1},pricecode='{2}' where treeid={3} and CompareID={4}";
                // Price id, price and code are stored together, so the price cell's lock in
                // OnBeforeEdit follows whether the code is empty.
                strsql = string.Format(strsql, SqlNumber(priceSel.SelPriceID), SqlNumber(priceSel.SelPrice), SqlText(priceSel.SelCode), SqlNumber(id), int.Parse(temp));
                TheModule.ExecuteNonQuery(CommandType.Text, strsql);



                // Writes the same three values into the scheme's priceid, pricecode and price
                // cells.
                grid[e.Row, tableData.Columns.IndexOf("priceid" + temp) + c1] = priceSel.SelPriceID;
                grid[e.Row, tableData.Columns.IndexOf("pricecode" + temp) + c1] = priceSel.SelCode;
                grid[e.Row, tableData.Columns.IndexOf("price" + temp) + c1] = priceSel.SelPrice;

            }
        }

        /// <summary>
        /// 编辑之后
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {

            // Rewrites all nine stored fields of one scheme for one row at once. {9} is the tree
            // id and {10} is the CompareID.
            string sql1 = "Update ProjTableCompare set Amount={0},CalBase='{1}',Price={2}, FixturePrice={3}, Total={4}, FixtureTotal={5},SBdriveID={6}, PriceCode='{7}', AssortAmountCode='{8}' where treeid={9} and CompareID={10}";
            int c1 = 1;

            int begincol = c1 + PrjTableCompareCols.col001; //取需要隐藏列的列值范围的最小值

            DataTable tableData = this.TheDataTable;

            object id = grid[e.Row, c1 + PrjTableCompareCols.TreeID];
            string temp = tableData.Columns[e.Col - c1].ColumnName.ToLower();
            // The scheme is taken from the last two characters of the edited column's name, so
            // editing "amount05" saves CompareID 5 for this row.
            string tempid = temp.Substring(temp.Length - 2, 2);
            int tempid1 = -1;
            try
            {
                // Columns without a numeric suffix, such as the memo, make int.Parse throw here.
                // tempid1 then stays -1, so nothing is saved and no message appears.
                tempid1 = int.Parse(tempid);

                // Every value is read back from the grid as it currently stands. Because SqlNumber
                // needs parseable text, an empty numeric cell in the scheme makes the whole save
                // fail.
                sql1 = string.Format(sql1,
                                     SqlNumber(grid[e.Row, tableData.Columns.IndexOf("Amount" + tempid) + c1]),
                                     SqlText(grid[e.Row, tableData.Columns.IndexOf("CalBase" + tempid) + c1]),
                                     SqlNumber(grid[e.Row, tableData.Columns.IndexOf("Price" + tempid) + c1]),
                                     SqlNumber(grid[e.Row, tableData.Columns.IndexOf("FixturePrice" + tempid) + c1]),
                                     SqlNumber(grid[e.Row, tableData.Columns.IndexOf("Total" + tempid) + c1]),
                                     SqlNumber(grid[e.Row, tableData.Columns.IndexOf("FixtureTotal" + tempid) + c1]),
                                     SqlNumber(grid[e.Row, tableData.Columns.IndexOf("SBdriveID" + tempid) + c1]),
                                     SqlText(grid[e.Row, tableData.Columns.IndexOf("PriceCode" + tempid) + c1]),
                                     SqlText(grid[e.Row, tableData.Columns.IndexOf("AssortAmountCode" + tempid) + c1]),
                                     SqlNumber(id), tempid1);


                TheModule.ExecuteNonQuery(CommandType.Text, sql1);
            }
            catch (Exception ex)
            {
                // The warning appears only for failures after the scheme was identified, such as a
                // bad number or a database error.
                if (tempid1 != -1)
                    MessageBox.Show("方案数据保存失败：" + ex.Message, "警告！");
                


                
            }

          



        }

        /// <summary>
        /// The empty body replaces the base implementation without calling it, so no owner drawing
        /// runs for this table.
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
        }
    }
}
