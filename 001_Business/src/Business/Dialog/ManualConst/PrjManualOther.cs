/*
 * Defines column indexes for a three-column grid of other manual values and the PrjDataAccess
 * overrides that fill it. The caption has three titles and one column is frozen. The select
 * procedure runs without parameters. The update procedure takes parameters that ParameterDefine
 * builds from the row.
 */
using System;
using System.Data.SqlClient;

using WaterCost.Ixtator;
using Business.Static;
using C1.Win.C1FlexGrid;

namespace Business.Dialog.ManualConst
{
	/// <summary>
	/// Indexes 0 to 2 follow the order of the titles in GridCaption.
	/// </summary>
	public class PrjManualOtherCols
	{
		public static readonly int ID				= 0;
		public static readonly int Name				= 1;
		public static readonly int Value			= 2;
	}
	/// <summary>
	/// PrjManualOther 的摘要说明。
	/// </summary>
	public class PrjManualOther : PrjDataAccess
	{
		public PrjManualOther()
		{			
		}

		public override int DataColFrozen
		{
			// Returns 1, covering only the leading ID column.
			get { return 1; }
		}

		public override string GridCaption
		{			
			get 
			{
				string title = "ID|名称|数值";				
				return title;
			}
		}
		
		public override SqlCommand Get_SelectCommand(object row)
		{			
			SqlCommand cmd	= new SqlCommand();
			cmd.Connection	= m_Connection;
			cmd.CommandType = System.Data.CommandType.StoredProcedure;
			cmd.CommandText = "Gs_Manual_Other_Select";
			return cmd;
		}

		/// <summary>
		/// Parameters are added in array order; an empty array yields a command with no parameters.
		/// </summary>
		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand cmd		= new SqlCommand();
			cmd.Connection		= m_Connection;
			cmd.CommandType		= System.Data.CommandType.StoredProcedure;
			cmd.CommandText		= "[DBO].[Gs_Manual_Other_Update]".Trim();
			SqlParameter[] prms = ParameterDefine.get_UPDATE_MANUAL_Other(row);
			for(int i=0; i<prms.Length; i++)
				cmd.Parameters.Add(prms[i]);

			return cmd;		
		}


		/// <summary>
		/// Only the base setup runs; unlike the base values grid, no column format is set here.
		/// </summary>
		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			base.OnBeforeShowGrid(grid);
		}

		public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
		{
			base.OnDrawOwnerCell(grid, e);
		}
	}
}
