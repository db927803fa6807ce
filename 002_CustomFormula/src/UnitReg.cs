using System;
using System.Collections;
using System.Collections.Specialized;
using System.Text;
using System.Text.RegularExpressions;

namespace CustomFormula
{
    /// <summary>
    /// Finds the units of measure written in an expression, such as "100m³" or "3台时", so that
    /// they can be taken out before the expression is evaluated.
    /// </summary>
    public class UnitReg
    {
        static string[] Units = new string[]
        {
            // 长度、面积、体积
            "mm", "cm", "dm", "m", "km", "m2", "m²", "m3", "m³", "km2", "km²",
            "米", "延米", "千米", "公里", "平方米", "立方米", "平方公里", "公顷", "亩",
            // 重量、运输
            "g", "kg", "t", "t·km", "克", "千克", "公斤", "吨", "吨公里",
            // 能量、功率、容量
            "kW", "kWh", "kW·h", "kVA", "L",
            // 时间、人工、机械
            "h", "d", "小时", "日", "天", "月", "年", "工时", "工日", "台时", "台班", "组时", "组班", "人年",
            // 金额
            "元", "千元", "万元",
            // 计数
            "个", "台", "套", "项", "组", "座", "根", "块", "张", "件", "樘", "孔", "处", "只", "次", "户", "条", "段", "口", "眼", "人",
        };

        static Regex unitReg = BuildReg();

        static Regex BuildReg()
        {
            // Longer units first, so "km" is not taken as "m" and "台时" not as "台"; a unit
            // ending in a digit ("m3") must not be followed by another digit.
            ArrayList list = new ArrayList(Units);
            list.Sort(new LengthDescending());
            StringBuilder sb = new StringBuilder();
            foreach (string unit in list)
            {
                if (sb.Length > 0)
                    sb.Append('|');
                sb.Append(Regex.Escape(unit));
                if (char.IsDigit(unit[unit.Length - 1]))
                    sb.Append("(?![0-9])");
            }
            return new Regex(sb.ToString(), RegexOptions.IgnoreCase | RegexOptions.CultureInvariant);
        }

        class LengthDescending : IComparer
        {
            public int Compare(object x, object y)
            {
                int c = ((string)y).Length.CompareTo(((string)x).Length);
                return c != 0 ? c : string.CompareOrdinal((string)x, (string)y);
            }
        }

        /// <summary>
        /// The units found in express, each once and the longer ones first, so that replacing
        /// them in this order never cuts a longer unit apart.
        /// </summary>
        public static StringCollection getUnits(string express)
        {
            ArrayList found = new ArrayList();
            foreach (Match m in unitReg.Matches(express))
            {
                if (!found.Contains(m.Value))
                    found.Add(m.Value);
            }
            found.Sort(new LengthDescending());

            StringCollection coll = new StringCollection();
            foreach (string unit in found)
                coll.Add(unit);
            return coll;
        }
    }
}
