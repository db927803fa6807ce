using System.Data.SqlClient;
using ZalbeRex.Static;

namespace ZalbeRex.PrjDfShui
{
    //给水匡算树透视表定义
    public class PrjSTreeCalCols
    {
        /// <summary>
        /// Column offsets of the parent tree grid; PrjSParCal reads and writes these positions.
        /// </summary>
        public static int ColTreeId = 0;//主键ID
        public static int ColTreeCode = 1;//原用于树型结构中的Code号
        public static int ColMaterialCode = 2;//人材机编号
        public static int ColName = 3;//名称
        public static int ColSpell = 4;//拼音
        public static int ColUnit = 5;//单位
        public static int ColBasePriceNumber = 6;//基价数
        public static int ColBaseprice = 7;//基价
        public static int Colprice = 8;//除税价
        public static int ColSJPercent = 9;//税金比例
        /// <summary>
        /// Set to price + base price by SetWaterFee.
        /// </summary>
        public static int ColbaseAndPrice = 10;//不含税
        /// <summary>
        /// Boolean; when true, the computed water price is never written into this row.
        /// </summary>
        public static int ColIsByHand = 11;//手填
        public static int ColSort = 12;//排序号
        public static int ColMemo = 13;//备注
    }
}
