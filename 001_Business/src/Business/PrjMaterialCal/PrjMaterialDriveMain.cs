/*
 * Drives the child grid of delivery conditions that belong to the selected drive-fee row of a
 * parent grid. The four command factories bind stored procedures to the shared connection, with
 * parameters built from the row by ParameterDefine. Selecting a parent row reloads this grid
 * filtered by that row's driveSortID. New rows get the next free ConditionID and the parent's
 * driveSortID. Edits recompute the parent row's price from the database.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace Business.PrjMaterialCal
{
	public class PrjMaterialDriveMain : PrjDataAccess
	{
		public PrjMaterialDriveMain()
		{
			GridCaption ="driveSortID|ColConditionID|编号|交货条件|地点|比例(%)|money";
		}

		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand cmd =new SqlCommand();
			cmd.Connection =m_Connection;
			cmd.CommandType=CommandType.StoredProcedure;
			cmd.CommandText ="GS_MaterialDriveMain_Select";   
			SqlParameter[] parameters =Business.Static.ParameterDefine.get_SELECT_MATERIALDRIVEMAIN(row);        
			for(int i=0;i<parameters.Length ;i++)
				cmd.Parameters.Add(parameters[i]);
			return cmd;
		}

		public override SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand cmd =new SqlCommand();
			cmd.Connection =m_Connection;
			cmd.CommandType =CommandType.StoredProcedure;
			cmd.CommandText ="GS_MaterialDriveMain_Delete";   
			SqlParameter[] parameters = Business.Static.ParameterDefine.get_DELETE_MATERIALDRIVEMAIN(row);        
			for(int i=0;i<parameters.Length ;i++)
				cmd.Parameters.Add(parameters[i]);
			return cmd;
		}

		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection =m_Connection;
			cmd.CommandType =CommandType.StoredProcedure;
			cmd.CommandText ="GS_MaterialDriveMain_Update";   
			SqlParameter[] parameters = Business.Static.ParameterDefine.get_UPDATE_MATERIALDRIVEMAIN(row);        
			for(int i=0;i<parameters.Length ;i++)
				cmd.Parameters.Add(parameters[i]);
			return cmd;
		}

		public override SqlCommand Get_InsertCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection =m_Connection;
			cmd.CommandType =CommandType.StoredProcedure;
			cmd.CommandText ="GS_MaterialDriveMain_Insert";   
			SqlParameter[] parameters = Business.Static.ParameterDefine.get_INSERT_MATERIALDRIVEMAIN(row);        
			for(int i=0;i<parameters.Length ;i++)
				cmd.Parameters.Add(parameters[i]);
			return cmd;
		}

		#region 私有函数区
		/// <summary>
		/// 计算当前分类下的合价
		/// </summary>
		private void ComputeAllFee(WaterCost.Ixtator.BaseGrid grid)
		{
			try
			{

				// Sums ConditionPercent × ConditionNum / 100 over the stored conditions of the
				// parent's current drive sort and writes the result to the parent's price cell
				// with three decimals: 60% of 10 and 40% of 20 give 6 + 8 = "14.000". With no rows
				// the sum is NULL, parsing fails, and the catch leaves the price unchanged.
				int drivesortid =int.Parse(grid.ParentGrid[grid.ParentGrid.Row,grid.ParentGrid.Cols.Fixed+PrjMaterialDriveFeeCols.ColdriveSortID].ToString());
				string sql ="SELECT sum(ConditionPercent*ConditionNum/100) AS num " +" FROM {0} where driveSortID={1}";
				sql =string.Format(sql,"dbo.priceMaterialDrivemain",drivesortid);
				object v =TheModule.ExecuteScalar(CommandType.Text,sql);
				decimal d =decimal.Parse(v.ToString());
				grid.ParentGrid[grid.ParentGrid.Row,grid.ParentGrid.Cols.Fixed+PrjMaterialDriveFeeCols.ColPrice,true] =d.ToString("0.000");
			}
			catch(Exception)
			{
			}
		}

		//下一个可用的条件编码
		private int getAutoGljCode()
		{
			// The next ConditionID is the maximum over the whole table plus one, not the maximum
			// per drive sort; on an empty table the NULL maximum fails to parse, the handler is
			// called and 1 is returned.
			string cmdT ="SELECT max(ConditionID) AS num " +
				"  FROM dbo.priceMaterialDriveMain";
			object v =TheModule.ExecuteScalar(CommandType.Text,cmdT);			
			int t =0;
			try
			{
				t =int.Parse(v.ToString());
			}
			catch(Exception e)
			{
				Function.ExceptionFinction.HandleOtherExption(e,null);
			}
			return t+1;
		}
		#endregion

		#region 公共时间处理区
		public override void OnBeforeEdit(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			// The ConditionNum column cannot be edited in this grid.
			if(e.Col ==grid.ColFixed +  PrjMaterialDriveMainCols.ColConditionNum)
				e.Cancel =true;
		}

		public override void AfterEdit(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			if(e.Col ==grid.Cols.Fixed +  PrjMaterialDriveMainCols.ColConditionPercent)
				ComputeAllFee(grid);
		}

		/// <summary>
		/// Any cell change recomputes the parent price, in addition to the call AfterEdit makes for
		/// the percentage column.
		/// </summary>
		public override void OnCellChanged(WaterCost.Ixtator.BaseGrid grid, int row, int col)
		{
			ComputeAllFee(grid);
		}

		public override void OnBeforeInsertFromUI(DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed,object UserData)
		{
			// The code is fetched once, so the data row and the grid row receive the same value.
			int t =getAutoGljCode();
			if(dRow !=null)
			{
				dRow[PrjMaterialDriveMainCols.ColConditionID] =t;
				// Links the new condition to the parent's selected drive sort, the key that
				// ComputeAllFee and the reload in OnParentGrid_SelChange filter on.
				dRow[PrjMaterialDriveMainCols.ColdriveSortID] =parentGridRow[parentColFixed +  PrjMaterialDriveFeeCols.ColdriveSortID];
			}
			if(_gridRow !=null)
				_gridRow[colFixed + PrjMaterialDriveMainCols.ColConditionID] =t;
		}

		public override void OnBeforeShowGrid(WaterCost.Ixtator.BaseGrid grid)
		{
			base.OnBeforeShowGrid (grid);
			if(grid==null)
				return;
			// With no data rows there is nothing to select; otherwise the first non-fixed row
			// becomes the current row.
			if(grid.Rows.Count<=grid.Rows.Fixed)
				return;
			grid.Row =grid.Rows.Fixed;
		}

		public override void OnParentGrid_SelChange(WaterCost.Ixtator.BaseGrid grid,WaterCost.Ixtator.BaseGrid theGrid)
		{
			if(grid==null)
				return;
			// Only a row inside the data range triggers a reload of this grid for its driveSortID;
			// a load failure goes to the shared exception handler.
			if(grid.Row >=grid.Rows.Fixed && grid.Row <grid.Rows.Count)
			{
				C1.Win.C1FlexGrid.Row r =grid.Rows[grid.Row];
				try
				{
					TheGrid.UpdateData(true,r[grid.ColFixed + PrjMaterialDriveFeeCols.ColdriveSortID],null);
				}
				catch(Exception e)
				{
					Function.ExceptionFinction.HandleOtherExption(e,null);
				}
			}
		}

		public override void  OnBeforeDelete(WaterCost.Ixtator.BaseGrid grid, int row, ref bool canDelete)
		{
			base.OnBeforeDelete (grid, row, ref canDelete);
		}
		#endregion
	
	}
}
