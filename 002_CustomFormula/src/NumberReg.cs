using System;
using System.Text;
using System.Text.RegularExpressions;

namespace CustomFormula
{
    /// <summary>
    /// Puts the numbers of an expression into the form the script engine reads as decimals.
    /// </summary>
    public class NumberReg
    {
        // Leading zeros of a number's integer part: JScript reads "010" as octal 8.
        static Regex leadingZeros = new Regex(@"(?<![0-9\.])0+(?=[0-9])");

        public static void replaceNumber(ref string express)
        {
            // Full-width digits and the full-width point, as typed with a Chinese input method.
            StringBuilder sb = new StringBuilder(express.Length);
            foreach (char c in express)
            {
                if (c >= '０' && c <= '９')
                    sb.Append((char)(c - '０' + '0'));
                else if (c == '．')
                    sb.Append('.');
                else
                    sb.Append(c);
            }
            express = leadingZeros.Replace(sb.ToString(), "");
        }
    }
}
