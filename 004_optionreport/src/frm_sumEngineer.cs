/*
 * Serializable holder for one public flag, IsPrintEndSon, which defaults to false.
 */
namespace option_report
{
    using System;
    using System.Xml.Serialization;

    [Serializable]
    public class frm_sumEngineer
    {
        public bool IsPrintEndSon;

    }

}
