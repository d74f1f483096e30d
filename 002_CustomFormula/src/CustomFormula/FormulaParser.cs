/*
 * Compiles a formula text once into a postfix list, then evaluates that list any number of times
 * with different variable values. SetFormula runs a recursive-descent parse (ParseSum over
 * ParseProduct over ParseUnary over ParsePrimary). These methods share the cursor m_Pos over
 * m_Text and append constants, variable indices and operator chars to one list. Any syntax problem
 * is raised as FormatException and turned into a null result. GetResult runs the list on a value
 * stack, reading each variable index from the caller's array. CalcluteNormalExpress reuses the
 * parser for text that must contain numbers only.
 */
using System;
using System.Collections;
using System.Globalization;

namespace CustomFormula
{
    /// <summary>
    /// 公式解析器：SetFormula 取出公式中的变量名，GetResult 按同样顺序代入变量值求值。
    /// 运算：+ - * / ^（乘方）、后缀 %（百分之）、括号、正负号；数字如 12、12.5、.5、1E-05。
    /// 变量名：由运算符、括号、逗号、等号和空白隔开的文字（如 直接费、A1），{人工费} 连同花括号为一个名字，
    /// [运杂费] 取方括号内的文字。同名只算一个，按首次出现的次序返回。
    /// </summary>
    public class FormulaParser
    {
        #region FormulaParser 成员

        // 后缀式：double 为常数，int 为变量序号，char 为运算符（'~' 为取负）
        private ArrayList m_Postfix = null;
        /// <summary>
        /// Distinct names in first-seen order. An int in the postfix list indexes both this list
        /// and GetResult's values. Example: "a+b*a" gives the names a, b and the postfix 0 1 0 * +.
        /// </summary>
        private ArrayList m_Names = null;
        private string m_Text;
        private int m_Pos;

        public FormulaParser()
        {
        }

        /// <summary>
        /// Returns the distinct variable names (an empty array for a pure number expression), or
        /// null when the formula is blank or not well formed.
        /// </summary>
        public string[] SetFormula(string formula)
        {
            // Cleared first, so that after a failed parse GetResult throws instead of evaluating
            // the previous formula.
            m_Postfix = null;
            m_Names = null;
            if (formula == null || formula.Trim().Length <= 0)
                return null;
            m_Text = formula;
            m_Pos = 0;
            ArrayList postfix = new ArrayList();
            m_Names = new ArrayList();
            try
            {
                ParseSum(postfix);
                SkipSpace();
                // Text left over after a complete sum makes the whole formula invalid, such as the
                // second number in "1 2" or a stray ')'.
                if (m_Pos < m_Text.Length)
                    throw new FormatException();
            }
            catch (FormatException)
            {
                m_Names = null;
                return null;
            }
            m_Postfix = postfix;
            return (string[])m_Names.ToArray(typeof(string));
        }

        /// <summary>
        /// Evaluates the formula last set; values[i] is the value of the i-th name SetFormula
        /// returned. Division by zero or a result that is not a finite number throws.
        /// </summary>
        public double GetResult(double[] values)
        {
            if (m_Postfix == null)
                throw new InvalidOperationException("公式错误");
            // Extra values are ignored. Too few would index past the array.
            if ((values == null ? 0 : values.Length) < m_Names.Count)
                throw new ArgumentException("公式变量值个数不足");
            // Each entry pushes at most one value, so the postfix length bounds the stack depth.
            double[] stack = new double[m_Postfix.Count];
            int top = -1;
            foreach (object o in m_Postfix)
            {
                if (o is double)
                    stack[++top] = (double)o;
                else if (o is int)
                    stack[++top] = values[(int)o];
                else
                {
                    char op = (char)o;
                    // Unary operators rewrite the top value in place. Binary ones pop the right
                    // operand b and leave the result where a was.
                    if (op == '~')
                        stack[top] = -stack[top];
                    else if (op == '%')
                        stack[top] = stack[top] / 100;
                    else
                    {
                        double b = stack[top--];
                        double a = stack[top];
                        switch (op)
                        {
                            case '+': a = a + b; break;
                            case '-': a = a - b; break;
                            case '*': a = a * b; break;
                            case '/':
                                if (b == 0)
                                    throw new DivideByZeroException("公式中除数为零");
                                a = a / b;
                                break;
                            case '^': a = Math.Pow(a, b); break;
                        }
                        stack[top] = a;
                    }
                }
            }
            // A well-formed postfix list leaves exactly one value. Trace for "(3000+500)*2%": 3000
            // 500 + gives 3500, then 2 % gives 0.02, then * gives 70.
            double result = stack[0];
            // Only the final value is checked. (-8)^0.5 gives NaN and throws, but 1/(1E308*10)
            // passes through infinity to 0 with no error.
            if (double.IsNaN(result) || double.IsInfinity(result))
                throw new ArithmeticException("公式计算结果无效");
            return result;
        }

        #endregion

        #region 语法分析

        private void ParseSum(ArrayList output)
        {
            ParseProduct(output);
            while (Peek() == '+' || Peek() == '-')
            {
                char op = m_Text[m_Pos++];
                ParseProduct(output);
                // Each operator is emitted after its right operand, which makes + and -
                // left-associative: "5-2-1" becomes 5 2 - 1 - and gives 2.
                output.Add(op);
            }
        }

        private void ParseProduct(ArrayList output)
        {
            ParseUnary(output);
            while (Peek() == '*' || Peek() == '/')
            {
                char op = m_Text[m_Pos++];
                ParseUnary(output);
                output.Add(op);
            }
        }

        // 正负号低于乘方：-2^2 = -4，2^-1 = 0.5
        private void ParseUnary(ArrayList output)
        {
            char c = Peek();
            if (c == '+' || c == '-')
            {
                m_Pos++;
                // A sign applies to everything this call reads after it, including a following ^.
                // Signs may repeat: "--3" gives 3.
                ParseUnary(output);
                if (c == '-')
                    output.Add('~');
                return;
            }
            ParsePrimary(output);
            // % binds to the primary before ^ and may repeat: "50%^2" is 0.5^2 = 0.25, and "2%%"
            // is 0.0002.
            while (Peek() == '%')
            {
                m_Pos++;
                output.Add('%');
            }
            if (Peek() == '^')
            {
                m_Pos++;
                // Reading the exponent with ParseUnary makes ^ right-associative: 2^3^2 is 2^9 =
                // 512.
                ParseUnary(output);
                output.Add('^');
            }
        }

        private void ParsePrimary(ArrayList output)
        {
            char c = Peek();
            int start = m_Pos;
            if (c == '(')
            {
                m_Pos++;
                ParseSum(output);
                if (Peek() != ')')
                    throw new FormatException();
                m_Pos++;
            }
            else if (char.IsDigit(c) || c == '.')
            {
                while (m_Pos < m_Text.Length && (char.IsDigit(m_Text[m_Pos]) || m_Text[m_Pos] == '.'))
                    m_Pos++;
                // An exponent is taken only when E is followed by digits, with an optional sign.
                // In "2E" the E is left unread, and the formula then fails as leftover text.
                if (m_Pos < m_Text.Length && (m_Text[m_Pos] == 'E' || m_Text[m_Pos] == 'e'))
                {
                    int e = m_Pos + 1;
                    if (e < m_Text.Length && (m_Text[e] == '+' || m_Text[e] == '-'))
                        e++;
                    if (e < m_Text.Length && char.IsDigit(m_Text[e]))
                    {
                        m_Pos = e;
                        while (m_Pos < m_Text.Length && char.IsDigit(m_Text[m_Pos]))
                            m_Pos++;
                    }
                }
                double d;
                // With the invariant culture, '.' is always the decimal point. A digit run with
                // two dots, such as "1.2.3", fails here.
                if (!double.TryParse(m_Text.Substring(start, m_Pos - start), NumberStyles.Float, CultureInfo.InvariantCulture, out d))
                    throw new FormatException();
                output.Add(d);
            }
            else if (c == '{' || c == '[')
            {
                char close = c == '{' ? '}' : ']';
                int end = m_Text.IndexOf(close, m_Pos);
                if (end < 0)
                    throw new FormatException();
                m_Pos = end + 1;
                // A brace name keeps its braces, so {人工费} and 人工费 are different names. A bracket
                // name is the trimmed inner text, so "[ ]" yields an empty name and fails. The
                // first closing char always ends the name.
                string name = c == '{' ? m_Text.Substring(start, m_Pos - start) : m_Text.Substring(start + 1, end - start - 1).Trim();
                AddName(name, output);
            }
            else if (c != '\0' && "+-*/^%()]},=".IndexOf(c) < 0)
            {
                // A bare name stops at whitespace or a delimiter, so "直接费 合计" reads one name and
                // then fails on the leftover word. A name cannot start with a digit: "1A" parses 1
                // and then fails on A.
                while (m_Pos < m_Text.Length && !char.IsWhiteSpace(m_Text[m_Pos]) && "+-*/^%()[]{},=".IndexOf(m_Text[m_Pos]) < 0)
                    m_Pos++;
                AddName(m_Text.Substring(start, m_Pos - start), output);
            }
            else
                throw new FormatException();
        }

        private void AddName(string name, ArrayList output)
        {
            if (name.Length <= 0)
                throw new FormatException();
            // A repeated name reuses its first index, so all its occurrences read the same value.
            int idx = m_Names.IndexOf(name);
            if (idx < 0)
                idx = m_Names.Add(name);
            output.Add(idx);
        }

        // 跳过空白后返回下一个字符，到末尾返回 '\0'
        private char Peek()
        {
            SkipSpace();
            // At the end of the text '\0' is returned, which every caller treats as "no operator
            // here".
            return m_Pos < m_Text.Length ? m_Text[m_Pos] : '\0';
        }

        private void SkipSpace()
        {
            while (m_Pos < m_Text.Length && char.IsWhiteSpace(m_Text[m_Pos]))
                m_Pos++;
        }

        #endregion
    }

    /// <summary>
    /// 计算只含数字的算术表达式，如 "2*1.5"、"(3000+500)*2%"。
    /// </summary>
    public class CalcluteNormalExpress
    {
        /// <summary>
        /// Throws FormatException when the expression is blank, not well formed or names a
        /// variable; callers rely on that to try other readings of the text.
        /// </summary>
        public static double Calclute(string expression)
        {
            FormulaParser parser = new FormulaParser();
            // null covers both blank and malformed text. GetResult can still throw
            // DivideByZeroException or ArithmeticException, and neither of these is a
            // FormatException.
            string[] names = parser.SetFormula(expression);
            if (names == null)
                throw new FormatException("表达式错误：" + expression);
            if (names.Length > 0)
                throw new FormatException("表达式中有未知的名称：" + names[0]);
            return parser.GetResult(new double[0]);
        }
    }
}
