/*
 * Pulls the distinct unit names out of an expression. A unit is a run of ASCII letters or CJK
 * ideographs, optionally chained to more runs by + - * / operators.
 */
using System;
using System.Collections.Specialized;
using System.Windows.Forms;
using System.Text.RegularExpressions;

namespace CustomFormula
{
    public class UnitReg
    {
        #region UnitReg 成员
        public static string regExpress = @"[a-zA-Z\u4e00-\u9fa5]+([\+\-\*/][a-zA-Z\u4e00-\u9fa5]+)+|[a-zA-Z\u4e00-\u9fa5]+";
        static Regex reg = null;

        public static Regex ParaReg
        {
            get
            {
                // The regex is built once on first access and then reused.
                if (reg == null)
                    reg = new Regex(regExpress, RegexOptions.Compiled);

                return reg;
            }
        }


        /// <summary>
        /// Keeps first-seen order and skips exact repeats; e.g. "3kg*m+2kg" yields "kg*m" and then
        /// "kg".
        /// </summary>
        public static StringCollection getUnits(string express)
        {
            MatchCollection matchs = ParaReg.Matches(express);
            StringCollection strs = new StringCollection();
            for (int i = 0; i < matchs.Count; i++)
            {
                if (!strs.Contains(matchs[i].Value) )
                    strs.Add(matchs[i].Value);
            }
            return strs;
        }
        #endregion
    }
}
