/*
 * Holds the values picked in report option and export dialogs as plain public-field classes, each
 * marked Serializable so a whole instance can be saved and restored as one object; no methods
 * exist, so no call order or shared state ties the classes together.
 */
using System;
using System.Data.SqlClient;
using System.Xml.Serialization;

namespace option_report
{
    /*
     * 保存选项框的选择值
     */
    [Serializable]
    public class frm_option
    {

        /// <summary>
        /// Like every bool field here, it reads false on a new instance until set.
        /// </summary>
        public bool report;
        /*
         * report类报表中的授权报价
         */
        public int dblprice;

        /*
         * 公司名称
         */
        public string Setup;

        /*
         * 是否打印合计
         */
        public bool isEndTotal;
    }


    /*
     * 保存导出条件,选择值
     */
    [Serializable]
    public class frm_sumEngineer
    {
        /*
         * 导出Excel是否打印条件合计
         */
        public bool IsPrintEndSon;
    }

    /*
     * 保存导出条件,选择值
     */
    [Serializable]
    public class frm_Table_Pars
    {
        /*
         * 浮动百分比是否打印
         */
        public bool IsPrintPercentChangne;
        /*
         * 打印级别
         */
        public int Level;
    }

    /*
     * 保存导出条件,选择值
     */
    [Serializable]
    public class frm_SecondMaterial
    {
        /*
         * 打印类型
         */
        public int PrintType;
    }


    /*
     * 保存导出条件,选择值
     */
    [Serializable]
    public class frm_DiffPrice_Yunnan
    {
        /*
         * 公司名称
         */
        public string Setup;

        public short o1;
        /// <summary>
        /// Because these fields are typed Object, serializing the class also serializes whatever
        /// they hold, so each stored value must itself be of a serializable type.
        /// </summary>
        public Object o2;
        public Object o3;
        public Object o4;
        public Object o5;
        public Object o6;
    }

    /*
     * 保存导出条件,选择值
     */
    [Serializable]
    public class frm_ALLGYs
    {
        /// <summary>
        /// All six are short and start at zero on a new instance.
        /// </summary>
        public short oF;
        public short oLS;
        public short oJJ;
        public short oJD;
        public short oDL;
        public short o6;
    }

    /*
     * 保存导出条件,选择值
     */
    [Serializable]
    public class frm_CompFee
    {
        /// <summary>
        /// Starts at 0.0 until assigned.
        /// </summary>
        public double num;
    }

    /*
     * 保存导出条件,选择值
     */
    [Serializable]
    public class frm_FBGS
    {
        /*
         * 是否不显示末级代码
         */
        public bool NotShowEndCode;
    }

    /*
     * 保存导出条件,选择值
     */
    [Serializable]
    public class frm_Assort
    {
        /*
         * 是否显示明细
         */
        public bool ShowAll;
    }

    /*
     * 保存导出条件,选择值
     */
    [Serializable]
    public class frm_MoneyYear
    {
        /// <summary>
        /// Six int slots, each zero until assigned.
        /// </summary>
        public int o1;
        public int o2;
        public int o3;
        public int o4;
        public int o5;
        public int o6;
    }
}
