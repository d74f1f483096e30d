/*
 * Keeps a tree of cost rows in a grid consistent: each row holds an amount, installation and
 * equipment unit prices and their totals. Edits, node moves, deletes, inserts, and price or
 * drive-fee selection call StartAggrate. When the real-time checkbox is ticked, it has
 * TreeFunction.AggreteNode hand each sibling group to AggreteFunction, then saves the top row's
 * totals through StepFee. Calculation bases may be numbers, placeholders filled from the fees of
 * rows above, or user codes that are resolved to tree IDs and then to values in PricesFee and
 * FixtureFee. OnBeforeShowGrid fills the col* index fields, so it must run before any aggregation
 * or edit handling.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;

using C1.Win.C1FlexGrid;
using Business;

using TELLEBEXFunction = CommonCSharp.Function;
using CommonCSharp;
using C1.Win.C1Command;
using UI;
using Business.Function;
using Business.EngineePrice;
using Business.SBDriveFee;
using VbLibrary.DataLayer;
using Business.Static;
using Business.Dialog.DlgDic;

namespace Business.PrjStepGys
{
	/// <summary>
	/// SortID and TableName are virtual, so a derived page can choose which ProjTableSort row its
	/// fee queries, StepFee saves and price codes use.
	/// </summary>
	public class BasePrjStepGys : PrjDataAccess
	{
		protected StepFee TheStepFee=null;
		/// <summary>
		/// The col* fields hold absolute grid column indices (ColFixed plus the PrjStepGysCols
		/// offset). They stay 0 until OnBeforeShowGrid assigns them, and every aggregation, drawing
		/// and edit helper that reads them depends on that assignment having happened.
		/// </summary>
		protected int colIsSum=0;
		protected int colUnit=0;
		protected int colPrice=0;
		protected int colFixPrice=0;
        protected int colTotal = 0;
        protected int colFixTotal = 0;
		protected int colAmount=0;
		protected int colCalBase=0;
		protected int colPriceID=0;
		protected int colPriceCode=0;
		protected int colPriceType=0;
		/// <summary>
		/// Maps a tree ID string to that row's installation total multiplied by PriceBase.
		/// getPricesForID refills it and ParseFormulaTreeID2Value reads it, so it must be refreshed
		/// before formula references are turned into values.
		/// </summary>
		protected System.Collections.Hashtable		PricesFee=new System.Collections.Hashtable();
		/// <summary>
		/// Maps a tree ID string to that row's equipment total multiplied by PriceBase. It is
		/// refreshed with PricesFee and is chosen for formula patterns that mention 设备费.
		/// </summary>
		protected System.Collections.Hashtable		FixtureFee=new System.Collections.Hashtable();
		/// <summary>
		/// Lets OnBeforeShowGrid attach the RowColChange, COMM_SUM click and SelChange handlers
		/// only once per instance. Without it, each showing of the grid would add another
		/// subscription, and a single click would toggle the sum flag several times.
		/// </summary>
		private bool Advised=false;
		
		public BasePrjStepGys()
		{
			// There are two caption lines separated by a newline. Each has 19 pipe-separated
			// cells, so the header cells line up column by column with the data columns.
			GridCaption="SortID|TreeID|TreeCode|编号|名称|selfnumber|单位|数量|计算基础|设备费|PriceID|单价|设备合计|合计|工程类别|备注|IsMainFixture|单价编号|colDriveFeeID\n"+
								"SortID|TreeID|TreeCode|\tA|   B|selfnumber|   C|   D|       E|     F|PriceID|   G|       H|   I|工程类别|   J|IsMainFixture|K|colDriveFeeID";
			// Tells the inherited tree handling which data columns hold the tree ID and the tree
			// code.
			m_ColIdex = new ColIdexs();
			m_ColIdex.ID =PrjStepGysCols.colTreeID;
			m_ColIdex.TreeCode=PrjStepGysCols.colTreeCode;
		}

		/// <summary>
		/// Fixed at 5 for every instance of this page, whatever the grid's actual column count.
		/// </summary>
		public override int DataColFrozen
		{
			get
			{
				return 5;
			}
		}

		/// <summary>
		/// Each Get_*Command method builds a stored-procedure command on m_Connection and copies in
		/// the parameters that ParameterDefine builds from the row. The command is returned without
		/// being executed.
		/// </summary>
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand ret=new SqlCommand();
			ret.Connection=m_Connection;
			ret.CommandType=CommandType.StoredProcedure;
			ret.CommandText="GS_StepGys_Select";
			SqlParameter[] parms=Business.Static.ParameterDefine.get_SELECT_SetpGys(row);
			for(int i=0;i<parms.Length;i++)
				ret.Parameters.Add(parms[i]);

			return ret;
		}

		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand ret=new SqlCommand();
			ret.Connection=m_Connection;
			ret.CommandType=CommandType.StoredProcedure;
			ret.CommandText="[DBO].[GS_StepGys_Update]".Trim();

			SqlParameter[] parms=Business.Static.ParameterDefine.get_UPDATE_StepGys(row);
			for(int i=0;i<parms.Length;i++)
				ret.Parameters.Add(parms[i]);

			return ret;
		}

		public override SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand ret=new SqlCommand();
			ret.Connection=m_Connection;
			ret.CommandType=CommandType.StoredProcedure;
			ret.CommandText="[DBO].[GS_StepGys_Delete]";

			SqlParameter[] parms=Business.Static.ParameterDefine.get_DELETE_StepGys(row);
			for(int i=0;i<parms.Length;i++)
				ret.Parameters.Add(parms[i]);

			return ret;
		}

		public override SqlCommand Get_InsertCommand(object row)
		{
			SqlCommand ret=new SqlCommand();
			ret.Connection=m_Connection;
			ret.CommandType=CommandType.StoredProcedure;
			ret.CommandText="[DBO].[GS_StepGys_Insert]";

			SqlParameter[] parms=Business.Static.ParameterDefine.get_INSERT_SetpGys(row);
			for(int i=0;i<parms.Length;i++)
				ret.Parameters.Add(parms[i]);

			return ret;
		}
		/// <summary>
		/// Returns 1 when the project's CalcluteUnit is 1 within 0.00001, and 10000 for any other
		/// value. Grid totals are stored divided by this factor and are multiplied back when
		/// compared with raw fees. For example, amount 3 times price 5000 is 15000, which is stored
		/// as 1.5 when PriceBase is 10000.
		/// </summary>
		public double PriceBase
		{
			get
			{
				if(Math.Abs(TheModule.m_PrjProperty.CalcluteUnit-(decimal)1)<(decimal)0.00001)
					return 1;
				else
					return (double)10000;
			}
		}

		/// <summary>
		/// Sums SortTotal over the ProjTableSort rows for this page's SortID. ISNULL makes the
		/// result 0 when no row matches, so the parse never sees an empty value. The sum is then
		/// scaled by PriceBase.
		/// </summary>
		public	virtual double FoundationSetupFee
		{
			get
			{
				String sql="SELECT ISNULL(SUM(SortTotal), 0) AS total FROM ProjTableSort WHERE (SortID ={0})";
				sql=String.Format(sql,SortID);
				object val=TheModule.ExecuteScalar(CommandType.Text,sql);
				return (double.Parse(val.ToString()))*PriceBase;
			}
		}

		/// <summary>
		/// Same query and scaling as FoundationSetupFee, but over SortFixtureTotal.
		/// </summary>
		public	virtual double SbFee
		{
			get
			{
				String sql="SELECT ISNULL(SUM(SortFixtureTotal), 0) AS total FROM ProjTableSort WHERE (SortID ={0})";
				sql=String.Format(sql,SortID);
				object val=TheModule.ExecuteScalar(CommandType.Text,sql);
				return (double.Parse(val.ToString()))*PriceBase;
			}
		}

		/// <summary>
		/// Adds both total columns across the four list types. The fifth IN slot is filled with -1,
		/// so it only matches rows whose SortID is -1.
		/// </summary>
		public	virtual double AllFee
		{
			get
			{
				String sql="SELECT ISNULL(SUM(SortFixtureTotal), 0) + ISNULL(SUM(SortTotal), 0) AS AllFee FROM ProjTableSort where SortID in ({0},{1},{2},{3},{4})";
				sql=String.Format(sql,Static.EngineeListType.Foundation,Static.EngineeListType.MachineFix,Static.EngineeListType.SteelFix,Static.EngineeListType.TempFee,-1);
				object val=TheModule.ExecuteScalar(CommandType.Text,sql);
				return (double.Parse(val.ToString()))*PriceBase;
			}
		}

		/// <summary>
		/// Collects the equipment and installation fees of leaf rows that lie above the given row
		/// in grid order. Each total is rounded to 2 decimals before it is added. For example,
		/// leaves with installation totals 1.234 and 2.5 give 3.73, which becomes 37300 when
		/// PriceBase is 10000. CalcluteCalBaseForRow uses the results to fill placeholders.
		/// </summary>
		protected virtual void GetCurrentFoundationSbFee(int row,ref double selfSbFee,ref double selfInstFee)
		{
			WaterCost.Ixtator.BaseGrid theGrid=TheGrid;
			selfSbFee=0;
			selfInstFee=0;
            // The loop starts one past the first data row, so the topmost row, whose totals
            // AggreteAllTotalNode saves as the page total, is never counted. It stops before the
            // given row, so only rows above it contribute.
            for (int i = theGrid.Rows.Fixed + 1; i < row && i < theGrid.Rows.Count; i++)
			{
				//只做实体项求和
				if(!Function.TreeFunction.NodeIsLeaf(theGrid.Rows[i].Node))
					continue;

				double instTotal=TELLEBEXFunction.ToDouble(theGrid[i,colTotal],0,false);
				double sbTotal=TELLEBEXFunction.ToDouble(theGrid[i,colFixTotal],0,false);
				// Rounding each row first makes the sum match the two-decimal figures shown in the
				// grid rather than the unrounded cell values.
				instTotal=Math.Round(instTotal,2);
				sbTotal=Math.Round(sbTotal,2);
				selfSbFee=TELLEBEXFunction.Add(selfSbFee,sbTotal);
				selfInstFee=TELLEBEXFunction.Add(selfInstFee,instTotal);
			}
			// The grid holds totals divided by PriceBase, so the sums are scaled back to raw
			// amounts before they are substituted into a formula.
			selfSbFee=selfSbFee*PriceBase;
			selfInstFee=selfInstFee*PriceBase;
		}

		/// <summary>
		/// Recomputes the whole tree that contains the current row, then stores the top row's
		/// totals. An exception is passed to the grid exception handler, except a
		/// ThreadAbortException, which ends the method silently.
		/// </summary>
		public void AggreteAllTotalNode()
		{
			try
			{
				DateTime start=DateTime.Now;
				WaterCost.Ixtator.BaseGrid theGrid=TheGrid;
                // The column order {fixCol, instCol} passed below fixes the result layout in
                // AggreteFunction and AggrateSumRow: index 0 is the equipment total and index 1 is
                // the installation total.
                int instCol = theGrid.Cols.Fixed + PrjStepGysCols.colTotal;
                int fixCol = theGrid.Cols.Fixed + PrjStepGysCols.colFixtureTotal;
                // Aggregation starts from the topmost ancestor of the current row, so every branch
                // of that tree is recalculated, not only the edited one.
                Node node = TreeFunction.GetTopMostParent(theGrid.Rows[theGrid.Row].Node);
				System.Collections.ArrayList errRows=new System.Collections.ArrayList();
				Business.Function.AggreteMultiColsFunction aggreteFunc=new  Business.Function.AggreteMultiColsFunction(AggreteFunction);
				
				Function.TreeFunction.AggreteNode(theGrid,node,new int[]{fixCol,instCol},0,true,aggreteFunc,ref errRows);
				// After aggregation, the first data row holds the grand totals. They are copied
				// into a new StepFee for this SortID and saved. Multi with factor 1 turns each
				// cell into a double.
				StepFee sf=new StepFee(TheModule,SortID,PriceBase);
				sf.SetupFee=(double)TELLEBEXFunction.Multi(TheGrid.Rows[TheGrid.Rows.Fixed][colTotal],1);
				sf.SbFee=(double)TELLEBEXFunction.Multi(TheGrid.Rows[TheGrid.Rows.Fixed][colFixTotal],1);
				sf.Save();
				// Forces a repaint so that values written through the grid indexer appear at once.
				TheGrid.Invalidate();
				DateTime end=DateTime.Now;
				TimeSpan tt=start-end;
				System.Diagnostics.Debug.WriteLine("开始("+start+")到结束("+end+")的时间:"+tt);
			}
			catch(Exception exp)
			{
				// A thread abort is not reported; every other failure goes to the grid exception
				// handler.
				if(exp is System.Threading.ThreadAbortException)
					return;

				Business.Function.ExceptionFinction.HandleBaseGridExption(TheGrid,exp);
			}
		}

		/// <summary>
		/// Returns 1 here. The value is used in the fee queries, in StepFee and in choosing the
		/// price-code prefix and price type.
		/// </summary>
		public virtual int SortID
		{
			get{return 1;}
		}

		/// <summary>
		/// A sum row receives the sums accumulated since the previous sum row, and the accumulators
		/// are then reset. AggreteFunction adds the sum row's own totals back afterwards, so each
		/// sum row shows a running total. For example, siblings A (2,3), B (1,4), Sum1, C (5,0),
		/// Sum2 give Sum1 = (3,7) and Sum2 = (8,7).
		/// </summary>
		private void AggrateSumRow(Row row,double[] result)
		{
			//合计行
			WaterCost.Ixtator.BaseGrid theGrid=TheGrid;
			theGrid[row.Index,colFixTotal,true]=result[0];
			theGrid[row.Index,colTotal,true]=result[1];
			
			// Sum rows carry no unit, price, amount or calculation base, so these are cleared to
			// keep them from feeding CalcuteRowSel or being drawn.
			theGrid[row.Index,colPrice,true]=0;
			theGrid[row.Index,colFixPrice,true]=0;
			theGrid[row.Index,colUnit,true]="";
			theGrid[row.Index,colAmount,true]=0;
			theGrid[row.Index,colCalBase,true]="";
			result[0]=0;
			result[1]=0;
		}

		/// <summary>
		/// Only blanks the per-unit fields of a parent row. Its total cells are left unchanged, and
		/// CalcuteRowSel skips non-leaf rows, so whatever those cells already hold is what gets
		/// added to the group sums.
		/// </summary>
		private void AggrateNotLeafRow(Row row,double[] result)
		{
			//非叶子节点
			WaterCost.Ixtator.BaseGrid theGrid=TheGrid;
			theGrid[row.Index,colPrice,true]=0;
			theGrid[row.Index,colFixPrice,true]=0;
			theGrid[row.Index,colUnit,true]="";
			theGrid[row.Index,colAmount,true]=0;
			theGrid[row.Index,colCalBase,true]="";
		}

		/// <summary>
		/// A drive-fee row takes as its amount the equipment fees accumulated from siblings above
		/// it, scaled by PriceBase, and its unit is forced to %. CalcuteRowSel then applies the
		/// price as a percentage. For example, an equipment base of 3.5 becomes amount 35000, and a
		/// fixture price of 2 gives a fixture total of 35000×2/10000×0.01 = 0.07.
		/// </summary>
		private void AggrateDriveFeeRow(Row row,ref double sbFeeNotDriveFee,ref double sbFeeNotInstall)
		{
			//运杂费行
			WaterCost.Ixtator.BaseGrid theGrid=TheGrid;
			theGrid[row.Index,colUnit,true]="%";
			theGrid[row.Index,colAmount,true]=sbFeeNotDriveFee*PriceBase;
			theGrid[row.Index,colCalBase,true]=(sbFeeNotDriveFee*PriceBase).ToString();
			CalcuteRowSel(row);
			// The row's rounded equipment total is subtracted from both running bases.
			// AggreteFunction then adds the same total back, so the drive-fee row does not raise
			// the base seen by later percentage rows.
			object o=theGrid[row.Index,colFixTotal];
			o=System.Math.Round(double.Parse(o.ToString()),2);
			sbFeeNotDriveFee=TELLEBEXFunction.Sub(sbFeeNotDriveFee,o);
			sbFeeNotInstall=TELLEBEXFunction.Sub(sbFeeNotInstall,o);
		}

		/// <summary>
		/// Used for rows bound to a price and for hand-entered % installation rows. Only when the
		/// unit is % is the amount replaced by the running installation base times PriceBase. The
		/// calculation-base cell receives the base without that factor. The running bases are not
		/// changed here.
		/// </summary>
		private void AggrateInstFeeRow(Row row,ref double sbFeeNotDriveFee,ref double sbFeeNotInstall)
		{
			//安装费行
			WaterCost.Ixtator.BaseGrid theGrid=TheGrid;
			if("%".Equals(row[colUnit]))
			{
				theGrid[row.Index,colAmount,true]=sbFeeNotInstall*PriceBase;
				theGrid[row.Index,colCalBase,true]=sbFeeNotInstall.ToString();
			}
			CalcuteRowSel(row);
			object o=theGrid[row.Index,colFixTotal];
			o=System.Math.Round(double.Parse(o.ToString()),2);
		}

		/// <summary>
		/// Evaluates the row's calculation-base formula. If evaluation reports failure, the amount
		/// is set to 0 so the row's totals become 0.
		/// </summary>
		private void AggrateNotConstRow(Row row)
		{
			//非常数行
			WaterCost.Ixtator.BaseGrid theGrid=TheGrid;
			double amount=(double)0;
			if(CalcluteCalBaseForRow(row,ref amount))
			{
				theGrid[row.Index,colAmount,true]=amount;
			}
			else{
				theGrid[row.Index,colAmount,true]=(double)0;
			}
		}

		/// <summary>
		/// Only leaf rows that are not sum rows are priced. Each total is amount × price /
		/// PriceBase, times 0.01 when the unit is %, rounded to 2 decimals. For example, amount 200
		/// × price 35.5 with PriceBase 1 gives 7100.00, and a % row with amount 50000 and price 3
		/// gives 1500.00.
		/// </summary>
		private void CalcuteRowSel(Row row)
		{
			if(Issum(row))
				return;
			if(!IshaveNoSon(row))
				return;

			WaterCost.Ixtator.BaseGrid theGrid=TheGrid;
			object o_amount=row[colAmount];
			object o_price=row[colPrice];
			object o_fixPrice=row[colFixPrice];
			double percent=1;
			if("%".Equals(theGrid[row.Index,colUnit]))    percent=(double)0.01;
			theGrid[row.Index,colFixTotal,true]=System.Math.Round((TELLEBEXFunction.Div(TELLEBEXFunction.Multi(o_amount,o_fixPrice),PriceBase)*percent),2);
			theGrid[row.Index,colTotal,true]=System.Math.Round((TELLEBEXFunction.Div(TELLEBEXFunction.Multi(o_amount,o_price),PriceBase)*percent),2);
		}
		/// <summary>
		/// Like CalcuteRowSel, but it does not round and does not check the unit. The installation
		/// total is divided by an extra 100, while the equipment total is not.
		/// </summary>
		private void CalcutePercentRowSel2(Row row)
		{
			if(Issum(row))
				return;
			if(!IshaveNoSon(row))
				return;
			WaterCost.Ixtator.BaseGrid theGrid=TheGrid;
			object o_amount=row[colAmount];
			object o_price=row[colPrice];
			object o_fixPrice=row[colFixPrice];
			theGrid[row.Index,colFixTotal,true]=TELLEBEXFunction.Div(TELLEBEXFunction.Multi(o_amount,o_fixPrice),PriceBase);
			theGrid[row.Index,colTotal,true]=TELLEBEXFunction.Div(TELLEBEXFunction.Multi(o_amount,o_price),PriceBase*(double)100);
		}

		/// <summary>
		/// Callback for TreeFunction.AggreteNode. It receives one group of nodes, writes each row's
		/// amount and totals, and returns the summed equipment total (index 0) and installation
		/// total (index 1). It returns null when no list is given.
		/// </summary>
		private double[] AggreteFunction(System.Collections.ArrayList _rows,int[] cols,int colPercent)
		{
			if(_rows==null)
				return null;

			WaterCost.Ixtator.BaseGrid theGrid=TheGrid;
			double[] result=new double[cols.Length];
			// sbFeeNotDriveFee and sbFeeNotInstall are running equipment bases built only from
			// rows already processed. A drive-fee or % installation row therefore bases its amount
			// on siblings above it, never on those below it.
			double sbFeeNotDriveFee=0;
			double sbFeeNotInstall=0;
			for(int j=0;j<_rows.Count;j++)
			{
				Row row=((Node)_rows[j]).Row;
				bool calSel=true;
				//根据如下优先级确定行用何种方式求和
				if(Issum(row))															AggrateSumRow(row,result);
				else if(!IshaveNoSon(row))												AggrateNotLeafRow(row,result);
				else if(IsDriveFee(row)){			AggrateDriveFeeRow(row,ref sbFeeNotDriveFee,ref sbFeeNotInstall);calSel=false;}
				else if(IshaveSelectprice(row)){	AggrateInstFeeRow(row,ref sbFeeNotDriveFee,ref sbFeeNotInstall);calSel=false;}
				else if(IsInstPriceByHand(row)){	AggrateInstFeeRow(row,ref sbFeeNotDriveFee,ref sbFeeNotInstall);calSel=false;}
				else if(!IsConstAmount(row))											AggrateNotConstRow(row);
				else theGrid[row.Index,colAmount,true]=TELLEBEXFunction.Multi(row[colCalBase],1);
				// Drive-fee and installation rows have already been priced inside their handlers.
				// Every other kind of row is priced here after its amount has been set.
				if(calSel)
					CalcuteRowSel(row);

				// Totals are read back after the row handler has written them. FormatDouble rounds
				// them to 2 decimals when PriceBase is 10000 and leaves them unchanged when it is
				// 1.
				double instTotal=TELLEBEXFunction.Multi(row[colTotal],1);
				double fixTotal=TELLEBEXFunction.Multi(row[colFixTotal],1);
				instTotal=FormatDouble(instTotal);
				fixTotal=FormatDouble(fixTotal);

				result[0]=result[0]+fixTotal;
				result[1]=result[1]+instTotal;

				// Each row's equipment total joins both running bases first. The adjustments below
				// then take out the rows that must not count.
				sbFeeNotDriveFee=sbFeeNotDriveFee+fixTotal;
				sbFeeNotInstall=sbFeeNotInstall+fixTotal;
				// A row that has both an installation and an equipment total is taken back out of
				// the installation base, so only rows with equipment fees alone feed a %
				// installation row. For example, siblings E1 (fix 4, inst 0) and E2 (fix 6, inst
				// 1) leave a base of 4.
				if(instTotal>0 && fixTotal>0)
					sbFeeNotInstall-=fixTotal;
				// A sum row's equipment total already contains the rows it covers, so it is
				// removed from the drive-fee base to avoid counting them twice.
				if(Issum(row))
					sbFeeNotDriveFee-=fixTotal;
			}
			return result;
		}

		/// <summary>
		/// With PriceBase 10000, v×10000/100 is rounded to a whole number and divided by 100, which
		/// amounts to rounding to 2 decimals. For example, 1.23456 → 12345.6/100 = 123.456 → 123 →
		/// 1.23. With PriceBase 1, v is returned unchanged.
		/// </summary>
		private double FormatDouble(double v)
		{
			if(Math.Abs((decimal)(double)(PriceBase - (double)10000)) < (decimal)0.00001)
			{
				v=v*PriceBase;
				v=v/(double)100;
				v=Math.Round(v);
				v=v/(double)100;
			}
			return v;
		}

		//套单价
		public virtual void PriceSelect(Row row,int colfixed)
		{
			// row is a row from the price-list grid and colfixed is that grid's fixed-column
			// offset. The price is applied to the current row of this grid.
			if(row==null)
				return;
			//清单
			WaterCost.Ixtator.BaseTree theGrid=(WaterCost.Ixtator.BaseTree)TheGrid;
			// Does nothing unless this grid has a valid current cell.
			if(theGrid.Row<theGrid.Rows.Fixed || theGrid.Row>=theGrid.Rows.Count
				|| theGrid.Col<theGrid.Cols.Fixed || theGrid.Col>=theGrid.Cols.Count)
				return ;
		
			WaterCost.Ixtator.BaseGrid priceGrid=TheModule.m_PrjLstPrice.TheGrid;
			if(priceGrid==null)
				return;
			// The price-list grid must also have a valid current row, even though the values are
			// read from the row argument.
			if(priceGrid.Row<priceGrid.Rows.Fixed || priceGrid.Row>=priceGrid.Rows.Count)
				return ;

			object o_unit=theGrid[theGrid.Row,theGrid.ColFixed+PrjStepGysCols.colUnit];
			object o_unit_=row[colfixed+PrjPriceCols.Unit];
			object o_name=theGrid[theGrid.Row,theGrid.ColFixed+PrjStepGysCols.colName];

			// A unit with a leading number is treated as a batch unit: the number is removed from
			// the unit and the price is divided by it. For example, unit "100m3" at price 2500
			// becomes unit "m3" at price 25. A leading 1 stays in the unit text.
			string unit=o_unit_.ToString();
			double preNumber=GetPreNumberUnit(unit);
			if(Math.Abs(preNumber-(double)1)>0.00001)
				unit=unit.Remove(0,preNumber.ToString().Length);
			Row tRow=theGrid.Rows[theGrid.Row];

			// The checks run in order and only the first failing one shows its warning. A % price
			// may only go on a % row, and a % row only accepts a % price. An existing binding is
			// replaced only after the user confirms. The top row is refused last.
			bool canPriceSelect=true;
			if(!IshaveNoSon(tRow))
			{
				MessageBox.Show("父节点不能套价！","警告！",MessageBoxButtons.OK);
				canPriceSelect=false;
			}
			else if(Issum(tRow))
			{
				MessageBox.Show("汇总节点不能套价！","警告！",MessageBoxButtons.OK);
				canPriceSelect=false;
			}
			else if(IsDriveFee(tRow))
			{
				MessageBox.Show("运杂费列不能套价！","警告！",MessageBoxButtons.OK);
				canPriceSelect=false;
			}
			else if(o_unit!=null && unit.Trim().Equals("%") && !o_unit.ToString().Trim().Equals("%"))
			{
				MessageBox.Show("不能在该清单项套入费率表示的单价！","警告！",MessageBoxButtons.OK);
				canPriceSelect=false;
			}
			else if(o_unit!=null && !unit.Trim().Equals("%") && o_unit.ToString().Trim().Equals("%"))
			{
				MessageBox.Show("不能替换清单中的比例项！","警告！",MessageBoxButtons.OK);
				canPriceSelect=false;
			}
			else if(IshaveSelectprice_BRARERIO(tRow) && DialogResult.Cancel==MessageBox.Show("是否替换当前所套单价？","提示！",MessageBoxButtons.OKCancel))
			{
				canPriceSelect=false;
			}
			else if(theGrid.Row==theGrid.Rows.Fixed)
			{
				MessageBox.Show("不能往最顶级节点套价格");
				canPriceSelect=false;
			}
			// On success, the price ID, the scaled price and the price code are written, and the
			// unit and name are filled only when blank so that text the user entered survives.
			if(canPriceSelect)
			{
				object price=TELLEBEXFunction.Div(row[colfixed+PrjPriceCols.Price],preNumber);
				theGrid[theGrid.Row,theGrid.ColFixed+PrjStepGysCols.colPriceID,true]=(row[colfixed+PrjPriceCols.PriceID]);
				theGrid[theGrid.Row,theGrid.ColFixed+PrjStepGysCols.colPrice,true]=price;
				theGrid[theGrid.Row,theGrid.ColFixed+PrjStepGysCols.colPriceCode,true]=row[colfixed+PrjPriceCols.PriceCode];
				if(o_unit==null || o_unit.ToString().Trim().Length<=0)
					theGrid[theGrid.Row,theGrid.ColFixed+PrjStepGysCols.colUnit,true]=unit;
				if(o_name==null || o_name.ToString().Trim().Length<=0)
					theGrid[theGrid.Row,theGrid.ColFixed+PrjStepGysCols.colName,true]=row[colfixed+PrjPriceCols.Name];
				double per=1d;
				// A "%" line scales its totals by 0.01. The installation and fixture totals are
				// both divided by PriceBase.
				if(o_unit!=null && o_unit.ToString().Trim().Equals("%"))
					per=(double)0.01d;
				// The equipment unit price is not taken from the price list. The row's existing
				// fixture price is reused, and both totals are recomputed with the new amount
				// factor.
				object fixturePrice=theGrid[theGrid.Row,theGrid.ColFixed+PrjStepGysCols.colFixturePrice];
				object Cal=theGrid[theGrid.Row,theGrid.ColFixed+PrjStepGysCols.colPrice];
				object amount=theGrid[theGrid.Row,theGrid.ColFixed+PrjStepGysCols.colAmount];
				// These totals are not rounded here. StartAggrate recomputes and rounds them when
				// real-time aggregation is on.
				object totalValueforD=(TELLEBEXFunction.Multi(price,amount))*per;
				theGrid[theGrid.Row,theGrid.ColFixed+PrjStepGysCols.colTotal,true]=TELLEBEXFunction.Div(totalValueforD,PriceBase);
				totalValueforD=(TELLEBEXFunction.Multi(fixturePrice,amount)) * per;
				theGrid[theGrid.Row,theGrid.ColFixed+PrjStepGysCols.colFixtureTotal,true]=TELLEBEXFunction.Div(totalValueforD,PriceBase);
				StartAggrate(true);
			}
		}

		/// <summary>
		/// Reads only the leading digits of the unit and stops at the first non-digit, including a
		/// decimal point. For example, "100m3" → 100, "1.5t" → 1, "m3" → 1 and "" → 1. A parse
		/// failure also yields 1.
		/// </summary>
		double GetPreNumberUnit(string unit)
		{
			double ret=(double)1;
			string number="";
			for(int i=0;i<unit.Length;i++)
				if(Char.IsDigit(unit.Substring(i,1),0)==true)
					number+=unit.Substring(i,1);
				else 
				{
					break;	
				}
			if(number.Length>0)
			{
				try
				{
					ret=double.Parse(number);
				}
				catch(Exception)
				{
					ret=(double)1;
				}
			}
			return ret;
		}

		/// <summary>
		/// Returns false with amount 0 when the calculation base is blank. Otherwise it strips
		/// spaces and tabs and replaces the four placeholders with values from leaf rows above and
		/// the PriceManual entry for GljCode A5000, which defaults to 0 when missing. It then
		/// evaluates the result. For example, "{设备费}*0.02" with 50000 of equipment above becomes
		/// "50000*0.02".
		/// </summary>
		private bool CalcluteCalBaseForRow(Row row,ref double amount)
		{
			bool ret=true;
			amount=0;
			object o_unit=row[TheGrid.ColFixed+PrjStepGysCols.colUnit];
			int o_calBase_index=TheGrid.ColFixed+PrjStepGysCols.colCalBase;
			try
			{
				double selfSbFee=0;
				double selfInstFee=0;
				string calSel=((object)row[o_calBase_index]).ToString();
				if(calSel.Trim().Length<=0)
					return false;

				// The placeholders are filled from leaf rows above this row only, so rows below it
				// never change its base.
				GetCurrentFoundationSbFee(row.Index,ref selfSbFee,ref selfInstFee);
				calSel=calSel.Replace(" ","").Replace("\t","");

				calSel=calSel.Replace("{设备费}",selfSbFee.ToString());
				calSel=calSel.Replace("{建安工作量}",selfInstFee.ToString());
				calSel=calSel.Replace("{投资合计}",(selfSbFee+selfInstFee).ToString());
				// This database lookup runs on every call, so it is repeated for each formula row
				// during an aggregation.
				object usrManage=TheModule.ExecuteScalar(CommandType.Text,"Select Price from PriceManual where GljCode='A5000'");
				double managePercent=TELLEBEXFunction.ToDouble(usrManage,0,false);
				calSel=calSel.Replace("{经常费指标}",managePercent.ToString());

				//try cal it
				if(calSel!=null && calSel.ToString().Trim().Length>0)
					amount=CustomFormula.CalcluteNormalExpress.Calclute(calSel);
			}
			catch(Exception exp)
			{
				//失败后解析分开清单项的基础价计算公式
				//  {编码A,编码B}
				//  计算{设备费} {} {投资合计}
				//  计算{建安工作量}
				//  计算{设备费+建安工作量}
				ret=ParseAndCalcluteCalBase(row.Index,o_calBase_index,ref amount);
			}
			return ret;
		}

		/// <summary>
		/// Refreshes PricesFee and FixtureFee from every data row that is not a sum row. A row
		/// whose IsSum cell cannot be cast to bool is treated as a normal row. A null total is
		/// stored as 0, and any other total is multiplied by PriceBase. Entries are overwritten,
		/// never cleared, and a duplicate tree ID keeps the value of the last row.
		/// </summary>
		private void getPricesForID()
		{
			int o_id_index=TheGrid.ColFixed+PrjStepGysCols.colTreeID;
			int o_total_index=TheGrid.ColFixed+PrjStepGysCols.colTotal;
			int o_fixtureTotal_index=TheGrid.ColFixed+PrjStepGysCols.colFixtureTotal;
			int o_issum_index=TheGrid.ColFixed+PrjStepGysCols.colIsSum;
			for(int i=TheGrid.Rows.Fixed;i<TheGrid.Rows.Count;i++)
			{
				bool issum=false;
				try
				{
					issum=(bool)TheGrid[i,o_issum_index];
					if(issum)
					{
						continue;
					}
				}
				catch(Exception)
				{

				}

				PricesFee[((object)TheGrid[i,o_id_index]).ToString()]=TheGrid[i,o_total_index]==null?(double)0:double.Parse(((object)TheGrid[i,o_total_index]).ToString())*PriceBase;
				if(TheGrid[i,o_total_index]==null)
					PricesFee[((object)TheGrid[i,o_id_index]).ToString()]=(double)0;
				FixtureFee[((object)TheGrid[i,o_id_index]).ToString()]=TheGrid[i,o_fixtureTotal_index]==null?(double)0:double.Parse(((object)TheGrid[i,o_fixtureTotal_index]).ToString())*PriceBase;
				if(TheGrid[i,o_fixtureTotal_index]==null)
					FixtureFee[((object)TheGrid[i,o_id_index]).ToString()]=(double)0;
			}
		}

		//计算当前行之上同级节点的合计
		protected virtual bool CalcluteSumOfAbove(int row,ref double Amount,ref double FixAmount)
		{
			Amount=0;
			WaterCost.Ixtator.BaseGrid theGrid=TheGrid;
			Node currentNode=theGrid.Rows[row].Node;
			Node firstNode=currentNode.GetNode(NodeTypeEnum.FirstSibling);
			if(firstNode==null || firstNode.Row.Index==currentNode.Row.Index)
				return false;

			while(true)
			{
				if(firstNode==null || firstNode.Row.Index==currentNode.Row.Index)
					break;
				double dprice=TELLEBEXFunction.ToDouble(firstNode.Row[theGrid.ColFixed+PrjStepGysCols.colTotal],0,false);
				double dfix=TELLEBEXFunction.ToDouble(firstNode.Row[theGrid.ColFixed+PrjStepGysCols.colFixtureTotal],0,false);
				dprice=dprice*PriceBase;
				dfix=dfix*PriceBase;
				dprice=Math.Round(dprice/(double)100,0);
				dfix=Math.Round(dfix/(double)100,0);
				dprice=dprice*(double)100;
				dfix=dfix*(double)100;

				Amount=Amount+dprice;
				FixAmount=FixAmount+dfix;

				firstNode=firstNode.GetNode(NodeTypeEnum.NextSibling);
			}
			return true;
		}

		/// <summary>
		/// The fallback for calculation bases that reference other rows. It fills the value kinds,
		/// finds user-code blocks, checks that the braces balance, turns codes into tree IDs,
		/// refreshes the fee tables, turns IDs into values and evaluates the result. Any failing
		/// step returns false and leaves amount as the caller set it.
		/// </summary>
		private bool ParseAndCalcluteCalBase(int row, int col,ref double amount)
		{
			WaterCost.Ixtator.BaseGrid theGrid=TheGrid;
			//Get the FOrmula Sentence
			string formula=theGrid[row,col]==null?"":((object)theGrid[row,col]).ToString();
			if(formula==null || formula.Trim().Length <= 0)
				return false;

			Node thisNode=theGrid.Rows[row].Node;
			if(thisNode==null)
				return false;

			//替换所有的基础价取值标识符为其Value表示形式,本身估算时使用
			CustomFormula.GysFormula.FillAllValueKind(ref formula);
			//匹配可能有用户编码的公式串块（{userCode} or {userCode1~userCode2)
			System.Text.RegularExpressions.MatchCollection m=CustomFormula.GysFormula.GetUserCode(formula);
			//判断{}是否匹配,若匹配就没有正则未匹配的{
			bool isOK=TELLEBEXFunction.CountChar(formula,'{')==TELLEBEXFunction.CountChar(formula,'}');
			if(!isOK)
				return false;
			//将匹配的公式串块的 {userCode or {userCode1-userCode2}} 替换成其对应树ID {treeID or {treeID1,treeID2...}}
			int errCode=localError.OK;
			// The matches were found before any replacement, and ReplaceUserCode2TreeID relies on
			// their positions, so nothing may change the formula between these two steps.
			isOK=ReplaceUserCode2TreeID(theGrid.Rows[row].Node,m,ref formula,ref errCode);
			if(!isOK)
				return false;

			// The fee tables must be refreshed before the tree IDs are resolved, because
			// ParseFormulaTreeID2Value only reads PricesFee and FixtureFee.
			getPricesForID();
			if(!ParseFormulaTreeID2Value(ref formula))
				return false;
			try
			{
				amount=CustomFormula.CalcluteNormalExpress.Calclute(formula);
			}
			catch(Exception)
			{
				return false;
			}
			return true;
		}

		//将公式串中的 {用户编码} or {用户编码1~用户编码2)   替换成 {树ID} or {树ID1,树ID2,...}
		private bool ReplaceUserCode2TreeID(Node node,System.Text.RegularExpressions.MatchCollection m, ref string formula,ref int errCode)
		{
			errCode=localError.OK;
			for(int i=m.Count-1;i>=0;i--)
			{
				string srcStr=m[i].Value;
				string userCode=srcStr.Replace("{","").Replace("}","");
				string[] arr=userCode.Split('~');
				if(arr.Length>2)
					return false;
				if(arr.Length==1)		//求某个树ID
				{
					string userCode1=arr[0];
					Node findedNode=null;
					object treeID=FindTreeIDForUserCode(node,userCode1,ref errCode,ref findedNode);
					// A code that names the row itself is replaced, along with the three
					// characters after the match, by the sum of the siblings above it. When those
					// characters end in 设备费 the equipment sum is used; otherwise the installation
					// sum is used. This assumes three characters follow the match.
					if(localError.RefSefl==errCode)
					{
						double fee=(double)0;
						double fixFee=(double)0;
						if(!CalcluteSumOfAbove(node.Row.Index,ref fee,ref fixFee))
							return false;
						string s_value=formula.Substring(m[i].Index,m[i].Length+3);
						if(s_value.Trim().EndsWith("设备费"))
							formula=TELLEBEXFunction.ReplaceStringRange(formula,fixFee.ToString(),m[i].Index,m[i].Length+3);
						else 
							formula=TELLEBEXFunction.ReplaceStringRange(formula,fee.ToString(),m[i].Index,m[i].Length+3);
					}
					else
					{
						if(errCode!=localError.OK)
							return false;
						srcStr="{"+treeID.ToString()+"}";
						formula=TELLEBEXFunction.ReplaceStringRange(formula,srcStr,m[i].Index,m[i].Length);
					}
				}
				else if(arr.Length==2)	//求某个区域内的树之和
				{
					string userCode1=arr[0];
					string userCode2=arr[1];
					int c1=(int)localError.OK;
					int c2=(int)localError.OK;
					Node n1=null;
					Node n2=null;
					object tid1=FindTreeIDForUserCode(node,userCode1,ref c1,ref n1);
					object tid2=FindTreeIDForUserCode(node,userCode2,ref c2,ref n2);
					if(n1==null || n2==null)
						return false;

					if(c1!=localError.OK || c2!=localError.OK)
						return false;
					Node topNode1=n1.GetNode(NodeTypeEnum.Parent);
					Node topNode2=n2.GetNode(NodeTypeEnum.Parent);
					if(topNode2==null || topNode1==null)
					{
						if(topNode1!=topNode2)
							return false;
					}
					else
					{
						object pid1=topNode1.Row[TheGrid.ColFixed+PrjStepGysCols.colTreeID];
						object pid2=topNode2.Row[TheGrid.ColFixed+PrjStepGysCols.colTreeID];
						if(!pid1.Equals(pid2))
							return false;
					}
					Node tempNode=n2;
					if(n1.Row.Index>n2.Row.Index)
					{
						n2=n1;
						n1=tempNode;
					}
					// Walks the siblings from the first end, collecting tree IDs up to the second
					// end and skipping sum rows and any node whose tree code is a prefix of this
					// row's code, which covers the row itself. For example, siblings A, B, Sum, C
					// with range A~C give "{idA,idB,idC}".
					string selfCode=node.Row[TheGrid.ColFixed+PrjStepGysCols.colTreeCode].ToString();
					string valueCal="";
					while(true)
					{
						if(n1==null)
							break;
						//循环至第二个节点没有下一节点则停止
						string s=n1.Row[TheGrid.ColFixed+PrjStepGysCols.colTreeCode].ToString();
						//避免求自已
						//避免求本身的父节点
						if(n1.Row[TheGrid.ColFixed+PrjStepGysCols.colTreeCode].ToString().Equals(selfCode.Substring(0,s.Length)) || Issum(n1.Row))
						{
							n1=n1.GetNode(NodeTypeEnum.NextSibling);
						}
						else
						{
							valueCal+=n1.Row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString()+",";
							//相同则停止
							if(n1==null || n1.Row.Index >= n2.Row.Index)
								break;
							n1=n1.GetNode(NodeTypeEnum.NextSibling);
						}
					}
					// Drops the trailing comma before the ID list replaces the match.
					valueCal=valueCal.Substring(0,valueCal.Length-1);
					srcStr="{"+valueCal+"}";
					formula=TELLEBEXFunction.ReplaceStringRange(formula,srcStr,m[i].Index,m[i].Length);
				}
			}
			return true;
		}

		/// <summary>
		/// Searches the node's sibling chain for a row whose trimmed code equals userCode exactly.
		/// If none is found, it repeats the search one level up among the parent's siblings. A
		/// match on the node being searched from returns null with RefSefl. On a parent level that
		/// node is the parent, so a reference to an ancestor's own code is also reported as
		/// RefSefl.
		/// </summary>
		private object FindTreeIDForUserCode(Node node,string userCode,ref int ErrCode,ref Node findedNode)
		{
			Node firstChild=node.GetNode(NodeTypeEnum.FirstSibling);
			Node firstBrother=null;
			if(firstChild==null)
				firstBrother=node;
			else
				firstBrother=firstChild;
			if(firstBrother==null)
				firstBrother=node.GetNode(NodeTypeEnum.NextSibling);

			int ncol_code=TheGrid.ColFixed+PrjStepGysCols.colCode;
			int ncol_treeID=TheGrid.ColFixed+PrjStepGysCols.colTreeID;

			while(true)
			{
				if(firstBrother==null)
					break;
				string userCode_1=(firstBrother.Row[ncol_code]==null?"":((object)firstBrother.Row[ncol_code]).ToString());
				if(userCode_1.Trim().Equals(userCode))
				{
					if(firstBrother.Row.Index.Equals(node.Row.Index))
					{
						//所用的用户编码引用了自已
						ErrCode=localError.RefSefl;
						return null;
					}
					findedNode=firstBrother;
					ErrCode=localError.OK;
					return firstBrother.Row[ncol_treeID];
				}
				firstBrother=firstBrother.GetNode(NodeTypeEnum.NextSibling);
			}
			// Set before moving up a level, so when the top level is reached without a match the
			// caller sees NotFindTreeID.
			ErrCode=localError.NotFindTreeID;

			Node parentNode=node.GetNode(NodeTypeEnum.Parent);

			if(parentNode!=null)
				return FindTreeIDForUserCode(parentNode,userCode,ref ErrCode,ref findedNode);
			return null;
		}

		/// <summary>
		/// For each value-kind pattern, every match "{id,id,...}" is replaced by a parenthesised
		/// sum of fees. Patterns mentioning 设备费 use FixtureFee and the rest use PricesFee. For
		/// example, "{12,15}" with fees 3000 and 4500 becomes "(3000+4500)". An ID missing from the
		/// table makes the lookup null and the method returns false.
		/// </summary>
		protected virtual bool ParseFormulaTreeID2Value(ref string calBase)
		{
			try
			{
				string[] valueKin=CustomFormula.GysFormula.ValueKindReg;
				for(int k=0;k<valueKin.Length;k++)
				{
					bool fixFee=false;
					if(-1!=valueKin[k].IndexOf("设备费"))
						fixFee=true;
					//找到所有公式基础价标识{treeID,treeID...}
					System.Text.RegularExpressions.Regex regSee=new System.Text.RegularExpressions.Regex(valueKin[k],System.Text.RegularExpressions.RegexOptions.Compiled);
					System.Text.RegularExpressions.MatchCollection matchSee=regSee.Matches(calBase);
					//处理每个标识{treeID,treeID...}---> 对应值和式
					for(int j=matchSee.Count-1;j>=0;j--)
					{
						string value=matchSee[j].Value;
						// Only the text up to the first closing brace supplies IDs, but the whole
						// match, including anything after that brace, is replaced by the sum.
						value=value.Substring(0,value.IndexOf("}")+1);
						value=value.Replace("{","").Replace("}","");
						string[] rowIds=value.Split(',');
						string strTotal="(";
						for(int i=0;i<rowIds.Length;i++)
						{
							if(fixFee)
								strTotal+=FixtureFee[rowIds[i].Trim()].ToString();
							else
								strTotal+=PricesFee[rowIds[i].Trim()].ToString();
							strTotal+="+";
						}
						strTotal=strTotal.Substring(0,strTotal.Length-1)+")";
						calBase=TELLEBEXFunction.ReplaceStringRange(calBase,strTotal,matchSee[j].Index,matchSee[j].Length);
					}
				}
				return true;
			}
			catch(Exception)
			{
				return false;
			}
		}


		/// <summary>
		/// Title text used for this page's list; derived pages may override it.
		/// </summary>
		protected virtual string TableName
		{
			get{return "建筑清单";}
		}

		/// <summary>
		/// This and the other tree-edit handlers below re-aggregate with a wait cursor and swallow
		/// any exception. The finally block restores the cursor.
		/// </summary>
		public override void OnAfterNodeMoveDown(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1Command.ClickEventArgs e)
		{
			try
			{
				Cursor.Current=Cursors.WaitCursor;
				this.StartAggrate(true);

			}
			catch(Exception)
			{
			}
			finally
			{
				Cursor.Current=Cursors.Default;
			}
		}

		/// <summary>
		/// The base handler decides first, but the top row stays undeletable whatever it decided.
		/// </summary>
		public override void OnBeforeDelete(WaterCost.Ixtator.BaseGrid grid, int row, ref bool canDelete)
		{
			base.OnBeforeDelete (grid, row,ref canDelete);
			if(row==grid.Rows.Fixed)
				canDelete=false;
		}

		public override void OnAfterDeleteRows(WaterCost.Ixtator.BaseGrid grid, int row)
		{
			try
			{
				Cursor.Current=Cursors.WaitCursor;
				this.StartAggrate(true);

			}
			catch(Exception)
			{
			}
			finally
			{
				Cursor.Current=Cursors.Default;
			}
		}

		public override void OnAfterNodeDegrade(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1Command.ClickEventArgs e)
		{
			try
			{
				Cursor.Current=Cursors.WaitCursor;
				this.StartAggrate(true);

			}
			catch(Exception)
			{
			}
			finally
			{
				Cursor.Current=Cursors.Default;
			}
		}

		public override void OnAfterNodeMoveUp(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1Command.ClickEventArgs e)
		{
			try
			{
				Cursor.Current=Cursors.WaitCursor;
				this.StartAggrate(true);

			}
			catch(Exception)
			{
			}
			finally
			{
				Cursor.Current=Cursors.Default;
			}
		}

		public override void OnAfterNodeUpgrade(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1Command.ClickEventArgs e)
		{
			try
			{
				Cursor.Current=Cursors.WaitCursor;
				this.StartAggrate(true);

			}
			catch(Exception)
			{
			}
			finally
			{
				Cursor.Current=Cursors.Default;
			}
		}

		/// <summary>
		/// The base insert handling runs before re-aggregation, so the new child row is already in
		/// the grid when the totals are recomputed.
		/// </summary>
		public override void OnAfterNodeInsertChild(WaterCost.Ixtator.BaseGrid grid, Row row)
		{
			base.OnAfterNodeInsertChild(grid, row);
			try
			{
				Cursor.Current=Cursors.WaitCursor;
				this.StartAggrate(true);

			}
			catch(Exception)
			{
			}
			finally
			{
				Cursor.Current=Cursors.Default;
			}
		}
		
		/// <summary>
		/// Sum and drive-fee rows may not be promoted or demoted, since their values depend on
		/// their position among the siblings above them.
		/// </summary>
		public override void OnBeforeNodeUpgrade(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)
		{
			if(Issum(grid.Rows[grid.Row]) || IsDriveFee(grid.Rows[grid.Row]))
				canDo=false;
		}

		public override void OnBeforeNodeDegrade(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)
		{
			if(Issum(grid.Rows[grid.Row]) || IsDriveFee(grid.Rows[grid.Row]))
				canDo=false;
		}

		/// <summary>
		/// The three checks are independent, so a row that is both bound and a sum row shows two
		/// warnings.
		/// </summary>
		public override void OnBeforeNodeInsertChild(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)
		{
			if(IshaveSelectprice_BRARERIO(grid.Rows[grid.Row]))
			{
				MessageBox.Show("套价节点不能插入子节点！","警告！",MessageBoxButtons.OK,MessageBoxIcon.Warning);
				canDo=false;
			}
			if(IsDriveFee(grid.Rows[grid.Row]))
			{
				MessageBox.Show("运杂费行不能插入子节点！","警告！",MessageBoxButtons.OK,MessageBoxIcon.Warning);
				canDo=false;
			}
			if(Issum(grid.Rows[grid.Row]))
			{
				MessageBox.Show("合计行不能插入子节点！","警告！",MessageBoxButtons.OK,MessageBoxIcon.Warning);
				canDo=false;
			}
		}
		
		/// <summary>
		/// Clicking the price-code button, after confirmation, unbinds the price by setting PriceID
		/// to -1, the price to 0 and the code to "". No re-aggregation follows here, so the totals
		/// keep their old values until the next aggregation.
		/// </summary>
		public override void OnCellButtonClick(WaterCost.Ixtator.BaseGrid grid, RowColEventArgs e)
		{
			if(e.Col==colPriceCode)
			{
				if(DialogResult.OK==MessageBox.Show("是否确定要取消单价绑定？","提示！",MessageBoxButtons.OKCancel))
				{
					grid[grid.Row,grid.Cols.Fixed+PrjStepGysCols.colPriceID]=-1;
					grid[grid.Row,grid.Cols.Fixed+PrjStepGysCols.colPrice]=0;
					grid[grid.Row,grid.Cols.Fixed+PrjStepGysCols.colPriceCode]="";
				}			
			}
		}

		public override void AfterEdit(WaterCost.Ixtator.BaseGrid grid, RowColEventArgs e)
		{
			try
			{
				Cursor.Current=Cursors.WaitCursor;
				// Choosing -999 in the type column opens the dictionary dialog. The chosen value
				// replaces the cell, and the column's DataMap is reloaded so a type added in the
				// dialog can be displayed.
				if(e.Col==colPriceType)
				{
					try
					{
						int i=int.Parse(grid[e.Row,e.Col].ToString());
						if(i==-999)
						{
							object tag=-1;
							CommDialogDic.ShowDialog(TheModule,"PriceType","PriceType","TypeName","SmallOrder",ref tag);
							grid[e.Row,e.Col,true]=tag;
							Business.Static.EngineePriceType ept=new Business.Static.EngineePriceType(TheModule);
							grid.Cols[grid.ColFixed+PrjStepGysCols.colTypeName].DataMap=ept.dic;
						}
					}
					catch(Exception)
					{
					}
				}
				if(grid[e.Row,colUnit]!=null)
					if(grid[e.Row,colUnit].ToString().Equals("%"))
					{
						if(e.Col==colFixPrice || e.Col==colPrice)
						{
							try
							{
								double pri=double.Parse(grid[e.Row,e.Col].ToString());
								if(pri>(double)1)
									pri=pri/(double)100;
							}
							catch(Exception)
							{
							}
						}
					}
				// After an edit to any of these columns, a calculation base that parses as a
				// number becomes the amount, for example "12.5" → 12.5. Otherwise, including a
				// null base, the formula is evaluated, and then the whole tree is re-aggregated.
				if(e.Col==colAmount || e.Col==colCalBase || e.Col==colFixPrice || e.Col==colFixTotal 
					|| e.Col==colIsSum || e.Col==colPrice || e.Col==colTotal)
				{
					try
					{
						grid[e.Row,colAmount,true]=double.Parse(grid[e.Row,colCalBase].ToString());
					}
					catch(Exception)
					{
						AggrateNotConstRow(grid.Rows[e.Row]);
					}

					this.StartAggrate(true);
				}
			}
			catch(Exception exp)
			{
				Business.Function.ExceptionFinction.HandleOtherExption(exp,this);
			}
			finally
			{
				Cursor.Current=Cursors.Default;
			}
		}
		
		/// <summary>
		/// Does nothing unless the real-time checkbox on the item form is ticked, and also does
		/// nothing when delay is false. While the box is unticked, none of the handlers in this
		/// class recompute totals.
		/// </summary>
		public void StartAggrate(bool delay)
		{
			if(!TheItemForm.ctrlStepGYS.checkBoxRealTime.Checked)
				return;
			
			if(delay)
				AggreteAllTotalNode();
		}

		/// <summary>
		/// Toggles the current leaf row between a sum row and a normal row. Both branches clear the
		/// same pricing fields, bind no price and reset the amount, and only the IsSum flag
		/// differs. Parent rows are ignored, and exceptions are swallowed.
		/// </summary>
		private void COMM_SUM_Click(object sender, ClickEventArgs e)
		{
			try
			{
				WaterCost.Ixtator.BaseGrid theGrid=TheGrid;
				int row=theGrid.Row;
				int fis=theGrid.ColFixed;
                if (!IshaveNoSon(theGrid.Rows[theGrid.Row]))
					return;
                if (!Issum(theGrid.Rows[theGrid.Row]))
				{
					theGrid[row,fis+PrjStepGysCols.colUnit,true]="";
					theGrid[row,fis+PrjStepGysCols.colCalBase,true]="";
					theGrid[row,fis+PrjStepGysCols.colAmount,true]=0;
					theGrid[row,fis+PrjStepGysCols.colPrice,true]=0;
					theGrid[row,fis+PrjStepGysCols.colPriceID,true]=-1;
					theGrid[row,fis+PrjStepGysCols.colFixturePrice,true]=0;
					theGrid[row,fis+PrjStepGysCols.colFixtureTotal,true]=0;
					theGrid[row,fis+PrjStepGysCols.colTotal,true]=0;
					theGrid[row,fis+PrjStepGysCols.colIsMainFixture,true]=0;
					theGrid[row,fis+PrjStepGysCols.colPriceCode,true]="";
					theGrid[row,fis+PrjStepGysCols.colIsSum,true]=1;
				}
				else
				{
					theGrid[row,fis+PrjStepGysCols.colUnit,true]="";
					theGrid[row,fis+PrjStepGysCols.colCalBase,true]="";
					theGrid[row,fis+PrjStepGysCols.colAmount,true]=0;
					theGrid[row,fis+PrjStepGysCols.colPrice,true]=0;
					theGrid[row,fis+PrjStepGysCols.colPriceID,true]=-1;
					theGrid[row,fis+PrjStepGysCols.colFixturePrice,true]=0;
					theGrid[row,fis+PrjStepGysCols.colFixtureTotal,true]=0;
					theGrid[row,fis+PrjStepGysCols.colTotal,true]=0;
					theGrid[row,fis+PrjStepGysCols.colIsMainFixture,true]=0;
					theGrid[row,fis+PrjStepGysCols.colPriceCode,true]="";
					theGrid[row,fis+PrjStepGysCols.colIsSum,true]=0;
				}
				StartAggrate(true);
				// The code column is redrawn because OnDrawOwnerCell adds the sum icon there.
				theGrid.Cols[fis+PrjStepGysCols.colCode].Invalidate();
			}
			
			catch(Exception )
			{
			}
		}

		public override void OnCellChanged(WaterCost.Ixtator.BaseGrid grid, int row, int col)
		{
			try
			{
			}
			catch(Exception )
			{
			}
		}

		/// <summary>
		/// Only the price, fixture price, calculation-base, code and total columns are custom
		/// drawn, and every other column returns at once.
		/// </summary>
		public override void OnDrawOwnerCell(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e)
		{
			int o_priceCol=grid.ColFixed+PrjStepGysCols.colPrice;
			int o_fcol=grid.ColFixed+PrjStepGysCols.colFixturePrice;
			int o_calBase_index=grid.ColFixed+PrjStepGysCols.colCalBase;
			int o_code_col=grid.ColFixed+PrjStepGysCols.colCode;
			int o_totalCol=grid.ColFixed+PrjStepGysCols.colTotal;
			int o_fTotalCol=grid.ColFixed+PrjStepGysCols.colFixtureTotal;
			int o_IsSum_col=grid.ColFixed+PrjStepGysCols.colIsSum;
			int o_amount_col=grid.ColFixed+PrjStepGysCols.colAmount;

			try
			{
				if(e.Col!=o_priceCol && e.Col!=o_fcol && e.Col!=o_calBase_index && e.Col!=o_code_col && e.Col!=o_totalCol && e.Col!=o_fTotalCol)
					return;
				int o_unit_col=grid.ColFixed+PrjStepGysCols.colUnit;
				object o_unit=grid[e.Row,o_unit_col];
				object o_Prices=grid[e.Row,o_priceCol];
				object o_fPrices=grid[e.Row,o_fcol];
				object o_TotalCol=grid[e.Row,o_totalCol];
				object o_FTotalCol=grid[e.Row,o_fTotalCol];
				object o_IsSumCol=grid[e.Row,o_IsSum_col];
				object o_amountCol=grid[e.Row,o_amount_col];

				// The % test is an exact match on the unit cell, so a unit with surrounding spaces
				// is not drawn with a % sign.
				bool isPerCent="%".Equals(o_unit);
				if(e.Col==o_priceCol)
				{
					if(isPerCent)
						e.Text="   "+o_Prices+"%";
				}
				if(e.Col==o_fcol)
				{
					if(isPerCent)
						e.Text="   "+o_fPrices+"%";
				}
				// Zero prices and totals are drawn blank so that empty rows stay uncluttered. The
				// test compares the text "0", so other zero forms are still shown.
				if((e.Col==o_priceCol && "0".Equals(o_Prices.ToString().Trim())) || 
					(e.Col==o_fcol && "0".Equals(o_fPrices.ToString().Trim())) || 
					(e.Col==o_totalCol && "0".Equals(o_TotalCol.ToString().Trim())) || 
					(e.Col==o_fTotalCol && "0".Equals(o_FTotalCol.ToString().Trim())))
						e.Text="";
				if(e.Col==o_code_col || e.Col==o_IsSum_col)
					if(true.Equals(o_IsSumCol))
						e.Image=UI.UIResource.ImageList.Images[UIResourceIndex.zz_icon7];
				if(o_calBase_index==e.Col)
				{
					// The calculation-base cell shows the computed amount, or blank when it is
					// zero, instead of the formula text. grid_RowColChange shows the formula in a
					// text box.
					e.Text=(o_amountCol==null || "0".Equals(o_amountCol.ToString().Trim())==true)?"":o_amountCol.ToString();
				}
			}
			catch(Exception exp)
			{
				Business.Function.ExceptionFinction.HandleOtherExption(exp,this);
			}
		}
		
		/// <summary>
		/// The top row is editable only in the name and memo columns, and the total columns are
		/// never editable. Sum rows lock their price and base cells. The price-code cell is
		/// editable only when a price is bound. Drive-fee rows allow only the two price columns.
		/// </summary>
		public override void OnBeforeEdit(WaterCost.Ixtator.BaseGrid grid, RowColEventArgs e)
		{
			if(e.Row==grid.Rows.Fixed && e.Col!=grid.Cols.Fixed+PrjStepGysCols.colName && e.Col!=grid.ColFixed+PrjStepGysCols.colMemo)
				e.Cancel=true;
			else
			{
				if(e.Col==grid.ColFixed+PrjStepGysCols.colFixtureTotal || e.Col==grid.ColFixed+PrjStepGysCols.colTotal)
					e.Cancel=true;

				if(Issum(grid.Rows[e.Row]))
					if(e.Col==grid.ColFixed+PrjStepGysCols.colPriceCode || e.Col==grid.ColFixed+PrjStepGysCols.colPrice
						|| e.Col==grid.ColFixed+PrjStepGysCols.colCalBase || e.Col==grid.ColFixed+PrjStepGysCols.colFixturePrice)
					e.Cancel=true;
				if(!IshaveSelectprice_BRARERIO(grid.Rows[e.Row]))	//各工程费
					if(e.Col==grid.ColFixed+PrjStepGysCols.colPriceCode)
						e.Cancel=true;
				if(IsDriveFee(grid.Rows[e.Row]))
					if(e.Col!=colPrice && e.Col!=colFixPrice)
						e.Cancel=true;
				// A hand-entered price is allowed only while no price is bound. The test is Int32
				// equality, so the cell must hold the int -1.
				if(e.Col==grid.ColFixed+PrjStepGysCols.colPrice)
				{
					object priceID=grid[e.Row,grid.ColFixed+PrjStepGysCols.colPriceID];
					if(!(-1).Equals(priceID))
						e.Cancel=true;
				}
			}
			
		}


		public override void OnBeforeInsertFromUI(DataRow dRow,Row _gridRow,int colFixed, C1.Win.C1FlexGrid.Row parentGridRow,int parentColFixed, object UserData)
		{
            // Rows.Count includes fixed rows, so they count toward the 30-row limit. When it is
            // reached, the current grid row is removed and neither the base handler nor the
            // defaults below run.
            int TotalSelect = 30;//试用版清单限制条数
            if (TheGrid.Rows.Count >= TotalSelect)
            {
                MessageBox.Show("试用版清单条数限制,请购买正版!");
                TheGrid.Rows.Remove(TheGrid.Rows[TheGrid.Row]);
                return;
            }
            base.OnBeforeInsertFromUI (dRow,_gridRow,colFixed, parentGridRow,parentColFixed, UserData);
			// The data row is indexed by raw PrjStepGysCols offsets, while the grid row adds
			// colFixed. A new row starts with no bound price (PriceID -1) and zero amounts.
			if(dRow!=null)
			{
				dRow[PrjStepGysCols.colAmount]=0;
				dRow[PrjStepGysCols.colPrice]=0;
				dRow[PrjStepGysCols.colPriceID]=-1;
				dRow[PrjStepGysCols.colFixturePrice]=0;
				dRow[PrjStepGysCols.colFixtureTotal]=0;
				dRow[PrjStepGysCols.colTotal]=0;
				dRow[PrjStepGysCols.colIsMainFixture]=0;
			}
			if(_gridRow!=null)
			{
				_gridRow[colFixed+PrjStepGysCols.colAmount]=0;
				_gridRow[colFixed+PrjStepGysCols.colPrice]=0;
				_gridRow[colFixed+PrjStepGysCols.colPriceID]=-1;
				_gridRow[colFixed+PrjStepGysCols.colFixturePrice]=0;
				_gridRow[colFixed+PrjStepGysCols.colFixtureTotal]=0;
				_gridRow[colFixed+PrjStepGysCols.colTotal]=0;
				_gridRow[colFixed+PrjStepGysCols.colIsMainFixture]=0;
			}
		}
		/// <summary>
		/// Sets up the combo lists, the type DataMap, the column formats and the absolute col*
		/// indices, then attaches the event handlers once. Any exception is swallowed, so a failure
		/// before the index assignments leaves the col* fields at their earlier values.
		/// </summary>
		public override void OnBeforeShowGrid(WaterCost.Ixtator.BaseGrid grid)
		{
			try
			{
				WaterCost.Ixtator.BaseGrid theGrid=grid;
				theGrid.Cols[grid.ColFixed+PrjStepGysCols.colUnit].ComboList="|t|m|\uE001|\uE000|项|根|个|面|组|台|km|%";
				if(theGrid==null)
					return;
				Business.Static.EngineePriceType ept= new Business.Static.EngineePriceType(TheModule);


				theGrid.Cols[grid.ColFixed+PrjStepGysCols.colPriceCode].ComboList="...";
				theGrid.Cols[grid.ColFixed+PrjStepGysCols.colTypeName].DataMap=ept.dic;
				theGrid.Cols[grid.Cols.Fixed+PrjStepGysCols.colTypeName].TextAlign=TextAlignEnum.LeftCenter;

				colIsSum=TheGrid.ColFixed+PrjStepGysCols.colIsSum;
				colUnit=TheGrid.ColFixed+PrjStepGysCols.colUnit;
				colPrice=TheGrid.ColFixed+PrjStepGysCols.colPrice;
				colFixPrice=TheGrid.ColFixed+PrjStepGysCols.colFixturePrice;
				colTotal=TheGrid.ColFixed+PrjStepGysCols.colTotal;
				colFixTotal=TheGrid.ColFixed+PrjStepGysCols.colFixtureTotal;
				colAmount=TheGrid.ColFixed+PrjStepGysCols.colAmount;
				colCalBase=TheGrid.ColFixed+PrjStepGysCols.colCalBase;
				colPriceID=TheGrid.ColFixed+PrjStepGysCols.colPriceID;
				colPriceCode=TheGrid.ColFixed+PrjStepGysCols.colPriceCode;
				colPriceType=TheGrid.ColFixed+PrjStepGysCols.colTypeName;

				((Column)theGrid.Cols[colTotal]).Format="0.00";
				((Column)theGrid.Cols[colFixTotal]).Format="0.00";
				((Column)theGrid.Cols[colCalBase]).Format="0.00";
				((Column)theGrid.Cols[colPrice]).Format="0.00";
				((Column)theGrid.Cols[colFixPrice]).Format="0.00";
				((Column)TheGrid.Cols[PrjStepGysCols.colAmount]).Format="0.00";
				// The calculation-base dropdown offers blank and the placeholder formulas that
				// CalcluteCalBaseForRow substitutes.
				TheGrid.Cols[colCalBase].ComboList="|{投资合计}|{建安工作量}|{设备费}|{建安工作量}+{设备费}";
				if(!Advised)
				{
					theGrid.RowColChange+=new EventHandler(grid_RowColChange);
					grid.UIElement.COMM_SUM.Click += new ClickEventHandler(COMM_SUM_Click);
					TheGrid.SelChange += new EventHandler(TheGrid_SelChange);
					Advised=true;
				}
			}
			catch(Exception)
			{
			}
		}

		/// <summary>
		/// Mirrors the current row's calculation-base text into the TextBox kept in UserData of the
		/// m_PrjStepFundation grid. An out-of-range cell is ignored, and errors such as a null cell
		/// are swallowed.
		/// </summary>
		private void grid_RowColChange(object sender, EventArgs e)
		{
			try
			{
				if(TheGrid.Row<TheGrid.Rows.Fixed || TheGrid.Row>=TheGrid.Rows.Count
					|| TheGrid.Col<TheGrid.Cols.Fixed || TheGrid.Col>=TheGrid.Cols.Count)
					return ;
				TextBox tb=(TextBox)TheModule.m_PrjStepFundation.TheGrid.UserData;
				tb.Text=TheGrid[TheGrid.Row,TheGrid.Cols.Fixed+PrjStepGysCols.colCalBase].ToString();
			}
			catch(Exception)
			{
			}
		}

		public override void UpdateCommandsStatus()
		{
			base.UpdateCommandsStatus ();
			try
			{
				Node topNode=Function.TreeFunction.GetTopMostParent(TheGrid.Rows[TheGrid.Row].Node);
				// When the current row is the top row, deleting, inserting a sibling and the sum,
				// drive-fee and install-fee commands are disabled.
				if(topNode.Row.Index==TheGrid.Rows[TheGrid.Row].Index)
				{
					TheGrid.UIElement.COMM_DELETE.Enabled=false;
                    TheGrid.UIElement.COMM_TREE_INSERTBROTHER.Enabled = false;
					TheGrid.UIElement.COMM_SUM.Enabled=false;
					TheGrid.UIElement.COMM_DRIVE_FEE.Enabled=false;
					TheGrid.UIElement.COMM_INSTFEE.Enabled=false;
			
				}
				else
				{
					TheGrid.UIElement.COMM_DELETE.Enabled=true;
                    TheGrid.UIElement.COMM_TREE_INSERTBROTHER.Enabled = true;
					TheGrid.UIElement.COMM_SUM.Enabled=true;
					TheGrid.UIElement.COMM_DRIVE_FEE.Enabled=true;
					TheGrid.UIElement.COMM_INSTFEE.Enabled=true;
				}
			}
			catch(Exception)
			{
			}
			// The toolbar stored in UserData4 has its first command enabled only for a valid
			// selection on an unbound row, compared as the int -1, and never on the top row.
			C1ToolBar bar=(C1ToolBar)TheGrid.UserData4;
			if(bar!=null)
			{
				if(TheGrid.IsSelectionValid())
				{
					if((-1).Equals(TheGrid[TheGrid.Row,TheGrid.ColFixed+PrjStepGysCols.colPriceID]))
						bar.CommandLinks[0].Command.Enabled=true;
					else
						bar.CommandLinks[0].Command.Enabled=false;
				}
				else
				{
					bar.CommandLinks[0].Command.Enabled=false;
				}
				if(TheGrid.Row==TheGrid.Rows.Fixed)
					bar.CommandLinks[0].Command.Enabled=false;
				// Price-difference and tax rows lock every structural command. This block only
				// runs when the toolbar exists.
				if(istaxrow())
				{
					TheGrid.UIElement.COMM_DELETE.Enabled=false;
					TheGrid.UIElement.COMM_TREE_INSERTBROTHER.Enabled=false;
					TheGrid.UIElement.COMM_SUM.Enabled=false;
					TheGrid.UIElement.COMM_DRIVE_FEE.Enabled=false;
					TheGrid.UIElement.COMM_INSTFEE.Enabled=false;
					TheGrid.UIElement.COMM_TREE_UPGRADE.Enabled=false;
					TheGrid.UIElement.COMM_TREE_INSERTSUBST.Enabled=false;
					TheGrid.UIElement.COMM_TREE_DEGRADE.Enabled=false;
					bar.CommandLinks[0].Command.Enabled=false;
				}
				else
				{
					TheGrid.UIElement.COMM_TREE_UPGRADE.Enabled=true;
					TheGrid.UIElement.COMM_TREE_INSERTSUBST.Enabled=true;
					TheGrid.UIElement.COMM_TREE_DEGRADE.Enabled=true;
				}
			}
		}
		//套运杂费
		protected void SelectDriveFee(DataRow row)
		{
			if(row==null)
				return ;
			WaterCost.Ixtator.BaseGrid grid=TheGrid;
			grid[grid.Row,grid.ColFixed+PrjStepGysCols.colDriveFeeID,true]=row[PrjSBDriveFeeCols.colSBDriveID];
			grid[grid.Row,grid.ColFixed+PrjStepGysCols.colFixturePrice,true]=row[PrjSBDriveFeeCols.colSBAllFee];
			grid[grid.Row,grid.ColFixed+PrjStepGysCols.colName,true]=(object)"运杂费";
			grid[grid.Row,grid.ColFixed+PrjStepGysCols.colUnit,true]=(object)"%";
			double priceTotal=0;
			double fixTotal=0;
			Node thisNode_=grid.Rows[grid.Row].Node;
			// Sum rows and other drive-fee rows are left out. For example, siblings A (fix 2.0),
			// Sum (fix 2.0), B (fix 1.5) give a base of 3.5.
			getAllAboveBrotherFee(thisNode_,ref priceTotal,ref fixTotal);
			grid[grid.Row,grid.ColFixed+PrjStepGysCols.colAmount,true]=fixTotal;
			grid[grid.Row,grid.ColFixed+PrjStepGysCols.colCalBase,true]=fixTotal.ToString();
			StartAggrate(true);
		}

		void getAllAboveBrotherFee(Node thisNode, ref double PriceTotal,ref double FixtureTotal)
		{
			Node node=thisNode.GetNode(NodeTypeEnum.FirstSibling);
			getAllAboveBrotherFee(thisNode,node,ref PriceTotal,ref FixtureTotal);
		}

		/// <summary>
		/// Walks from startNode along NextSibling and stops on reaching thisNode or any row at or
		/// past its index. Both totals are reset to 0 first.
		/// </summary>
		void getAllAboveBrotherFee(Node thisNode,Node startNode, ref double PriceTotal,ref double FixtureTotal)
		{
			int fixBase=TheGrid.ColFixed;
			PriceTotal=0;
			FixtureTotal=0;
			double ft=(double)0;
			double pt=(double)0;
			int o_total_index=fixBase+PrjStepGysCols.colTotal;
			int o_fixtureTotal_index=fixBase+PrjStepGysCols.colFixtureTotal;
			int o_driveFeeID_index=fixBase+PrjStepGysCols.colDriveFeeID;
			bool tDriveFee=IsDriveFee(thisNode.Row);
			while(true)
			{
				if(startNode==null || startNode.Row.Index==thisNode.Row.Index)
					break;
				pt=TELLEBEXFunction.ToDouble(startNode.Row[o_total_index],false);
				ft=TELLEBEXFunction.ToDouble(startNode.Row[o_fixtureTotal_index],false);
				if(Issum(startNode.Row) || IsDriveFee(startNode.Row))
				{
				}
				else
				{
					FixtureTotal=FixtureTotal+ft;
					PriceTotal=PriceTotal+pt;
				}
				startNode=startNode.GetNode(NodeTypeEnum.NextSibling);
				if(startNode==null || startNode.Row.Index>=thisNode.Row.Index)
					break;
			}
		}

		public virtual void SuitDriveFee(DataRow row)
		{
			//套运杂费需要派生类的重载
			SelectDriveFee(row);
		}

		/// <summary>
		/// A row counts as a sum row only when its IsSum cell converts to true.
		/// </summary>
		private bool Issum(Row row)
		{
			bool b=false;
			b=TELLEBEXFunction.ToBool(row[TheGrid.ColFixed+PrjStepGysCols.colIsSum],false);
			return b;
		}
		/// <summary>
		/// A row counts as priceable only when its tree node has no children.
		/// </summary>
		private bool IshaveNoSon(Row row)
		{
			return Function.TreeFunction.NodeIsLeaf(row.Node);
		}

		/// <summary>
		/// Same test as IshaveSelectprice_BRARERIO, except that it always returns false on a
		/// PrjStepFundation instance. There, bound rows are aggregated as constant or formula rows
		/// rather than through AggrateInstFeeRow.
		/// </summary>
		private bool IshaveSelectprice(Row row)
		{
			if(this is PrjStepFundation)
				return false;
			int id=-1;
			id=TELLEBEXFunction.ToInt(row[TheGrid.Cols.Fixed+PrjStepGysCols.colPriceID],-1,false);
			return id>-1;
		}
		/// <summary>
		/// A PriceID of 0 or more means a price is bound. A missing or unparsable ID counts as -1.
		/// </summary>
		private bool IshaveSelectprice_BRARERIO(Row row)
		{
			int id=-1;
			id=TELLEBEXFunction.ToInt(row[TheGrid.Cols.Fixed+PrjStepGysCols.colPriceID],-1,false);
			return id>-1;
		}
		/// <summary>
		/// Recognises a hand-entered installation row: unit % and name 安装费, both compared after
		/// trimming.
		/// </summary>
		private bool IsInstPriceByHand(Row row)
		{
			object o_unit=row[TheGrid.Cols.Fixed+PrjStepGysCols.colUnit];
			object o_name=row[TheGrid.Cols.Fixed+PrjStepGysCols.colName];
			if(o_unit==null)
				return false;
			if(o_name==null)
				return false;
			if(!"%".Equals(o_unit.ToString().Trim()))
				return false;
			if(!"安装费".Equals(o_name.ToString().Trim()))
				return false;
			return true;
		}

		/// <summary>
		/// A row is a drive-fee row if it has a drive-fee ID of 0 or more, or if its name is
		/// exactly 运杂费 and its unit exactly %, with no trimming here.
		/// </summary>
		private bool IsDriveFee(Row row)
		{
			int id=-1;
			id=TELLEBEXFunction.ToInt(row[TheGrid.ColFixed+PrjStepGysCols.colDriveFeeID],-1,false);
			bool is_instAll=false;
			is_instAll="运杂费".Equals(row[TheGrid.ColFixed+PrjStepGysCols.colName]) &&"%".Equals(row[TheGrid.ColFixed+PrjStepGysCols.colUnit]);
			return id>-1 ? true : is_instAll;
		}

		/// <summary>
		/// The calculation base counts as constant when it parses as a double. A null cell throws
		/// inside the try and counts as a formula.
		/// </summary>
		private bool IsConstAmount(Row row)
		{
			try
			{
				double.Parse(row[TheGrid.ColFixed+PrjStepGysCols.colCalBase].ToString());
			}
			catch(Exception)
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// This check and the two below it test whether the calculation base, after trimming, is
		/// exactly one placeholder. Any error yields false.
		/// </summary>
		private bool IsFoundationSetupFee(Row row)
		{
			try
			{
				object o=row[TheGrid.Cols.Fixed+PrjStepGysCols.colCalBase];
				o=o.ToString().Trim();
				if("{建安工作量}".Equals(o))
					return true;
				else
					return false;
			}
			catch(Exception)
			{
			}
			return false;
		}

		private bool IsSBFee(Row row)
		{
			try
			{
				object o=row[TheGrid.Cols.Fixed+PrjStepGysCols.colCalBase];
				o=o.ToString().Trim();
				if("{设备费}".Equals(o))
					return true;
				else
					return false;
			}
			catch(Exception)
			{
			}
			return false;
		}

		private bool IsAllFee(Row row)
		{
			try
			{
				object o=row[TheGrid.Cols.Fixed+PrjStepGysCols.colCalBase];
				o=o.ToString().Trim();
				if("{投资合计}".Equals(o))
					return true;
				else
					return false;
			}
			catch(Exception)
			{
			}
			return false;
		}

		/// <summary>
		/// Passes the current row's PriceID to the price-list module whenever the selection changes
		/// and is valid.
		/// </summary>
		private void TheGrid_SelChange(object sender, EventArgs e)
		{
			if(!TheGrid.IsSelectionValid())
				return;
				object o=TheGrid[TheGrid.Row,TheGrid.ColFixed+PrjStepGysCols.colPriceID];
				TheModule.m_PrjLstPrice.OnPriceGridSelChanged(o);
		}
		/// <summary>
		/// Imports one .xls file through ImportExcelDlg with this page as its target, then reloads
		/// the grid data and re-aggregates. The reload also runs when the import dialog is closed
		/// without importing.
		/// </summary>
		internal void ImportExcel_Click(object sender, ClickEventArgs e)
		{
			OpenFileDialog of=new OpenFileDialog();
			of.Filter="Excel表格(*.xls)|*.xls";
			of.Multiselect=false;
			if(DialogResult.OK!=of.ShowDialog())
				return ;
			Business.Dialog.StepGys.ImportExcelDlg dlg=new Business.Dialog.StepGys.ImportExcelDlg();
			dlg.ImportFile=of.FileName;
			dlg.TheStepGys=this;
			dlg.ShowDialog();
			TheGrid.UpdateData(true,null,null);			
			StartAggrate(true);
		}
		/// <summary>
		/// The prefix is "C" for the foundation and temporary-fee types, "I" for the two fixture
		/// types and empty otherwise. The query takes the four characters after a prefix-length
		/// offset of every ProjPrice code, not only codes with this prefix. For example, a maximum
		/// of "0041" yields "C0042". If parsing fails, numbering starts at 0001.
		/// </summary>
		private string getPriceCode()
		{
			string preCode="";
			if(SortID==EngineeListType.Foundation)
				preCode="C";
			if(SortID==EngineeListType.MachineFix)
				preCode="I";
			if(SortID==EngineeListType.SteelFix)
				preCode="I";
			if(SortID==EngineeListType.TempFee)
				preCode="C";
			string sql="SELECT MAX(RIGHT(LEFT(PriceCode, {0}), 4)) AS num FROM ProjPrice WHERE (RIGHT(LEFT(PriceCode, {0}), 4) BETWEEN '0000' AND '9999')";
			sql=String.Format(sql,4 + preCode.Length);
			object val=TheModule.ExecuteScalar(CommandType.Text,sql);
			int v=0;
			try
			{
				v=int.Parse(val.ToString());
			}
			catch(Exception exp)
			{
				Business.Function.ExceptionFinction.HandleOtherExption(exp,null);
			}
			return preCode+(v+1).ToString("0###");
		}
		/// <summary>
		/// Creates a blank price record named after the current leaf row and binds it to the row.
		/// It has an empty unit, price 0, a new code, and a type chosen by SortID. Parent rows are
		/// refused.
		/// </summary>
		internal void NewPriceExcel_Click(object sender, ClickEventArgs e)
		{
			if(!TheGrid.IsSelectionValid())
				return;
				
			if(!IshaveNoSon(TheGrid.Rows[TheGrid.Row]))
				MessageBox.Show("父节点不允许直接新建单价");
			else
			{
				string priceName=TELLEBEXFunction.ToString(TheGrid[TheGrid.Row,TheGrid.ColFixed+PrjStepGysCols.colName],false);
				string userName=VbLibrary.DataLayer.FoundationConnstr.UserName.Trim();

				string priceCode=getPriceCode();
				int priceType=-1;
				if(SortID==EngineeListType.Foundation)
					priceType=PriceType.IntConstruct;
				if(SortID==EngineeListType.MachineFix)
					priceType=PriceType.IntInsatll;
				if(SortID==EngineeListType.SteelFix)
					priceType=PriceType.IntInsatll;
				if(SortID==EngineeListType.TempFee)
					priceType=PriceType.IntConstruct;
                // Counts existing prices of the chosen type, and no record is created once there
                // are 10 or more.
                int TotalSelect = 10;//试用版单价试用限制条数 
                int havePriceCount = int.Parse(TheModule.ExecuteScalar(CommandType.Text, "Select count(*) from dbo.ProjPrice where pricesort=" + priceType.ToString()).ToString());
                if (havePriceCount >= TotalSelect)
                {
                    MessageBox.Show("试用版单价条数限制,请购买正版!");
                    return;
                }
                SqlParameter[] prams=new SqlParameter[]
							{
							new SqlParameter("@UserName",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,userName),
							new SqlParameter("@PriceCode",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,priceCode),
							new SqlParameter("@Name",SqlDbType.VarChar,200,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,priceName),
							new SqlParameter("@Unit",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,""),
							new SqlParameter("@Price",SqlDbType.Decimal,19,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,0),
							new SqlParameter("@FeeSortID",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,-1),
							new SqlParameter("@ConstructPlan",SqlDbType.VarChar,500,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,""),
							new SqlParameter("@PriceID",SqlDbType.Int,9,ParameterDirection.Output,true,0,0,"",DataRowVersion.Proposed,DBNull.Value),
							new SqlParameter("@PriceSort",SqlDbType.Int,9,ParameterDirection.Input,true,0,0,"",DataRowVersion.Proposed,priceType)};
				SqlCommand command=new SqlCommand();
				command.CommandType=CommandType.StoredProcedure;
				command.CommandText="GS_ProjPrice_Insert";
				command.Connection=TheModule.Connection;
				foreach(SqlParameter param in prams)
					command.Parameters.Add(param);
				// The new PriceID comes back through the output parameter at index 7, so the array
				// order must stay as built.
				command.ExecuteScalar();
				object priceID=prams[7].Value;
				// Only the ID and code are bound. The price stays as it was and no re-aggregation
				// runs here.
				TheGrid[TheGrid.Row,TheGrid.ColFixed+PrjStepGysCols.colPriceID,true]=priceID;
				TheGrid[TheGrid.Row,TheGrid.ColFixed+PrjStepGysCols.colPriceCode,true]=priceCode;
			}
		}

		/// <summary>
		/// Collects the tree IDs of rows in this sort that have a bound price, and returns null
		/// when there are none. For each ID it copies the report's material lines into a temporary
		/// table. Only lines whose code starts with C but not CHNT and whose unit is neither % nor
		/// 元 are kept. Any exception returns null.
		/// </summary>
		public System.Data.DataTable getsummaterial(int sortid)
		{
			try
			{
				string sql="SELECT treeid FROM dbo.ProjTable WHERE sortid={0} AND priceid<>-1";
				sql=string.Format(sql,sortid);
				System.Data.DataTable dt=TheModule.ExecuteDataset(CommandType.Text,sql).Tables[0];
				if(dt.Rows.Count<=0)
					return null;
				string sql_c="CREATE TABLE #CreatTableMygodddTTT (gljcode varchar(20),unit varchar(20),price decimal(18,2),amount decimal(18,2),name varchar(50))";
				TheModule.ExecuteNonQuery(CommandType.Text,sql_c);
				for(int i=0;i<dt.Rows.Count;i++)
				{
					System.Data.DataTable tt=TheModule.ExecuteDataset(CommandType.Text,"PR_Report_TableSumGLj "+dt.Rows[i][0].ToString()).Tables[0];
					for(int j=0;j<tt.Rows.Count;j++)
					{
						if(!tt.Rows[j][0].ToString().Trim().StartsWith("C"))//过滤掉机械材料
							continue;
						if(tt.Rows[j][0].ToString().Trim().StartsWith("CHNT"))
							continue;
						if(tt.Rows[j][1].ToString().Trim().Equals("%"))
							continue;
						if(tt.Rows[j][1].ToString().Trim().Equals("元"))
							continue;
						sql="insert into #CreatTableMygodddTTT (gljcode,unit,price,amount,name)values('{0}','{1}',{2},{3},'{4}')";
						sql=string.Format(sql,tt.Rows[j][0].ToString().Replace("'","''"),tt.Rows[j][1].ToString().Replace("'","''"),tt.Rows[j][2],tt.Rows[j][3],tt.Rows[j][4].ToString().Replace("'","''"));
						TheModule.ExecuteNonQuery(CommandType.Text,sql);
					}
				}
				// Joins the materials with PriceMaterial rows where both price and limit price are
				// positive. The unit difference is price − limitprice, and total is that
				// difference × the summed amount. For example, amounts 2 and 3 with price 50 and
				// limit 40 give 10 × 5 = 50.
				string sql_2="SELECT a.gljcode ,a.name,sum(a.amount) as amount,b.price,b.unit,b.price*sum(a.amount) as total from #CreatTableMygodddTTT a,(select gljcode,unit,price-limitprice  as price  from dbo.PriceMaterial where price>0 and limitprice>0) b where a.gljcode =b.gljcode group by a.gljcode,a.name,b.price,b.unit";
				System.Data.DataTable ret=TheModule.ExecuteDataset(CommandType.Text,sql_2).Tables[0];
				return ret;
			}
			catch(Exception )
			{
				return null;
			}
			finally
			{
				// The temporary table is dropped in the finally block, so it runs after the normal
				// return and after the null returns alike.
				TheModule.ExecuteNonQuery(CommandType.Text,"drop table #CreatTableMygodddTTT");
			}

		}

		/// <summary>
		/// Rewrites the material price-difference rows of a sort. It deletes the old 材料价差 rows and
		/// inserts one per material under the tree code of the 价差 row plus a four-digit index, so
		/// base "05" gives "050001", "050002". The sum of their totals is written to the 税金 row.
		/// Exceptions are swallowed.
		/// </summary>
		public void SetPriceDiff(int sortid)
		{
			try
			{


				System.Data.DataTable dt=getsummaterial(sortid);
				if(dt==null)
					return ;
				TheModule.ExecuteNonQuery(CommandType.StoredProcedure,"[DBO].[GS_000TableWithPriceDiff_creatBaseRows]");
				string sql="SELECT treecode from dbo.ProjTable where sortid={0} and pricecode='价差'";
				sql=string.Format(sql,sortid);
				System.Data.DataTable dt_t=TheModule.ExecuteDataset(CommandType.Text,sql).Tables[0];
				// Reads the first row of the result, so when no 价差 row exists the index throws and
				// the method ends without changes.
				string matpricCode=dt_t.Rows[0][0].ToString();
				string delete="Delete from  dbo.ProjTable where sortid={0} and pricecode='材料价差'";
				delete=string.Format(delete,sortid);
				TheModule.ExecuteNonQuery(CommandType.Text,delete);
				double amount=0;
				for(int i=0;i<dt.Rows.Count;i++)
				{
					int kk=i+1;
					string insertsql="INSERT INTO DBO.ProjTable (sortid,treecode,name,unit,amount,calbase,price,total,pricecode)VALUES ({0},'{1}','{2}','{3}',{4},'{5}',{6},{7},'{8}')";
					insertsql=string.Format(insertsql,sortid,(matpricCode+kk.ToString("0###")).Replace("'","''"),dt.Rows[i]["name"].ToString().Replace("'","''"),dt.Rows[i]["unit"].ToString().Replace("'","''"),dt.Rows[i]["amount"],dt.Rows[i]["amount"].ToString(),dt.Rows[i]["price"],dt.Rows[i]["total"],"材料价差");
					TheModule.ExecuteNonQuery(CommandType.Text,insertsql);
					amount+=TELLEBEXFunction.ToDouble(dt.Rows[i]["total"],0,false);
				}
				string up_tax="UPDATE DBO.ProjTable set amount ={0},calbase='{1}'  where sortid={2} and pricecode='税金'";
				up_tax=string.Format(up_tax,amount,amount.ToString(),sortid);
				TheModule.ExecuteNonQuery(CommandType.Text,up_tax);
			}
			catch(Exception )
			{
			}
		}

		/// <summary>
		/// True when the current row's trimmed price code is one of the four price-difference or
		/// tax codes. An invalid selection or a null cell gives false.
		/// </summary>
		public bool istaxrow()
		{
			if(!TheGrid.IsSelectionValid())
				return false;
			try
			{
				string priceCode=((object)TheGrid[TheGrid.Row,TheGrid.ColFixed+PrjStepGysCols.colPriceCode]).ToString();
				if(priceCode.Trim().Equals("价差和税金") || priceCode.Trim().Equals("价差") ||  priceCode.Trim().Equals("税金") || priceCode.Trim().Equals("材料价差"))
					return true;

			}
			catch(Exception )
			{
				return false;
			}
			return false;
		}

		/// <summary>
		/// Error codes that FindTreeIDForUserCode returns through its ref parameter and that
		/// ReplaceUserCode2TreeID tests.
		/// </summary>
		private class localError
		{
			public static readonly int OK=0;
			public static readonly int RefSefl=1;
			public static readonly int NotFindTreeID=2;
		}
	}
}
