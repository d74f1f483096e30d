/*
 * Pairs a formula name with its item text; FormulaGroup stores these and looks them up by Name.
 */
using System.Windows.Forms;

namespace CustomFormula
{
    public class Formula
    {
        #region Formula 成员

        public string Name = null;
        public string Item = null;

        public Formula(string _name, string _item)
        {
            Name = _name;
            Item = _item;
        }

        #endregion
    }
}
