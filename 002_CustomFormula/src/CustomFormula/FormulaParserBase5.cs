/*
 * Base class whose virtual copute takes five doubles and always returns 0 unless a subclass
 * overrides it.
 */
using System.Windows.Forms;

namespace CustomFormula
{
    public class FormulaParserBase5
    {
        #region FalcalParserBase5 成员

        public virtual double copute(double a, double b, double c, double d, double e)
        {
            return 0;
        }
        #endregion
        public FormulaParserBase5()
        {
        }
    }
}
