/*
 * Extends C1FlexGrid so that it shows the first table of a PrjDataAccess object, either as a flat
 * list (GRID) or as an outline tree (TREE), and sends each edit, insert, move and delete back
 * through that object. InitialBaseGrid links the grid and its PrjDataAccess both ways and hooks
 * the grid's own events. Setting UIElement then connects the toolbar commands to the handlers
 * below. Reading runs UpdateData(true) → DataFromSource2UI → BindData, which rebinds to Tables[0],
 * reloads stored column widths and rebuilds the caption header rows; writing runs
 * UpdateData(false, row, state) → DataFromUI2Source. A grid with a ParentGrid reloads whenever the
 * parent's selection, sort or data binding changes, and column widths persist through
 * ConfigManager under GridName.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;
using System.Threading;
using System.Diagnostics;
using System.Drawing;
using System.Data;

using CommonCSharp;
using VbLibrary;
using C1.Win.C1Command;
using C1.Win.C1FlexGrid;
using Business.Function;
using UI.Setting;
using Business;
using UI;
using Business.Static;


namespace WaterCost.Ixtator
{
    /// <summary>
    /// Subclasses change behaviour by overriding GridType, UIElement, GridCaption,
    /// DataFromSource2UI, DataFromUI2Source, BindData, Get_Status or SetFixedColsInfo; the rest of
    /// the class branches on GridType to pick the flat or tree path.
    /// </summary>
    public class BaseGrid : C1FlexGrid
    {
        /// <summary>
        /// COMM_TREE_INSERTSUBST_Click refuses to add a child under a node whose Level is this
        /// value or more; with 10, a node at level 10 cannot get children but one at level 9 can.
        /// </summary>
        public int MaxTreeDepth = 10;

        #region "字段"

        /// <summary>
        /// Assigned only by InitialBaseGrid, and most members dereference it without a null check,
        /// so InitialBaseGrid has to run before UIElement is set, data is loaded or any command
        /// fires.
        /// </summary>
        protected PrjDataAccess _PrjDataAccess;  //数据存取

        protected string _PrimaryKeyName = "";

        /// <summary>
        /// Selects the file extension in GetExportImportFileExt; with the default None that method
        /// returns null, so the import and export commands return without showing a file dialog.
        /// </summary>
        public ClipBoardFormatEnum TheClipFormatFormatEnum = ClipBoardFormatEnum.None;//进入与导出格式

        public readonly GridColors Colors = new GridColors();//颜色设置

        /// <summary>
        /// Used by GridCaption only while no PrjDataAccess is attached; once one is attached, its
        /// caption wins.
        /// </summary>
        private string _GridCaption = "";
        /// <summary>
        /// Raw name as set; the GridName getter adds the "GRIDSTATUS_" prefix that is used as the
        /// ConfigManager key.
        /// </summary>
        private string _GridName = "";

        /// <summary>
        /// Set once through ParentGrid; the setter ignores later assignments, so the parent link
        /// and its event subscriptions cannot be replaced.
        /// </summary>
        protected BaseGrid _ParentGrid;//上级Grid

        /// <summary>
        /// Set once through UIElement, whose setter attaches every command handler; later
        /// assignments are ignored.
        /// </summary>
        protected UIElement _UIElement;

        /// <summary>
        /// Holds one width per column, indexed by column number; SetFixedColsInfo applies it, where
        /// 0 hides a column and -1 asks C1FlexGrid for its default width, and AfterResizeColumn
        /// writes it back to ConfigManager.
        /// </summary>
        internal GridStatus m_Status;//Grid状态

        /// <summary>
        /// Created in InitialBaseGrid and detached again by the finalizer.
        /// </summary>
        private EventHandler Idle_Handler = null;
        /// <summary>
        /// Serializes the two save-capable indexers across threads; a Mutex is re-entrant for its
        /// owning thread, so a nested set on the UI thread does not block.
        /// </summary>
        private Mutex mtx = new Mutex();

        /// <summary>
        /// Shared by every grid; when something outside assigns it, BaseGrid_SelChange writes the
        /// row count and current row of ActiveGrid into its text.
        /// </summary>
        public static StatusBarPanel InfoPanel = null;

        /// <summary>
        /// 上次查询数据界面元素参数，如果父FLEX结点变化了查询参数为空的时候，自动根据这个参数重新查询
        /// </summary>
        private object LastSelectParam = null;

        /// <summary>
        /// Receives this grid's Row at the start of _ParentGrid_SelChange, before the reload resets
        /// it; it stays -999 until the parent first changes selection.
        /// </summary>
        private int RowBeforeChanged = -999;

        /// <summary>
        /// When false, BaseGrid_AfterEdit returns before saving the row and before
        /// PrjDataAccess.DoAfterEdit, so edits stay in the grid only.
        /// </summary>
        public bool AutoSaveAfterEdit = true;

        /// <summary>
        /// Captured in BaseGrid_BeforeEdit and compared in BaseGrid_AfterEdit to skip saving when
        /// the value did not really change.
        /// </summary>
        private object valueBeforeEdit = null;

        /// <summary>
        /// The grid most recently clicked with a valid current row; BaseGrid_SelChange reports its
        /// rows in InfoPanel.
        /// </summary>
        public static BaseGrid ActiveGrid = null;
        #endregion 字段


        #region "属性"

        #region "数据存储"
        /// <summary>
        /// Forwards to PrjDataAccess._UserData; without a PrjDataAccess the getter returns null and
        /// the setter is ignored. InsertFromUI passes this value to OnBeforeInsertFromUI.
        /// </summary>
        public object UserData
        {
            get
            {

                if (PrjDataAccess != null)
                    return PrjDataAccess._UserData;
                else
                    return null;
            }
            set
            {

                if (PrjDataAccess != null)
                    PrjDataAccess._UserData = value;
            }
        }

        /// <summary>
        /// Second slot, forwarded the same way to PrjDataAccess._UserData2.
        /// </summary>
        public object UserData2
        {
            get
            {

                if (PrjDataAccess != null)
                    return PrjDataAccess._UserData2;
                else
                    return null;
            }
            set
            {

                if (PrjDataAccess != null)
                    PrjDataAccess._UserData2 = value;
            }
        }
        /// <summary>
        /// Third slot, forwarded to PrjDataAccess._UserData3.
        /// </summary>
        public object UserData3
        {
            get
            {

                if (PrjDataAccess != null)
                    return PrjDataAccess._UserData3;
                else
                    return null;
            }
            set
            {
                if (PrjDataAccess != null)
                    PrjDataAccess._UserData3 = value;
            }


        }

        /// <summary>
        /// Fourth slot, forwarded to PrjDataAccess._UserData4.
        /// </summary>
        public object UserData4
        {
            get
            {

                if (PrjDataAccess != null)
                    return PrjDataAccess._UserData4;
                else
                    return null;
            }
            set
            {


                if (PrjDataAccess != null)
                    PrjDataAccess._UserData4 = value;
            }


        }
        #endregion

        /// <summary>
        /// 可用状态
        /// </summary>
        public bool Enabled
        {
            // Write-only and mapped to AllowEditing; it hides the Control property, so the grid
            // can still be scrolled and selected when set to false.
            set
            {
                AllowEditing = value;
            }
        }

        /// <summary>
        /// 固定的列数
        /// </summary>
        public int ColFixed
        {
            // Always 1: the single leading column before the data columns. Data column n therefore
            // sits in grid column n + 1, which is why MapC1Row2DataRow and InsertFromUI add
            // ColFixed to column indexes.
            get { return 1; }
        }

        /// <summary>
        /// 冻结的列数
        /// </summary>
        public int ColFrozen
        {
            // SetFixedColsInfo copies this value into Cols.Frozen, so no data column is frozen.
            get
            {
                try
                {
                    return 0;
                }
                catch (Exception exp)
                {

                    ExceptionFinction.HandleOtherExption(exp, this);
                    return 1;
                }
            }
        }

        /// <summary>
        /// 默认行高
        /// </summary>
        public int DefaultRowHeight
        {
            // Passes straight through to C1FlexGrid's Rows.DefaultSize.
            get { return Rows.DefaultSize; }
            set { Rows.DefaultSize = value; }
        }

        /// <summary>
        /// GRID by default; a subclass returning TREE switches SaveWhenRowChange, InsertGridRow,
        /// InsertFromUI, SetFixedColsInfo and the delete and add commands to their tree paths.
        /// </summary>
        public virtual EnumGridType GridType
        {
            get
            {
                return EnumGridType.GRID;
            }
        }

        public virtual UIElement UIElement
        {
            get
            {
                return _UIElement;
            }
            set
            {
                // Only the first non-null element is accepted, so the command handlers below are
                // attached exactly once.
                if (_UIElement != null)
                    return;
                if (value == null)
                    return;

                _UIElement = value;
                // Passed by ref so the data-access object can adjust or replace the element before
                // menus and handlers are attached to it.
                _PrjDataAccess.OnAfterSetUIElement(ref _UIElement);


                // Uses the element's grid toolbar as this grid's context menu; GridContextMenu can
                // replace it later.
                _UIElement.SetContextMenu(this, _UIElement.COMM_GRIDTOOLBAR);
                // On every idle cycle Application_Idle calls PrjDataAccess.UpdateCommandsStatus,
                // which keeps the command states in step with the grid.
                Application.Idle += new EventHandler(Application_Idle);

                // Each toolbar command is shared through the element, and its click runs the
                // matching handler of this grid.
                _UIElement.COMM_TREE_INSERTBROTHER.Click += new C1.Win.C1Command.ClickEventHandler(COMM_TREE_INSERTBROTHER_Click);
                _UIElement.COMM_TREE_INSERTSUBST.Click += new C1.Win.C1Command.ClickEventHandler(COMM_TREE_INSERTSUBST_Click);
                UIElement.COMM_TREE_UPGRADE.Click += new C1.Win.C1Command.ClickEventHandler(COMM_TREE_UPGRADE_Click);
                UIElement.COMM_TREE_DEGRADE.Click += new C1.Win.C1Command.ClickEventHandler(COMM_TREE_DEGRADE_Click);
                UIElement.COMM_TREE_MOVEUP.Click += new C1.Win.C1Command.ClickEventHandler(COMM_TREE_MOVEUP_Click);
                UIElement.COMM_TREE_MOVEDOWN.Click += new C1.Win.C1Command.ClickEventHandler(COMM_TREE_MOVEDOWN_Click);
                UIElement.COMM_DELETE.Click += new C1.Win.C1Command.ClickEventHandler(COMM_DELETE_Click);
                UIElement.COMM_ADD.Click += new C1.Win.C1Command.ClickEventHandler(COMM_ADD_Click);
                UIElement.COMM_PASTE.Click += new C1.Win.C1Command.ClickEventHandler(COMM_PASTE_Click);
                UIElement.COMM_COPY.Click += new C1.Win.C1Command.ClickEventHandler(COMM_COPY_Click);
                UIElement.COMM_IMPORT.Click += new C1.Win.C1Command.ClickEventHandler(COMM_IMPORT_Click);
                UIElement.COMM_IMPORTOTHER.Click += new C1.Win.C1Command.ClickEventHandler(COMM_IMPORTOTHER_Click);
                UIElement.COMM_EXPORT.Click += new C1.Win.C1Command.ClickEventHandler(COMM_EXPORT_Click);
            }
        }


        public C1ToolBar GridContextMenu
        {
            set
            {
                // Needs UIElement to be set first, because it calls through _UIElement.
                _UIElement.SetContextMenu(this, value);
            }
        }

        public virtual string GridCaption
        {
            get
            {
                // When a PrjDataAccess is attached, its caption is returned and the stored value
                // is ignored. The caption uses '\n' between header rows and '|' between cells, as
                // SetFixedColsInfo splits it.
                if (_PrjDataAccess == null)
                    return _GridCaption;
                else
                    return _PrjDataAccess.GridCaption;
            }
            set
            {
                _GridCaption = value;
            }

        }

        /// <summary>
        /// 主键名
        /// </summary>
        public string PrimaryKeyName
        {
            get
            {
                return _PrimaryKeyName;
            }
            set
            {
                _PrimaryKeyName = value;
            }


        }

        public BaseGrid ParentGrid
        {
            get
            {
                return _ParentGrid;
            }
            set
            {
                // Only the first assignment takes effect; the parent cannot be changed later.
                if (_ParentGrid != null)
                    return;
                _ParentGrid = value;
                if (_ParentGrid != null)
                {
                    // The parent's selection change, sort and edit drive this grid's reload
                    // through the handlers below.
                    _ParentGrid.SelChange += new EventHandler(_ParentGrid_SelChange);
                    _ParentGrid.AfterSort += new SortColEventHandler(_ParentGrid_AfterSort);
                    _ParentGrid.AfterEdit += new RowColEventHandler(_ParentGrid_AfterEdit);

                    // Exactly one OnAfterDataBind subscription is made whichever comes first: if
                    // this setter runs before InitialBaseGrid, _PrjDataAccess is still null here
                    // and InitialBaseGrid subscribes instead.
                    if (_PrjDataAccess != null)
                        _ParentGrid.OnAfterDataBind += new OnAfterDataBindFunc(_PrjDataAccess.OnAfterParentDataBind);

                    base.Disposed += new EventHandler(BaseGrid_Disposed);

                }
            }
        }

        /// <summary>
        /// Read-only; the only way to attach a data-access object is InitialBaseGrid.
        /// </summary>
        public PrjDataAccess PrjDataAccess
        {
            get
            {
                return _PrjDataAccess;
            }
        }

        public string GridName
        {
            get
            {
                // Null or blank gives "", which makes BaseGrid_AfterResizeColumn skip saving.
                // Otherwise the prefix is added only once: "Main" becomes "GRIDSTATUS_Main", and
                // "GRIDSTATUS_Main" stays as it is.
                if (_GridName == null || _GridName.Trim().Length == 0)
                    return "";
                else if (_GridName.StartsWith("GRIDSTATUS_"))
                    return _GridName;
                else
                    return "GRIDSTATUS_" + _GridName;
            }
            set
            {
                _GridName = value;
            }
        }


        #endregion 属性

        #region 函数



        #region 构造析构函数


        public BaseGrid()
        {
            // Every column resize copies the widths into m_Status and writes them to
            // ConfigManager.
            this.AfterResizeColumn += new RowColEventHandler(BaseGrid_AfterResizeColumn);

            // Column 0 is the fixed column, kept at 16 pixels and not user-resizable;
            // SetFixedColsInfo forces it back to 16 after stored widths are applied.
            this.Cols[0].Width = 16;
            this.Cols[0].AllowResizing = false;
        }

        //析构
        ~BaseGrid()
        {
            try
            {
                // Exceptions go to the shared handler so the finalizer itself does not throw.
                Application.Idle -= Idle_Handler;
            }
            catch (Exception exp)
            {
                ExceptionFinction.HandleBaseGridExption(this, exp);
            }


        }


        #endregion 构造析构函数

        public void InitialBaseGrid(GridSetting gridSetting, PrjDataAccess _prjAccess)
        {
            // Styles are applied before the data-access link exists, so SetGridFace must not
            // depend on _PrjDataAccess.
            this.SetGridFace(gridSetting);
            _PrjDataAccess = _prjAccess;
            // Two-way link: the data-access object reaches back to this grid through TheGrid.
            _PrjDataAccess.TheGrid = this;
            // C1FlexGrid raises OwnerDrawCell only in owner-draw mode, and that event is how
            // PrjDataAccess.OnDrawOwnerCell gets to paint cells.
            this.DrawMode = DrawModeEnum.OwnerDraw;



            // Stored so the finalizer has a delegate to detach; the Idle subscription itself is
            // made in the UIElement setter.
            Idle_Handler = new EventHandler(Application_Idle);

            // Each call adds these handlers again, so InitialBaseGrid is meant to run once per
            // grid.
            this.BeforeEdit += new RowColEventHandler(BaseGrid_BeforeEdit);
            this.AfterEdit += new RowColEventHandler(BaseGrid_AfterEdit);
            this.BeforeMouseDown += new BeforeMouseDownEventHandler(BaseGrid_BeforeMouseDown);
            this.OwnerDrawCell += new OwnerDrawCellEventHandler(BaseGrid_OwnerDrawCell);
            this.CellButtonClick += new RowColEventHandler(BaseGrid_CellButtonClick);
            this.Click += new EventHandler(BaseGrid_Click);
            this.SelChange += new EventHandler(BaseGrid_SelChange);

            //接受父母变化查询数据
            if (_ParentGrid != null)
                _ParentGrid.OnAfterDataBind += new OnAfterDataBindFunc(_PrjDataAccess.OnAfterParentDataBind);
        }



        //保存
        private void SaveWhenRowChange(int row)
        {
            // In GRID mode a detached row is filled from the grid cells; in TREE mode the DataRow
            // kept in the grid row's UserData is updated in place. Either way the row is written
            // with state Modified.
            DataRow dataRow = null;//数据行
            if (this.GridType == EnumGridType.GRID)
            {
                int newRow = row - this.Rows.Fixed;
                // NewRow gives a row with the table's schema that is not added to the table; it
                // only carries the cell values to the data layer.
                dataRow = _PrjDataAccess.m_DataSet.Tables[0].NewRow();
                _PrjDataAccess.MapC1Row2DataRow(this.Rows[row], dataRow, this.ColFixed);
            }
            else if (EnumGridType.TREE == this.GridType)
            {
                // Tree rows carry their DataRow in UserData, as InsertFromUI stores it, so the
                // same record object is updated instead of a copy.
                dataRow = (DataRow)this.Rows[row].UserData;
                C1.Win.C1FlexGrid.Row c1Row = this.Rows[row];
                _PrjDataAccess.MapC1Row2DataRow(c1Row, dataRow, this.ColFixed);
            }

            // Goes through the write path of UpdateData, which rethrows data-layer errors to the
            // caller.
            UpdateData(false, dataRow, DataRowState.Modified);


        }

        //闪烁已改过的单元格
        private void BlinkChangedCell(int row, int col)
        {
            try
            {
                // Runs threadProc.BlinkCell for the given cell on a new thread; any exception
                // while starting it is swallowed.
                threadProc proc = new threadProc();
                proc.cell = this.GetCellRange(row, col);
                Thread thr = new Thread(new ThreadStart(proc.BlinkCell));
                thr.Start();

            }
            catch (Exception)
            {
            }

        }

        /// <summary>
        /// 单元格赋值并且可以保存到数据集表中
        /// </summary>
        public object this[int row, string colName, bool save]
        {
            // Write-only indexer that sets a cell by column name and, when save is true, saves the
            // whole row at once. If the save throws, the error is reported and the previous value
            // is put back; OnCellChanged runs after success or rollback.
            set
            {
                // WaitOne without a timeout blocks until the mutex is owned and then returns true,
                // so a concurrent writer on another thread waits here.
                if (!mtx.WaitOne())
                    return;

                try
                {
                    Cursor.Current = Cursors.WaitCursor;

                    object oldValue = base[row, colName];
                    base[row, colName] = value;
                    try
                    {

                        if (save)
                            SaveWhenRowChange(row);
                    }
                    catch (Exception exp)
                    {
                        ExceptionFinction.HandleBaseGridExption(this, exp);
                        // Rollback only touches the grid cell; the data layer's own state after a
                        // failed save is left to PrjDataAccess.
                        base[row, colName] = oldValue;
                    }
                    finally
                    {
                        PrjDataAccess.OnCellChanged(this, row, colName);
                    }
                }
                catch (Exception)
                {
                }
                finally
                {

                    // Releases the mutex and restores the cursor even when the outer catch
                    // swallowed an error.
                    mtx.ReleaseMutex();
                    Cursor.Current = Cursors.Default;
                }
            }
        }

        /// <summary>
        /// 单元格赋值并且可以保存到数据集表中
        /// </summary>
        public object this[int row, int col, bool save]
        {
            // Column-index counterpart of the indexer above, with the same mutex, save and
            // rollback steps, and with OnCellChanged called through the data-access object.
            set
            {
                try
                {

                    if (!this.mtx.WaitOne())
                        return;

                    Cursor.Current = Cursors.WaitCursor;
                    object oldValue = base[row, col];
                    base[row, col] = value;
                    try
                    {


                        if (save)
                            SaveWhenRowChange(row);
                        PrjDataAccess.OnCellChanged(this, row, col);
                    }
                    catch (Exception exp)
                    {
                        ExceptionFinction.HandleBaseGridExption(this, exp);
                        base[row, col] = oldValue;
                    }
                    finally
                    {
                        PrjDataAccess.OnCellChanged(this, row, col);
                    }


                }
                catch (Exception)
                {
                }
                finally
                {
                    mtx.ReleaseMutex();
                    Cursor.Current = Cursors.Default;
                }
            }
        }

        #region 设置Grid感觉和相关参数
        /// <summary>
        /// 设置表格界面元素
        /// </summary>
        /// <param name="gridSetting">界面样式
        /// </param>
        public void SetGridFace(GridSetting gridSetting)
        {
            // A null setting falls back to a freshly constructed GridSetting, so SetGridFace()
            // applies the defaults.
            GridSetting gridSetting_m;
            if (gridSetting == null)
                gridSetting_m = new GridSetting();
            else
                gridSetting_m = gridSetting;

            // Alternate rows get their own back color, which gives the striped look.
            this.Styles.Normal.BackColor = gridSetting_m.NormalBackColor;
            this.Styles.Alternate.BackColor = gridSetting_m.AlternateBackColor;
            this.Styles.Fixed.BackColor = gridSetting_m.FixedBackColor;
            this.Styles.Normal.Border.Color = gridSetting_m.GridLineBorderColor;

            this.Styles.Fixed.TextAlign = gridSetting_m.FixedTextAlign;
            this.AllowDragging = gridSetting_m.AllowDragging;
            this.ShowCursor = gridSetting_m.ShowCursor;
            this.ExtendLastCol = gridSetting_m.ExtendLastCol;
            this.SelectionMode = gridSetting_m.SelectionMode;
            this.AutoResize = gridSetting_m.AutoResize;
            // Owner draw is forced whatever the setting says, because cell painting is delegated
            // to PrjDataAccess.
            this.DrawMode = DrawModeEnum.OwnerDraw;
        }

        protected void SetGridFace()
        {
            // Shortcut for subclasses that only want the default look.
            SetGridFace(null);
        }




        #endregion 设置Grid感觉和相关参数


        #region 数据加载存储  UpdateData(外界调用)，DataFromSource2UI（GRID从表达到Grid界面），DataFromUI2Source（Grid界面达到表，不同GRID有不同事件处理）
        //从UI刷新数据
        public System.Collections.IList UpdateData(bool read, object par, object action)
        {
            // Reading rebinds the table and writing may touch it, and either can reset the first
            // table's DefaultView.RowFilter; the filter is saved here and put back in finally, so
            // a filter the user applied stays in effect.
            string filterString = "";
            try
            {
                if (_PrjDataAccess != null && _PrjDataAccess.m_DataSet != null
                    && _PrjDataAccess.m_DataSet.Tables != null && _PrjDataAccess.m_DataSet.Tables.Count > 0)
                    filterString = _PrjDataAccess.m_DataSet.Tables[0].DefaultView.RowFilter;

                if (read)
                {
                    try
                    {
                        // Clears the current row before reloading, so handlers that check
                        // IsSelectionValid do nothing while the data is replaced.
                        Row = -1;
                        // A null parameter repeats the last query. Example: after UpdateData(true,
                        // p) a later UpdateData() queries with p again; a non-null parameter
                        // becomes the new remembered one.
                        if (par == null)
                        {
                            DataFromSource2UI(LastSelectParam);
                        }
                        else
                        {
                            DataFromSource2UI(par);
                            LastSelectParam = par;
                        }
                        // Binds Tables[0], which DataFromSource2UI has just filled.
                        BindData(null);
                    }
                    catch (Exception exp)
                    {
                        // Read errors are reported here and not passed on, so the read path
                        // returns null even when loading failed.
                        ExceptionFinction.HandleBaseGridExption(this, exp);
                    }
                }
                else
                {
                    // The write path returns the data layer's result list; InsertFromUI reads the
                    // new record ID from its first item.
                    return DataFromUI2Source(par, action);
                }
            }
            catch (Exception exp)
            {
                // Write errors are passed on to the caller, which decides whether to roll back.
                throw (exp);
            }
            finally
            {
                if (_PrjDataAccess != null && _PrjDataAccess.m_DataSet != null
                                                   && _PrjDataAccess.m_DataSet.Tables != null && _PrjDataAccess.m_DataSet.Tables.Count > 0)
                    _PrjDataAccess.m_DataSet.Tables[0].DefaultView.RowFilter = filterString;
            }
            return null;
        }
        public System.Collections.IList UpdateData(bool read, object par)
        {
            // Overload with no action, used where only read/write and a parameter matter.
            return UpdateData(read, par, null);
        }
        public System.Collections.IList UpdateData(bool read)
        {
            // Overload with only the read/write flag; a null parameter on read repeats the last
            // query.
            return UpdateData(read, null, null);
        }
        //重新读取数据
        public System.Collections.IList UpdateData()
        {
            // Reload with the last remembered query parameter.
            return UpdateData(true, null, null);
        }
        //读取数据
        virtual protected void DataFromSource2UI(object o)
        {
            // The flag is the reverse of BaseGrid's: loading into the grid calls
            // PrjDataAccess.UpdateData with false. Subclasses override this to load differently.
            this._PrjDataAccess.UpdateData(false, o, null);
        }
        virtual protected System.Collections.IList DataFromUI2Source(object par, object action)
        {
            // Saving calls PrjDataAccess.UpdateData with true, the reverse of BaseGrid's read
            // flag, and returns its result list.
            return _PrjDataAccess.UpdateData(true, par, action);
        }

        #endregion 数据加载



        #region "事件处理"

        /// <summary>
        /// 设置当前行
        /// </summary>
        /// <param name="curRow">行索引
        /// </param>
        private void SetCurrentRow(int curRow)
        {
            // Clamps into the data rows. Example with Rows.Fixed = 2 and Rows.Count = 10: 0
            // becomes 2 and 15 becomes 9. With no data rows (Count = Fixed) the result is Fixed -
            // 1, a header row.
            if (curRow < this.Rows.Fixed)
                curRow = this.Rows.Fixed;
            if (curRow >= this.Rows.Count)
                curRow = this.Rows.Count - 1;
            // Skips assigning when already there, so no extra selection events are raised.
            if (this.Row == curRow)
                return;
            this.Row = curRow;
        }

        private void _ParentGrid_SelChange(object sender, EventArgs e)
        {
            RowBeforeChanged = Row;
            // When the parent has no valid current row, the data layer is called with a null
            // parameter; otherwise OnParentGrid_SelChange builds the query from the parent's
            // current row. This grid is rebound in both cases.
            if (ParentGrid.Row < ParentGrid.Rows.Fixed || ParentGrid.Row >= ParentGrid.Rows.Count)
            {
                _PrjDataAccess.UpdateData(false, null, null);
            }
            else
            {
                _PrjDataAccess.OnParentGrid_SelChange(ParentGrid, this);
            }
            BindData(null);
        }

        private void _ParentGrid_AfterSort(object sender, SortColEventArgs e)
        {
            // A sort moves different records under the parent's current row, so the child reloads
            // as if the selection had changed.
            _ParentGrid_SelChange(null, null);
        }

        private void _ParentGrid_AfterEdit(object sender, RowColEventArgs e)
        {
            // Parent edits are forwarded to the data-access object; this grid is not rebound here.
            _PrjDataAccess.OnParentGrid_AfterEdit(ParentGrid, this, e);
        }

        public void ColNumChanged(int firstChangedCol)
        {
            // The previous status is dropped, not merged; fixed columns get width 0 and every data
            // column -1. firstChangedCol does not affect the result.
            GridStatus oldGridStatus = m_Status;
            GridStatus newGridStatus = new GridStatus();
            newGridStatus.colWidths = new int[this.Cols.Count];

            for (int i = ColFixed; i < this.Cols.Count; i++)
            {
                newGridStatus.colWidths[i] = -1;
            }

            // SetFixedColsInfo applies these widths on the next bind, where 0 widths of visible
            // columns turn into -1 and column 0 is reset to 16.
            m_Status = newGridStatus;
        }

        virtual public GridStatus Get_Status()
        {
            try
            {
                // Created on first use with one slot per current column, then refreshed from the
                // live widths, so the result always reflects what is on screen.
                if (m_Status == null)
                {
                    m_Status = new GridStatus();
                    m_Status.colWidths = new int[this.Cols.Count];
                }

                // If columns were added since m_Status was created, the array is too short, the
                // indexing throws, and the catch reports it and returns null.
                for (int i = 0; i < this.Cols.Count; i++) m_Status.colWidths[i] = this.Cols[i].Width;
                return m_Status;
            }
            catch (Exception exp)
            {
                ExceptionFinction.HandleBaseGridExption(this, exp);
                return null;
            }
            finally
            {

            }

        }


        #endregion 事件处理

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Removing a newly created delegate for the same method matches the existing
                // subscription, so the idle handler is detached.
                Application.Idle -= new EventHandler(Application_Idle);
                mtx.Close();
            }
            base.Dispose(disposing);
        }

        private void BaseGrid_Disposed(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// 按照GridCaption属性设置固定列的信息.
        /// </summary>
        internal virtual void SetFixedColsInfo()
        {

            // Without a caption, no header rows are built and no stored widths are applied.
            if (null == GridCaption)
                return;

            // Each '\n'-separated line becomes one fixed header row. Example: "Code|Name\nA|B"
            // gives two header rows, with "Code" and "Name" above "A" and "B" in columns 1 and 2.
            string[] items = GridCaption.Split('\n');
            int rows = items.Length;

            if (EnumGridType.TREE == this.GridType)
            {
                // In TREE mode enough rows are added first so that raising Rows.Fixed has rows to
                // turn into headers. Example: two caption lines with Rows.Fixed = 1 add one row.
                for (int i = 0; i < rows - this.Rows.Fixed; i++)
                    this.Rows.Add();
            }

            this.Rows.Fixed = rows;
            // With FixedOnly, C1FlexGrid merges only fixed cells with equal text, so repeated
            // header text across rows or columns is shown as one cell; Spill lets long text run
            // into empty neighbours.
            this.AllowMerging = AllowMergingEnum.Spill | AllowMergingEnum.FixedOnly;

            // A missing status or a column-count mismatch discards stored widths. The new array
            // starts at 0, and the else branch below turns each visible column's 0 into -1, the
            // default width.
            if (m_Status == null || this.Cols.Count != m_Status.colWidths.Length)
            {
                m_Status = new GridStatus();
                m_Status.colWidths = new int[this.Cols.Count];
            }

            for (int irow = 0; irow < rows; irow++)
            {
                string rowItem = items[irow];
                string[] its = rowItem.Split('|');
                // Stops when either the caption cells or the grid columns run out, so extra
                // caption cells are ignored and missing ones leave headers blank.
                for (int icol = 0; icol < its.Length && icol + ColFixed < this.Cols.Count; icol++)
                {
                    this[irow, icol + ColFixed] = its[icol].Trim();
                    // A caption cell that passes CommonCSharp.Function.IsletterOrDigit gets width
                    // 0, which hides its column.
                    if (CommonCSharp.Function.IsletterOrDigit(its[icol]))
                    {
                        if (m_Status != null)
                        {
                            m_Status.colWidths[icol + ColFixed] = 0;
                        }
                        else
                            this.Cols[icol + ColFixed].Width = 0;
                    }
                    else
                    {
                        // A visible column whose stored width is 0, for example one hidden under
                        // an earlier caption or in a fresh status, goes back to the default width.
                        if (m_Status != null && m_Status.colWidths[icol + ColFixed] == 0)
                        {
                            m_Status.colWidths[icol + ColFixed] = -1;
                        }
                    }

                    this.Cols[icol + ColFixed].AllowMerging = true;
                }

                this.Rows[irow].AllowMerging = true;
                this.Rows[irow].TextAlign = TextAlignEnum.CenterCenter;

                // Every header row gets the same single space in the fixed columns, so those cells
                // are equal and merge vertically.
                for (int icol = 0; icol < ColFixed; icol++)
                {
                    this[irow, icol] = " ";
                    this.Cols[icol].AllowMerging = true;
                }


                // Applies the stored widths to all columns, including those the caption did not
                // reach.
                for (int icol = 0; icol < m_Status.colWidths.Length; icol++)
                    this.Cols[icol].Width = m_Status.colWidths[icol];

                this.Cols.Frozen = ColFrozen;
                // Column 0 is forced back to 16 after the stored widths are applied, whatever was
                // saved for it.
                this.Cols[0].Width = 16;
            }//for
        }

        //绑定数据集的第一个表
        public void BindData()
        {
            // Shortcut that binds the data set's first table.
            BindData(null);
        }
        //绑定数据
        virtual public void BindData(DataTable table)
        {

            // Painting is suspended until the header rows and widths are rebuilt, so the grid is
            // not drawn halfway through.
            this.Redraw = false;
            try
            {
                #region 数据绑定
                // Commits any open cell editor before the data source is replaced, so its value is
                // not lost.
                this.FinishEditing();
                if (table == null)
                {
                    // Clearing first makes assigning the same table again a real rebind.
                    this.DataSource = null;//清除上次绑定的数据
                    try
                    {
                        // Inside its own try because setting Row can throw while no data is bound.
                        this.Row = -1;
                    }
                    catch (Exception) { };

                    // With no table given, always the first table of the data set; the assert only
                    // checks it in debug builds.
                    DataTable dataTable = _PrjDataAccess.m_DataSet.Tables[0];
                    Debug.Assert(!(dataTable == null));

                    this.DataSource = dataTable;
                }
                else
                {
                    this.DataSource = table;
                }
                #endregion
            }
            catch (Exception exp)
            {
                ExceptionFinction.HandleBaseGridExption(this, exp);
            }
            finally
            {
                // Runs even when binding failed: the data-access object prepares display, the
                // price limit is copied from the project properties, and OnAfterDataBind lets
                // child grids reload for the new parent data.
                if (_PrjDataAccess != null)
                {
                    this._PrjDataAccess.OnBeforeShowGrid(this);

                    _PrjDataAccess.DisplayLimitPrice = _PrjDataAccess.TheModule.m_PrjProperty.LimitPrice;
                }
                if (this.OnAfterDataBind != null)
                    OnAfterDataBind(this);
            }
            #region 引用存储的Grid界面元素状态信息
            // Stored widths are read from ConfigManager only while no status is held; later binds
            // reuse the in-memory widths that resizes keep current.
            if (m_Status == null)
            {
                try
                {
                    m_Status = (GridStatus)ConfigManager.Read(GridName);
                }
                catch (Exception exp)
                {
                    ExceptionFinction.HandleBaseGridExption(this, exp);
                }
            }
            #endregion 读取界面元素状态信息

            #region 固定列初始化
            // Runs after every bind, so header rows, merging and column widths are reapplied
            // whatever the binding reset.
            SetFixedColsInfo();
            #endregion 固定列初始化

            this.Redraw = true;
        }

        public virtual event OnAfterDataBindFunc OnAfterDataBind;



        #region "事件处理"

        private void BaseGrid_AfterResizeColumn(object sender, RowColEventArgs e)
        {
            try
            {
                // Copies every column width into the status; if m_Status is null or too short the
                // exception is ignored and the widths are taken again by Get_Status below.
                for (int i = 0; i < this.Cols.Count; i++)
                    m_Status.colWidths[i] = this.Cols[i].Width;
            }
            catch (Exception) { }
            try
            {
                // Saved only when GridName is not blank.
                if (!("".Equals(this.GridName.Trim())))
                    ConfigManager.Write(this.GridName, this.Get_Status());
            }
            catch (Exception exp)
            {
                ExceptionFinction.HandleBaseGridExption(this, exp);
            }
        }

        //成功改变
        public void BaseGrid_AfterEdit(object sender, RowColEventArgs e)
        {
            // Read from the base indexer, so it is the value left in the grid by the editor.
            object newValue = base[e.Row, e.Col];
            Debug.WriteLine(this.Cols[e.Col].DataType.ToString());

            // Nothing is saved and DoAfterEdit is not called when the value is unchanged. Example:
            // boxed 5 before and after are different objects, but Equals is true, so the method
            // returns.
            if (valueBeforeEdit == newValue || (newValue != null && newValue.Equals(valueBeforeEdit)))
                return;

            //是否允许修改之后视觉存入数据集表
            if (!this.AutoSaveAfterEdit)
                return;

            // Strings that differ only by surrounding spaces count as unchanged: "abc " after
            // "abc" is not saved.
            if (valueBeforeEdit != null && newValue != null && valueBeforeEdit is string && newValue is string && newValue.ToString().Trim().Equals(valueBeforeEdit.ToString().Trim()))
                return;

            // Edits are saved only while the current row is a data row.
            if (!this.IsSelectionValid())
            {
                return;

            }

            try
            {

                // Saves the whole edited row. If that fails, the grid reloads from the data
                // source, which drops the edit, and the error is reported.
                SaveWhenRowChange(e.Row);
            }
            catch (Exception exp)
            {
                //实现回滚
                UpdateData(true, null, null);

                ExceptionFinction.HandleBaseGridExption(this, exp);
            }

            // Runs after the save attempt, whether it succeeded or was rolled back.
            PrjDataAccess.DoAfterEdit(this, e);
        }

        //改变以前
        private void BaseGrid_BeforeEdit(object sender, RowColEventArgs e)
        {
            // Captured before the range check, so even a header cell edit sets the baseline that
            // AfterEdit compares against.
            valueBeforeEdit = base[e.Row, e.Col];


            // Fixed rows and columns skip the data-access hook.
            if (e.Row < this.Rows.Fixed || e.Row >= this.Rows.Count || e.Col < this.Cols.Fixed || e.Col >= this.Cols.Count)
                return;

            if (!this.IsSelectionValid())
            {
                return;
            }

            try
            {
                // The data-access object vetoes an edit by throwing: the exception cancels the
                // edit and is reported.
                _PrjDataAccess.OnBeforeEdit(this, e);
            }
            catch (Exception exp)
            {
                e.Cancel = true;
                ExceptionFinction.HandleBaseGridExption(this, exp);
            }




        }


        //光标移动
        private void BaseGrid_BeforeMouseDown(object sender, BeforeMouseDownEventArgs e)
        {

            // With no valid current row the mouse-down passes through unchanged.
            if (!this.IsSelectionValid())
                return;

            #region 右键操作
            // A right-click outside the current selection moves the current cell to the clicked
            // cell, so context-menu commands act on it; a right-click inside the selection keeps a
            // multi-row selection for bulk delete, upgrade or degrade.
            if (e.Button == System.Windows.Forms.MouseButtons.Right)
            {
                int irow = this.MouseRow;
                int icol = this.MouseCol;

                if (!this.Selection.ContainsRow(irow))
                {
                    // A click on a header row or column cancels the mouse-down.
                    if (irow >= this.Rows.Fixed && irow < this.Rows.Count) this.Row = irow;
                    else e.Cancel = true;

                    if (icol >= this.Cols.Fixed && icol < this.Cols.Count) this.Col = icol;
                    else e.Cancel = true;
                }
            }
            #endregion
        }

        #endregion


        //绘制光标样式
        private void BaseGrid_OwnerDrawCell(object sender, OwnerDrawCellEventArgs e)
        {

            // Only data cells are handed to the data-access object; header cells use the default
            // drawing.
            if (e.Row < this.Rows.Fixed || e.Row >= this.Rows.Count || e.Col < this.Cols.Fixed || e.Col >= this.Cols.Count)
                return;

            // The check is on the grid's current row, not the painted cell, so while Row is -1 (as
            // during BindData) no cell is custom drawn.
            if (!this.IsSelectionValid())
            {
                return;
            }

            {
                // PrjDataAccess.OnDrawOwnerCell decides the look of each data cell.
                if (PrjDataAccess != null)
                    PrjDataAccess.OnDrawOwnerCell(this, e);
            }
        }

        private void BaseGrid_CellButtonClick(object sender, RowColEventArgs e)
        {
            // Button clicks in header cells are ignored; data-cell clicks go to
            // PrjDataAccess.OnCellButtonClick.
            if (e.Row < this.Rows.Fixed || e.Row >= this.Rows.Count || e.Col < this.Cols.Fixed || e.Col >= this.Cols.Count)
                return;

            if (!this.IsSelectionValid())
            {
                return;
            }

            if (this.PrjDataAccess != null)
            {
                this.PrjDataAccess.OnCellButtonClick(this, e);
            }


        }

        private void BaseGrid_Click(object sender, EventArgs e)
        {
            // Only a click with a valid current row runs the hook and makes this grid the active
            // one.
            if (!IsSelectionValid())
                return;
            if (this.PrjDataAccess != null)
            {
                this.PrjDataAccess.OnCellClick(this);
            }

            // This grid becomes the one reported in InfoPanel, and the status text is refreshed at
            // once.
            ActiveGrid = this;
            BaseGrid_SelChange(null, null);
        }

        /// <summary>
        /// SelChange响应函数，用来设置工具条信息显示
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void BaseGrid_SelChange(object sender, EventArgs e)
        {
            // Nothing is shown until some grid has been clicked.
            if (ActiveGrid == null)
                return;

            if (null != InfoPanel)
            {
                // Reads "total {0} rows, current {1}".
                string infoFormat = "共计：{0}行，当前{1}行";
                // Both numbers leave out the header rows. Example for the active grid with
                // Rows.Count = 12, Rows.Fixed = 2 and Row = 4: total 10, current 3; with no valid
                // row the current number is 0.
                int allRow = ActiveGrid.Rows.Count - this.Rows.Fixed;
                int cuRow = 0;
                if (ActiveGrid.IsSelectionValid())
                    cuRow = ActiveGrid.Row - this.Rows.Fixed + 1;

                InfoPanel.Text = string.Format(infoFormat, allRow, cuRow);
            }
        }



        //提取对象相关文件扩展名
        private string GetExportImportFileExt(ClipBoardFormatEnum format)
        {
            // Maps the import/export format to the file extension used in the dialog filters. For
            // EngineePrice the answer depends on which of the module's price data-access objects
            // this grid uses, compared by reference; any other case returns null and the command
            // does nothing.
            if (format == ClipBoardFormatEnum.ManualMain)
                return "Manual";
            else if (format == ClipBoardFormatEnum.MaterialDetail)
                return "Material";
            else if (format == ClipBoardFormatEnum.MachineMain)
                return "Machine";
            else if (format == ClipBoardFormatEnum.SBDriveFee)
                return "SBDrive";
            else if (format == ClipBoardFormatEnum.Assort)
                return "Assort";
            else if (format == ClipBoardFormatEnum.Stone)
                return "Stone";
            else if (format == ClipBoardFormatEnum.AppentRation)
                return "ARation";
            else if (format == ClipBoardFormatEnum.FetchFee)
                return "FetchFee";
            else if (format == ClipBoardFormatEnum.MaterialDriveFee)
                return "MDrive";
            else if (format == ClipBoardFormatEnum.EngineePrice)
            {
                if (PrjDataAccess == PrjDataAccess.TheModule.m_prjPriceFoundation)
                    return "CPrice";
                else if (PrjDataAccess == PrjDataAccess.TheModule.m_prjPriceSetup)
                    return "IPrice";
                else if (PrjDataAccess == PrjDataAccess.TheModule.m_prjPriceSemi)
                    return "RPrice";
                else if (PrjDataAccess == PrjDataAccess.TheModule.m_prjPriceSsl)
                    return "SSLPrice";
            }
            return null;
        }

        #region  数据导入与导出

        private void COMM_IMPORT_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // Reads a file written by COMM_EXPORT_Click: two Int32 values (rate set and version),
            // then a binary-serialized DataSet. The user then picks an import action, and the grid
            // is reloaded.
            DataSet dataSet = null;
            string PriceExt;
            PriceExt = GetExportImportFileExt(TheClipFormatFormatEnum);
            if (PriceExt == null)
                return;
            OpenFileDialog dlgFile = new OpenFileDialog();
            // Example: extension "Manual" gives a filter that shows only *.Manual files.
            dlgFile.Filter = "导入文件（" + PriceExt + "）|*." + PriceExt;
            int RationSort = -1, ver = -1;
            if (dlgFile.ShowDialog() == DialogResult.OK)
            {
                Stream stream = File.Open(dlgFile.FileName, FileMode.Open, FileAccess.Read);
                BinaryReader rw = new BinaryReader(stream);
                try
                {
                    // These two reads must match the order and size of the two values
                    // COMM_EXPORT_Click writes before the DataSet.
                    RationSort = rw.ReadInt32();
                    ver = rw.ReadInt32();


                    IFormatter formatter = new BinaryFormatter();
                    // The binder resolves every type named in the stream and throws for any type
                    // outside its allowed list, which makes Deserialize fail.
                    formatter.Binder = new ImportTypeBinder();
                    dataSet = (DataSet)formatter.Deserialize(stream);
                }
                finally
                {
                    // Both the stream and the reader are closed even when reading or deserializing
                    // throws.
                    stream.Close();
                    rw.Close();
                }

                Business.Dialog.Special.ImportActionOption dlg = new Business.Dialog.Special.ImportActionOption();
                // Cancelling at this point discards the data already read; nothing is imported.
                if (dlg.ShowDialog() == DialogResult.Cancel)
                    return;
                // The selected index of the action combo box tells ImportFile how to combine the
                // imported rows with existing data.
                bool result = this.PrjDataAccess.ImportFile(RationSort, ver, dataSet, dlg.comboAction.SelectedIndex);

                // Reloads with the last query parameter so the imported rows appear.
                UpdateData(true, null, null);
            }
        }

        private void COMM_IMPORTOTHER_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            #region 用SQL实现从其他库提取数据
            // The resource query is formatted with the current database name and lists the
            // candidate sources shown in the dialog.
            string Order = VbLibrary.Resource.Items["Select_Import_Export_Item"];
            Order = string.Format(Order, PrjDataAccess.m_Connection.Database);
            DataSet tmpDs = PrjDataAccess.TheModule.ExecuteDataset(CommandType.Text, Order);
            Business.Dialog.Special.OtemItemDlg m_OtemItemDlg = new Business.Dialog.Special.OtemItemDlg();
            m_OtemItemDlg.TheTable = tmpDs.Tables[0];
            if (DialogResult.OK == m_OtemItemDlg.ShowDialog())
            {
                // Pulls the data set from the database chosen in the dialog, through the same
                // ExportFile used for file export.
                DataSet fromOverlap = PrjDataAccess.ExportFile(m_OtemItemDlg.ImportDb);



                Order = "select RationSort,VerInfo from [{0}].dbo.ItemSetup";
                // A null name becomes "", and each "]" is doubled so the name stays inside the
                // bracket-quoted identifier. Example: a]b becomes [a]]b].
                Order = string.Format(Order, (m_OtemItemDlg.ImportDb ?? "").Replace("]", "]]"));

                DataSet tmpDs1 = PrjDataAccess.TheModule.ExecuteDataset(CommandType.Text, Order);


                // Takes rate set and version from the first ItemSetup row of the source database,
                // so that table must have at least one row; the values then play the role of the
                // two file header values.
                int RationSort = (int)tmpDs1.Tables[0].Rows[0]["RationSort"];
                int ver = (int)tmpDs1.Tables[0].Rows[0]["VerInfo"];

                Business.Dialog.Special.ImportActionOption dlg = new Business.Dialog.Special.ImportActionOption();
                if (dlg.ShowDialog() == DialogResult.Cancel)
                    return;
                // Same import call as file import, so both sources share one merge path.
                bool result = this.PrjDataAccess.ImportFile(RationSort, ver, fromOverlap, dlg.comboAction.SelectedIndex);



                UpdateData(true, null, null);
            }
            #endregion

        }

        private void COMM_EXPORT_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // The current data is exported first; the file is written only if an extension exists
            // and the user confirms the dialog.
            DataSet dataSet = PrjDataAccess.ExportFile(null);
            string PriceExt;
            PriceExt = GetExportImportFileExt(TheClipFormatFormatEnum);
            if (PriceExt == null)
                return;
            SaveFileDialog dlgFile = new SaveFileDialog();

            dlgFile.Filter = "导出文件（" + PriceExt + "）|*." + PriceExt;
            if (dlgFile.ShowDialog() == DialogResult.OK)
            {
                // FileMode.Create replaces an existing file of the same name.
                Stream stream = File.Open(dlgFile.FileName, FileMode.Create, FileAccess.Write);
                BinaryWriter rw = new BinaryWriter(stream);
                try
                {
                    // These two values form the header that COMM_IMPORT_Click reads back as two
                    // Int32 values before the DataSet.
                    rw.Write(PrjDataAccess.TheModule.m_PrjProperty.RationSortID);
                    rw.Write(PrjDataAccess.TheModule.m_PrjProperty.VerInfo);


                    IFormatter formatter = new BinaryFormatter();
                    formatter.Serialize(stream, dataSet);
                }
                finally
                {
                    // Both are closed even when serialization throws.
                    stream.Close();
                    rw.Close();
                }
            }

        }
        #endregion

        #region  数据剪贴板操作

        /// <summary>
        /// 从剪贴板复制数据
        /// </summary>
        private void COMM_PASTE_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            try
            {
                // ClipboardFunction.Paste writes the clipboard into this grid; the grid is then
                // reloaded from the data source and the current row put back.
                ClipboardFunction.Paste(this);
                int rowBeforePaste = Row;
                UpdateData(true, null, null);
                Row = rowBeforePaste;
            }
            catch (Exception exp)
            {
                ExceptionFinction.HandleBaseGridExption(this, exp);
            }


        }



        /// <summary>
        /// 复制数据到剪贴板
        /// </summary>
        private void COMM_COPY_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            try
            {
                // Copy failures are reported and do not leave the handler.
                ClipboardFunction.Copy(this);
            }
            catch (Exception exp)
            {
                ExceptionFinction.HandleBaseGridExption(this, exp);
            }
        }

        #endregion


        #region  树形结点状态处理
        public bool IsSelectionValid()
        {
            bool b;
            // True only for a data row. Example with Rows.Fixed = 1 and Rows.Count = 5: rows 1 to
            // 4 are valid, while -1 and 5 are not.
            b = (this.Row >= this.Rows.Fixed) && (this.Row < this.Rows.Count);

            return b;
        }

        private C1.Win.C1FlexGrid.Row InsertGridRow(NodeTypeEnum type, ref System.Collections.IList changedList)
        {
            // Sibling and child inserts need a current row; a root insert does not.
            if (!this.IsSelectionValid() && type != NodeTypeEnum.Root)
                return null;

            Node newNode = null;
            C1.Win.C1FlexGrid.Row gridRow = null;

            if (GridType == EnumGridType.TREE)
            {
                // TREE inserts are made relative to the first selected row, and TreeFunction fills
                // changedList with the nodes whose tree codes it changed, so they can be saved
                // afterwards.
                if (NodeTypeEnum.PreviousSibling == type)
                    newNode = TreeFunction.InsertBrotherRow(this, this.Selection.r1, _PrjDataAccess.m_ColIdex.TreeCode, ref changedList);
                else if (NodeTypeEnum.LastChild == type)
                    newNode = TreeFunction.InsertChildRow(this, this.Selection.r1, _PrjDataAccess.m_ColIdex.TreeCode, ref changedList);
                else if (type == NodeTypeEnum.Root)
                    newNode = TreeFunction.NewRow(this, _PrjDataAccess.m_ColIdex.TreeCode, ref changedList);
                if (newNode != null)
                    gridRow = newNode.Row;
            }
            else if (GridType == EnumGridType.GRID)
            {
                // GRID returns null: no grid row is made here, and InsertFromUI adds the record to
                // the table instead.
                gridRow = null;
            }
            else
                return null;

            return gridRow;
        }

        private void InsertFromUI(C1.Win.C1FlexGrid.Row gridRow, ref System.Collections.IList changedList)
        {
            // The new record starts as a detached row with the table's schema and is filled by
            // OnBeforeInsertFromUI.
            DataRow dataRow = _PrjDataAccess.m_DataSet.Tables[0].NewRow();

            C1.Win.C1FlexGrid.Row parentGridRow = null;
            int parentColFixed = -1;

            try
            {
                // With no parent grid, or no valid parent row, the exception is caught and the
                // hook gets a null row and -1.
                parentGridRow = ParentGrid.Rows[ParentGrid.Row];
                parentColFixed = ParentGrid.ColFixed;
            }
            catch (Exception)
            {
                parentColFixed = -1;
                parentGridRow = null;
            }



            try
            {


                // Fill errors are reported but do not stop the insert; the row is saved with
                // whatever was filled.
                _PrjDataAccess.OnBeforeInsertFromUI(dataRow, gridRow, ColFixed, parentGridRow, parentColFixed, UserData);

            }
            catch (Exception exp)
            {
                ExceptionFinction.HandleBaseGridExption(this, exp);

            }




            // In GRID mode the row is added to the bound table before saving; in TREE mode it is
            // linked to the grid row further down.
            if (GridType == EnumGridType.GRID)
                _PrjDataAccess.m_DataSet.Tables[0].Rows.Add(dataRow);


            // Saved with state Added; the data layer returns a list whose first item must be a
            // SqlParameter holding the new record ID.
            System.Collections.IList paraList = UpdateData(false, dataRow, DataRowState.Added);

            if (paraList != null && paraList.Count > 0 && gridRow != null && this.GridType == EnumGridType.TREE)
            {
                object col0 = ((System.Data.SqlClient.SqlParameter)((System.Collections.ArrayList)paraList)[0]).Value;
                // The tree row's ID cell sits at data column ID shifted by ColFixed.
                gridRow[ColFixed + _PrjDataAccess.m_ColIdex.ID] = col0;

            }
            if (paraList != null && paraList.Count > 0 && this.GridType == EnumGridType.GRID)
            {
                object col0 = ((System.Data.SqlClient.SqlParameter)((System.Collections.ArrayList)paraList)[0]).Value;
                // In GRID mode the ID goes straight into the data row already added to the table.
                dataRow[this._PrjDataAccess.m_ColIdex.ID] = col0;
            }

            // Links the tree row to its record, which SaveWhenRowChange and the tree commands read
            // back from UserData.
            if (EnumGridType.TREE == this.GridType)
                gridRow.UserData = dataRow;

            if (this.PrjDataAccess != null)
                this.PrjDataAccess.OnAfterInsertRow(this, dataRow);

            // Saves every node whose tree code moved because of the insert, after the new record
            // itself.
            foreach (Node node in changedList)
            {
                C1.Win.C1FlexGrid.Row rw = node.Row;
                DataRow dr = (DataRow)rw.UserData;
                PrjDataAccess.MapC1Row2DataRow(rw, dr, ColFixed);
                UpdateData(false, dr, DataRowState.Modified);
            }

        }

        //向上级节点插入新行
        private void COMM_TREE_INSERTBROTHER_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                // The command is disabled during the operation and re-enabled in finally, so a
                // second click cannot start a nested insert.
                this.UIElement.COMM_TREE_INSERTBROTHER.Enabled = false;
                this.FinishEditing();

                // The operation goes on only while Canceled is still true after the hook, so a
                // hook stops it by setting it to false.
                bool Canceled = true;
                if (this.PrjDataAccess != null)
                    this.PrjDataAccess.OnBeforeNodeInsertBrother(this, e, ref Canceled);
                if (!Canceled)
                    return;

                System.Collections.IList changedList = new System.Collections.ArrayList();
                // Inserts the new node before the first selected row, then saves it and any
                // renumbered nodes through InsertFromUI.
                Row gridRow = InsertGridRow(NodeTypeEnum.PreviousSibling, ref changedList);
                if (gridRow == null)
                    return;
                InsertFromUI(gridRow, ref changedList);
                if (this.PrjDataAccess != null)
                    this.PrjDataAccess.OnAfterNodeInsertBrother(this, gridRow);


            }
            catch (Exception exp)
            {
                ExceptionFinction.HandleBaseGridExption(this, exp);

            }
            finally
            {
                UIElement.COMM_TREE_INSERTBROTHER.Enabled = true;
                Cursor.Current = Cursors.Default;
            }


        }

        //向下级节点插入新行
        private void COMM_TREE_INSERTSUBST_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                UIElement.COMM_TREE_INSERTSUBST.Enabled = false;
                this.FinishEditing();
                Row rw = this.Rows[this.Row];

                // Checked before the hook runs. Example with MaxTreeDepth 10: a node at level 10
                // shows the "maximum level exceeded" tip and gets no child.
                if (rw.IsNode && rw.Node.Level >= MaxTreeDepth)
                {
                    BaseForm.ShowGridTip(this, "超过最大层次！", EnumStatusMode.Warring);
                    return;
                }

                bool Canceled = true;
                if (this.PrjDataAccess != null)
                    this.PrjDataAccess.OnBeforeNodeInsertChild(this, e, ref Canceled);
                if (!Canceled)
                    return;

                System.Collections.IList changedList = new System.Collections.ArrayList();
                // Adds the new node as the last child of the first selected row.
                Row gridRow = InsertGridRow(NodeTypeEnum.LastChild, ref changedList);
                if (gridRow == null)
                    return;
                InsertFromUI(gridRow, ref changedList);
                if (this.PrjDataAccess != null)
                    this.PrjDataAccess.OnAfterNodeInsertChild(this, gridRow);



            }
            catch (Exception exp)
            {
                ExceptionFinction.HandleBaseGridExption(this, exp);
            }
            finally
            {
                UIElement.COMM_TREE_INSERTSUBST.Enabled = true;
                Cursor.Current = Cursors.Default;
            }



        }
        //节点升级
        private void COMM_TREE_UPGRADE_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // The selection is restored in finally, so the user keeps the same rows selected after
            // their levels change.
            CellRange oldSelection = this.Selection;
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                this.UIElement.COMM_TREE_UPGRADE.Enabled = false;
                this.FinishEditing();

                int start = this.Selection.r1;
                int end = this.Selection.r2;

                // Walks the selected rows from the last to the first. A veto or a null result from
                // UpgradeRow stops the loop, and rows already changed stay saved.
                for (int ii = end; ii >= start; ii--)
                {
                    bool Canceled = true;
                    if (this.PrjDataAccess != null)
                        this.PrjDataAccess.OnBeforeNodeUpgrade(this, e, ref Canceled);
                    if (!Canceled)
                        return;

                    System.Collections.IList changedList = new System.Collections.ArrayList();
                    if (TreeFunction.UpgradeRow(this, ii, _PrjDataAccess.m_ColIdex.TreeCode, ref changedList) == null)
                        return;

                    // Each node TreeFunction renumbered is written back to its DataRow and saved
                    // as Modified.
                    foreach (Node node in changedList)
                    {
                        C1.Win.C1FlexGrid.Row rw = node.Row;
                        DataRow dr = (DataRow)rw.UserData;
                        PrjDataAccess.MapC1Row2DataRow(rw, dr, ColFixed);
                        UpdateData(false, dr, DataRowState.Modified);
                    }
                    if (this.PrjDataAccess != null)
                        this.PrjDataAccess.OnAfterNodeUpgrade(this, e);



                }


            }
            catch (Exception exp)
            {
                ExceptionFinction.HandleBaseGridExption(this, exp);

            }
            finally
            {
                this.Select(oldSelection);

                this.UIElement.COMM_TREE_UPGRADE.Enabled = true;
                Cursor.Current = Cursors.Default;

            }



        }

        //节点降级
        private void COMM_TREE_DEGRADE_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // The selection is restored in finally, as in upgrade.
            CellRange oldSelection = this.Selection;
            try
            {
                UIElement.COMM_TREE_DEGRADE.Enabled = false;
                Cursor.Current = Cursors.WaitCursor;
                this.FinishEditing();

                int start = this.Selection.r1;
                int end = this.Selection.r2;

                // Walks the selected rows from the first to the last; a veto or a null result from
                // DegradeRow stops the loop.
                for (int ii = start; ii <= end; ii++)
                {
                    bool Canceled = true;
                    if (this.PrjDataAccess != null)
                        this.PrjDataAccess.OnBeforeNodeDegrade(this, e, ref Canceled);
                    if (!Canceled)
                        return;

                    System.Collections.IList changedList = new System.Collections.ArrayList();
                    if (TreeFunction.DegradeRow(this, ii, _PrjDataAccess.m_ColIdex.TreeCode, ref changedList) == null)
                        return;

                    foreach (Node node in changedList)
                    {
                        C1.Win.C1FlexGrid.Row rw = node.Row;
                        DataRow dr = (DataRow)rw.UserData;
                        PrjDataAccess.MapC1Row2DataRow(rw, dr, ColFixed);
                        UpdateData(false, dr, DataRowState.Modified);
                    }
                    if (this.PrjDataAccess != null)
                        this.PrjDataAccess.OnAfterNodeDegrade(this, e);


                }

            }
            catch (Exception exp)
            {
                ExceptionFinction.HandleBaseGridExption(this, exp);

            }
            finally
            {
                this.Select(oldSelection);

                UIElement.COMM_TREE_DEGRADE.Enabled = true;
                Cursor.Current = Cursors.Default;

            }

        }
        //节点上移
        private void COMM_TREE_MOVEUP_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                UIElement.COMM_TREE_MOVEUP.Enabled = false;
                this.FinishEditing();

                bool Canceled = true;
                if (this.PrjDataAccess != null)
                    this.PrjDataAccess.OnBeforeNodeMoveUp(this, e, ref Canceled);
                if (!Canceled)
                    return;

                System.Collections.IList changedList = new System.Collections.ArrayList();
                // Only the first selected row is moved; a null result means there was nothing to
                // move, so nothing is saved.
                if (TreeFunction.MoveUpRow(this, this.Selection.r1, _PrjDataAccess.m_ColIdex.TreeCode, ref changedList) == null)
                    return;

                foreach (Node node in changedList)
                {
                    C1.Win.C1FlexGrid.Row rw = node.Row;
                    DataRow dr = (DataRow)rw.UserData;
                    PrjDataAccess.MapC1Row2DataRow(rw, dr, ColFixed);
                    UpdateData(false, dr, DataRowState.Modified);
                }


                if (this.PrjDataAccess != null)
                    this.PrjDataAccess.OnAfterNodeMoveUp(this, e);

            }
            catch (Exception exp)
            {
                ExceptionFinction.HandleBaseGridExption(this, exp);

            }
            finally
            {
                UIElement.COMM_TREE_MOVEUP.Enabled = true;
                Cursor.Current = Cursors.Default;

            }

        }

        //节点下移
        private void COMM_TREE_MOVEDOWN_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                UIElement.COMM_TREE_MOVEDOWN.Enabled = false;
                this.FinishEditing();

                bool Canceled = true;
                if (this.PrjDataAccess != null)
                    this.PrjDataAccess.OnBeforeNodeMoveDown(this, e, ref Canceled);
                if (!Canceled)
                    return;

                System.Collections.IList changedList = new System.Collections.ArrayList();
                // Only the first selected row is moved down; the renumbered nodes are saved as in
                // move up.
                if (TreeFunction.MoveDownRow(this, this.Selection.r1, _PrjDataAccess.m_ColIdex.TreeCode, ref changedList) == null)
                    return;

                foreach (Node node in changedList)
                {
                    C1.Win.C1FlexGrid.Row rw = node.Row;
                    DataRow dr = (DataRow)rw.UserData;
                    PrjDataAccess.MapC1Row2DataRow(rw, dr, this.Cols.Fixed);
                    UpdateData(false, dr, DataRowState.Modified);

                }
                if (this.PrjDataAccess != null)
                    this.PrjDataAccess.OnAfterNodeMoveDown(this, e);

            }
            catch (Exception exp)
            {
                ExceptionFinction.HandleBaseGridExption(this, exp);

            }
            finally
            {
                UIElement.COMM_TREE_MOVEDOWN.Enabled = true;
                Cursor.Current = Cursors.Default;

            }
        }

        //删除节点
        private void COMM_DELETE_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // Kept so the finally block can put the cursor near the old place after rows
            // disappear.
            int rowBeforeDelete = this.Row;
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                UIElement.COMM_DELETE.Enabled = false;

                bool Canceled = true;
                if (this.PrjDataAccess != null)
                    this.PrjDataAccess.OnBeforeDelete(this, this.Row, ref Canceled);
                if (!Canceled)
                    return;

                // The confirmation asks whether to delete and defaults to No (Button2), so
                // pressing Enter cancels.
                if (DialogResult.No == MessageBox.Show("确认是否删除，点击[是]删除,[否]取消", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information,
                    MessageBoxDefaultButton.Button2))
                    return;

                this.FinishEditing();

                if (EnumGridType.TREE == this.GridType)
                {
                    int start = this.Selection.r1;
                    int end = this.Selection.r2;

                    // Deletes from the bottom of the selection up, so removing a row does not
                    // shift the indexes of rows not yet processed.
                    for (int ii = end; ii >= start; ii--)
                    {
                        System.Collections.IList changedList = new System.Collections.ArrayList();
                        // DeleteRow returns the records it removed from the tree; each is saved as
                        // Deleted, and null entries are skipped.
                        System.Collections.IList deletedList = TreeFunction.DeleteRow(this, ii, _PrjDataAccess.m_ColIdex.TreeCode, ref changedList);
                        if (deletedList == null)
                            return;

                        foreach (DataRow dr in deletedList)
                        {
                            if (dr == null)
                                continue;
                            UpdateData(false, dr, DataRowState.Deleted);
                        }


                        // The remaining nodes TreeFunction renumbered are saved with no explicit
                        // row state.
                        foreach (Node node in changedList)
                        {
                            C1.Win.C1FlexGrid.Row rw = node.Row;
                            DataRow dr = (DataRow)rw.UserData;
                            PrjDataAccess.MapC1Row2DataRow(rw, dr, this.ColFixed);
                            UpdateData(false, dr, null);
                        }
                    }//for
                }
                else if (this.GridType == EnumGridType.GRID)
                {
                    //处理批量删除操作
                    if (!IsSelectionValid())
                        return;
                    int start = this.Selection.r1;
                    int end = this.Selection.r2;

                    // Each selected row is copied into a detached row and deleted through the data
                    // layer; the grid itself changes only when it is reloaded below.
                    for (int i = end; i >= start; i--)
                    {
                        Row row = this.Rows[i];
                        int rwOld = this.Row - this.Rows.Fixed;

                        DataRow dataRow = _PrjDataAccess.m_DataSet.Tables[0].NewRow();
                        PrjDataAccess.MapC1Row2DataRow(this.Rows[i], dataRow, this.ColFixed);
                        UpdateData(false, dataRow, DataRowState.Deleted);	//系统修改结果写入数据集
                    }

                    int rowCountNew = this.Rows.Count - this.Rows.Fixed;
                    int newRow = this.Row;
                    // After all deletes, the grid is reloaded from the data set and the previous
                    // row index is set again.
                    UpdateData(true, null, null);	//用数据集刷新数据表
                    this.Row = newRow;
                }

            }
            catch (Exception exp)
            {
                ExceptionFinction.HandleBaseGridExption(this, exp);
            }
            finally
            {

                try
                {
                    // Runs whether the delete succeeded, was vetoed or was cancelled by the user.
                    if (this.PrjDataAccess != null)
                        this.PrjDataAccess.OnAfterDeleteRows(this, this.Row);
                }
                catch (Exception exp)
                {
                    ExceptionFinction.HandleBaseGridExption(this, exp);
                }

                UIElement.COMM_DELETE.Enabled = true;
                // Clamps the old index into the remaining data rows; deleting the last row moves
                // the cursor to the new last row.
                SetCurrentRow(rowBeforeDelete);
                Cursor.Current = Cursors.Default;

            }
        }
        #endregion  树形结点处理

        #region 追加操作
        //向尾部追加记录
        private void COMM_ADD_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                UIElement.COMM_ADD.Enabled = false;

                // The data-access object can block adding altogether.
                if (!_PrjDataAccess.IsCanAddNewRecord(this, e))
                    return;

                bool cancel = false;
                string tableName = "";
                // The hook chooses the path: cancel false means one new record from the grid;
                // cancel true with a table and a non-empty table name means one record per row of
                // that table.
                System.Data.DataTable custAdded = _PrjDataAccess.OnAfterAddButtonClicked(this, ref cancel, ref tableName);
                this.FinishEditing();
                if (!cancel)
                {

                    System.Collections.IList changedList = new System.Collections.ArrayList();
                    // A root node in TREE mode; null in GRID mode, where InsertFromUI adds the
                    // record to the table.
                    C1.Win.C1FlexGrid.Row gridRow = InsertGridRow(NodeTypeEnum.Root, ref changedList);


                    try
                    {
                        if (this.GridType == EnumGridType.TREE)
                            InsertFromUI(gridRow, ref changedList);
                        else if (this.GridType == EnumGridType.GRID)
                            InsertFromUI(gridRow, ref changedList);

                    }
                    catch (Exception exp)
                    {
                        // A tree row created for a failed insert is removed, so no record-less row
                        // stays on screen.
                        if (gridRow != null)
                            Rows.Remove(gridRow);

                        ExceptionFinction.HandleBaseGridExption(this, exp);
                    }
                }
                else
                {
                    if (custAdded == null)
                        return;


                    if (tableName == null)
                        return;
                    if (tableName.Equals(""))
                        return;

                    // Each supplied row is mapped into a grid row and saved through InsertFromUI;
                    // a failure is reported and the loop goes on with the next row.
                    foreach (DataRow dr in custAdded.Rows)
                    {

                        System.Collections.IList changedList = new System.Collections.ArrayList();
                        C1.Win.C1FlexGrid.Row gridRow = InsertGridRow(NodeTypeEnum.Root, ref changedList);
                        // In GRID mode InsertGridRow gives no row, so a plain grid row is appended
                        // for MapCustRow2C1Row to fill.
                        if (gridRow == null)
                            gridRow = this.Rows.Add();

                        _PrjDataAccess.MapCustRow2C1Row(ref gridRow, this.ColFixed, dr);


                        try
                        {
                            InsertFromUI(gridRow, ref changedList);

                        }
                        catch (Exception exp)
                        {
                            ExceptionFinction.HandleBaseGridExption(this, exp);
                        }

                        try
                        {
                            // The temporary grid row is removed again in GRID mode, because the
                            // record now lives in the bound table.
                            if (this.GridType == EnumGridType.GRID)
                                Rows.Remove(gridRow);
                        }
                        catch (Exception)
                        {
                        }



                    }

                    // Called once after all rows, with the full row collection of the supplied
                    // table.
                    _PrjDataAccess.OnAfterBatchInserted(this, custAdded.Rows);

                }
            }
            catch (Exception exp)
            {
                ExceptionFinction.HandleBaseGridExption(this, exp);
            }
            finally
            {

                // Always moves to the last row, where a newly appended record is.
                this.Row = this.Rows.Count - 1;
                UIElement.COMM_ADD.Enabled = true;
                Cursor.Current = Cursors.Default;
            }

        }

        #endregion

        #region  处理其他消息


        private void Application_Idle(object sender, EventArgs e)
        {
            // Runs on every idle cycle once UIElement is set, and needs PrjDataAccess to be
            // attached.
            PrjDataAccess.UpdateCommandsStatus();
        }
        #endregion 处理其他消息

        /// <summary>
        /// 线程函数
        /// </summary>
        class threadProc
        {
            /// <summary>
            /// Range whose fore color BlinkCell changes.
            /// </summary>
            public CellRange cell;
            /// <summary>
            /// 标记已经变化的单元格
            /// </summary>
            public void BlinkCell()
            {
                try
                {
                    Debug.WriteLine("Thread from Blink of BaseGrid");
                    // StyleNew gives the range its own style, created on first use, so only these
                    // cells turn red; exceptions are swallowed.
                    System.Drawing.Color old = cell.StyleNew.ForeColor;
                    cell.StyleNew.ForeColor = System.Drawing.Color.Red;
                }
                catch (Exception)
                {
                }
                finally
                {
                }



            }

        }

        /// <summary>
        /// 导入文件时只允许数据集相关的类型
        /// </summary>
        private sealed class ImportTypeBinder : SerializationBinder
        {
            public override Type BindToType(string assemblyName, string typeName)
            {
                // The type is resolved from the stream's type and assembly names; for an array,
                // the checks apply to the innermost element type.
                Type type = Type.GetType(typeName + ", " + assemblyName, false);
                Type checkType = type;
                while (checkType != null && checkType.IsArray)
                    checkType = checkType.GetElementType();

                if (checkType != null)
                {
                    // Any type whose namespace is exactly System.Data in DataSet's assembly is
                    // allowed, such as DataTable; types in sub-namespaces such as
                    // System.Data.SqlClient do not match.
                    if (checkType.Assembly == typeof(DataSet).Assembly && checkType.Namespace == "System.Data")
                        return type;

                    // From the core library only primitives, enums, string, decimal, DateTime,
                    // TimeSpan, Guid, Version, ArrayList, Hashtable and BitArray are allowed.
                    // Example: System.Int32[] passes through its element type, while a generic
                    // List is rejected.
                    if (checkType.Assembly == typeof(object).Assembly
                        && (checkType.IsPrimitive || checkType.IsEnum
                            || checkType == typeof(string) || checkType == typeof(decimal)
                            || checkType == typeof(DateTime) || checkType == typeof(TimeSpan) || checkType == typeof(Guid) || checkType == typeof(Version)
                            || checkType == typeof(System.Collections.ArrayList)
                            || checkType == typeof(System.Collections.Hashtable)
                            || checkType == typeof(System.Collections.BitArray)))
                        return type;
                }

                // Unresolved and disallowed types both end here, and the exception stops
                // Deserialize; the message names the type that was refused.
                throw new SerializationException("不允许导入的数据类型：" + typeName);
            }
        }

        #endregion
    }
}
