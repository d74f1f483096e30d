/*
 * Base class whose virtual copute takes two doubles and returns 0 unless a subclass overrides it.
 */
using System.Windows.Forms;

namespace CustomFormula
{
    public class FormulaParserBase2
    {
        #region FalcalParserBase2 成员

        public virtual double copute(double a, double b)
        {
            return 0;
        }

        #endregion

        public FormulaParserBase2()
        {
        }
    }
}
