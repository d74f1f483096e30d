using System.Data.SqlClient;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using C1.Win.C1FlexGrid.Util;
using UI;
using Business.Function;
using C1.Win.C1FlexGrid.Calculator;

namespace WaterCost.Ixtator
{
}
