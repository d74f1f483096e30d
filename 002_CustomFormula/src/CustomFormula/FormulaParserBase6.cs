/*
 * Base class whose virtual copute takes six doubles and always returns 0 unless a subclass
 * overrides it.
 */
using System.Windows.Forms;

namespace CustomFormula
{
    public class FormulaParserBase6
    {
        #region FalcalParserBase6 成员

        public virtual double copute(double a, double b, double c, double d, double e, double f)
        {
            return 0;
        }
        #endregion
        public FormulaParserBase6()
        {
        }
    }
}
