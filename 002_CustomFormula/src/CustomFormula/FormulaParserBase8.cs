/*
 * Base class whose virtual copute takes eight doubles and always returns 0 unless a subclass
 * overrides the method.
 */
using System.Windows.Forms;


namespace CustomFormula
{
    public class FormulaParserBase8
    {
        #region FalcalParserBase8 成员

        public virtual double copute(double a, double b, double c, double d, double e, double f, double g, double h)
        {
            return 0;
        }
        #endregion
        public FormulaParserBase8()
        {
        }
    }
}
