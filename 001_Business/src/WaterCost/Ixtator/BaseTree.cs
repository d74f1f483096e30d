/*
 * Shows the first table of the project data set as a collapsible tree grid, taking each row's
 * depth from the length of a code column. BindData rebuilds the columns and rows from that table
 * and sets node levels. It then lets the data access and OnAfterDataBind subscribers adjust the
 * grid, expands the tree and reapplies cached column widths. Last, it picks the tree column and
 * shades parent rows. Get_Status captures column widths in the same shape that BindData reads back
 * from m_Status.
 */
using System;
using System.Data;
using UI;
using UI.Setting;
using System.Runtime.CompilerServices;
using Business.Function;
using C1.Win.C1FlexGrid;
using VbLibrary;
using AxCELL50Lib;

namespace WaterCost.Ixtator
{
    /// <summary>
    /// BaseTree 的摘要说明。
    /// </summary>
    public class BaseTree : BaseGrid
    {
        /// <summary>
        /// Column whose text length decides node depth in SetTreeNode; setting it to null puts
        /// every row at level 0.
        /// </summary>
        public string TreeCodeField = "TreeCode";

        /// <summary>
        /// -1 expands the tree to the deepest level found while binding; any other value goes to
        /// Tree.Show unchanged.
        /// </summary>
        public int LevelShowTree = -1;

        public BaseTree()
        {
            SetGridTreeFace();
        }

        /// <summary>
        /// The base grid is initialised first so the tree face settings and the "TreeID" key are
        /// applied over it.
        /// </summary>
        public void InitialBaseTree(GridTreeSetting treeSetting, Business.PrjDataAccess _prjAccess)
        {
            InitialBaseGrid(treeSetting, _prjAccess);
            SetGridTreeFace(treeSetting);
            _PrimaryKeyName = "TreeID";
        }

        protected void SetGridTreeFace()
        {
            SetGridTreeFace(null);
        }

        protected void SetGridTreeFace(GridTreeSetting treeSetting)
        {
            GridTreeSetting _treeSetting;

            // A null setting falls back to a default GridTreeSetting, which is how the
            // parameterless constructor gets its look.
            if (treeSetting == null)
                _treeSetting = new GridTreeSetting();
            else
                _treeSetting = treeSetting;

            SetGridFace(_treeSetting);

            SelectionMode = _treeSetting.SelectionMode;
            Tree.LineStyle = _treeSetting.LineStyle;
        }


        public override UI.UIElement UIElement
        {
            get
            {
                return base.UIElement;
            }
            set
            {
                if (value == null) return;								// fix bug 29976 属性窗口Layout是白空 map使用的BaseGrid
                // Once _UIElement holds a value, later assignments are ignored, so the tree
                // toolbar menu is attached only once.
                if (_UIElement != null) return;

                base.UIElement = value;

                _UIElement.SetContextMenu(this, _UIElement.COMM_TREETOOLBAR);
            }
        }

        /// <summary>
        /// Shades every non-leaf row as read-only, skipping rows without a node, then passes root
        /// and op on to the data access.
        /// </summary>
        public void OnAfterTreeStructChanged(C1.Win.C1FlexGrid.Node root, Business.Function.EnumTreeOperate op)
        {
            for (int k = Rows.Fixed; k < Rows.Count; k++)
            {
                C1.Win.C1FlexGrid.Node node = Rows[k].Node;
                if (node == null)
                {
                    continue;
                }
                if (!Business.Function.TreeFunction.NodeIsLeaf(node))
                    node.Row.StyleNew.BackColor = Colors.RowReadOblyBack;
            }

            if (_PrjDataAccess != null)
                _PrjDataAccess.OnAfterTreeStructChanged(root, op);
        }

        private OnAfterDataBindFunc onAfterDataBind;

        /// <summary>
        /// Handlers are kept in the private field so BindData can raise them; Synchronized locks
        /// the instance on add and remove.
        /// </summary>
        public override event OnAfterDataBindFunc OnAfterDataBind
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                onAfterDataBind += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                onAfterDataBind -= value;
            }
        }

        public override void BindData(System.Data.DataTable _table)
        {
            this.Rows.RemoveRange(Rows.Fixed, Rows.Count - Rows.Fixed);
            this.Redraw = false;

            // Status is read only when none is cached; if reading fails, m_Status stays null and
            // the width restore below is skipped.
            if (m_Status == null)
            {
                try
                {
                    m_Status = (UI.Setting.GridStatus)ConfigManager.Read(GridName);
                }
                catch (System.Exception _exception)
                {
                    ExceptionFinction.HandleBaseGridExption(this, _exception);
                }
            }

            DataTable _DetailTable = _PrjDataAccess.m_DataSet.Tables[0];
            int maxTreeLevel = 0;

            this[0, 3] = "编号";
            this.Cols[0].Width = 0;

            string[] strcaptions = GridCaption.Split('|');

            // Column 0 is kept and hidden; one column is added per DataColumn with its type, so
            // cell values line up with ItemArray order.
            this.Cols.RemoveRange(1, this.Cols.Count - 1);

            foreach (System.Data.DataColumn _dataColumn in _DetailTable.Columns)
            {
                Column _col  = Cols.Add();
                _col.DataType = _dataColumn.DataType;
            }

            SetFixedColsInfo();
            Rows.Count = Rows.Fixed;

            int _Index = Rows.Fixed;
            int _CellLevel = 0;

            foreach (System.Data.DataRow _Row in _DetailTable.Rows)
            {
                Row r = AddItem(_Row.ItemArray, _Index, ColFixed);
                // The source DataRow is kept on the grid row for later lookup.
                r.UserData = _Row;
                r.IsNode = true;

                // Depth comes from the code length, e.g. "0001" gives level 0 and "00010002" gives
                // level 1.
                int _nLevel = SetTreeNode(_Row);
                r.Node.Level = _nLevel;
                _CellLevel =  _CellLevel > _nLevel ? _CellLevel : _nLevel;
                maxTreeLevel = maxTreeLevel > _nLevel ? maxTreeLevel : _nLevel;
                _Index++;
            }

            if (_PrjDataAccess != null)
            {
                _PrjDataAccess.OnBeforeShowGrid(this);
                _PrjDataAccess.DisplayLimitPrice = _PrjDataAccess.TheModule.m_PrjProperty.LimitPrice;
            }

            //20090922 bug7521
            if (onAfterDataBind != null)
                onAfterDataBind(this);

            if (-1 == LevelShowTree)
                Tree.Show(maxTreeLevel);
            else
                Tree.Show(LevelShowTree);

            if (m_Status != null)
            {
                if (m_Status.colWidths != null)
                {
                    // Widths are applied by index up to the shorter of the saved array and the
                    // current columns, so a changed column set cannot overrun either.
                    for (int i = 0; i < m_Status.colWidths.Length && i < Cols.Count; i++)
                        Cols[i].Width = m_Status.colWidths[i];
                }
            }

            //20130918 bug 31809
            for (int i = this.ColFixed; i < Cols.Count; i++)
            {
                // The first non-fixed column with a non-blank header and nonzero width becomes the
                // tree column and is autosized; if none qualifies, Tree.Column is left as it was.
                string strCaption = this[0,i].ToString();
                if ("" != strCaption.Trim() && Cols[i].Width != 0)
                {
                    Tree.Column = i;
                    AutoSizeCol(i);
                    break;
                }
            }

            // Same parent-row shading as OnAfterTreeStructChanged, applied after binding.
            for (int k = Rows.Fixed; k < Rows.Count; k++)
            {
                C1.Win.C1FlexGrid.Node node = Rows[k].Node;
                if (node == null)
                {
                    continue;
                }
                if (!Business.Function.TreeFunction.NodeIsLeaf(node))
                    node.Row.StyleNew.BackColor = Colors.RowReadOblyBack;
            }
            this.Redraw = true;		
        }

        public override GridStatus Get_Status()
        {
            try
            {
                GridTreeStatus gStatus = new GridTreeStatus();

                // Every column is recorded, including hidden column 0, matching the index-based
                // restore in BindData.
                gStatus.colWidths = new int[Cols.Count];
                for (int i = 0; i < Cols.Count; i++)
                    gStatus.colWidths[i] = Cols[i].Width;

                return gStatus;
            }
            catch (System.Exception ex)
            {
                ExceptionFinction.HandleBaseGridExption(this, ex);
                return null;
            }
        }

        private int SetTreeNode(DataRow _Row)
        {
            try
            {
                if (TreeCodeField == null) return 0;
                string _TreeCode = _Row[TreeCodeField].ToString();
                // Integer division gives one level per four characters; codes shorter than four
                // characters give -1, and a missing column is handled and gives 0.
                return (_TreeCode.Length / 4 - 1);
            }
            catch(System.Exception _exception)
            {
                ExceptionFinction.HandleBaseGridExption(this, _exception);
                return 0;
            }
        }

        public override EnumGridType GridType
        {
            get
            {
                return EnumGridType.TREE;
            }
        }
    }
}
