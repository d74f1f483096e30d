/*
 * Keeps named formula strings in insertion order. The two-key indexer adds them and the one-key
 * indexer reads them back.
 */
using System;
using System.Collections;
using System.Windows.Forms;
namespace CustomFormula
{
    public class FormulaGroup
    {
        #region FormulaGroup 成员
        public  ArrayList TheFormulas = new ArrayList();
        public  ArrayList TheConsts = new ArrayList();
        public FormulaGroup()
        {
        }
        public string this[string name]
        {
            get
            {
                if (name == null || name.Trim().Length <= 0)
                    return null;

                for (int i = 0; i < TheFormulas.Count; i++)
                {
                    Formula item = (Formula)TheFormulas[i];
                    // Both sides are trimmed, and the comparison is case-sensitive; the first
                    // matching entry wins.
                    if (item.Name.Trim().Equals(name.Trim()))
                        return item.Item;
                }
                return null;
            }
        }
        public string this[string name, string item]
        {

            // Appends without replacing, so setting an existing name again leaves the earlier
            // entry as the one the getter returns. A blank name or item is silently ignored.
            set
            {
                if (name == null || name.Trim().Length <= 0)
                    return;
                if (item == null || item.Trim().Length <= 0)
                    return;
                TheFormulas.Add(new Formula(name, item));
            }
        }

        #endregion
    }
}
