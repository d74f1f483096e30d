/*
 * Base class whose virtual copute takes four doubles and returns 0 unless a subclass overrides it.
 */
using System.Windows.Forms;

namespace CustomFormula
{
    public class FormulaParserBase4
    {
        #region FalcalParserBase4 成员

        public virtual double copute(double a, double b, double c, double e)
        {
            return 0;
        }
        #endregion
        public FormulaParserBase4()
        {
        }
    }
}
