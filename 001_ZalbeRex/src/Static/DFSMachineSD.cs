/*
 * Defines lookup tables for equipment and fee categories: each class pairs integer codes with
 * display names in an IDictionary, and some also give a pipe-separated CombList holding the same
 * names in code order. MainSBDriveFeeCompute and its 2014 counterpart hold per-category transport
 * rates together with base and increment distances shared by all categories. FetchFeeSort and
 * RationSort_MachineSD fill their dictionaries from queries run through a PrjModule, each starting
 * with a -1 entry that has a blank name.
 */
using System;
using System.Data;
using System.Collections.Specialized;
using System.Collections;
using VbLibrary;


namespace ZalbeRex.Static
{
    /// <summary>
    /// SBClass 的摘要说明。
    /// </summary>
    public class SBClass
    {
        /// <summary>
        /// Names are listed in the same order as codes 1 to 5 below, so list index i matches code i
        /// + 1.
        /// </summary>
        public readonly string CombList = "水轮发电机组|主阀、桥机|主变压器120000KV．A及以上|主变压器120000KV．A以下|其它设备";

        public static readonly int SLFDJZ = 1;
        public static readonly int ZFQJ = 2;
        public static readonly int ZBYQup = 3;
        public static readonly int ZBYQdown = 4;
        public static readonly int OtherSB = 5;

        /// <summary>
        /// ListDictionary compares keys with Equals, so a boxed int key is found by any int of the
        /// same value, and a duplicate key makes Add throw.
        /// </summary>
        public IDictionary dic = new ListDictionary();

        public SBClass()
        {
            dic.Add(SLFDJZ, "水轮发电机组");
            dic.Add(ZFQJ, "主阀、桥机");
            dic.Add(ZBYQup, "主变压器120000KV．A及以上");
            dic.Add(ZBYQdown, "主变压器120000KV．A以下");
            dic.Add(OtherSB, "其它设备");
        }
    }
    /// <summary>
    /// 老的金属结构设备的计算公式现参考附表2，已经2条新的规定下发价差文件中说明，现用于作为特殊设备取费标准的基础

    /// </summary>
    public class MainSBDriveFeeCompute
    {
        /// <summary>
        /// Distance thresholds shared by all categories; the per-category rates are the instance
        /// fields set by the constructor.
        /// </summary>
        public static double TranFeeBaseDis = 1000;//搬运基础距离
        public static double carFeeBaseDis = 50;//水运基础距离
        public static double TranFeeAddBaseDis = 500;//搬运延长增量距离
        public static double carFeeAddDis = 10;//水运延长增量距离
        //格式为  搬运基础预案 、水运基础预算・、 搬运延长增量费预算 、 水运延长增量费预案、水运后需增加水运额外费用
        public static MainSBDriveFeeCompute SLFDJZ = new MainSBDriveFeeCompute(2.21, 1.06, 0.40, 0.10, 1.01);
        public static MainSBDriveFeeCompute ZFQJ = new MainSBDriveFeeCompute(2.99, 1.85, 0.70, 0.18, 1.33);
        public static MainSBDriveFeeCompute ZBYQup = new MainSBDriveFeeCompute(3.50, 2.80, 0.56, 0.25, 1.20);
        public static MainSBDriveFeeCompute ZBYQdown = new MainSBDriveFeeCompute(2.97, 0.92, 0.56, 0.10, 1.20);

        /// <summary>
        /// Arguments fill the five rate fields in order: TranFeeBase, carFeeBase, TranFeeAddBase,
        /// carFeeAdd, carFeeAll. The static instances cover the SBClass codes 1 to 4 by name;
        /// OtherSB has none.
        /// </summary>
        public MainSBDriveFeeCompute(double _TranFeeBase, double _carFeeBase, double _TranFeeAddBase, double _carFeeAdd, double _carFeeAll)
        {
            this.TranFeeBase = _TranFeeBase;
            this.carFeeBase = _carFeeBase;
            this.TranFeeAddBase = _TranFeeAddBase;
            this.carFeeAdd = _carFeeAdd;
            this.carFeeAll = _carFeeAll;
        }
        /// <summary>
        /// These fields are public and writable, so a change to a static instance such as SLFDJZ is
        /// seen by every reader.
        /// </summary>
        public double TranFeeBase = 0;
        public double carFeeBase = 0;
        public double TranFeeAddBase = 0;
        public double carFeeAdd = 0;
        public double carFeeAll = 0;
    }

    /// <summary>
    /// Same layout as MainSBDriveFeeCompute, but carFeeBaseDis and carFeeAddDis are 100 and 20
    /// instead of 50 and 10. In each category TranFeeAddBase and carFeeAdd differ, while
    /// TranFeeBase, carFeeBase and carFeeAll match.
    /// </summary>
    public class MainSBDriveFeeCompute2014
    {
        public static double TranFeeBaseDis = 1000;//搬运基础距离
        public static double carFeeBaseDis = 100;//水运基础距离
        public static double TranFeeAddBaseDis = 500;//搬运延长增量距离
        public static double carFeeAddDis = 20;//水运延长增量距离
        //格式为  搬运基础预案 、水运基础预算・、 搬运延长增量费预算 、 水运延长增量费预案、水运后需增加水运额外费用
        public static MainSBDriveFeeCompute2014 SLFDJZ = new MainSBDriveFeeCompute2014(2.21, 1.06, 0.30, 0.15, 1.01);
        public static MainSBDriveFeeCompute2014 ZFQJ = new MainSBDriveFeeCompute2014(2.99, 1.85, 0.50, 0.20, 1.33);
        public static MainSBDriveFeeCompute2014 ZBYQup = new MainSBDriveFeeCompute2014(3.50, 2.80, 0.40, 0.30, 1.20);
        public static MainSBDriveFeeCompute2014 ZBYQdown = new MainSBDriveFeeCompute2014(2.97, 0.92, 0.40, 0.15, 1.20);

        public MainSBDriveFeeCompute2014(double _TranFeeBase, double _carFeeBase, double _TranFeeAddBase, double _carFeeAdd, double _carFeeAll)
        {
            this.TranFeeBase = _TranFeeBase;
            this.carFeeBase = _carFeeBase;
            this.TranFeeAddBase = _TranFeeAddBase;
            this.carFeeAdd = _carFeeAdd;
            this.carFeeAll = _carFeeAll;
        }
        public double TranFeeBase = 0;
        public double carFeeBase = 0;
        public double TranFeeAddBase = 0;
        public double carFeeAdd = 0;
        public double carFeeAll = 0;
    }

    /// <summary>
    /// SBComeFrom 的摘要说明。
    /// </summary>
    public class SBComeFrom
    {
        /// <summary>
        /// Order matches the codes: index 0 is MadeInchina (1) and index 1 is MadeInOther (2).
        /// </summary>
        public readonly string CombList = "国产|进口";

        public static readonly int MadeInchina = 1;
        public static readonly int MadeInOther = 2;
        public IDictionary dic = new ListDictionary();
        public SBComeFrom()
        {
            dic.Add(MadeInchina, "国产");
            dic.Add(MadeInOther, "进口");
        }
    }
    /// <summary>
    /// FeeKindDefine 的摘要说明。四类划分
    /// </summary>
    public class FeeKindDefine
    {
        public readonly string CombList = "一类|二类|三类";

        public static readonly int OneFee = 1;
        public static readonly int TwoFee = 2;
        public static readonly int ThreeFee = 3;
        /// <summary>
        /// Machine (0) has no entry in dic or CombList; only codes 1 to 3 are listed.
        /// </summary>
        public static readonly int Machine = 0;

        public IDictionary dic = new ListDictionary();
        public FeeKindDefine()
        {
            dic.Add(OneFee, "一类");
            dic.Add(TwoFee, "二类");
            dic.Add(ThreeFee, "三类");
        }
    }
    /// <summary>
    /// PeopleMoveFeeKindDefine 的摘要说明。
    /// </summary>
    public class PeopleMoveFeeKindDefine
    {
        public IDictionary dic = new ListDictionary();
        public PeopleMoveFeeKindDefine()
        {
            // Key -1 maps to an empty name. ListDictionary enumerates in insertion order, so key 5
            // comes between 1 and 2.
            dic.Add(-1, "");
            dic.Add(0, "水库淹没及移民安置 小计");
            dic.Add(1, "水库淹没及移民安置 基本预备费");
            dic.Add(5, "水库淹没及移民安置 价差预备费");
            dic.Add(2, "水库淹没及移民安置 利息");
            dic.Add(3, "水库淹没及移民安置 静态总投资");
            dic.Add(4, "水库淹没及移民安置 总投资");

            dic.Add(10, "环境保护工程 小计");
            dic.Add(11, "环境保护工程 基本预备费");
            dic.Add(12, "环境保护工程 价差预备费");
            dic.Add(13, "环境保护工程 利息");
            dic.Add(14, "环境保护工程 静态总投资");
            dic.Add(15, "环境保护工程 总投资");

            // The negative codes -100 and -200 carry the bare section names with no suffix.
            dic.Add(-100, "水库淹没及移民安置");
            dic.Add(-200, "环境保护工程");

        }
    }
    /// <summary>
    /// PeopleMoveFeeKindDefine2014 的摘要说明。
    /// </summary>
    public class PeopleMoveFeeKindDefine2014
    {
        public IDictionary dic = new ListDictionary();
        public PeopleMoveFeeKindDefine2014()
        {
            // Key 3 is not defined in this set, so a lookup for it returns null.
            dic.Add(-1, "");

            dic.Add(-100, "建设征地移民补偿投资");
            dic.Add(0, "建设征地移民补偿投资 小计");
            dic.Add(1, "建设征地移民补偿投资 基本预备费");
            dic.Add(2, "建设征地移民补偿投资 有关税费");
            dic.Add(4, "建设征地移民补偿投资 静态投资");

            dic.Add(-300, "环境保护工程");
            dic.Add(-400, "水土保护工程");
        }
    }

    /// <summary>
    /// FetchFeeSort 的摘要说明。
    /// </summary>
    public class FetchFeeSort
    {
        /// <summary>
        /// Filled by the constructor; it stays empty when the DataSet is null or has no rows.
        /// </summary>
        public string CombList = "";//自动生成，依赖各省填写
        public IDictionary dic = new ListDictionary();
        public FetchFeeSort(PrjModule module)
        {
            // Only the first table of the result is read.
            DataSet ds = module.ExecuteDataset(CommandType.Text, "SELECT FeeSortID, FeeSort FROM ItemFetchFeeSort ORDER BY FeeSortID");
            // The -1 blank entry goes into dic but not into CombList, so CombList has one item
            // fewer than dic.
            dic.Add(-1, "    ");

            if (ds != null)
            {
                foreach (DataRow row in ds.Tables[0].Rows)
                {
                    // Names are trimmed for CombList but stored untrimmed in dic, keyed by the
                    // column value as returned. For names A and B the loop yields "A|B|", and the
                    // trailing pipe is cut below to give "A|B".
                    CombList = CombList + row["FeeSort"].ToString().Trim() + "|";
                    dic.Add(row["FeeSortID"], row["FeeSort"]);
                }
            }
            if (CombList.Length > 0)
                CombList = CombList.Substring(0, CombList.Length - 1);
        }

        /// <summary>
        /// Returns a new FeeKindDefine on each read.
        /// </summary>
        public static FeeKindDefine TheFeeKindDefine
        {

            get { return new FeeKindDefine(); }
        }
    }
    public class RationSort_MachineSD
    {
        public string CombList = "";//自动生成，依赖各省填写
        public IDictionary dic = new ListDictionary();

        public RationSort_MachineSD(PrjModule module, int oldrationsort)
        {

            // Rows come in sortindex order from the SDFOUNDATION database, and the loop stops
            // after a row limit taken from ADLL.G.
            DataSet ds = module.ExecuteDataset(CommandType.Text, "SELECT Rationsort, name FROM SDFOUNDATION..foundationRationSort  ORDER BY sortindex");
            dic.Add(-1, "    ");
            int count = 0;
            string num = "";
            int count2 = 0;
            count2 = ADLL.G(num);
            if (ds != null)
            {
                foreach (DataRow row in ds.Tables[0].Rows)
                {
                    // count rises before the filters, so skipped rows still count toward the
                    // limit. With a limit of 3 and Rationsort values 1, 600, 2, 3, only 1 and 2
                    // are added and the loop breaks at the fourth row. A limit of 0 or less leaves
                    // only the -1 entry.
                    count++;
                    if (count > count2)
                        break;
                    // Codes of 500 and above are left out, and so is the caller's oldrationsort;
                    // int.Parse throws if the Rationsort text is not a whole number.
                    if (int.Parse(row["Rationsort"].ToString()) >= 500)
                    {
                        continue;
                    }
                    if (int.Parse(row["Rationsort"].ToString()) == oldrationsort) continue;
                    dic.Add(row["Rationsort"], row["name"]);
                }
            }
        }

    }
}
