/*
 * Declares StepFunc, a callback that takes no arguments and returns nothing.
 */
using Business;
using Business.PrjManualCal;
using System.Data.SqlClient;

namespace Business.Dialog
{
	public delegate void StepFunc();
}
