using System;
using System.Collections;

namespace CustomFormula
{
    /// <summary>
    /// Result of checking a FormulaGroup; the name is shown to the user in the error text.
    /// </summary>
    public enum FormulaGroupError
    {
        FormulaNoError,
        FormulaSyntaxError,
        FormulaNameError,
        FormulaCircleError
    }

    /// <summary>
    /// 检查一组相互引用的公式（如取费表各项的计算基础）。
    /// </summary>
    public class FormulaGroupOp
    {
        /// <summary>
        /// Every non-blank formula must parse, and each name in it must be one of TheConsts or the
        /// name of a formula with a non-blank body; no formula may reach itself through the names
        /// it uses. On an error, errorName is the trimmed name of the formula where it was found.
        /// </summary>
        public static FormulaGroupError CheckFormulaGroupIsValid(FormulaGroup group, ref string errorName)
        {
            errorName = null;
            Hashtable uses = new Hashtable();
            foreach (Formula f in group.TheFormulas)
            {
                if (f.Item == null || f.Item.Trim().Length <= 0 || f.Name == null || uses.Contains(f.Name.Trim()))
                    continue;
                string[] names = new FormulaParser().SetFormula(f.Item);
                if (names == null)
                {
                    errorName = f.Name.Trim();
                    return FormulaGroupError.FormulaSyntaxError;
                }
                ArrayList refs = new ArrayList();
                foreach (string name in names)
                {
                    if (group.TheConsts.Contains(name))
                        continue;
                    string item = group[name];
                    if (item == null || item.Trim().Length <= 0)
                    {
                        errorName = f.Name.Trim();
                        return FormulaGroupError.FormulaNameError;
                    }
                    refs.Add(name.Trim());
                }
                uses[f.Name.Trim()] = refs;
            }
            foreach (string name in uses.Keys)
            {
                if (Reaches(uses, name, name, new Hashtable()))
                {
                    errorName = name;
                    return FormulaGroupError.FormulaCircleError;
                }
            }
            return FormulaGroupError.FormulaNoError;
        }

        private static bool Reaches(Hashtable uses, string from, string target, Hashtable seen)
        {
            foreach (string next in (ArrayList)uses[from])
            {
                if (next == target)
                    return true;
                if (seen.Contains(next))
                    continue;
                seen[next] = true;
                if (Reaches(uses, next, target, seen))
                    return true;
            }
            return false;
        }
    }
}
