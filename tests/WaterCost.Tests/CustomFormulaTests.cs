using System;
using System.Text.RegularExpressions;
using CustomFormula;
using Xunit;

namespace WaterCost.Tests
{
    // CalcluteNormalExpress shares one script control (AddCode, then Run), so tests that
    // calculate must not run in parallel with each other: they join this collection.
    [Collection("CalcluteNormalExpress")]
    public class CustomFormulaTests
    {
        // X01: full-width operators and % are mapped before the script engine evaluates.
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

        // X02: every {code} gets a value kind; a group's kind goes to each code in it, 设备费 is the default.
        [Fact]
        public void FillAllValueKind_TagsEveryCode()
        {
            string formula = "{{a}{b}}数量 + {c}安装费 + {d}";
            GysFormula.FillAllValueKind(ref formula);
            Assert.Equal("{a}数量{b}数量+{c}安装费+{d}设备费", formula);

            MatchCollection codes = GysFormula.GetUserCode(formula);
            Assert.Equal(new[] { "{a}", "{b}", "{c}", "{d}" }, new[] { codes[0].Value, codes[1].Value, codes[2].Value, codes[3].Value });
            Assert.Equal(4, codes.Count);
        }

        // DlgFormula treats a null name list as an invalid formula.
        [Fact]
        public void FormulaParser_RefusesMalformedFormula()
        {
            FormulaParser parser = new FormulaParser();
            Assert.Null(parser.SetFormula("直接费+*费率"));
            Assert.Null(parser.SetFormula("(直接费+间接费"));
            Assert.Equal(new[] { "直接费", "{人工费}" }, parser.SetFormula("(直接费 + {人工费}) * 2 - 直接费"));
            Assert.Equal(50.0, parser.GetResult(new double[] { 10, 20 }), 10);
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
