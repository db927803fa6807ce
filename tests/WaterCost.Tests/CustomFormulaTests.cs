using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using CustomFormula;
using VbLibrary;
using Xunit;
using ZalbeRex.Dialog.DlgFormula;

namespace WaterCost.Tests
{
    // CalcluteNormalExpress shares one script control (AddCode, then Run), so tests that
    // calculate must not run in parallel with each other: they join this collection.
    [Collection("CalcluteNormalExpress")]
    public class CustomFormulaTests
    {
        // Full-width operators and % are mapped before the script engine evaluates.
        [Fact]
        public void Calclute_MapsFullWidthOperatorsAndPercent()
        {
            Assert.Equal(0.25, CalcluteNormalExpress.Calclute("5%×(3＋2)"), 10);
        }

        [Fact]
        public void Calclute_StripsUnits()
        {
            Assert.Equal(0.25, CalcluteNormalExpress.Calclute("5%×(3＋2)m³"), 10);
            Assert.Equal(50, CalcluteNormalExpress.Calclute("12.5km×4台时"), 10);
        }

        [Fact]
        public void Calclute_RefusesLetterThatIsNoUnit()
        {
            Assert.Throws<ArgumentException>(() => CalcluteNormalExpress.Calclute("3x2"));
        }

        // Every {code} gets a value kind; a group's kind goes to each code in it, 设备费 is the default.
        [Fact]
        public void FillAllValueKind_TagsEveryCode()
        {
            string formula = "{{a}{b}}数量 + {c}安装费 + {d}";
            GysFormula.FillAllValueKind(ref formula);
            Assert.Equal("{a}数量{b}数量+{c}安装费+{d}设备费", formula);

            MatchCollection codes = GysFormula.GetUserCode(formula);
            Assert.Equal(new[] { "{a}", "{b}", "{c}", "{d}" }, new[] { codes[0].Value, codes[1].Value, codes[2].Value, codes[3].Value });
            Assert.Equal(4, codes.Count);

            // A code that carries its own kind inside a group keeps it; the group's kind goes to the others.
            formula = "{{a}设备费{b}}安装费";
            GysFormula.FillAllValueKind(ref formula);
            Assert.Equal("{a}设备费{b}安装费", formula);
            formula = "{{a}数量{b}}设备费";
            GysFormula.FillAllValueKind(ref formula);
            Assert.Equal("{a}数量{b}设备费", formula);
        }

        // 确定 in the formula editor takes a formula only when it parses and names nothing but
        // the items it was given; otherwise it shows FOMULA_VALID_ERROR and stays open.
        [Fact]
        public void FormulaEditorChecksTheFormula()
        {
            DialogResult result = DialogResult.None;
            DlgFormula editor = null;
            List<string> seen = StartTests.Run(() => editor = new DlgFormula(), form =>
            {
                form.Shown += delegate
                {
                    form.BeginInvoke((MethodInvoker)delegate
                    {
                        Control text = form.Controls.Find("txtFormula", true)[0];
                        foreach (string formula in new[] { "直接费+*费率", "(直接费+{人工费}", "直接费+利润", "(直接费 + {人工费}) * 2 - 直接费" })
                        {
                            text.Text = formula;
                            ((Button)form.Controls.Find("btnok", true)[0]).PerformClick();
                        }
                    });
                };
                result = editor.ShowDialog(new StringCollection { "直接费", "{人工费}" }, "", false, false);
            }, 30);

            Assert.Equal(DialogResult.OK, result);
            Assert.Equal("(直接费 + {人工费}) * 2 - 直接费", editor.m_Formula);
            Assert.Equal(3, seen.Count(s => s.EndsWith(":" + Resource.Items["FOMULA_VALID_ERROR"])));
        }

        // InSpectiFeeCal/PrjFetchFeedetailCal mark the items of a fee table whose formulas refer back to themselves.
        [Fact]
        public void CheckFormulaGroupIsValid_FindsCycle()
        {
            FormulaGroup group = new FormulaGroup();
            group.TheConsts.Add("{人工费}");
            group.TheFormulas.Add(new Formula("人工费", "{人工费}"));
            group.TheFormulas.Add(new Formula("直接费", "人工费+其他直接费"));
            group.TheFormulas.Add(new Formula("其他直接费", "直接费*2"));
            string error = null;
            Assert.Equal(FormulaGroupError.循环引用, FormulaGroupOp.CheckFormulaGroupIsValid(group, ref error));
            Assert.True(error == "直接费" || error == "其他直接费");

            group.TheFormulas[2] = new Formula("其他直接费", "人工费*2");
            Assert.Equal(FormulaGroupError.Ok, FormulaGroupOp.CheckFormulaGroupIsValid(group, ref error));
        }
    }
}
