using System;
using System.Windows.Forms;

namespace Business.Function
{
    public partial class ExceptionFinction
    {
        /// <summary>
        /// The handler without the reserved argument.
        /// </summary>
        public static object HandleOtherExption(Exception exp)
        {
            return HandleOtherExption(exp, null);
        }
    }
}
