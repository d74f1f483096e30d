/*
 * Holds a prefix, a code and a table name, and joins them into one key separated by @.
 */
using System;
using System.Windows.Forms;

namespace CustomFormula
{
    public class Code2
    {
        #region Code2 成员

        public int idex = 1;
        public string preFix = "";
        public string theCode = "";

        string tableName = "";
        public Code2(string _preFix, string _theCode, string _tableName)
        {
            preFix = _preFix;
            theCode = _theCode;
            tableName = _tableName;
        }

        public string FullCode
        {
            get
            {
                // Only the prefix and code are trimmed; e.g. table "T", prefix " A ", code "01"
                // give "T@A@01".
                return tableName + "@" + preFix.Trim() + "@" + theCode.Trim();
            }
        }
        #endregion
    }
}
