using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;

namespace CustomFormula
{
    /// <summary>
    /// One named fee formula of a fee table: the item's name and its calculation base.
    /// </summary>
    public class Formula
    {
        private string m_Name;
        private string m_Text;

        public Formula(string name, string formula)
        {
            m_Name = name == null ? "" : name;
            m_Text = formula == null ? "" : formula;
        }

        public string Name
        {
            get { return m_Name; }
        }

        public string Text
        {
            get { return m_Text; }
        }
    }

    /// <summary>
    /// The formulas of one fee table together with the constants their formulas may use.
    /// A formula refers to other formulas by name and to constants.
    /// </summary>
    public class FormulaGroup
    {
        private List<Formula> m_Formulas = new List<Formula>();
        private StringCollection m_Consts = new StringCollection();

        public List<Formula> TheFormulas
        {
            get { return m_Formulas; }
        }

        public StringCollection TheConsts
        {
            get { return m_Consts; }
        }
    }

    /// <summary>
    /// Result of checking a formula group; the names are shown to the user in the message
    /// "由于{0}项有{1}的错误".
    /// </summary>
    public enum FormulaGroupError
    {
        Ok = 0,
        FE_OK = 0,
        公式语法,
        未定义名称,
        循环引用,
    }

    public class FormulaGroupOp
    {
        /// <summary>
        /// Checks every formula of the group: it must parse, each name in it must be a constant
        /// or the name of a formula of the group, and no formula may come back to itself
        /// through the names it uses. An empty formula (a heading row) is not checked.
        /// On an error, errorItem is what the error is in: the formula text for a syntax error,
        /// the unknown name, or a name on the cycle.
        /// </summary>
        public static FormulaGroupError CheckFormulaGroupIsValid(FormulaGroup group, ref string errorItem)
        {
            Hashtable references = new Hashtable();
            foreach (Formula f in group.TheFormulas)
            {
                if (f.Name.Length > 0 && !references.ContainsKey(f.Name))
                    references[f.Name] = new ArrayList();
            }

            FormulaParser parser = new FormulaParser();
            foreach (Formula f in group.TheFormulas)
            {
                if (f.Text.Trim().Length == 0)
                    continue;
                string[] names = parser.SetFormula(f.Text);
                if (names == null)
                {
                    errorItem = f.Text;
                    return FormulaGroupError.公式语法;
                }
                foreach (string name in names)
                {
                    // A constant is a value of its own, even where an item has the same name.
                    if (group.TheConsts.Contains(name))
                        continue;
                    if (!references.ContainsKey(name))
                    {
                        errorItem = name;
                        return FormulaGroupError.未定义名称;
                    }
                    if (f.Name.Length > 0)
                        ((ArrayList)references[f.Name]).Add(name);
                }
            }

            // Depth-first walk: a name met again while it is still being walked closes a cycle.
            Hashtable state = new Hashtable(); // 1 = being walked, 2 = done
            foreach (string name in references.Keys)
            {
                string inCycle = FindCycle(name, references, state);
                if (inCycle != null)
                {
                    errorItem = inCycle;
                    return FormulaGroupError.循环引用;
                }
            }
            return FormulaGroupError.Ok;
        }

        static string FindCycle(string name, Hashtable references, Hashtable state)
        {
            if (state.ContainsKey(name))
                return (int)state[name] == 1 ? name : null;
            state[name] = 1;
            foreach (string used in (ArrayList)references[name])
            {
                string inCycle = FindCycle(used, references, state);
                if (inCycle != null)
                    return inCycle;
            }
            state[name] = 2;
            return null;
        }
    }
}
