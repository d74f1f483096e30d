/*
 * Manages the grid where labour and machinery cost items are added by hand, as a PrjDataAccess
 * subclass that fills in defaults and controls editing, drawing, deletion, copy and paste. New
 * rows get a generated code of A plus four digits and are marked deletable. Only deletable rows
 * can be removed, and a blue asterisk flags them. When the manual-price flag is cleared, the price
 * is taken from the price row of the module's PrjManualCal grid. Moving to a row stores a constant
 * table built from its grade, area and engineering type as that row's UserData, and copying
 * carries the matching PriceManualCAL rows along.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Text;

using C1.Win.C1FlexGrid ;
using System.Drawing ;

using Business ;
using Business.Static ;
using Business.Function ;
using WaterCost.Ixtator;

namespace Business.PrjManualCal
{
    /// <summary>
    /// 人工费、机械费添加列
    /// </summary>
    public class PrjManualAppend : PrjDataAccess
    {
        /// <summary>
        /// Set once the RowColChange handler is attached, so repeated OnBeforeShowGrid calls do not
        /// subscribe it again and run it several times per move.
        /// </summary>
        bool IsAtatched = false;
        public PrjManualAppend() : base()
        {
        }

        public override int DataColFrozen
        {
            get
            {
                return 3;
            }
        }

        public override string GridCaption
        {
            get
            {
                return "ID|项目|工长高中级工|初级工";
            }
        }






        public override SqlCommand Get_SelectCommand(Object row)
        {
            SqlCommand _sqlCommand = new SqlCommand();
            _sqlCommand.Connection = m_Connection;
            _sqlCommand.CommandType = CommandType.StoredProcedure;
            _sqlCommand.CommandText = "get_UPDATE_MANUAL_Append";
            return _sqlCommand; //返回
        }




        public override SqlCommand Get_UpdateCommand(Object row)
        {
            SqlCommand _sqlCommand = new SqlCommand();
            _sqlCommand.Connection = m_Connection;
            _sqlCommand.CommandType = CommandType.StoredProcedure;
            _sqlCommand.CommandText = "[DBO].[Gs_Manual_Append_Update]".Trim();
            SqlParameter[] sqlPamas = ParameterDefine.get_UPDATE_MANUAL_Append(row);
            for (int i = 0; i < sqlPamas.Length; i++)
                _sqlCommand.Parameters.Add(sqlPamas[i]);
            return _sqlCommand; //返回
        }





        /// <summary>
        /// Takes the largest four-character slice after the first character of the PriceManual
        /// codes and returns the next number after an A. For example, a largest slice of 0012 gives
        /// A0013, and 9999 gives A10000. If the scalar does not parse, the handler gets the
        /// exception and num stays 0, giving A0001.
        /// </summary>
        private string getAutoGljCode()
        {

            object obj = TheModule.ExecuteScalar(CommandType.Text, "SELECT max(RIGHT(LEFT(GljCode, 5), 4)) AS num  FROM PriceManual  WHERE RIGHT(LEFT(GljCode, 5),4) BETWEEN '0000' and '9999'");
            int num = 0;
            try
            {
                num = int.Parse(obj.ToString());
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, null);
            }
            return ("A" + (num + 1).ToString("0###"));
        }
        /// <summary>
        /// The code is generated once and written to both targets, so the grid row and the data row
        /// match; a null target is skipped. Grid cells are offset by colFixed, while DataRow
        /// columns use the bare indices.
        /// </summary>
        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, Object UserData)
        {
            string strGljCode = getAutoGljCode();
            if (_gridRow != null)
            {
                _gridRow[colFixed + PrjManualCols.AllowDelete] = true;
                _gridRow[colFixed + PrjManualCols.GljCode] = strGljCode;
                _gridRow[colFixed + PrjManualCols.isbyhand] = false;
                _gridRow[colFixed + PrjManualCols.LimitPrice] = 0;
                _gridRow[colFixed + PrjManualCols.Price] = 0;
                _gridRow[colFixed + PrjManualCols.AreaKind] = 1;
                _gridRow[colFixed + PrjManualCols.EngineeType] = 1;
                _gridRow[colFixed + PrjManualCols.Grade] = 1;


            }
            if (dRow != null)
            {
                dRow[PrjManualCols.isbyhand] = false;
                dRow[PrjManualCols.AllowDelete] = true;
                dRow[PrjManualCols.GljCode] = strGljCode;
                dRow[PrjManualCols.LimitPrice] = 0;
                dRow[PrjManualCols.Price] = 0;
                dRow[PrjManualCols.AreaKind] = 1;
                dRow[PrjManualCols.EngineeType] = 1;
                dRow[PrjManualCols.Grade] = 1;
            }

        }

        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            decimal dOut = 0;
            try
            {
                base.OnDrawOwnerCell(grid, e);
                if (e.Row >= grid.Rows.Fixed && e.Row < grid.Rows.Count && e.Col >= 0 && e.Col < grid.Cols.Count)
                {
                    // col is relative to the first data column, so -1 is the fixed column just
                    // left of the data, where the asterisk is drawn.
                    int col = e.Col - grid.ColFixed;
                    if (-1 == col) //比较"允许删除"列是否为真,如果为真,则显示"*"
                    {
                        if ((bool)grid[e.Row, grid.ColFixed + PrjManualCols.AllowDelete])
                        {
                            e.Text = "*";
                            e.Style = grid.Styles.Add("new");
                            e.Style.ForeColor = Color.Blue;

                        }
                    }
                    // Prices below 0.0001 in absolute value, or text that does not parse as a
                    // decimal, are drawn as an empty cell instead of 0.00.
                    if (col == PrjManualCols.Price || col == PrjManualCols.LimitPrice)
                    {

                        try
                        {
                            dOut = decimal.Parse(grid[e.Row, e.Col].ToString());
                        }
                        catch (Exception)
                        {
                            dOut = 0;
                        }
                        if (Math.Abs(dOut) < 0.0001M) e.Text = "";

                    }


                }
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// A true AllowDelete cell allows the deletion, and false shows the warning and blocks it.
        /// A cell that is not a bool makes the cast throw; the exception is caught and canDelete
        /// keeps its incoming value.
        /// </summary>
        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            bool bRet = false;
            try
            {

                bRet = (bool)grid[row, grid.ColFixed + PrjManualCols.AllowDelete];
                if (bRet)
                    canDelete = true;
                else
                {
                    VbLibrary.Resource.ShowWarning("WAR_CANNOT_DELETE");
                    canDelete = false;
                }

            }
            catch (Exception)
            {
            }

        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            //显示界面前的属性设置
            grid.Cols[grid.ColFixed + PrjManualCols.Unit].ComboList ="工日|工时|组班|组日|%|元";
            grid.Cols[grid.ColFixed + PrjManualCols.LimitPrice].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjManualCols.Price].Format = "0.00";
            // The area and grade DataMaps are built for the current project's RationSortID, so
            // they change with the project.
            ManualAreaDic dic = new ManualAreaDic(TheModule, TheModule.m_PrjProperty.RationSortID); //获取区域字典表
            grid.Cols[grid.ColFixed + PrjManualCols.AreaKind].DataMap = dic.dic;

            ManualGradeDic dicGrade = new ManualGradeDic(TheModule, TheModule.m_PrjProperty.RationSortID); //获取等级字典表
            grid.Cols[grid.ColFixed + PrjManualCols.Grade].DataMap = dicGrade.dic;

            EngineeType dicEngineeType = new EngineeType();
            grid.Cols[grid.ColFixed + PrjManualCols.EngineeType].DataMap = dicEngineeType.dic;


            if (!IsAtatched)
            {
                this.TheGrid.RowColChange += new EventHandler(TheGrid_RowColChange);
                IsAtatched = true;
            }
        }

        public override void OnBeforeEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            int colFixed = grid.Cols.Fixed;
            // AllowDelete, GljCode and Spell are never editable, and Price is editable only while
            // the row's isbyhand cell is true.
            if (e.Col == (colFixed + PrjManualCols.AllowDelete) ||//系统参数,不允许修改
                 e.Col == (colFixed + PrjManualCols.GljCode) ||
                 e.Col == (colFixed + PrjManualCols.Spell))
                e.Cancel = true;
            else if (e.Col == (colFixed + PrjManualCols.Price)) //"定额价"字段可以修改
            {
                if (!(bool)grid[e.Row, colFixed + PrjManualCols.isbyhand])
                    e.Cancel = true;
            }

        }
        public override void AfterEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            int colFixed = grid.Cols.Fixed;
            decimal dPrice = 0;// 单价
            // Acts only when isbyhand is edited to false; an unparseable value counts as true and
            // leaves the price alone. The price then comes from the PrjManualCal row picked by
            // getselectRow, or is 0 when that grid has no data rows or the cell does not parse.
            if (e.Col == (colFixed + PrjManualCols.isbyhand))
            {
                bool bIshand = true;
                try
                {
                    bIshand = bool.Parse(grid[e.Row, e.Col].ToString());
                }
                catch (Exception)
                {
                    bIshand = true;
                }

                if (!bIshand)
                {

                    BaseGrid gridUp = TheModule.m_PrjManualCal.TheGrid;
                    if (gridUp.Rows.Count > gridUp.Rows.Fixed)
                    {
                        try
                        {

                            dPrice = decimal.Parse(gridUp[getselectRow(gridUp), gridUp.Cols.Fixed + PrjManualCalCols.ColPrice].ToString());
                        }
                        catch (Exception)
                        {
                            dPrice = 0;
                        }

                    }
                    else
                        dPrice = 0;

                    grid[e.Row, colFixed + PrjManualCols.Price, true] = dPrice;
                }

            }

        }
        /// <summary>
        /// Scans from row 1 and returns the first row whose ColIsPrice cell is true, so row 1 false
        /// and row 2 true gives 2. Returns 1 when no row is true or when any scanned cell fails to
        /// parse.
        /// </summary>
        private int getselectRow(BaseGrid grid)
        {
            int irow = 1;
            bool bIsPrice = false;
            for (int i = 1; i < grid.Rows.Count; i++)
            {
                try
                {
                    bIsPrice = bool.Parse(grid[i, grid.Cols.Fixed + PrjManualCalCols.ColIsPrice].ToString());
                }
                catch (Exception)
                {
                    return 1;
                }
                if (bIsPrice)
                {
                    irow = i;
                    break;
                }
            }
            return irow;
        }

        /// <summary>
        /// If grade, area kind or engineering type does not parse, or building ManualConst throws,
        /// the method returns and the row's UserData is left as it was.
        /// </summary>
        private void TheGrid_RowColChange(object sender, EventArgs e)
        {
            try
            {

                try
                {

                    int grade = int.Parse(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjManualCols.Grade].ToString());
                    int area = int.Parse(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjManualCols.AreaKind].ToString());
                    int etype = int.Parse(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjManualCols.EngineeType].ToString());
                    ManualConst constMate = new ManualConst(TheModule, grade, area, etype);

                    TheGrid.Rows[TheGrid.Row].UserData = constMate.ConstTable;
                }
                catch (Exception)
                {
                    return;
                }

            }
            finally
            {
            }
        }

        //单元格复制,增加数据处理
        public override void CopyTo(ref object copyToData)
        {
            // The selected rows' DataRows are imported into a clone of the table, top to bottom.
            // If none are selected, the method returns and copyToData keeps what the base set.
            base.CopyTo(ref copyToData);
            DataSet newdt = new DataSet();
            DataTable dtnew = this.TheDataTable.Clone();
            ArrayList strPID = new ArrayList();
            for (int i = TheGrid.Selection.TopRow; i <= TheGrid.Selection.BottomRow; i++)
            {

                DataRowView dv = (DataRowView)this.TheGrid.Rows[i].DataSource;
                dtnew.ImportRow(dv.Row);

            }

            if (dtnew.Rows.Count <= 0) return;
            StringBuilder sqlBuilder = new StringBuilder();
            sqlBuilder.Append("SELECT TreeID, TreeCode, GLjCode, UserCode, Name, Unit, Formula,Price,IsPrice,Memo FROM PriceManualCAL ");
            // 'Unknown' seeds the IN list so every code can be appended with a leading comma, and
            // quotes are doubled: A0001 and A0002 give in('Unknown','A0001','A0002').
            sqlBuilder.Append("where GLjCode in('Unknown'");
            foreach (DataRow dr in dtnew.Rows)
            {
                object o = dr[PrjManualCols.GljCode];
                sqlBuilder.Append(",'" + o.ToString().Replace("'", "''") + "'");
            }
            sqlBuilder.Append(")");
            String sql = sqlBuilder.ToString();

            DataSet dsCal = null;
            dsCal = TheModule.ExecuteDataset(CommandType.Text, sql);//获得"人工材料机械消耗量"表


            // The copied rows become table 0 of the result, and the PriceManualCAL rows, when
            // returned, become table 1.
            dtnew.AcceptChanges();
            //将消息式数据表"定额表"添加到数据集"newdt"中
            newdt.Tables.Add(dtnew);

            //将消息数据表"人工材料机械消耗量表"添加到数据集"newdt"中
            if (dsCal.Tables.Count > 0)
            {
                DataTable dt = dsCal.Tables[0];
                // A DataTable can belong to only one DataSet, so it must leave dsCal before it is
                // added to newdt.
                dsCal.Tables.Remove(dt);
                newdt.Tables.Add(dt);
            }

            copyToData = newdt;
        }



        public override void PasteFrom(System.Data.DataSet dt)
        {
            base.PasteFrom(dt);
            // Needs at least two tables and rows in the first. Each row is made deletable, and _复制
            // is appended to its code, so A0003 becomes A0003_复制. It is then saved through
            // UpdateData as an added row.
            if (dt.Tables.Count < 2) return;
            if (dt.Tables[0].Rows.Count <= 0) return;
            foreach (DataRow dr in dt.Tables[0].Rows)
            {
                //修改新添加的字段,允许被删除
                dr[PrjManualCols.AllowDelete] = true;
                dr[PrjManualCols.GljCode] = dr[PrjManualCols.GljCode] + "_复制";



                this.UpdateData(true, dr, DataRowState.Added);
            }
        }

    }
}
