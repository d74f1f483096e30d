using System.Windows.Forms;
using VbLibrary;
using Business;
using MajorUI;
using C1.Win.C1FlexGrid.Util;

namespace WaterCost.Ixtator.PageControls
{
}
