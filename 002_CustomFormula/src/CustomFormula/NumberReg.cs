/*
 * Finds number literals in an expression string with one shared compiled regex, and wraps each one
 * in place as (1.0*n).
 */
using System;
using System.Collections.Specialized;
using System.Windows.Forms;
using System.Text.RegularExpressions;

namespace CustomFormula
{
    public class NumberReg
    {
        #region UnitReg 成员
        /// <summary>
        /// Alternatives are tried left to right, so "12.5" matches whole before the bare-integer
        /// branch; ".5" takes every digit after the dot.
        /// </summary>
        public static string regExpress = @"[0-9]+\.[0-9]+|\.[0-9]+|[0-9]+\.|[0-9]+";
        static Regex reg = null;

        public static Regex ParaReg
        {
            get
            {
                // The regex is built on first access and reused afterwards.
                if (reg == null)
                    reg = new Regex(regExpress, RegexOptions.Compiled);
                return reg;
            }
        }


        public static void replaceNumber(ref string express)
        {
            MatchCollection matchs = ParaReg.Matches(express);
            StringCollection strs = new StringCollection();
            // Walks the matches from last to first, so growing the string never shifts the matches
            // still waiting; e.g. "a+2*3.5" becomes "a+2*(1.0*3.5)" and then
            // "a+(1.0*2)*(1.0*3.5)". Digits inside names match too, so "x2" becomes "x(1.0*2)".
            for (int i = matchs.Count - 1; i > -1 ; i--)
            {
                string ex = express.Substring(matchs[i].Index, matchs[i].Length);
                string replaceStr = "(1.0*" + ex + ")";
                string s1 = express.Substring(0, matchs[i].Index);
                string s2 = express.Substring(matchs[i].Index + matchs[i].Length);
                express = s1 + replaceStr + s2;
            }
        }
        #endregion
    }
}
