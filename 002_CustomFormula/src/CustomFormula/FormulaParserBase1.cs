/*
 * Base class whose virtual copute takes one double and returns 0 unless a subclass overrides it.
 */
using System.Windows.Forms;

namespace CustomFormula
{
    public class FormulaParserBase1
    {
        #region FalcalParserBase1 成员

        public virtual double copute(double a)
        {
            return 0;
        }
        public FormulaParserBase1()
        {
        }
        #endregion
    }
}
