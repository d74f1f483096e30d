/*
 * Declares a delegate with the standard event-handler signature of sender and EventArgs.
 */
using System;

namespace WaterCost.Ixtator.Dialog.DlgInsertDetail
{
	public delegate void FuncGridDetail_DoubleClick(object sender,EventArgs e);
}
