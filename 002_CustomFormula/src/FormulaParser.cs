using System;
using System.Collections;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;

namespace CustomFormula
{
    /// <summary>
    /// Fee formulas (取费基础) over named items, such as "直接费+间接费" or "{人工费}*2".
    /// A name is a run of characters up to an operator (+ - * / and brackets) or white space;
    /// a name in braces ("{人工费}", a constant) is taken whole, braces included. A run that reads
    /// as a number is a number.
    /// SetFormula parses a formula and gives its names; GetResult evaluates it with one value
    /// per name.
    /// </summary>
    public class FormulaParser
    {
        static Regex numberReg = new Regex(@"^([0-9]+(\.[0-9]*)?|\.[0-9]+)$");

        // The parsed formula in postfix order: a double is a number, an int the index of a name,
        // a char an operator ('~' is the unary minus).
        ArrayList m_Program;
        ArrayList m_Names;

        /// <summary>
        /// Parses the formula. Returns its names, each once, in the order they first appear
        /// (empty for a formula of numbers only), or null when the formula is not well formed.
        /// </summary>
        public string[] SetFormula(string formula)
        {
            m_Program = null;
            m_Names = null;
            if (formula == null)
                return null;

            ArrayList tokens = Tokenize(formula);
            if (tokens == null || tokens.Count == 0)
                return null;

            Parser p = new Parser(tokens);
            if (!p.ParseExpression() || p.Position != tokens.Count)
                return null;

            m_Program = p.Program;
            m_Names = p.Names;
            return (string[])m_Names.ToArray(typeof(string));
        }

        /// <summary>
        /// Evaluates the formula set last, values[i] standing for the i-th name SetFormula gave.
        /// </summary>
        public double GetResult(double[] values)
        {
            if (m_Program == null)
                throw new InvalidOperationException("公式未设置或有误");
            if (values == null || values.Length != m_Names.Count)
                throw new ArgumentException("数值个数与公式中的项目个数不符", "values");

            Stack stack = new Stack();
            foreach (object op in m_Program)
            {
                if (op is double)
                    stack.Push(op);
                else if (op is int)
                    stack.Push(values[(int)op]);
                else if ((char)op == '~')
                    stack.Push(-(double)stack.Pop());
                else
                {
                    double b = (double)stack.Pop();
                    double a = (double)stack.Pop();
                    switch ((char)op)
                    {
                        case '+': stack.Push(a + b); break;
                        case '-': stack.Push(a - b); break;
                        case '*': stack.Push(a * b); break;
                        default: stack.Push(a / b); break;
                    }
                }
            }
            return (double)stack.Pop();
        }

        static bool IsOperator(char c)
        {
            return c == '+' || c == '-' || c == '*' || c == '/' || c == '(' || c == ')';
        }

        /// <summary>
        /// Splits the formula into operators (char), numbers (double) and names (string);
        /// null for an unclosed or stray brace.
        /// </summary>
        static ArrayList Tokenize(string formula)
        {
            ArrayList tokens = new ArrayList();
            int i = 0;
            while (i < formula.Length)
            {
                char c = formula[i];
                if (char.IsWhiteSpace(c))
                {
                    i++;
                }
                else if (IsOperator(c))
                {
                    tokens.Add(c);
                    i++;
                }
                else if (c == '{')
                {
                    int end = formula.IndexOf('}', i + 1);
                    if (end < 0)
                        return null;
                    tokens.Add(formula.Substring(i, end - i + 1));
                    i = end + 1;
                }
                else if (c == '}')
                {
                    return null;
                }
                else
                {
                    StringBuilder sb = new StringBuilder();
                    while (i < formula.Length && !char.IsWhiteSpace(formula[i]) && !IsOperator(formula[i])
                        && formula[i] != '{' && formula[i] != '}')
                    {
                        sb.Append(formula[i]);
                        i++;
                    }
                    string word = sb.ToString();
                    if (numberReg.IsMatch(word))
                        tokens.Add(double.Parse(word, CultureInfo.InvariantCulture));
                    else
                        tokens.Add(word);
                }
            }
            return tokens;
        }

        /// <summary>
        /// expression := term (('+'|'-') term)*; term := factor (('*'|'/') factor)*;
        /// factor := ('+'|'-') factor | number | name | '(' expression ')'.
        /// </summary>
        class Parser
        {
            ArrayList tokens;
            public int Position;
            public ArrayList Program = new ArrayList();
            public ArrayList Names = new ArrayList();

            public Parser(ArrayList tokens)
            {
                this.tokens = tokens;
            }

            bool At(char op)
            {
                return Position < tokens.Count && tokens[Position] is char && (char)tokens[Position] == op;
            }

            public bool ParseExpression()
            {
                if (!ParseTerm())
                    return false;
                while (At('+') || At('-'))
                {
                    char op = (char)tokens[Position++];
                    if (!ParseTerm())
                        return false;
                    Program.Add(op);
                }
                return true;
            }

            bool ParseTerm()
            {
                if (!ParseFactor())
                    return false;
                while (At('*') || At('/'))
                {
                    char op = (char)tokens[Position++];
                    if (!ParseFactor())
                        return false;
                    Program.Add(op);
                }
                return true;
            }

            bool ParseFactor()
            {
                if (Position >= tokens.Count)
                    return false;
                object t = tokens[Position];
                if (At('+') || At('-'))
                {
                    Position++;
                    if (!ParseFactor())
                        return false;
                    if ((char)t == '-')
                        Program.Add('~');
                    return true;
                }
                if (At('('))
                {
                    Position++;
                    if (!ParseExpression() || !At(')'))
                        return false;
                    Position++;
                    return true;
                }
                if (t is double)
                {
                    Program.Add(t);
                    Position++;
                    return true;
                }
                if (t is string)
                {
                    int index = Names.IndexOf(t);
                    if (index < 0)
                        index = Names.Add(t);
                    Program.Add(index);
                    Position++;
                    return true;
                }
                return false;
            }
        }
    }
}
