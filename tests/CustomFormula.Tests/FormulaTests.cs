/*
 * These tests pin down how the CustomFormula evaluators are expected to behave.
 * CalcluteNormalExpress.Calclute evaluates plain arithmetic and throws FormatException on anything
 * else. FormulaParser.SetFormula returns the names a formula uses, or null when the formula is
 * malformed, and GetResult then takes one value per name in that same order. FormulaGroupOp checks
 * a whole group of named formulas and reports the error kind, with the offending item's name
 * passed back through a ref parameter. GysFormula supplies a default value kind and the regexes
 * that find the blocks to sum.
 */
using System;
using System.Text.RegularExpressions;
using CustomFormula;
using Xunit;

namespace CustomFormula.Tests
{
    public class CalcluteNormalExpressTests
    {
        /// <summary>
        /// The cases fix precedence and associativity: "10-4-3" is left-associative and gives 3.
        /// "2^3^2" is right-associative, 2^9 = 512 rather than 64. "-2^2" gives -4, so unary minus
        /// binds looser than ^. A trailing % divides by 100, so 200*15/100 = 30. Bare ".5" and
        /// "12." are accepted: 0.5+12+0.00001 = 12.50001.
        /// </summary>
        [Theory]
        [InlineData("1+2*3", 7)]
        [InlineData("(1+2)*3", 9)]
        [InlineData("10-4-3", 3)]
        [InlineData("2^3^2", 512)]
        [InlineData("-2^2", -4)]
        [InlineData("-(3+2)*-2", 10)]
        [InlineData("200*15%", 30)]
        [InlineData(".5+12.+1E-05", 12.50001)]
        public void EvaluatesArithmetic(string expression, double expected)
        {
            // The third argument compares the two doubles rounded to 10 decimal places, so
            // floating-point noise such as 1E-05 still matches.
            Assert.Equal(expected, CalcluteNormalExpress.Calclute(expression), 10);
        }

        /// <summary>
        /// Each case is rejected: a dangling operator, an unclosed bracket, two numbers with no
        /// operator between them, a second decimal point, and names that were never replaced by
        /// numbers.
        /// </summary>
        [Theory]
        [InlineData("1+")]
        [InlineData("(1+2")]
        [InlineData("2 3")]
        [InlineData("1.2.3")]
        [InlineData("{A1}安装费*2")]
        [InlineData("人工费*2")]
        public void RejectsTextThatIsNotPlainArithmetic(string expression)
        {
            Assert.Throws<FormatException>(() => CalcluteNormalExpress.Calclute(expression));
        }

        [Fact]
        public void DivisionByZeroThrows()
        {
            // The zero divisor comes from a bracket, so the check must be made at run time; the
            // expected result is an exception, not infinity.
            Assert.Throws<DivideByZeroException>(() => CalcluteNormalExpress.Calclute("5/(2-2)"));
        }
    }

    public class FormulaParserTests
    {
        [Fact]
        public void ReturnsDistinctNamesInOrderOfFirstUse()
        {
            FormulaParser parser = new FormulaParser();
            // 直接费 appears twice but is listed once, at its first position. With the values 10, 20
            // and 5 mapped by position, 10+20*0.1+10/5 = 10+2+2 = 14.
            Assert.Equal(new[] { "直接费", "间接费", "A1" }, parser.SetFormula("直接费+间接费*0.1+直接费/A1"));
            Assert.Equal(14, parser.GetResult(new double[] { 10, 20, 5 }), 10);
        }

        [Fact]
        public void BracesStayInTheNameAndBracketsAreDropped()
        {
            FormulaParser parser = new FormulaParser();
            // Braces stay part of the name, while square brackets only delimit a name and are
            // dropped. With 1, 3 and 5 mapped in order, (1+3)*5 = 20.
            Assert.Equal(new[] { "{人工费}", "运杂费", "原价" }, parser.SetFormula("({人工费}+[运杂费]) * 原价"));
            Assert.Equal(20, parser.GetResult(new double[] { 1, 3, 5 }), 10);
        }

        [Fact]
        public void NumbersOnlyGiveNoNames()
        {
            FormulaParser parser = new FormulaParser();
            // A formula made only of numbers gives an empty list, not null, so GetResult takes an
            // empty array.
            Assert.Empty(parser.SetFormula("(1+2)*3"));
            Assert.Equal(9, parser.GetResult(new double[0]));
        }

        /// <summary>
        /// Malformed input gives null rather than an exception. This includes empty text, an
        /// unclosed square bracket and an = sign.
        /// </summary>
        [Theory]
        [InlineData("")]
        [InlineData("直接费+")]
        [InlineData("(直接费")]
        [InlineData("[运杂费")]
        [InlineData("a=b")]
        public void MalformedFormulaGivesNull(string formula)
        {
            Assert.Null(new FormulaParser().SetFormula(formula));
        }

        [Fact]
        public void TooFewValuesThrow()
        {
            FormulaParser parser = new FormulaParser();
            parser.SetFormula("a+b");
            // One value for two names must raise ArgumentException.
            Assert.Throws<ArgumentException>(() => parser.GetResult(new double[] { 1 }));
        }
    }

    public class FormulaGroupOpTests
    {
        /// <summary>
        /// The arguments alternate formula name and item text. Both constants are registered so
        /// that items may refer to them in braces.
        /// </summary>
        private static FormulaGroup Group(params string[] nameAndItem)
        {
            FormulaGroup group = new FormulaGroup();
            for (int i = 0; i < nameAndItem.Length; i += 2)
                group.TheFormulas.Add(new Formula(nameAndItem[i], nameAndItem[i + 1]));
            group.TheConsts.Add("{人工费}");
            group.TheConsts.Add("{材料费}");
            return group;
        }

        private static FormulaGroupError Check(FormulaGroup group, out string name)
        {
            name = null;
            FormulaGroupError error = FormulaGroupOp.CheckFormulaGroupIsValid(group, ref name);
            return error;
        }

        [Fact]
        public void FormulasOverConstantsAndEachOtherAreValid()
        {
            string name;
            // An empty item such as 合计's is valid on its own. Items may refer to constants and to
            // formulas declared earlier.
            Assert.Equal(FormulaGroupError.FormulaNoError, Check(Group("人工", "{人工费}", "材料", "{材料费}", "直接费", "人工+材料", "间接费", "直接费*10", "合计", ""), out name));
            Assert.Null(name);
        }

        [Fact]
        public void ReportsTheItemWithTheError()
        {
            string name;
            // The name is reported without its trailing space. An unknown constant is a name
            // error, and so is referring to 合计, whose item is empty.
            Assert.Equal(FormulaGroupError.FormulaSyntaxError, Check(Group("人工", "{人工费}", "直接费 ", "人工+"), out name));
            Assert.Equal("直接费", name);
            Assert.Equal(FormulaGroupError.FormulaNameError, Check(Group("人工", "{人工费}", "直接费", "人工+{机械费}"), out name));
            Assert.Equal("直接费", name);
            Assert.Equal(FormulaGroupError.FormulaNameError, Check(Group("合计", "", "税金", "合计*3"), out name));
            Assert.Equal("税金", name);
        }

        [Fact]
        public void CircularReferencesAreErrors()
        {
            string name;
            // In the three-step cycle 甲→乙→丙→甲, any member may be the one reported. A direct
            // self-reference counts as a cycle too.
            Assert.Equal(FormulaGroupError.FormulaCircleError, Check(Group("甲", "乙+1", "乙", "丙*2", "丙", "甲"), out name));
            Assert.Contains(name, new[] { "甲", "乙", "丙" });
            Assert.Equal(FormulaGroupError.FormulaCircleError, Check(Group("甲", "甲*2"), out name));
            Assert.Equal("甲", name);
        }
    }

    public class GysFormulaTests
    {
        [Fact]
        public void FillsTheDefaultKindButLeavesBaseNames()
        {
            string formula = "{A1~A3}*2+{B2}设备费+{建安工作量}";
            GysFormula.FillAllValueKind(ref formula);
            // Only {A1~A3} gets the default kind 安装费. {B2} already has a kind, and {建安工作量} is
            // expected to stay as it is.
            Assert.Equal("{A1~A3}安装费*2+{B2}设备费+{建安工作量}", formula);
        }

        [Fact]
        public void UserCodesAreTheBlocksBeforeAKind()
        {
            MatchCollection m = GysFormula.GetUserCode("{A1~A3}安装费*2+{B2}设备费+{建安工作量}");
            // Only brace blocks that are followed by a kind word match, so {建安工作量} is not counted.
            // The next line checks that the text right after a match is that kind.
            Assert.Equal(2, m.Count);
            Assert.Equal("{A1~A3}", m[0].Value);
            Assert.Equal("{B2}", m[1].Value);
            Assert.Equal("设备费", "{A1~A3}安装费*2+{B2}设备费".Substring(m[1].Index + m[1].Length, 3));
        }

        [Fact]
        public void KindPatternsSelectTheBlocksToSum()
        {
            string calBase = "{12,15}安装费*0.5+{7}设备费";
            foreach (string pattern in GysFormula.ValueKindReg)
                calBase = Regex.Replace(calBase, pattern, m => pattern.IndexOf("设备费") >= 0 ? "(4)" : "(10+20)");
            // The patterns replace whole matches, leaving (10+20)*0.5+(4) = 15+4 = 19.
            Assert.Equal(19, CalcluteNormalExpress.Calclute(calBase), 10);
        }
    }
}
