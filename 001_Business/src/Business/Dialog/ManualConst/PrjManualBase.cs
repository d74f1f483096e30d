/*
 * Builds the grid setup and stored-procedure commands for a grid of manual base values, as
 * overrides of PrjDataAccess. The select command takes no parameters and ignores row. The update
 * command adds each parameter that ParameterDefine builds from row. Both commands use the
 * inherited m_Connection.
 */
using System;
using System.Data.SqlClient;

using WaterCost.Ixtator;
using Business.Static;
using C1.Win.C1FlexGrid;

namespace Business.Dialog.ManualConst
{
	/// <summary>
	/// PrjManualBase 的摘要说明。
	/// </summary>
	public class PrjManualBase : PrjDataAccess
	{
		public PrjManualBase()
		{			
		}

		/// <summary>
		/// Returns 3, the count of the ID, GljCode and name titles that lead the caption.
		/// </summary>
		public override int DataColFrozen
		{
			get { return 3; }
		}

		public override string GridCaption
		{			
			get 
			{
				// Each title between pipes names one grid column, six in all.
				string title = "ID|GljCode|名称|Unit|枢纽工程|引水及河道工程";
				return title;
			}
		}
		
		public override SqlCommand Get_SelectCommand(object row)
		{			
			SqlCommand cmd	= new SqlCommand();
			cmd.Connection	= m_Connection;
			cmd.CommandType = System.Data.CommandType.StoredProcedure;
			cmd.CommandText = "Gs_Manual_Base_select";
			return cmd;
		}

		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand cmd		= new SqlCommand();
			cmd.Connection		= m_Connection;
			cmd.CommandType		= System.Data.CommandType.StoredProcedure;
			cmd.CommandText		= "[DBO].[Gs_Manual_Base_Update]".Trim();
			SqlParameter[] prms = ParameterDefine.get_UPDATE_MANUAL_Base(row);
			for(int i=0; i<prms.Length; i++)
				cmd.Parameters.Add(prms[i]);

			return cmd;		
		}


		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			// Base setup runs first, so the formats below are applied after it.
			base.OnBeforeShowGrid(grid);
			// Indexes are offset by ColFixed, so a data index of 0 lands just after the fixed
			// columns; 3.5 shows as 3.50.
			grid.Cols[grid.ColFixed + PrjManualBaseCols.Hinge].Format = "0.00";	// 序号的列格式要根据col常量定义修改
			grid.Cols[grid.ColFixed + PrjManualBaseCols.WaterAndRiver].Format = "0.00";
		}

		public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
		{
			base.OnDrawOwnerCell(grid, e);
		}
	}
}
