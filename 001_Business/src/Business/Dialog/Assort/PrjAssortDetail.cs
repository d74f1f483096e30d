/*
 * Shows the detail rows of the assortment selected in a parent grid. When the parent selection is
 * invalid, it clears the grid's data rows. Otherwise it reads the code from the parent's GljCode
 * column and passes it to TheGrid.UpdateData. Get_SelectCommand builds a stored-procedure command
 * from a row value and the global ration sort ID.
 */
using System;

using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;

using WaterCost.Ixtator;
using Business.Function;


namespace Business.Dialog.Assort
{
	/// <summary>
	/// Column indices of the five fields named in GridCaption, in the same order.
	/// </summary>
	public class PrjAssortDetailCols
	{
		public static readonly int AssortCode = 0;
		public static readonly int DetailCode = 1;
		public static readonly int Name = 2;
		public static readonly int Unit = 3;
		public static readonly int Amount = 4;
	}

	public class PrjAssortDetail : PrjDataAccess
	{
		public PrjAssortDetail()
		{
			GridCaption = "AssortCode|材料代号|名称|单位|数量";
		}

		public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
		{
			// A null row becomes the string "Unknown", so @AssortCode always gets a value.
			row = ((row == null) ? "Unknown" : row);

			SqlCommand sc = new SqlCommand();
			sc.Connection = m_Connection;
			sc.CommandType = CommandType.StoredProcedure;
			sc.CommandText = "GsFoundation..PR_GljAssortDetail_SelectAllWLogic";

			// @RationSort comes from TheGlobalRationSort.ID, not from the row argument.
			SqlParameter p = new SqlParameter("@RationSort", SqlDbType.Int, 10, ParameterDirection.Input, true, 0, 0, "", System.Data.DataRowVersion.Proposed, TheGlobalRationSort.ID);
			SqlParameter p1 = new SqlParameter("@AssortCode", SqlDbType.VarChar, 20, ParameterDirection.Input, true, 0, 0, "", System.Data.DataRowVersion.Proposed, row);

			sc.Parameters.Add(p);
			sc.Parameters.Add(p1);

			return sc;
		}

		public override void OnParentGrid_SelChange(BaseGrid parendGrid, BaseGrid theGrid)
		{

			try
			{
				if (!parendGrid.IsSelectionValid())
				{
					// Removes every row after the fixed header rows, so no stale details remain.
					// For example, Fixed 1 and Count 6 removes 5 rows starting at index 1.
					TheGrid.Rows.RemoveRange(TheGrid.Rows.Fixed, TheGrid.Rows.Count - TheGrid.Rows.Fixed);


					return;
				}

				base.OnParentGrid_SelChange(parendGrid, theGrid);

				// The column indices count from the first non-fixed column. With ColFixed 1,
				// GljCode (1) reads column 2.
				object code = parendGrid[parendGrid.Row, parendGrid.ColFixed + PrjPrjAssortMainCols.GljCode];
				TheGrid.UpdateData(true, code, null);

			}
			catch (Exception exp)
			{
				ExceptionFinction.HandleOtherExption(exp, this);
			}
		}
	}
}
