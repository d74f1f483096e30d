/*
 * Declares RowDoubleClicked, a callback given a grid Row and an int colFixed.
 */
using System.Data.SqlClient;
using System.Windows.Forms;
using VbLibrary;
using Business.PrjStepGys;
using C1.Win.C1FlexGrid;

namespace WaterCost.Ixtator.PageControls.StepGYS
{
	public delegate void RowDoubleClicked(Row row,int colFixed);
}
