/*
 * Sets up a detail grid that shows yearly money flow for the row selected in a parent grid. When
 * the parent selection changes, the grid is reloaded with a key made of that row's sort ID and
 * tree ID, and a status label kept in the grid's UserData is updated. The caption chooses column
 * headers from the parent's sort ID, fills in the money unit, and renames the first N YP columns
 * as year labels, where N is the stored yearsum. The draw and before-edit hooks blank zero values
 * and decide which cells can be edited. They base this on the parent's sort ID and tree ID, the
 * row's money sort, and whether the parent row is a leaf.
 */
using System;
using System.Data;
using System.Collections;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using C1.Win.C1Command;
using WaterCost.Ixtator;
using Business.Function;
using Business.Static;

namespace Business.PrjMoneyYyear
{
	public class PrjMoneyFlowDetail : PrjDataAccess
	{
		public PrjMoneyFlowDetail()
		{
		}
		#region 重载函数
		public override string GridCaption
		{
			get
			{
				// Falls back to sort ID 1 when the parent cell is missing or is not an integer.
				int tempint =1;
				try
				{
					tempint = int.Parse(TheGrid.ParentGrid[TheGrid.ParentGrid.Row, TheGrid.ParentGrid.Cols.Fixed+PrjMoneyFlowCols.colSortID].ToString());
				}
				catch(Exception)
				{
					tempint = 1;
				}
				string tempstr = "";
				// Sort IDs 1–4 label column 6 as 比例. Sort IDs 5 and 6 label column 7 as 到货周期. Any
				// other ID keeps the raw field names in both columns.
				switch(tempint)
				{
					case 1:
					case 2:
					case 3:
					case 4:
						tempstr = "SortID|TreeID|TreeCode|编号|工程或费用名称|投资合计({0}元)|比例|fixturenum|YP1|YP2|YP3|YP4|YP5|YP6|YP7|YP8|YP9|YP10|YP11|YP12|YP13|YP14|YP15|YP16|YP17|YP18|YP19|YP20|YP21|YP22|YP23|YP24|YP25|moneysort|备注";
						break;
					case 5:
					case 6:
						tempstr = "SortID|TreeID|TreeCode|编号|工程或费用名称|投资合计({0}元)|somepercent|到货周期|YP1|YP2|YP3|YP4|YP5|YP6|YP7|YP8|YP9|YP10|YP11|YP12|YP13|YP14|YP15|YP16|YP17|YP18|YP19|YP20|YP21|YP22|YP23|YP24|YP25|moneysort|备注";
						break;
					default:
						tempstr = "SortID|TreeID|TreeCode|编号|工程或费用名称|投资合计({0}元)|somepercent|fixturenum|YP1|YP2|YP3|YP4|YP5|YP6|YP7|YP8|YP9|YP10|YP11|YP12|YP13|YP14|YP15|YP16|YP17|YP18|YP19|YP20|YP21|YP22|YP23|YP24|YP25|moneysort|备注";
						break;
				}
				// The {0} placeholder stays empty when the calculation unit is 1. For any other
				// unit it becomes 万.
				if(Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - 1.0M) < 0.00001M)
					tempstr=string.Format(tempstr, "");
				else
					tempstr=string.Format(tempstr, "万");

				// Reads yearsum from the first row of ProjTableYearSetup. If there is no row, the
				// value is null, or it is not an integer, the default of 1 is kept.
				int nincreasestatus  = 1;
				try
				{
					string nincreasestatussql="Select top 1 yearsum from DBO.ProjTableYearSetup";
					object nincreasestatuso=TheModule.ExecuteScalar(CommandType.Text,nincreasestatussql);
					nincreasestatus=int.Parse(nincreasestatuso.ToString());
				}
				catch(Exception)
				{
					nincreasestatus=1;
				}

				return getCaptionMoneyShow(nincreasestatus,tempstr);
			}
		}

		/// <summary>
		/// The first five data columns stay frozen while the year columns scroll.
		/// </summary>
		public override int DataColFrozen
		{
			get
			{
				return 5;
			}
		}

		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand command = new SqlCommand();
			command.Connection = m_Connection;
			command.CommandType = CommandType.StoredProcedure;
			command.CommandText = "GS_MoneyFLow_detail_Select";
			SqlParameter[] myParameters = ParameterDefine.get_SELECT_MoneyFlow(row);
			for(int i=0;i<myParameters.Length;i++)
				command.Parameters.Add(myParameters[i]);
			return command;
		}

		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand command = new SqlCommand();
			command.Connection = m_Connection;
			command.CommandType = CommandType.StoredProcedure;
			command.CommandText = "GS_MoneyFLow_detail_Update";
			SqlParameter[] myParameters = ParameterDefine.get_UPDATE_MoneyFlow(row);
			for(int i=0;i<myParameters.Length;i++)
				command.Parameters.Add(myParameters[i]);
			return command;
		}

		public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
		{
			try
			{
				int colFixed= grid.ColFixed;

				// All three parses are inside the try. If any key cell is not an integer, the
				// catch swallows the error and the cell is drawn with its default text.
				int moneytyp=int.Parse(grid[e.Row,colFixed+PrjMoneyFlowDetailCols.colmoneysort].ToString());
				int treecode=int.Parse(grid[e.Row,colFixed+PrjMoneyFlowDetailCols.colTreecode].ToString());
				int sortid=int.Parse(grid[e.Row,colFixed+PrjMoneyFlowDetailCols.colSortID].ToString());

				// The cast to decimal throws when the cell holds anything else. That ends every
				// remaining rule for this cell.
				if(e.Col>=colFixed+PrjMoneyFlowDetailCols.colYP1 && e.Col<=colFixed+PrjMoneyFlowDetailCols.colYP25
					||e.Col==colFixed+PrjMoneyFlowDetailCols.colSomeperccent)
					if (Math.Abs((decimal)grid[e.Row,e.Col])<0.00001M)
						e.Text="";

				if(sortid==5 || sortid==6)
					if(moneytyp==1 && e.Col==colFixed+PrjMoneyFlowDetailCols.colfitureyear)
						e.Text="";

				// These tree-code -100 rows with money sorts 1, 2, 3, 6 and 8 are the same rows
				// that OnBeforeEdit locks at the end. The grey background marks them.
				if(treecode==-100 && e.Col==colFixed+PrjMoneyFlowDetailCols.colSomeperccent)
				{
					switch(moneytyp)
					{
						case 1:
						case 2:
						case 3:
						case 6:
						case 8:
							grid.GetCellRange(e.Row,e.Col).StyleNew.BackColor=Color.Gray;
							break;
					}
				}
			}
			catch(Exception )
			{

			}
		}

		private string getCaptionMoneyShow(int year, string oldCaption)
		{
			string pattern = @"YP[0-9]+";
			Regex reg = new Regex(pattern, RegexOptions.Compiled);
			MatchCollection matches = reg.Matches(oldCaption);
			// Runs min(match count, year) times, from the last match back to the first, so each
			// earlier match index stays valid after a replacement. Example: with year = 3, YP3,
			// YP2 and YP1 become 第3年, 第2年 and 第1年. YP4 to YP25 keep their names. A year of 0 or
			// less changes nothing.
			for (int i = (matches.Count < year ? matches.Count : year) - 1; i >= 0; i--)
			{
				string newCpatIon = "第" + (i + 1) + "年";
				oldCaption = CommonCSharp.Function.ReplaceStringRange(oldCaption, newCpatIon, matches[i].Index, matches[i].Length);
			}

			return oldCaption;
		}
		public override void OnParentGrid_SelChange(BaseGrid parendGrid, BaseGrid theGrid)
		{
			if(parendGrid==null)
				return;
			if(parendGrid.Row<parendGrid.Rows.Fixed || parendGrid.Row>=parendGrid.Rows.Count)
				return;
			Row row = parendGrid.Rows[parendGrid.Row];

			// If the parse fails, -9000 stays in place and is passed on in the reload key.
			int manysort= -9000;
			int treecode=-9000;
			try
			{
				manysort=int.Parse(row[parendGrid.ColFixed+PrjMoneyFlowCols.colSortID].ToString());
				treecode=int.Parse(row[parendGrid.ColFixed+PrjMoneyFlowCols.colTreeID].ToString());
			}
			catch(Exception ){}

			ArrayList myKey = new ArrayList();
			myKey.Add(manysort);
			myKey.Add(treecode);
			try
			{
				// The key order is sort ID, then tree ID.
				TheGrid.UpdateData(true,myKey,null);
			}
			catch(Exception ex)
			{
				Business.Function.ExceptionFinction.HandleOtherExption(ex,null);
			}

			// The cast expects UserData to hold a Label.
			System.Windows.Forms.Label statusLabel=(System.Windows.Forms.Label)TheGrid.UserData;

			if(treecode==-100)
			{
				statusLabel.Text="资金流详细: 当前可输入或修改建筑工程和安装工程各项比例参数";
				statusLabel.ForeColor = Color.Red;
			}
			else
			{
				// A leaf parent row with sort 5 or 6 shows the arrival-cycle hint and returns
				// early. Every other row falls through to the plain black label.
				if(IshaveNoSon(row))
					if(manysort==5 || manysort==6)
					{
						statusLabel.Text="资金流详细: 当前可输入或修改设备到货周期参数";
						statusLabel.ForeColor = Color.Red;
						return;
					}
				statusLabel.Text="资金流详细:";
				statusLabel.ForeColor = Color.Black;
			}

		}
		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			base.OnBeforeEdit (grid, e);
			#region 限制GRID的编辑权限
			if(grid.ParentGrid.Row<grid.ParentGrid.Rows.Fixed || grid.ParentGrid.Row>=grid.ParentGrid.Rows.Count)
				return;
			Row row = grid.ParentGrid.Rows[grid.ParentGrid.Row];
			// This parse is outside the try. A non-integer money sort throws out of the handler.
			int moneytype=int.Parse(grid[grid.Row,grid.Cols.Fixed+PrjMoneyFlowDetailCols.colmoneysort].ToString());
			int manysort= -9000;
			int treecode=-9000;
			try
			{
				manysort=int.Parse(row[grid.ParentGrid.ColFixed+PrjMoneyFlowCols.colSortID].ToString());
				treecode=int.Parse(row[grid.ParentGrid.ColFixed+PrjMoneyFlowCols.colTreeID].ToString());
			}
			catch(Exception ){}
			// The later rules override this one, so the order of the steps decides the final
			// Cancel. Here a non-leaf parent locks every column except name and code.
			if(e.Col!=grid.Cols.Fixed+PrjMoneyFlowDetailCols.colname 
				&& e.Col!=grid.Cols.Fixed+PrjMoneyFlowDetailCols.colcode
				&& (!IshaveNoSon(row)))
				e.Cancel = true;

			if(e.Col==grid.Cols.Fixed+PrjMoneyFlowDetailCols.colSomeperccent 
				|| e.Col==grid.Cols.Fixed+PrjMoneyFlowDetailCols.colfitureyear
				|| e.Col==grid.Cols.Fixed+PrjMoneyFlowDetailCols.coltotalMoney)
				e.Cancel = true;

			// Reopens the percent column for tree ID -100 with sort 1, even when the parent row is
			// not a leaf.
			if(treecode==-100 && manysort==1 && e.Col==grid.Cols.Fixed+PrjMoneyFlowDetailCols.colSomeperccent)
				e.Cancel = false;

			// Reopens the arrival-cycle column only for leaf parents with sort 5 or 6 and money
			// sort 2.
			if(IshaveNoSon(row))
				if(manysort==5 || manysort==6)
					if(moneytype==2 && e.Col==grid.Cols.Fixed+PrjMoneyFlowDetailCols.colfitureyear)
						e.Cancel = false;

			// The year columns are locked after the reopen rules, so they can never be edited
			// here.
			if(e.Col >= grid.Cols.Fixed+PrjMoneyFlowDetailCols.colYP1 && e.Col<=grid.Cols.Fixed+PrjMoneyFlowDetailCols.colYP25)
				e.Cancel = true;
			// This runs last, so these money sorts under tree ID -100 stay locked whatever the
			// earlier rules set.
			if(treecode==-100)
				switch(moneytype)
				{
					case 1:
					case 2:
					case 3:
					case 6:
					case 8:
						e.Cancel = true;
						break;
				}
			#endregion
		}

		#endregion

		#region 内部函数
		private bool IshaveNoSon(Row row)
		{
			return TreeFunction.NodeIsLeaf(row.Node);
		}

		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			base.OnBeforeShowGrid (grid);
			// The memo column offers an empty choice and 次要设备.
			grid.Cols[grid.ColFixed+PrjMoneyFlowDetailCols.colMemo].ComboList="||次要设备";
		}
		#endregion
	}
}
