/*
 * Column offsets, relative to grid.ColFixed, for a six-column table: ID, code, name, unit and two
 * coefficient columns.
 */
using System.Data.SqlClient;
using Business.Static;

namespace Business.Dialog.ManualConst
{
    public class PrjManualBaseCols
    {
        public static readonly int ID  = 0;
        public static readonly int GljCode = 1;
        public static readonly int Name  = 2;
        public static readonly int Unit = 3;
        public static readonly int Hinge = 4;
        public static readonly int WaterAndRiver = 5;
    }
}
