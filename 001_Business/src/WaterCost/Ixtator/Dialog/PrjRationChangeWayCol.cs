/*
 * Holds fixed column indexes, 0 to 4, for a grid of ration change ways and their selection flag.
 */
using Business;

namespace WaterCost.Ixtator.Dialog
{
    public class PrjRationChangeWayCol
    {
        public static readonly int Calchangewayid = 0;
        public static readonly int Calmainid = 1;
        public static readonly int calwayname = 2;
        public static readonly int Calnumber = 3;
        public static readonly int calISselect = 4;
    }
}
