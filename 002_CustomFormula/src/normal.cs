/*
 * Parses and evaluates arithmetic formulas, and tags the codes in braces inside a formula with a
 * value kind. CalcluteNormalExpress normalises an expression's operators and strips units and
 * number forms. It then checks the text against a character whitelist and has a single JScript
 * control, shared by all calls, run it as a function body. GysFormula first turns every innermost
 * brace code into brackets and rewrites groups that end in a kind name. Codes still left without a
 * kind get 设备费 by default. Code2 joins a table name, a prefix and a code into one '@'-separated
 * key.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Text.RegularExpressions;
using System.Windows.Forms;

using CommonCSharp;

using AxMSScriptControl;

namespace CustomFormula
{
    public class CalcluteNormalExpress
    {
        static Hashtable FormulaCatch = new Hashtable();

        static CalHelp help = new CalHelp();
        /// <summary>
        /// A single control, created once through the shared CalHelp instance, serves every call to
        /// Calclute.
        /// </summary>
        static AxScriptControl axScriptControl = help.axScriptControl;

        public static double Calclute(string express)
        {
            // Full-width symbols become ASCII operators, and percent becomes a division, so "50%"
            // turns into "50/100".
            express = express.Replace("%", "/100").Replace("％", "/100").Replace('＋', '+').Replace('－', '-');
            express = express.Replace("÷", "/").Replace("×", "*").Replace('＊', '*').Replace('／', '/');

            express = "1.0*" + express;

            // Each unit found is replaced by a space rather than removed, so the tokens on either
            // side stay apart.
            StringCollection coll = UnitReg.getUnits(express);
            foreach (string unit in coll)
                express = express.Replace(unit, " ");

            NumberReg.replaceNumber(ref express);

            // The whitelist is checked after units and numbers have been rewritten, so only
            // digits, exponents, operators, parentheses and whitespace reach the script engine.
            if (!Regex.IsMatch(express, @"^[0-9eE\.\+\-\*/\(\)\s]*$"))
                throw new ArgumentException("表达式包含无效字符", "express");

            axScriptControl.Language = "JScript";
            axScriptControl.AllowUI = false;
            // The expression is spliced in as the function's return value and the code is added to
            // the shared control on every call. Run then invokes "calclute" with a one-element
            // argument array.
            string strCode = "function calclute() { return {0}; }";
            strCode = strCode.Replace("{0}", express);
            axScriptControl.AddCode(strCode);
            object[] oParams = new object[1];
            object result = axScriptControl.Run("calclute", ref oParams);
            double dRes = Function.ToDouble(result, false);
            return dRes;
        }
    }

    public class CalcluteBase
    {
        public virtual double getResult()
        {
            return 0;
        }
    }


    public class GysFormula
    {
        /// <summary>
        /// The order of these kinds is the order in which FillAllValueKind rewrites groups.
        /// </summary>
        static string[] ValueKind = new string[] { "安装费", "设备费", "数量" };
        /// <summary>
        /// Builds one pattern per kind that matches a brace group with no inner braces, followed
        /// directly by that kind's name.
        /// </summary>
        public static string[] ValueKindReg
        {
            get
            {
                int count = ValueKind.Length;
                string[] retu = new string[count];
                for (int i = 0; i < ValueKind.Length; i++)
                {
                    string kind = @"\{[^\{\}]+\}" + ValueKind[i];
                    retu[i] = kind;
                }
                return retu;
            }
        }

        /// <summary>
        /// Turns each innermost {code} into [code]. Matches are replaced from last to first so the
        /// indexes of earlier matches stay valid as the lengths change.
        /// </summary>
        static void ChangeSmallUnit(ref string formula)
        {
            string kind = @"\{[^\{\}]+\}";

            Regex reg = new Regex(kind, RegexOptions.IgnoreCase);
            MatchCollection match = reg.Matches(formula);
            for (int i = match.Count - 1; i >= 0; i--)
            {
                string key = match[i].Value.Replace("{", "[").Replace("}", "]");
                string firstPart = formula.Substring(0, match[i].Index);
                string thirdPart = formula.Substring(match[i].Index + match[i].Length);
                formula = firstPart + key + thirdPart;
            }
        }

        /// <summary>
        /// Expects formula to end with ValueKind, which holds because the caller's pattern ends
        /// with that name.
        /// </summary>
        static void FillOneValueKind(ref string formula, string ValueKind)
        {
            string form = formula.Substring(0, formula.Length - ValueKind.Length);
            string kind = @"\[[^\[\]]+\]";
            // A code that an earlier group already tagged ("{x}设备费") holds no bracketed code
            // and stays as it is.
            if (!Regex.IsMatch(form, kind))
                return;

            Regex reg = new Regex(kind, RegexOptions.IgnoreCase);
            MatchCollection match = reg.Matches(form);
            for (int i = match.Count - 1; i > -1; i--)
            {
                string key = match[i].Value.Replace("]", "]" + ValueKind);
                int keyIndex = match[i].Index;

                string firstPart = form.Substring(0, match[i].Index);
                string thirdPart = form.Substring(match[i].Index + match[i].Length);
                form = firstPart + key + thirdPart;
            }

            formula = form.Replace("{", "").Replace("}", "").Replace("[", "{").Replace("]", "}");

            // When a code already carried a kind, the kind on its right is kept, so "{x}设备费" inside
            // a group marked 安装费 stays 设备费.
            formula = formula.Replace("设备费设备费", "设备费").Replace("安装费安装费", "安装费").Replace("设备费安装费", "安装费").Replace("安装费设备费", "设备费").Replace("设备费数量", "数量");
        }

        /// <summary>
        /// Gives every remaining [code] the default kind. For example, "[a]数量" becomes "{a}设备费数量"
        /// and then "{a}数量", and "[b]" becomes "{b}设备费".
        /// </summary>
        static void FillBlankValueKint(ref string formula)
        {
            string kind = @"\[[^\[\]]+\]";

            Regex reg = new Regex(kind, RegexOptions.IgnoreCase);
            MatchCollection match = reg.Matches(formula);
            for (int i = match.Count - 1; i >= 0; i--)
            {
                string key = match[i].Value.Replace("]", "]设备费");

                string firstPart = formula.Substring(0, match[i].Index);
                string thirdPart = formula.Substring(match[i].Index + match[i].Length);
                formula = firstPart + key + thirdPart;
            }

            formula = formula.Replace("[", "{").Replace("]", "}");

            // Codes left without a kind default to 设备费. As in the rule above, the kind on the
            // right wins when two are joined.
            formula = formula.Replace("设备费设备费", "设备费").Replace("安装费安装费", "安装费").Replace("设备费安装费", "安装费").Replace("安装费设备费", "设备费").Replace("设备费数量", "数量");
        }

        /// <summary>
        /// Spaces and line breaks are removed first so the kind patterns can match text that was
        /// written across lines. Each group is rewritten from its last match backward, and codes
        /// outside any group fall through to FillBlankValueKint.
        /// </summary>
        public static void FillAllValueKind(ref string formula)
        {
            formula = formula.Replace("\r", "").Replace("\n", "").Replace("\t", "").Replace(" ", "");
            ChangeSmallUnit(ref formula);

            string[] kinds = ValueKindReg;
            for (int i = 0; i < kinds.Length; i++)
            {
                Regex reg = new Regex(kinds[i], RegexOptions.IgnoreCase);
                MatchCollection match = reg.Matches(formula);
                for (int j = match.Count - 1; j >= 0; j--)
                {
                    string key = match[j].Value.Replace(" ", "");

                    FillOneValueKind(ref key, ValueKind[i]);
                    string firstPart = formula.Substring(0, match[j].Index);
                    string thirdPart = formula.Substring(match[j].Index + match[j].Length);
                    formula = firstPart + key + thirdPart;
                }
            }

            FillBlankValueKint(ref formula);
        }


        /// <summary>
        /// Returns every brace code with no nested braces, for example "{a}" and "{b}" in
        /// "{a}安装费+{b}".
        /// </summary>
        public static MatchCollection GetUserCode(string formula)
        {
            string kind = @"\{[^\{\}]+\}";

            Regex reg = new Regex(kind, RegexOptions.IgnoreCase);
            MatchCollection match = reg.Matches(formula);
            return match;
        }

    }


    public class Code2
    {
        public int idex = 1;
        public string preFix = "";
        public string theCode = "";
        
        string tableName = "";


        public Code2(string _preFix, string _theCode, string _tableName)
        {
            preFix = _preFix;
            theCode = _theCode;
            tableName = _tableName;
        }


        /// <summary>
        /// Only the prefix and the code are trimmed. For example, table "T", prefix " A " and code
        /// "b " give "T@A@b".
        /// </summary>
        public string FullCode
        {
            get
            {
                return tableName + "@" + preFix.Trim() + "@" + theCode.Trim();
            }
        }
    }




}
