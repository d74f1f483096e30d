using System.Data.SqlClient;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using C1.Win.C1FlexGrid.Util;
using WaterCost.Ixtator;

namespace WaterCost.Ixtator.PageControls
{
}
