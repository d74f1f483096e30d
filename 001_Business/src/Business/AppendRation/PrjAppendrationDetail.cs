/*
 * Binds a grid of supplementary-ration detail rows to four stored procedures and drives that grid
 * from a parent grid of ration codes. When the parent selection moves, the detail grid reloads
 * using the code in the selected parent row. The add button opens a selection dialog, and the rows
 * chosen there are copied cell by cell into grid rows by MapCustRow2C1Row. Draw and edit hooks
 * show the type column as text and limit which cells a user may change. Each command builder
 * attaches a stored-procedure name and the parameters that ParameterDefine builds from the row to
 * m_Connection, but does not execute the command.
 */
using System;
using System.Data.SqlClient;
using WaterCost.Ixtator;
using Business.Static;
using C1.Win.C1FlexGrid;
using Business.Function;
using WaterCost.Ixtator.Dialog.DlgInsertDetail;
using System.Data;


namespace Business.AppendRation
{
    public class PrjappendRationdetail : PrjDataAccess //设计文件详图中的补充定额的详图
    {
        public PrjappendRationdetail()
        {
            // Seven pipe-separated headers; cells elsewhere in this class are addressed as
            // ColFixed plus a PrjAppendrationDetailCols offset.
            GridCaption = "gljid|Rationcode|代号|名称|单位|数量|类型";

            m_ColIdex = new ColIdexs();
            m_ColIdex.ID = 0;//数据表中不用
        }
        /// <summary>
        /// Reports 3 to the base grid logic as the count of frozen data columns.
        /// </summary>
        public override int DataColFrozen
        {
            get
            {
                return 3;
            }
        }

        /// <summary>
        /// The row object is handed straight to ParameterDefine, which decides which of its values
        /// become procedure parameters; the connection is attached but not opened here.
        /// </summary>
        public override SqlCommand Get_SelectCommand(Object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_AppendRationDetail_SelectAllWAppendRationCodeLogic";
            SqlParameter[] parameters = ParameterDefine.get_SELECT_appdrationdetail(row);
            for (int iPar = 0; iPar < parameters.Length; iPar++)
            {
                cmd.Parameters.Add(parameters[iPar]);
            }
            return cmd;
        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_AppendRationDetail_Update]".Trim();
            SqlParameter[] parameters = ParameterDefine.get_UPDATE_appdrationdetail(row);
            for (int iPar = 0; iPar < parameters.Length; iPar++)
            {
                cmd.Parameters.Add(parameters[iPar]);
            }
            return cmd;
        }
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_AppendRationDetail_Delete]";
            SqlParameter[] parameters = ParameterDefine.get_DELETE_appdrationdetail(row);
            for (int iPar = 0; iPar < parameters.Length; iPar++)
            {
                cmd.Parameters.Add(parameters[iPar]);
            }
            return cmd;
        }
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[DBO].[GS_AppendRationDetail_Insert]";
            SqlParameter[] parameters = ParameterDefine.get_INSERT_appdrationdetail(row);
            for (int iPar = 0; iPar < parameters.Length; iPar++)
            {
                cmd.Parameters.Add(parameters[iPar]);
            }
            return cmd;
        }
        /// 点击补充定额代号时，刷新显示该定额的详图
        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            // Header rows sit below Rows.Fixed, so with one fixed row a selection on row 0, or a
            // Row past Rows.Count, returns without reloading.
            if (grid == null) return;
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count) return;
            Row selectedRow = grid.Rows[grid.Row];
            try
            {
                //浏览详图
                TheGrid.UpdateData(true, selectedRow[grid.ColFixed + PrjAppendrationCols.ColAppendRationCode], null);
            }
            catch (Exception e)
            {
                // Errors during the reload go to the shared handler instead of escaping the
                // selection-change event.
                ExceptionFinction.HandleOtherExption(e, null);
            }
        }
        //在新增详图前，可根据GljCode由新增数据对话，来插入详图
        public override DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd, ref string GljCode)
        {
            // Both ref values go back to the caller: batchAdd asks for all returned rows to be
            // added, and GljCode takes the ration code from the parent grid's current row, which
            // must be a valid data row since nothing here checks it.
            batchAdd = true;
            GljCode = grid.ParentGrid[grid.ParentGrid.Row,
                grid.ParentGrid.ColFixed +PrjAppendrationCols.ColAppendRationCode].ToString();
            ///选择工料机的窗口
            DlgInsertDetail dlg = DlgInsertDetail.TheDialog;
            // Five page flags are combined with bitwise OR, so the dialog shows all five selection
            // pages together.
            dlg.PageVisible = ShowPageFlag.Manual | ShowPageFlag.Meterial | ShowPageFlag.Assort | ShowPageFlag.Semi | ShowPageFlag.Machine;
            dlg.Name = "补充定额";

            // These settings tell the dialog to match AppendRationDetail rows on their
            // appendrationcode column against GljCode, with no extra type filter.
            StructForSelect sfs = new StructForSelect();
            sfs.gljCode = GljCode;
            sfs.selfTableGlJcode = "appendrationcode";
            sfs.ISZero = 0; //排除父节点为0，从而取得正确的定额工料机的顺序
            sfs.ISLike = 1;
            sfs.TableName = "AppendRationDetail";
            sfs.SelectType = 1; //表名约束，工程量清单工料机必须选择
            sfs.TableColGlj = "DetailCode";
            sfs.SelWhere = null; //工料机显示类型约束
            dlg.SelectFlag = sfs;
            dlg.TheModule = TheModule;
            dlg.ShowDialog();
            // Any result other than OK returns null, so a cancelled dialog adds no rows.
            if (dlg.DialogResult == System.Windows.Forms.DialogResult.OK)
                return dlg.TheSelectedTable;
            return null;
        }

        //把从工料机选择窗口选择的记录映射到现有的FlexGrid的Row中
        public override void MapCustRow2C1Row(ref Row gridRow, int colFixed, DataRow _row)
        {
            try
            {
                // Each source column is read by name; a missing name throws, the handler takes it,
                // and cells already assigned before the failing one keep their values.
                gridRow[colFixed + PrjAppendrationDetailCols.ColAppendRationCode] = _row["parentGljCode"];
                gridRow[colFixed + PrjAppendrationDetailCols.ColDetailCode] = _row["代号"];
                gridRow[colFixed + PrjAppendrationDetailCols.ColName] = _row["名称"];
                gridRow[colFixed + PrjAppendrationDetailCols.ColUnit] = _row["单位"];
                gridRow[colFixed + PrjAppendrationDetailCols.ColAmount] = _row["数量"];
                gridRow[colFixed + PrjAppendrationDetailCols.ColGljType] = _row["GljType"];
            }
            catch (Exception e)
            {
                ExceptionFinction.HandleOtherExption(e, null);
            }
        }
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            // The editing list for the type column comes from GljTypeMaterialMaskDic, while
            // OnDrawOwnerCell shows text from GljTypeMaskDic.
            grid.Cols[grid.ColFixed + PrjAppendrationDetailCols.ColGljType].DataMap = Business.Static.FetchFeeType.GljTypeMaterialMaskDic;
        }
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            base.OnDrawOwnerCell(grid, e);
            // Text is replaced only while the grid reports a valid selection and only in the type
            // column.
            if (!grid.IsSelectionValid()) return;
            if (e.Col == grid.ColFixed + PrjAppendrationDetailCols.ColGljType)
            {
                try
                {
                    // A cell value that the dictionary cannot resolve is ignored, leaving the
                    // default text drawn.
                    e.Text = Business.Static.FetchFeeType.GljTypeMaskDic[grid[e.Row, e.Col]].ToString();
                }
                catch (Exception)
                {
                }
            }
        }
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);
            //判读是否可以编辑
            if (e.Col != grid.ColFixed + PrjAppendrationDetailCols.ColAmount &&
                e.Col != grid.ColFixed + PrjAppendrationDetailCols.ColUnit &&
                e.Col != grid.ColFixed + PrjAppendrationDetailCols.ColGljType)
                e.Cancel = true;

            // A type cell opens for editing only if it already holds Material or NotFeeMaterial,
            // so rows of any other type keep their type.
            if (e.Col == grid.ColFixed + PrjAppendrationDetailCols.ColGljType &&
                (!grid[e.Row, e.Col].Equals(Business.Static.FetchFeeType.Material) &&
                !grid[e.Row, e.Col].Equals(Business.Static.FetchFeeType.NotFeeMaterial)))
                e.Cancel = true;
        }
    }
}
