/*
 * Manages the fee items of the category selected in the parent grid, shown as a tree with name,
 * unit, calculation base, rate and print flag. Selecting a parent row reloads the items for that
 * row's FeeSortID and shows its formula in the control held in TheGrid.UserData. New rows get
 * default values and the parent's FeeSortID before they are saved. Each item's name acts as a
 * formula identifier and its calculation base as the expression; ValidFetchFee checks the whole
 * set after the grid is shown, after each edit and after the formula dialog closes, and colours
 * the item named in the error. Rates are editable and drawn only for "%" items, and AfterEdit sums
 * child rates up the tree.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Specialized;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using WaterCost.Ixtator;

using Business.Function;
using Business.Dialog.DlgFormula;
using Business.Static;
using CustomFormula;
using CommonCSharp;


namespace Business.FetchFee
{
	/// <summary>
	/// Column positions in grid and DataRow order, matching GridCaption; ColFeeSortID links an item
	/// to its category in PrjFetchFeeCols.
	/// </summary>
	public class PrjFetchFeedetailCols
	{
		public readonly static int ColTreeID=0;
		public readonly static int ColTreeCode=1;
		public readonly static int ColUserCode=2;
		public readonly static int ColName=3;
		public readonly static int ColUnit=4;
		public readonly static int ColCalBase=5;
		public readonly static int ColFee=6;
		public readonly static int ColIsShow=7;
		public readonly static int ColFeeSortID=8;  
	}

    public class PrjFetchFeedetailCal : PrjDataAccess
    {
        public PrjFetchFeedetailCal()
        {    
            GridCaption="TreeId|TreeCode|编号|名称|单位|计算基数|费率(%)|是否打印|FeeSortID";
            // The ID and TreeCode settings tell the base class which columns hold row identity and
            // tree position.
            m_ColIdex = new ColIdexs();
            m_ColIdex.ID= 0;
            m_ColIdex.TreeCode = 1;
        }		

        /// <summary>
        /// Reports three data columns as frozen.
        /// </summary>
        public override  int DataColFrozen { get { return 3; }}

        #region 数据库操作命令

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_ItemFetchFee_SelectAllWFeeSortIDLogic";
            // Unlike the category select, this command is filtered by parameters built from the
            // row argument.
            SqlParameter []sqlps=ParameterDefine.get_SELECT_FeeDetail(row);				
            for(int i=0;i<sqlps.Length;++i)
                cmd.Parameters.Add(sqlps[i]);
            return cmd;
        }

        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_ItemFetchFee_Delete";
            SqlParameter[] pars= ParameterDefine.get_Delete_FeeDetail(row);
            for(int i=0;i<pars.Length;i++)
                cmd.Parameters.Add(pars[i]);
            return cmd;
        }

        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_ItemFetchFee_Insert";
            SqlParameter[] pars= ParameterDefine.get_Insert_FeeDetail(row);
            for(int i=0;i<pars.Length;i++)
                cmd.Parameters.Add(pars[i]);
            return cmd;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_ItemFetchFee_Update";
            SqlParameter[] pars= ParameterDefine.get_Update_FeeDetail(row);
            for(int i=0;i<pars.Length;i++)
                cmd.Parameters.Add(pars[i]);
            return cmd;
        }
        #endregion

        public override void  OnParentGrid_SelChange(BaseGrid grid,BaseGrid theGrid)
        {
            // Does nothing when there is no parent grid or its current row is fixed or out of
            // range.
            if(grid==null)return;
            if(grid.Row<grid.Rows.Fixed || grid.Row>=grid.Rows.Count) return;

            Row row=grid.Rows[grid.Row];
            try
            {				
                // Reloads this grid with the items of the selected category, keyed by that
                // category's FeeSortID.
                TheGrid.UpdateData(true,row[grid.Cols.Fixed+PrjFetchFeeCols.ColFeeSortID],null);

                // UserData must hold a Control; any other value makes the cast throw, and the
                // catch below reports it.
                Control ctrl=(Control)TheGrid.UserData;
                ctrl.Text=row[grid.Cols.Fixed+PrjFetchFeeCols.ColCalFormula].ToString();
            }
            catch(Exception ex)
            {
                Business.Function.ExceptionFinction.HandleOtherExption(ex,null);
            }
        }

        public override void OnBeforeInsertFromUI(DataRow dRow,Row gridRow,int colFixed,Row parentGridRow,int parentColFixed,object UserData)
        {
            if(dRow == null) return;
            if(gridRow != null)
            {
                // Fills a blank rate, unit and name with 100, "元" and "未命名" before the mapping, so
                // these defaults also reach dRow.
                if(gridRow[colFixed + PrjFetchFeedetailCols.ColFee] == null)
                    gridRow[colFixed + PrjFetchFeedetailCols.ColFee] = 100;
                if (gridRow[colFixed + PrjFetchFeedetailCols.ColUnit] == null)
                    gridRow[colFixed+PrjFetchFeedetailCols.ColUnit] = "元";
                if (gridRow[colFixed+PrjFetchFeedetailCols.ColName] == null)
                    gridRow[colFixed+PrjFetchFeedetailCols.ColName] = "未命名";
                MapC1Row2DataRow(gridRow,dRow,colFixed);
            }
            // Ties the new item to the category selected in the parent grid; parentGridRow must
            // not be null.
            dRow[PrjFetchFeedetailCols.ColFeeSortID] = parentGridRow[parentColFixed + PrjFetchFeeCols.ColFeeSortID];
            // The print flag is written to the grid row after the mapping above has run.
            if(gridRow != null)
                gridRow[PrjFetchFeedetailCols.ColIsShow+colFixed]=0;
        }		

        public override void OnBeforeEdit(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e) 
        {
            if(grid == null)return;
            if(grid.Row<grid.Rows.Fixed || grid.Row>=grid.Rows.Count) return;

            int col = e.Col - grid.Cols.Fixed;

            if(col == PrjFetchFeedetailCols.ColFee)
                e.Cancel = !"%".Equals(grid[e.Row,grid.Cols.Fixed+PrjFetchFeedetailCols.ColUnit]);

        }
		        
        public override void  OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid (grid);
            //设置单位下拉框，设置编辑属性
            grid.Cols[grid.Cols.Fixed+PrjFetchFeedetailCols.ColUnit].ComboList="|元|%";
            // In C1FlexGrid, the "..." list turns the calculation base into a button cell, whose
            // click reaches OnCellButtonClick.
            grid.Cols[grid.Cols.Fixed+PrjFetchFeedetailCols.ColCalBase].ComboList="...";//本方案中计算基数均不为人材机单价，所以去掉材机选择下拉列表
            //弹出编辑框供编辑公式
            ValidFetchFee(grid);
        }

        public override void OnDrawOwnerCell(WaterCost.Ixtator.BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                // Base drawing runs first. The rate text is then cleared for items whose unit is
                // not "%", so fixed amounts show no rate.
                base.OnDrawOwnerCell (grid, e);
                if(grid == null)return;
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;

                int col = e.Col - grid.Cols.Fixed;				
				
                if(col == PrjFetchFeedetailCols.ColFee)
                {
                    if(e.Row >= grid.Rows.Fixed)
                    {
                        //非费率费率不显示0.00;
                        if(!"%".Equals(grid[e.Row,grid.Cols.Fixed + PrjFetchFeedetailCols.ColUnit]))
                        {
                            e.Text = "";
                        }
                    }
                }																
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex,this);
            }
        }		
        #region +++验证计算公式+++

        /// <summary>
        /// Rebuilds a FormulaGroup from all rows, checks it, and gives the error colour only to the
        /// name cell of the offending item.
        /// </summary>
        private void ValidFetchFee(BaseGrid grid)
        {
            // Any exception raised while checking is swallowed, so validation never stops the grid
            // from showing or an edit from finishing.
            try
            {
                FormulaGroup formulaGroup = new FormulaGroup();
                for(int i = grid.Rows.Fixed;i < grid.Rows.Count;++i)
                {
                    string strFeeID = "";					
                    string strExp = "";
                    if(grid[i,grid.ColFixed + PrjFetchFeedetailCols.ColName] != null)
                        strFeeID = grid[i,grid.ColFixed + PrjFetchFeedetailCols.ColName].ToString();
                    if(grid[i,grid.ColFixed + PrjFetchFeedetailCols.ColCalBase] != null)
                        strExp = grid[i,grid.ColFixed+ PrjFetchFeedetailCols.ColCalBase].ToString();
                    // Each row becomes a formula whose identifier is the item name and whose
                    // expression is the calculation base; empty cells become empty strings.
                    formulaGroup.TheFormulas.Add(new Formula(strFeeID,strExp));					
                }
                // These six braced names are accepted as constants in expressions, besides the
                // item names.
                formulaGroup.TheConsts.Add("{人工费}");
                formulaGroup.TheConsts.Add("{材料费}");
                formulaGroup.TheConsts.Add("{机械使用费}");
                formulaGroup.TheConsts.Add("{价差}");
                formulaGroup.TheConsts.Add("{其它费用}");
                formulaGroup.TheConsts.Add("{未计价装置性材料费}");
								
                string strErrorFeeName = null;
                //恢复正常颜色，以便检查后重新设置
                for(int i = grid.Rows.Fixed;i < grid.Rows.Count;++i)
                    grid.GetCellRange(i,grid.ColFixed+PrjFetchFeedetailCols.ColName).StyleNew.BackColor = grid.Colors.CellBackNormal;
                // Colours were reset just above, so an error corrected since the last check loses
                // its highlight. The failing item's name comes back through strErrorFeeName
                // together with the error kind.
                FormulaGroupError fge = FormulaGroupOp.CheckFormulaGroupIsValid(formulaGroup,ref strErrorFeeName);
                if(fge!=FormulaGroupError.FormulaNoError)
                {
                    string strInfo = @"由于{0}项有{1}的错误，导致取费公式有误！";
                    strInfo = string.Format(strInfo,strErrorFeeName,fge);
                    WaterCost.Ixtator.BaseForm.ShowGridTip(grid,strInfo,EnumStatusMode.Warring);
                    for(int i = grid.Rows.Fixed;i < grid.Rows.Count;++i)
                    {
                        string strName = grid[i,grid.ColFixed + PrjFetchFeedetailCols.ColName].ToString();
                        // Names are compared after trimming, but the formulas were registered with
                        // the untrimmed names.
                        if(strErrorFeeName.Equals(strName.Trim()))
                        {
                           grid.GetCellRange(i,grid.ColFixed+PrjFetchFeedetailCols.ColName).StyleNew.BackColor = grid.Colors.CellBackFormulaError;
                        }else
                        {
                           grid.GetCellRange(i,grid.ColFixed+PrjFetchFeedetailCols.ColName).StyleNew.BackColor = grid.Colors.CellBackNormal;
                        }
                    }                                        
                }
            }
            catch(Exception)
            {
            }
			
        }
        #endregion

        public override void OnCellButtonClick(WaterCost.Ixtator.BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            base.OnCellButtonClick (grid, e);
            // Opens the formula editor on the current base text and offers the distinct item names
            // as operands.
            DlgFormula dlg = new DlgFormula();
            string strCalBase = "";
            if(grid[e.Row,e.Col] != null)
                strCalBase = grid[e.Row,e.Col].ToString();
            if(dlg.ShowDialog(this.getNamelist(grid),strCalBase,true,false) == System.Windows.Forms.DialogResult.OK)
            {
                // Only an OK result writes the formula back, but validation runs in either case.
                grid[e.Row,e.Col,true] = dlg.m_Formula;
            }	
            ValidFetchFee(grid);
        }

        /// <summary>
        /// Returns distinct, non-empty item names in row order; names A, blank, A, B give A, B.
        /// </summary>
        public StringCollection getNamelist(BaseGrid grid)
        {
            StringCollection theList =  new StringCollection();
            for(int i = grid.Rows.Fixed; i <= grid.Rows.Count-1; ++i)
            {
                string strName = "";
                if(grid[i,grid.Cols.Fixed + PrjFetchFeedetailCols.ColName] != null)
                    strName = grid[i,grid.Cols.Fixed + PrjFetchFeedetailCols.ColName].ToString();
                if(strName.Length > 0 && !theList.Contains(strName))
                    theList.Add(strName);
            }
            return theList;
        }

        public override void AfterEdit(WaterCost.Ixtator.BaseGrid grid, RowColEventArgs e)
        {
            // Validation runs before aggregation, so the highlight reflects the edited value.
            ValidFetchFee(grid);
            AggreteMultiColsFunction func = new AggreteMultiColsFunction(this.AggreteFunction);			
            try
            {
                // Aggregation starts from the tree root of the edited row, so it covers the whole
                // tree and not just that branch.
                Node ChildNode = grid.Rows[e.Row].Node;
                ChildNode = ChildNode.GetNode(NodeTypeEnum.Root);
                if(ChildNode == null)
                    return;
                System.Collections.ArrayList rows = new System.Collections.ArrayList();
                //只要汇总对当前TreeGrid的显示数据有影响即可，DATAgrid可以通过数据库取数
                Business.Function.TreeFunction.AggreteNode(grid,ChildNode,new int[1]{TheGrid.ColFixed+PrjFetchFeedetailCols.ColFee},0,true,func,ref rows);
            }
            catch(Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Sums the rate column over the given nodes and returns null, meaning no total, unless
        /// every node is a "%" item whose calculation base equals the first node's. For example,
        /// rates 3 and 2, both "%" on base {人工费}, give 5; if either is in "元", the result is null.
        /// _rows must not be empty, and only cols[0] is summed.
        /// </summary>
        private double[] AggreteFunction(System.Collections.ArrayList _rows,int[] cols,int colPercent)
        {
            double toreturn = 0;
            object baseex = ((Node)_rows[0]).Row[TheGrid.ColFixed + PrjFetchFeedetailCols.ColCalBase];						
            for(int i = 0 ; i < _rows.Count; ++i)
            {
                Row row = ((Node)_rows[i]).Row;
                object objUnit = row[TheGrid.ColFixed + PrjFetchFeedetailCols.ColUnit];
                if(!"%".Equals(objUnit))return null;
                object objBase1 = row[TheGrid.ColFixed + PrjFetchFeedetailCols.ColCalBase];
                if(objBase1 == null || !objBase1.Equals(baseex))return null;
                object value = row[cols[0]];
                toreturn = CommonCSharp.Function.Add(toreturn,value);
            }
            return new double[1]{toreturn};
        }
    }
}
