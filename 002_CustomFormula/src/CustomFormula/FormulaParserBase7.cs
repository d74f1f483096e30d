/*
 * Base class whose virtual copute takes seven doubles and always returns 0 unless a subclass
 * overrides the method.
 */
using System.Windows.Forms;


namespace CustomFormula
{
    public class FormulaParserBase7
    {
        #region FalcalParserBase7 成员

        public virtual double copute(double a, double b, double c, double d, double e, double f, double g)
        {
            return 0;
        }
        #endregion
        public FormulaParserBase7()
        {
        }
    }
}
