/*
 * Base class whose virtual copute takes three doubles and returns 0 unless a subclass overrides
 * it.
 */
using System.Windows.Forms;

namespace CustomFormula
{
    public class FormulaParserBase3
    {
        #region FalcalParserBase3 成员

        public virtual double copute(double a, double b, double c)
        {
            return 0;
        }
        #endregion
        public FormulaParserBase3()
        {
        }
    }
}
