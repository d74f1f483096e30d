using System;
using System.Text.RegularExpressions;

namespace CustomFormula
{
    /// <summary>
    /// 估算表计算基础中的取值标识：{编码}安装费、{编码1~编码2}设备费。未写取值的 {编码} 按安装费取值；
    /// {投资合计}、{建安工作量}、{设备费}、{经常费指标} 是本表的基础价，不是编码。
    /// </summary>
    public class GysFormula
    {
        #region GysFormula 成员

        /// <summary>
        /// One pattern per value kind, matching a brace block followed by the kind's name. The
        /// caller reads equipment fees for the pattern that names 设备费.
        /// </summary>
        public static string[] ValueKindReg = new string[] { @"\{[^\{\}]+\}安装费", @"\{[^\{\}]+\}设备费" };

        static string[] BaseNames = new string[] { "投资合计", "建安工作量", "设备费", "经常费指标" };
        static Regex noKindReg = new Regex(@"\{([^\{\}]+)\}(?!安装费|设备费)", RegexOptions.Compiled);
        static Regex userCodeReg = new Regex(@"\{[^\{\}]+\}(?=安装费|设备费)", RegexOptions.Compiled);

        /// <summary>
        /// Appends the default kind 安装费 to every code block that has none, e.g. "{A1~A3}*2"
        /// becomes "{A1~A3}安装费*2"; base names in braces are left as they are.
        /// </summary>
        public static void FillAllValueKind(ref string formula)
        {
            formula = noKindReg.Replace(formula, delegate(Match m)
            {
                return Array.IndexOf(BaseNames, m.Groups[1].Value.Trim()) >= 0 ? m.Value : m.Value + "安装费";
            });
        }

        /// <summary>
        /// Matches the code blocks, "{code}" or "{code1~code2}", that a value kind follows; the
        /// kind itself (three characters) is not part of the match.
        /// </summary>
        public static MatchCollection GetUserCode(string formula)
        {
            return userCodeReg.Matches(formula);
        }

        #endregion
    }
}
