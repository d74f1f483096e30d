/*
 * Edits the parameter rows of one water-fee item in a child grid that is linked to a parent price
 * grid. Selecting a parent row reloads these rows using that row's material code. Editing the
 * quantity column, or a change to the _BengMachineFee or _BengNum row, runs SetWaterFee.
 * SetWaterFee finds each parameter row by its spell text through getRow and computes the fee in
 * getWaterFee. It writes the fee to the _WaterFee row and, unless the parent row is marked as
 * priced by hand, copies it into the parent's price columns.
 */
using System;
using System.Data;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using System.Data.SqlClient;

using WaterCost.Ixtator;
using Business.Function;


namespace Business.PrjDfShui
{
	/// <summary>
	/// 提供数据访问
	/// </summary>
	public class PrjSParCal:PrjDataAccess 
	{
		#region Constructors

		public PrjSParCal()
			: base()
		{
			// Nine pipe-separated headers, one per grid column in order.
			GridCaption="parID|GljCode|FldEleID|参数名称|单位|数量|备注|FldEleSPell|sort";
			m_ColIdex=new ColIdexs();
            m_ColIdex.ID = 0;
		}

		#endregion Constructors

		#region Properties
		
		/// <summary>
		///获取冻结列
		/// </summary>
		public override int DataColFrozen
		{
			get
			{
				// Keeps the first four columns fixed while scrolling; in caption order these are
				// the three ID columns and the parameter name.
				return 4;
			}
		}


		#endregion Properties

		#region GetCommand

		/// <summary>
		/// 获取查询命令
		/// </summary>
		/// <param name="row"></param>
		/// <returns></returns>
		public override System.Data.SqlClient.SqlCommand Get_SelectCommand( object row )
		{
			SqlCommand cmd=new SqlCommand();
			cmd.Connection=m_Connection;
			cmd.CommandType  = System.Data.CommandType.StoredProcedure;
			cmd.CommandText =  "[dbo].[GS_FSpar_Select]" ;
            cmd.Connection = m_Connection;
            // The row passed in supplies the procedure's parameters, and each one is added in the
            // order ParameterDefine returns them.
            SqlParameter[] parameters = Business.Static.ParameterDefine.get_SELECT_SPar(row);

			for (int i = 0; i < parameters.Length; i++)
			{
				cmd.Parameters.Add(parameters[i]);
			}
			return cmd;
		}

		/// <summary>
		/// 提供修改命令
		/// </summary>
		/// <param name="row"></param>
		/// <returns></returns>
		public override System.Data.SqlClient.SqlCommand Get_UpdateCommand( object row )
		{

			SqlCommand cmd=new SqlCommand();
			cmd.CommandType  = System.Data.CommandType.StoredProcedure;
			cmd.CommandText =  "[dbo].[GS_DPar_Update]" ;
			cmd.Connection =m_Connection;

            SqlParameter[] parameters = Business.Static.ParameterDefine.get_UPDATE_SPar(row);
			for (int i = 0; i < parameters.Length; i++)
			{
				cmd.Parameters.Add(parameters[i]);
			}

			return cmd;
		}

		#endregion GetCommand

		#region Events

		/// <summary>
		/// 当父表的当前记录改变时，执行该方法，
		/// 可以在该方法中，设置查找表和数据表的查找条件，以达到主从的访问方式
		/// </summary>
		/// <param name="grid"></param>
		/// <param name="theGrid"></param>
		public override void OnParentGrid_SelChange(BaseGrid grid,BaseGrid theGrid)
		{
			if( grid == null ) return;
			// Header rows and out-of-range selections are ignored, so no data is read when no real
			// row is selected.
			if(grid.Row < grid.Rows.Fixed || grid.Row>= grid.Rows.Count)
			{
				return;
			}

            C1.Win.C1FlexGrid.Row row = grid.Rows[grid.Row];
			try
			{
                // Reloads this grid with the rows for the material code in the selected parent
                // row, which gives the master-detail link; a failure goes to the shared exception
                // handler so that selection is not broken.
                TheGrid.UpdateData(true, row[grid.ColFixed + PrjSTreeCalCols.ColMaterialCode],null);
			}
			catch(Exception ex)
			{
				ExceptionFinction.HandleOtherExption(ex, null);
			}
		}


		/// <summary>
		/// 当表格被修改时，执行该方法
		/// </summary>
		/// <param name="grid"></param>
		/// <param name="e"></param>
		public override void AfterEdit(BaseGrid grid,RowColEventArgs e)
		{
      // Only edits to the quantity column recalculate; because _K, _WaterLostNum and
      // _MachineRepareFee keep their values in this column, editing any of them also updates the
      // fee.
      if (e.Col == grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num)
        SetWaterFee(grid);
		}

		/// <summary>
		/// 用户试图编辑单元格之前，执行该方法
		/// </summary>
		/// <param name="grid"></param>
		/// <param name="e"></param>
		public override void OnBeforeEdit(BaseGrid grid,RowColEventArgs e)
		{
      // While the parent row is flagged as priced by hand, every cell in this grid is read-only.
      if((bool)grid.ParentGrid[grid.ParentGrid.Row,grid.ParentGrid.Cols.Fixed+PrjSTreeCalCols.ColIsByHand])
        e.Cancel=true;
      // The quantities of _WaterFee, _BengMachineFee and _BengNum are also locked against typing.
      if (e.Col == grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num)
        if (e.Row == getRow("_WaterFee", grid) || e.Row == getRow("_BengMachineFee", grid) || e.Row == getRow("_BengNum", grid))
          e.Cancel = true;
		}

		public override void OnCellChanged(BaseGrid grid, int row, int col)
		{
			// Recomputes the fee when the _BengMachineFee or _BengNum row changes, even though
			// OnBeforeEdit blocks typing into their quantities.
			if(row==getRow("_BengMachineFee",grid) || row==getRow("_BengNum",grid))
				SetWaterFee(grid);
		}

		/// <summary>
		/// 在某个表格显示前，执行该方法
		/// </summary>
		/// <param name="grid"></param>
		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			if(grid==null) 
				return ;

			//设置显示的格式
            grid.Cols[grid.ColFixed + PrjSParCalCols.ColFldEle_Num ].Format = "0.000";
		}

		#endregion Events

		/// <summary>
		/// 计算水费
		/// </summary>
		/// <param name="grid"></param>
		/// <returns></returns>
		private double getWaterFee(BaseGrid grid)
		{
			double returnValue=0.0;
			double m_BengMachineFee=0.0;
			double m_BengNum=0.0;
			double m_K=0.0;
			double m_WaterLostNum=0.0;
			double m_MachineRepareFee=0.0;
			try
			{
                // Each input is read from the quantity column of the row found by its spell text;
                // a blank or non-numeric cell counts as zero.
                m_BengMachineFee = double.Parse(grid[getRow("_BengMachineFee", grid), grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num].ToString());
			}
			catch(Exception)
			{
				m_BengMachineFee=0.0;
			}

			try
			{
                m_K = double.Parse(grid[getRow("_K", grid), grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num].ToString());
				// A zero or unreadable _K becomes 0.8 and is written back to the grid, so the
				// divisor is not zero and the user sees the default that was used.
				if(Math.Abs(m_K)<=0.0000001)
				{
					m_K=0.8;
                    grid[getRow("_K", grid), grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num, true] = 0.8;
				}
			}
			catch(Exception)
			{
				m_K=0.8;
                grid[getRow("_K", grid), grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num, true] = 0.8;
			}

			try
			{
                m_WaterLostNum = double.Parse(grid[getRow("_WaterLostNum", grid), grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num].ToString());
				// A loss of 100 percent or more would make the last divisor zero or negative, so
				// it is treated as no loss.
				if(m_WaterLostNum>=100.0)
					m_WaterLostNum=0.0;
			}
			catch(Exception)
			{
				m_WaterLostNum=0.0;
			}

			try
			{
                m_BengNum = double.Parse(grid[getRow("_BengNum", grid), grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num].ToString());
			}
			catch(Exception)
			{
				m_BengNum=0.0;
			}

			try
			{
                m_MachineRepareFee = double.Parse(grid[getRow("_MachineRepareFee", grid), grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num].ToString());
			}
			catch(Exception)
			{
				m_MachineRepareFee=0.0;
			}
			
			// With no _BengNum the fee is zero rather than a division by zero. Example: fee 100,
			// count 50, K 0.8, loss 20 and repair 0.5 give 100/(50*0.8)=2.5, then 2.5/0.8=3.125,
			// then 3.125+0.5=3.625.
			if(Math.Abs(m_BengNum)<=0.0000001)
				returnValue=0.0;
			else
				returnValue=m_BengMachineFee/(m_BengNum*m_K)/(1-m_WaterLostNum/100.0)+m_MachineRepareFee;
            return returnValue;
		}


		private int getRow(string strSpell,BaseGrid grid)
		{
			int returnValue=-1;
			// Scans every row, fixed rows included, and returns the first row whose trimmed spell
			// text exactly equals strSpell (case-sensitive), or -1 when no row matches.
			for(int row=0;row<grid.Rows.Count;row++)
			{
                string strSpell1 = grid[row, grid.Cols.Fixed + PrjSParCalCols.ColFldEle_SPell].ToString().Trim();
				if(strSpell1.Equals(strSpell))
				{
					returnValue=row;
					break;
				}
			}
			return returnValue;
		}

		/// <summary>
		/// 设置水费
		/// </summary>
		/// <param name="grid"></param>
		public void SetWaterFee(BaseGrid grid)
		{
			double waterFee=getWaterFee(grid);

            // The computed fee is stored in the _WaterFee row before the parent grid is changed.
            grid[getRow("_WaterFee", grid), grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num, true] = waterFee;
            double baseprice = 0.0;
           
			try
			{
                // Base price of the parent's current row; an unreadable value counts as zero.
                baseprice = double.Parse(grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjSTreeCalCols.ColBaseprice].ToString());
			}
			catch(Exception)
			{
				baseprice=0.0;
			}
			


            // A parent row priced by hand keeps its own price. Otherwise price gets the fee and
            // base-and-price gets fee plus base price, for example 3.625 + 10 = 13.625.
            if (!bool.Parse(grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjSTreeCalCols.ColIsByHand].ToString()))
            {
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjSTreeCalCols.Colprice, true] = waterFee;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjSTreeCalCols.ColbaseAndPrice, true] = waterFee + baseprice;
            }
		}

		public override void OnDrawOwnerCell(BaseGrid grid,OwnerDrawCellEventArgs e)
		{
			try
			{
				base.OnDrawOwnerCell(grid,e);

				// Bounds are checked after the base drawing so that only real data cells are
				// altered.
				if(e.Row<grid.Rows.Fixed || e.Row>= grid.Rows.Count)
					return;
				if(e.Col<0 || e.Col>= grid.Cols.Count)
					return;
                if (e.Col == grid.ColFixed + PrjSParCalCols.ColFldEle_Num)
                {
                    decimal num = Decimal.Parse(grid[e.Row, e.Col].ToString());
                    // Quantities within 0.00001 of zero draw as empty text; a non-numeric cell
                    // throws, the exception is swallowed, and the cell keeps the base text.
                    if (Math.Abs(num) <= 0.00001m)
                        e.Text = "";
                }
			}
			catch(Exception)
			{
			}
		}
	}

}
