/*
 * Fixed zero-based column positions for ID, Item, GzAndAdvance and Cj, exposed as read-only
 * statics so code can index columns by name.
 */
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using C1.Win.C1FlexGrid.Util;
using WaterCost.Ixtator;
using Business.Function;
using Business.Static;
using System.Windows.Forms;

namespace Business.PrjManualCal
{
    public class PrjManualAppendCols
    {
        public readonly static int ID = 0;
        public readonly static int Item = 1;
        public readonly static int GzAndAdvance = 2;
        public readonly static int Cj = 3;
    }
}
