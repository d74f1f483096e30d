/*
 * Serializable holder for two public settings: a report flag and the integer dblprice.
 */
namespace option_report
{
    using System;
    using System.Xml.Serialization;

    [Serializable]
    public class frm_option
    {
        public bool report;
        public int dblprice;

    }

}
