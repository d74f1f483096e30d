/*
 * Base class whose virtual getResult returns 0 unless a subclass overrides it.
 */
using System.Windows.Forms;

namespace CustomFormula
{
    public class CalcluteBase
    {
        #region CalcluteBase 成员
        public virtual double getResult()
        {
         
            return 0;
        }

        #endregion
    }
}
