using System.Data.SqlClient;
using System.Windows.Forms;
using WaterCost.Ixtator.PageControls;
using Business.PrjStepGys;
using C1.Win.C1FlexGrid;
using C1.Win.C1FlexGrid.Util;
using WaterCost.Ixtator.PageControls.StepGYS;
using VbLibrary;

namespace WaterCost.Ixtator.PageControls
{
}
