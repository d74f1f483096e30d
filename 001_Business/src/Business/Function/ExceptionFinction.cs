/*
 * Reports exceptions and keeps small tables of integer codes. A grid exception appears as a
 * warning tip on that grid, and a SqlException is also written to debug output; other exceptions
 * go only to debug output. Every handler returns null.
 */
using System;
using System.Windows.Forms;
using System.Diagnostics;

using System.Data.SqlClient;
using WaterCost.Ixtator;

namespace Business.Function
{
    public partial class ExceptionFinction
    {
        public class ExceptionLevel
        {
            public static readonly int Normal = 1;
            public static readonly int Warring = 2;
            public static readonly int Error = 4;
        }

        public class SqlErr
        {
            public static readonly int PrimaryKey = 2627;
            public static readonly int Relation = 547;
            public static readonly int LocalNet = 11;
            public static readonly int RemoteNet = -2;
            public static readonly int SqlShutDown = 17;
        }

        #region Exception Handle
        /// <summary>
        /// Private and shows the message in a modal box, unlike the public handlers.
        /// </summary>
        private static object HandleException(Exception exp)
        {
            MessageBox.Show(exp.Message);
            return null;
        }

        private static object HandleSqlException(BaseGrid grid, SqlException exp)
        {
            Debug.WriteLine(exp.Message);
            return null;
        }

        public static object HandleBaseGridExption(WaterCost.Ixtator.BaseGrid grid, Exception exp)
        {
            // A null grid returns before anything is shown, so even a SQL error then goes
            // unreported.
            if (grid == null) return null;
          
            BaseForm.ShowGridTip(grid,exp.Message, EnumStatusMode.Warring);

            // The tip comes first; the debug handler's null result is discarded.
            if (exp is SqlException) HandleSqlException(grid,(SqlException)exp);

            return null;
        }

        public static object HandleOtherExption(Exception exp,object reserive)
        {
            // Only the message is written, not the stack trace or inner exceptions.
            Debug.WriteLine(exp.Message);
            return null;
        }
        #endregion
    }
}
