/*
 * Declares WhenClosed, a callback given an argument and the MultiColumnDropDown window it
 * concerns.
 */
using System;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using C1.Win.C1FlexGrid.Util;

namespace FlexMultiColumnDropDown
{
	public delegate void WhenClosed(Object par,MultiColumnDropDown win);
}
