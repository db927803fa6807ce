// Part of the maker's library "CommonCSharp", written for this build from its callers in
// 001_ZalbeRex, 002_CustomFormula and 006_ReportPluginSD (conversions and arithmetic on cell values).
using System;
using System.Globalization;
using System.Text.RegularExpressions;

namespace CommonCSharp
{
    /// <summary>
    /// Conversions and arithmetic on grid cells, data-row fields and scalar results.
    /// Values read from the grid or the database may be null, DBNull, empty text or text with
    /// a number in it; the To* methods give the default for a value that holds no number.
    /// The trailing bool of the To* methods says whether such a value is an error
    /// (FormatException) instead of giving the default; the callers pass false.
    /// The arithmetic methods (Add, Multi, Div; Sub is FunctionExtension's) treat an empty value
    /// as 0 and work in decimal, so sums and products of money amounts carry no binary rounding noise.
    /// FunctionExtension gives the same conversions and arithmetic as extension methods.
    /// </summary>
    public static class Function
    {
        #region 转换

        static bool IsEmpty(object value)
        {
            return value == null || value is DBNull || (value is string && ((string)value).Trim().Length == 0);
        }

        static bool TryReadDouble(object value, out double result)
        {
            result = 0;
            if (IsEmpty(value))
                return false;
            if (value is string)
                return double.TryParse(((string)value).Trim(), NumberStyles.Float | NumberStyles.AllowThousands,
                    CultureInfo.InvariantCulture, out result);
            if (value is IConvertible)
            {
                try
                {
                    result = Convert.ToDouble(value, CultureInfo.InvariantCulture);
                    return true;
                }
                catch (FormatException) { }
                catch (InvalidCastException) { }
                catch (OverflowException) { }
                return false;
            }
            return double.TryParse(value.ToString().Trim(), NumberStyles.Float | NumberStyles.AllowThousands,
                CultureInfo.InvariantCulture, out result);
        }

        static Exception NotReadable(object value, string kind)
        {
            return new FormatException(string.Format("“{0}”不是有效的{1}", value, kind));
        }

        public static double ToDouble(object value)
        {
            return ToDouble(value, 0d, false);
        }

        public static double ToDouble(object value, bool bThrow)
        {
            return ToDouble(value, 0d, bThrow);
        }

        public static double ToDouble(object value, double defaultValue)
        {
            return ToDouble(value, defaultValue, false);
        }

        public static double ToDouble(object value, double defaultValue, bool bThrow)
        {
            double result;
            if (TryReadDouble(value, out result))
                return result;
            if (bThrow)
                throw NotReadable(value, "数值");
            return defaultValue;
        }

        public static int ToInt(object value, bool bThrow)
        {
            return ToInt(value, 0, bThrow);
        }

        public static int ToInt(object value, int defaultValue)
        {
            return ToInt(value, defaultValue, false);
        }

        /// <summary>
        /// A fractional value is rounded half away from zero; a value outside the int range
        /// holds no int.
        /// </summary>
        public static int ToInt(object value, int defaultValue, bool bThrow)
        {
            double result;
            if (TryReadDouble(value, out result) && !double.IsNaN(result)
                && result >= int.MinValue - 0.5 && result < int.MaxValue + 0.5)
                return (int)Math.Round(result, MidpointRounding.AwayFromZero);
            if (bThrow)
                throw NotReadable(value, "整数");
            return defaultValue;
        }

        public static bool ToBool(object value, bool defaultValue)
        {
            return ToBool(value, defaultValue, false);
        }

        /// <summary>
        /// Reads bit columns and flag cells: a bool, "True"/"False", or a number (not 0 is true).
        /// </summary>
        public static bool ToBool(object value, bool defaultValue, bool bThrow)
        {
            if (value is bool)
                return (bool)value;
            if (!IsEmpty(value))
            {
                bool b;
                if (bool.TryParse(value.ToString().Trim(), out b))
                    return b;
                double d;
                if (TryReadDouble(value, out d) && !double.IsNaN(d))
                    return d != 0;
            }
            if (bThrow)
                throw NotReadable(value, "逻辑值");
            return defaultValue;
        }

        /// <summary>
        /// The text of a value; null and DBNull give an empty string.
        /// </summary>
        public static string ToString(object value, bool bThrow)
        {
            if (value == null || value is DBNull)
                return string.Empty;
            return value.ToString();
        }

        /// <summary>
        /// A number as text with the given number of decimals, rounded half away from zero
        /// (12.5 with 4 digits gives "12.5000"), for putting values into formula text.
        /// A value that holds no number comes back as it is.
        /// </summary>
        public static object FormatToDouble(object value, int digits)
        {
            double d;
            if (!TryReadDouble(value, out d) || double.IsNaN(d) || double.IsInfinity(d))
                return value;
            try
            {
                decimal m = Math.Round((decimal)d, digits, MidpointRounding.AwayFromZero);
                return m.ToString("F" + digits, CultureInfo.InvariantCulture);
            }
            catch (OverflowException)
            {
                return d.ToString("F" + digits, CultureInfo.InvariantCulture);
            }
        }

        #endregion

        #region 运算

        internal static double Operand(object value)
        {
            double d;
            return TryReadDouble(value, out d) ? d : 0d;
        }

        internal static double Calc(double a, double b, char op)
        {
            try
            {
                decimal da = (decimal)a;
                decimal db = (decimal)b;
                switch (op)
                {
                    case '+': return (double)(da + db);
                    case '-': return (double)(da - db);
                    case '*': return (double)(da * db);
                    default: return (double)(da / db);
                }
            }
            catch (OverflowException)
            {
                // NaN, infinity and values beyond the decimal range are worked in double.
                switch (op)
                {
                    case '+': return a + b;
                    case '-': return a - b;
                    case '*': return a * b;
                    default: return a / b;
                }
            }
        }

        public static double Add(double value, object addend)
        {
            return Calc(value, Operand(addend), '+');
        }

        public static double Multi(object value, object factor)
        {
            return Calc(Operand(value), Operand(factor), '*');
        }

        /// <summary>
        /// A zero or empty divisor gives NaN, which callers test for.
        /// </summary>
        public static double Div(object value, object divisor)
        {
            double b = Operand(divisor);
            if (b == 0)
                return double.NaN;
            return Calc(Operand(value), b, '/');
        }

        #endregion

        #region 字符串

        /// <summary>
        /// Replaces length characters from index with replacement, as for a regex match.
        /// </summary>
        public static string ReplaceStringRange(string source, string replacement, int index, int length)
        {
            return source.Substring(0, index) + replacement + source.Substring(index + length);
        }

        public static int CountChar(string source, char c)
        {
            if (source == null)
                return 0;
            int count = 0;
            foreach (char ch in source)
                if (ch == c)
                    count++;
            return count;
        }

        /// <summary>
        /// True for a non-empty text of the digits 0-9 only.
        /// </summary>
        public static bool IsDigit(string text)
        {
            return text != null && Regex.IsMatch(text, "^[0-9]+$");
        }

        /// <summary>
        /// True for a non-empty text of the ASCII letters and digits only, as field names are;
        /// a Chinese caption is not.
        /// </summary>
        public static bool IsletterOrDigit(string text)
        {
            return text != null && Regex.IsMatch(text, "^[A-Za-z0-9]+$");
        }

        #endregion
    }
}
