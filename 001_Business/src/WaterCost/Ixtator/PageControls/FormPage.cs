using System.Windows.Forms;
using VbLibrary;
using Business;
using C1.Win.C1FlexGrid.Util;

namespace WaterCost.Ixtator.PageControls
{
}
