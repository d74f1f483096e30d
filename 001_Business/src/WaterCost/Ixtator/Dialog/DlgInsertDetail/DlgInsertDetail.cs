/*
 * Builds a modal picker where double-clicking a row in tabbed grids of labour, materials,
 * machines, mix ratios, intermediate prices, base rations, supplementary rations or sub-prices
 * adds that pick to selectedTable, which m_SelectedGrid shows. Assigning TheModule sets
 * Connection, whose setter loads every tab, wires the double-click handlers and creates
 * selectedTable's columns, so it must come before ShowDialog. Each pick keeps the source grid Row
 * in UserData and hides that row, and removing the pick shows it again. ShowDialog refreshes the
 * visible tabs, clears old picks and opens the form. OK unhides the source rows, swaps UserData
 * for each source row's payload and closes, and callers then read TheSelectedTable.
 */
using Business;
using Crownwood.Magic.Controls;
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

using C1.Win.C1FlexGrid;
using Business.Static;
using Business.Function;
using System.Data.SqlClient;

namespace WaterCost.Ixtator.Dialog.DlgInsertDetail
{
    /// <summary>
    /// DlgInsertDetail 的摘要说明。
    /// </summary>
    public class DlgInsertDetail : BaseForm
    {
        internal System.Windows.Forms.Button ButtonUnSel;
        private System.Windows.Forms.Splitter splitter1;
        internal System.Windows.Forms.Button ButtonOk;
        internal System.Windows.Forms.Button ButtonCancel;
        private BaseGrid m_SelectedGrid;
        private System.Windows.Forms.Panel PanelBottom;
        private System.Windows.Forms.Panel panel1;
        internal System.Windows.Forms.Button ButtonSel;
        internal Crownwood.Magic.Controls.TabControl MagicTab;
        private Crownwood.Magic.Controls.TabPage pageFoundationRation;
        private Crownwood.Magic.Controls.TabPage PageManual;
        private Crownwood.Magic.Controls.TabPage PageMaterial;
        private Crownwood.Magic.Controls.TabPage PageMachine;
        private Crownwood.Magic.Controls.TabPage PageAssort;
        private Crownwood.Magic.Controls.TabPage pageSubPrice;
        private System.Windows.Forms.Panel PanelTop;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Panel panel5;
        private Crownwood.Magic.Controls.TabPage PageSemi;
        private Crownwood.Magic.Controls.TabPage pageAppendRation;
        internal System.Windows.Forms.Label LabelFind;
        private System.Windows.Forms.GroupBox groupBox1;
        internal System.Windows.Forms.TextBox txtResult;
        internal System.Windows.Forms.CheckBox CheckBoxSoSo;
        internal System.Windows.Forms.CheckBox CheckBoxBig0;
        private Crownwood.Magic.Controls.TabPage PageOther;
        private System.Windows.Forms.TextBox TxtContext;

        /// <summary>
        /// ShowDialog uses this value as a raw tab index, so it only matches the kinds in the
        /// summary below while the labour, material and machine pages sit at positions 0, 1 and 2.
        /// If PageVisible drops the labour page, index 1 lands on the machine tab. With the default
        /// page order, index 3 is the 配合比 page.
        /// </summary>
        private int _gljtype = -1;
        /// <summary>
        /// -1 准默认 0 人工 1 材料 2 机械 3 其他
        /// </summary>
        public int gljtype
        {
            get { return _gljtype; }
            set { _gljtype = value; }
        }
        /// <summary>
        /// ShowDialog uses this only when gljtype is 1 or 2. An empty value skips the row search.
        /// </summary>
        private string _gljcode_Like = "";

        /// <summary>
        /// Target unit for replace mode in MaterialGrid_DoubleClick. It is trimmed and lower-cased
        /// there and compared only with "t" and "kg". Any other value leaves the material's own
        /// unit unchanged.
        /// </summary>
        public string unitCode
        {
            get { return _unitCode; }
            set { _unitCode = value; }
        }
        private string _unitCode = "";
        /// <summary>
        /// 当gljtype为材料或机械时，对应的资源编码模糊查询
        /// </summary>
        public string gljcode_Like
        {
            get { return _gljcode_Like; }
            set { _gljcode_Like = value; }
        }

        /// <summary>
        /// Built when the type is first initialized. The constructor is private, so code outside
        /// this class gets a dialog only through this field or TheDialog.
        /// </summary>
        public static DlgInsertDetail _TheDialog = new DlgInsertDetail();

        private System.ComponentModel.Container components = null;
        /// <summary>
        /// theChap and theRation are static and get TheModule only when rationSelect is first
        /// built. Every later dialog therefore shows the chapter and ration data loaded for the
        /// first module.
        /// </summary>
        private static Business.Dialog.DlgInsertDetail.PrjRationChapter theChap = new Business.Dialog.DlgInsertDetail.PrjRationChapter();
        private static Business.Dialog.DlgInsertDetail.PrjRation theRation = new Business.Dialog.DlgInsertDetail.PrjRation();
        /// <summary>
        /// Shared base-ration page, created lazily in the Connection setter and reused by every
        /// dialog instance.
        /// </summary>
        private static WaterCost.Ixtator.Dialog.DlgInsertDetail.FoundationRationSelect rationSelect = null;


        /// <summary>
        /// Each read creates a separate dialog with its own selectedTable and source grids, so
        /// picks made through one reference are not visible through another.
        /// </summary>
        public static WaterCost.Ixtator.Dialog.DlgInsertDetail.DlgInsertDetail TheDialog
        {
            get { return new DlgInsertDetail(); }
        }
        private System.Data.SqlClient.SqlConnection _conn = null;

        /// <summary>
        /// One picker control per tab, created with the dialog but empty until the Connection
        /// setter gives each one its data-access object and binds it.
        /// </summary>
        private ManualSelect manualCtrl = new ManualSelect();
        private MaterialSelect materialCtrl = new MaterialSelect();
        private MachineSelect machineCtrl = new MachineSelect();
        private AppendSelect appendCtrl = new AppendSelect();
        private SubpriceSelect subPriceSelect = new SubpriceSelect();
        private SemiPriceSelect semiPriceSelect = new SemiPriceSelect();
        private AssortSelect assortSelect = new AssortSelect();
        /// <summary>
        /// Data-access objects created by the Connection setter and handed to the labour, material,
        /// machine and supplementary grids.
        /// </summary>
        private PrjManual manualAcc = null;
        private PrjMaterialDetail material = null;
        private PrjMachineMain machine = null;
        private PrjAppend append = null;
        /// <summary>
        /// Has no columns until the Connection setter adds them, so the pick handlers and
        /// TheSelectedTable rely on TheModule having been assigned first.
        /// </summary>
        private DataTable selectedTable = new DataTable();
        /// <summary>
        /// When true, each pick replaces the earlier one, so a session that sets it before picking
        /// keeps a single row. Double-clicking to remove is disabled, and material units are
        /// converted toward unitCode.
        /// </summary>
        public bool IsReplace = false;
       
        /// <summary>
        /// ColumnInfo already sets width 16 on the fixed column. Setting it again here keeps the
        /// row-header column narrow after InitializeComponent.
        /// </summary>
        private DlgInsertDetail()
        {
            InitializeComponent();
            this.m_SelectedGrid.Cols[0].Width=16;
           
        }
       
        /// <summary>
        /// Holds the picks only until the next ShowDialog call, which removes every row before
        /// opening the form again.
        /// </summary>
        public DataTable TheSelectedTable
        {
            get { return this.selectedTable; }
        }

        /// <summary>
        /// 若页面对应的功能窗口不可见，则将该窗口从页面窗口集合中移除
        /// </summary>
        public int PageVisible
        {
            // Write-only. The tab set is rebuilt in a fixed order and then pruned by flag bits, so
            // the tab indices that gljtype relies on depend on which bits are set.
            set
            {
                // -1 leaves the designer's page list untouched, which includes the 其他项 page. Any
                // other value rebuilds the list without that page.
                if (-1 == value)
                    return;
                // Re-adding all eight pages first makes the result depend only on the current
                // value and not on what an earlier assignment removed.
                this.MagicTab.TabPages.Clear();
                this.MagicTab.TabPages.Add(this.PageManual);
                this.MagicTab.TabPages.Add(this.PageMaterial);
                this.MagicTab.TabPages.Add(this.PageMachine);
                this.MagicTab.TabPages.Add(this.PageAssort);
                this.MagicTab.TabPages.Add(this.PageSemi);
                this.MagicTab.TabPages.Add(this.pageFoundationRation);
                this.MagicTab.TabPages.Add(this.pageAppendRation);
                this.MagicTab.TabPages.Add(this.pageSubPrice);

                // Each page is kept only when its bit is set in the value. A value carrying just
                // the Manual and Meterial bits leaves two tabs.
                if ((value & (int)ShowPageFlag.Manual) == 0)
                    this.MagicTab.TabPages.Remove(this.PageManual);

                if ((value & (int)ShowPageFlag.Meterial) == 0)
                    this.MagicTab.TabPages.Remove(this.PageMaterial);

                if ((value & (int)ShowPageFlag.Machine) == 0)
                    this.MagicTab.TabPages.Remove(this.PageMachine);

                if ((value & (int)ShowPageFlag.Assort) == 0)
                    this.MagicTab.TabPages.Remove(this.PageAssort);

                if ((value & (int)ShowPageFlag.Semi) == 0)
                    this.MagicTab.TabPages.Remove(this.PageSemi);

                if ((value & (int)ShowPageFlag.FoundationRation) == 0)
                    this.MagicTab.TabPages.Remove(this.pageFoundationRation);

                if ((value & (int)ShowPageFlag.AppendRation) == 0)
                    this.MagicTab.TabPages.Remove(this.pageAppendRation);

                if ((value & (int)ShowPageFlag.SubPrice) == 0)
                    this.MagicTab.TabPages.Remove(this.pageSubPrice);
            }
        }

        private StructForSelect _StructForSelect;

        /// <summary>
        /// The Connection setter passes this value to the labour, material, machine and
        /// supplementary grids' UpdateData. Assign it before TheModule, because changing it later
        /// does not reload those grids.
        /// </summary>
        public StructForSelect SelectFlag
        {
            get { return _StructForSelect; }
            set { _StructForSelect = value; }
        }

        /// <summary>
        /// Write-only, and it only hides columns: a true flag does not restore a width that was set
        /// to 0 earlier. Indices count the fixed column 0. With selectedTable bound in column
        /// order, 2 is 代号, 3 名称, 4 单位, 5 预算单价, 7 数量, 8 类型 and 9 额定容量. No flag covers column 6, 基价.
        /// </summary>
        public StructSelectedColsFilter SelectedColsFilter
        {
            set
            {
                if (!value.ShowID)
                    this.m_SelectedGrid.Cols[2].Width = 0;
                if (!value.ShowName)
                    this.m_SelectedGrid.Cols[3].Width = 0;
                if (!value.ShowUnit)
                    this.m_SelectedGrid.Cols[4].Width = 0;
                if (!value.ShowPrice)
                    this.m_SelectedGrid.Cols[5].Width = 0;
                if (!value.ShowAmount)
                    this.m_SelectedGrid.Cols[7].Width = 0;
                if (!value.ShowType)
                    this.m_SelectedGrid.Cols[8].Width = 0;
                if (!value.ShowEdrl)
                    this.m_SelectedGrid.Cols[9].Width = 0;
            }
        }

        private PrjModule _TheModule = null;
        /// <summary>
        /// The Connection setter builds pages, handlers and selectedTable's columns, and
        /// DataColumnCollection throws DuplicateNameException on a repeated name. Assign this
        /// property once per dialog instance.
        /// </summary>
        public PrjModule TheModule
        {
            get
            {
                return this._TheModule;
            }

            set
            {
                _TheModule = value;
                // Reading value.Connection means a null module throws here. This assignment is
                // what triggers the entire page build in the Connection setter.
                this.Connection = value.Connection;
            }
        }

        /// <summary>
        /// Copied into rationSelect inside the Connection setter, so it must be assigned before
        /// TheModule to take effect.
        /// </summary>
        public VbLibrary.CRationSort RationSort = null;//对子窗口中的基础定额分类选择功能进行外部控制
        /// <summary>
        /// The getter only returns the stored connection. The setter runs the dialog's full setup
        /// and depends on _TheModule, SelectFlag and RationSort already holding their final values.
        /// </summary>
        private System.Data.SqlClient.SqlConnection Connection
        {
            get { return _conn; }
            set
            {
                // The connection is stored, but the pages below get their data through the
                // TheModule each access object receives.
                _conn = value;

                // Labour tab: the caption string defines the grid's columns. InitialBaseGrid,
                // UpdateData and BindData run in that order to attach the access object, load its
                // rows and bind them.
                this.manualAcc = new PrjManual();
                this.manualAcc.GridCaption = "编号|名称|Spell|单位|单价|基价|备注";
                this.manualAcc.TheModule = _TheModule;
                this.manualCtrl.GridManual.InitialBaseGrid(null, this.manualAcc);
                this.manualCtrl.GridManual.UpdateData(true, this.SelectFlag, null);
                this.manualCtrl.GridManual.BindData(null);
                manualCtrl.Dock = DockStyle.Fill;
                // Every column of the source grids is made read-only, so double-click reaches the
                // pick handler instead of starting a cell edit.
                for (int i = 0; i < manualCtrl.GridManual.Cols.Count; i++)
                {
                    manualCtrl.GridManual.Cols[i].AllowEditing = false;
                }
                this.PageManual.Controls.Add(manualCtrl);

                // The material, machine and supplementary tabs repeat the labour tab's sequence,
                // each with its own access object and caption.
                this.material = new PrjMaterialDetail();
                this.material.GridCaption = "代号|名称|Spell|单位|价格|基价|是否主材|备注";
                this.material.TheModule = _TheModule;
                this.materialCtrl.MaterialGrid.InitialBaseGrid(null, this.material);
                this.materialCtrl.MaterialGrid.UpdateData(true, this.SelectFlag, null);
                this.materialCtrl.MaterialGrid.BindData(null);
                materialCtrl.Dock = DockStyle.Fill;
                for (int i = 0; i < materialCtrl.MaterialGrid.Cols.Count; i++)
                {
                    materialCtrl.MaterialGrid.Cols[i].AllowEditing = false;
                }

                this.PageMaterial.Controls.Add(materialCtrl);

                this.machine = new PrjMachineMain();
                this.machine.GridCaption = "代号|名称|Spell|单位|GGMC|规格|预算价格|基价|备注";
                this.machine.TheModule = _TheModule;
                this.machineCtrl.MachineGrid.InitialBaseGrid(null, this.machine);
                this.machineCtrl.MachineGrid.UpdateData(true, this.SelectFlag, null);
                this.machineCtrl.MachineGrid.BindData(null);
                machineCtrl.Dock = DockStyle.Fill;
                for (int i = 0; i < machineCtrl.MachineGrid.Cols.Count; i++)
                {
                    machineCtrl.MachineGrid.Cols[i].AllowEditing = false;
                }

                this.PageMachine.Controls.Add(machineCtrl);


                this.append = new PrjAppend();
                append.TheModule = _TheModule;
                this.appendCtrl.m_GridAppend.InitialBaseGrid(null, this.append);
                this.appendCtrl.m_GridAppend.UpdateData(true, this.SelectFlag, null);
                this.appendCtrl.m_GridAppend.BindData(null);
                appendCtrl.Dock = DockStyle.Fill;
                for (int i = 0; i < appendCtrl.m_GridAppend.Cols.Count; i++)
                {
                    appendCtrl.m_GridAppend.Cols[i].AllowEditing = false;
                }

                this.pageAppendRation.Controls.Add(appendCtrl);

                // rationSelect is static and built only once, then shared by every instance.
                // Adding it to this page moves it out of any earlier dialog, and RationSort, the
                // chapter text box and the double-click delegate are reassigned to this instance
                // each time.
                if (null == rationSelect)
                {
                    rationSelect = new WaterCost.Ixtator.Dialog.DlgInsertDetail.FoundationRationSelect();

                    // The chapter tree and the ration detail grid share the pattern, but
                    // UpdateData takes only the reload flag here, without SelectFlag.
                    theChap.TheModule = _TheModule;
                    rationSelect.m_TreeChapter.InitialBaseGrid(null, theChap);
                    rationSelect.m_TreeChapter.UpdateData(true);
                    theRation.TheModule = _TheModule;
                    rationSelect.m_GridDetail.InitialBaseGrid(null, theRation);
                    rationSelect.m_GridDetail.UpdateData(true);
                    rationSelect.m_GridDetail.BindData(null);
                    rationSelect.m_TreeChapter.BindData(null);
                    rationSelect.Dock = DockStyle.Fill;
                    // Only the tree's fixed columns are set read-only. Its other columns keep the
                    // grid's own editing setting.
                    for (int i = 0; i < rationSelect.m_TreeChapter.ColFixed; i++)
                    {
                        rationSelect.m_TreeChapter.Cols[i].AllowEditing = false;
                    }
                }

                rationSelect.RationSort = this.RationSort;
                rationSelect.TxtContent = TxtContext;
                this.pageFoundationRation.Controls.Add(rationSelect);

                // The sub-price, intermediate-price and mix-ratio grids are locked through the
                // grid-wide AllowEditing flag instead of a per-column loop.
                PrjSubPrice theSubPrice = new PrjSubPrice();
                theSubPrice.TheModule = _TheModule;
                this.subPriceSelect.m_GridSubprice.InitialBaseGrid(null, theSubPrice);
                this.subPriceSelect.m_GridSubprice.UpdateData(true);
                this.subPriceSelect.m_GridSubprice.BindData(null);
                this.subPriceSelect.m_GridSubprice.AllowEditing = false;
                this.subPriceSelect.Dock = DockStyle.Fill;
                this.pageSubPrice.Controls.Add(subPriceSelect);

                PrjSemiPrice semiPrice = new PrjSemiPrice();
                semiPrice.TheModule = _TheModule;
                this.semiPriceSelect.m_GridSemiPrice.InitialBaseGrid(null, semiPrice);
                this.semiPriceSelect.m_GridSemiPrice.UpdateData(true);
                this.semiPriceSelect.m_GridSemiPrice.BindData(null);
                this.semiPriceSelect.m_GridSemiPrice.AllowEditing = false;
                semiPriceSelect.Dock = DockStyle.Fill;
                this.PageSemi.Controls.Add(semiPriceSelect);

                PrjAssort theAssort = new PrjAssort();
                theAssort.GridCaption = "编号|名称|Spell|单位|预算单价|基价|Memo|ToPrinter";
                theAssort.TheModule = _TheModule;
                this.assortSelect.m_GridAssort.InitialBaseGrid(null, theAssort);
                this.assortSelect.m_GridAssort.UpdateData(true);
                this.assortSelect.m_GridAssort.BindData(null);
                this.assortSelect.m_GridAssort.AllowEditing = false;
                this.assortSelect.Dock = DockStyle.Fill;
                this.PageAssort.Controls.Add(assortSelect);

                // Each source grid's double-click adds a pick. Because handlers are attached with
                // +=, a second run of this setter would attach them twice.
                this.manualCtrl.GridManual.DoubleClick += new EventHandler(GridManual_DoubleClick);
                this.materialCtrl.MaterialGrid.DoubleClick += new EventHandler(MaterialGrid_DoubleClick);
                this.machineCtrl.MachineGrid.DoubleClick += new EventHandler(MachineGrid_DoubleClick);
                // The delegate is assigned, not added, so the shared rationSelect reports
                // base-ration picks only to the dialog that most recently ran this setter.
                rationSelect.funcGridDetail_DoubleClick = new WaterCost.Ixtator.Dialog.DlgInsertDetail.FuncGridDetail_DoubleClick(this.m_GridDetail_DoubleClick);
                this.appendCtrl.m_GridAppend.DoubleClick += new EventHandler(m_GridAppend_DoubleClick);
                this.subPriceSelect.m_GridSubprice.DoubleClick += new EventHandler(m_GridSubprice_DoubleClick);
                this.semiPriceSelect.m_GridSemiPrice.DoubleClick += new EventHandler(m_GridSemiPrice_DoubleClick);
                this.assortSelect.m_GridAssort.DoubleClick += new EventHandler(m_GridAssort_DoubleClick);

                // BeforeEdit blocks editing 类型 on machine rows. Double-click removes a pick, and
                // ButtonUnSel shares that handler.
                this.m_SelectedGrid.BeforeEdit += new RowColEventHandler(m_SelectedGrid_BeforeEdit);
                this.m_SelectedGrid.DoubleClick += new EventHandler(m_SelectedGrid_DoubleClick);

                // Column order here is the order m_SelectedGrid displays after BindData.
                // SelectedColsFilter's fixed indices assume this order.
                DataColumn _csvParentGljCode = new DataColumn("parentGljCode", System.Type.GetType("System.String"), "");
                this.selectedTable.Columns.Add(_csvParentGljCode);
                DataColumn _csvCode = new DataColumn("代号", System.Type.GetType("System.String"), "");
                this.selectedTable.Columns.Add(_csvCode);
                DataColumn _csvName = new DataColumn("名称", System.Type.GetType("System.String"), "");
                this.selectedTable.Columns.Add(_csvName);
                DataColumn _csvUnit = new DataColumn("单位", System.Type.GetType("System.String"), "");
                this.selectedTable.Columns.Add(_csvUnit);
                DataColumn _csvGljPrice = new DataColumn("预算单价", System.Type.GetType("System.Decimal"), "");
                this.selectedTable.Columns.Add(_csvGljPrice);
                DataColumn _csvJJPrice = new DataColumn("基价", System.Type.GetType("System.Decimal"), "");
                this.selectedTable.Columns.Add(_csvJJPrice);
                DataColumn _csvGljCout = new DataColumn("数量", System.Type.GetType("System.Decimal"), "");
                this.selectedTable.Columns.Add(_csvGljCout);
                DataColumn _csvGljType = new DataColumn("类型", System.Type.GetType("System.Int32"), "");
                this.selectedTable.Columns.Add(_csvGljType);
                DataColumn _csvEDRL = new DataColumn("额定容量", System.Type.GetType("System.Decimal"), "");
                this.selectedTable.Columns.Add(_csvEDRL);
                DataColumn _csvGljType2 = new DataColumn("GljType", System.Type.GetType("System.Int32"), "");
                this.selectedTable.Columns.Add(_csvGljType2);
                DataColumn _csvUserData = new DataColumn("UserData", System.Type.GetType("System.Object"), "");
                this.selectedTable.Columns.Add(_csvUserData);

                // GridCaption gives display headers. The Cols[...] lookups below use the data
                // column names, so 类型 is still found under that name.
                this.m_SelectedGrid.GridCaption = "parentGljCode|代号|名称|单位|预算单价|基价|数量|Type|EDRL|GljType|UserData";
                this.m_SelectedGrid.GridName = this.Name + "已选表格";
                this.m_SelectedGrid.BindData(this.selectedTable);

                // After these lines only 数量 and 类型 stay editable. m_SelectedGrid_DoubleClick
                // checks this so it does not remove rows while the user edits them.
                this.m_SelectedGrid.Cols["代号"].AllowEditing = false;
                this.m_SelectedGrid.Cols["名称"].AllowEditing = false;
                this.m_SelectedGrid.Cols["单位"].AllowEditing = false;
                this.m_SelectedGrid.Cols["预算单价"].AllowEditing = false;
                this.m_SelectedGrid.Cols["基价"].AllowEditing = false;
                // The fee-kind dictionary maps the stored integer 类型 to display text, and the cell
                // editor picks from it.
                this.m_SelectedGrid.Cols["类型"].DataMap = Business.Static.FetchFeeSort.TheFeeKindDefine.dic;
                this.m_SelectedGrid.Cols["额定容量"].AllowEditing = false;
                this.m_SelectedGrid.Cols["GljType"].AllowEditing = false;
                // parentGljCode, UserData and GljType are carried for the caller but kept out of
                // view with zero width.
                this.m_SelectedGrid.Cols["parentGljCode"].Width = 0;
                this.m_SelectedGrid.Cols["UserData"].Width = 0;
                this.m_SelectedGrid.Cols["GljType"].Width = 0;
            }
        }

        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region 窗体设计器生成的代码
        /// <summary>
        /// 设计器支持所需的方法 - 不要使用代码编辑器修改
        /// 此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.PanelBottom = new System.Windows.Forms.Panel();
            this.panel2 = new System.Windows.Forms.Panel();
            this.panel4 = new System.Windows.Forms.Panel();
            this.m_SelectedGrid = new WaterCost.Ixtator.BaseGrid();
            this.ButtonUnSel = new System.Windows.Forms.Button();
            this.panel5 = new System.Windows.Forms.Panel();
            this.ButtonOk = new System.Windows.Forms.Button();
            this.ButtonCancel = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.TxtContext = new System.Windows.Forms.TextBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.LabelFind = new System.Windows.Forms.Label();
            this.txtResult = new System.Windows.Forms.TextBox();
            this.CheckBoxBig0 = new System.Windows.Forms.CheckBox();
            this.CheckBoxSoSo = new System.Windows.Forms.CheckBox();
            this.ButtonSel = new System.Windows.Forms.Button();
            this.MagicTab = new Crownwood.Magic.Controls.TabControl();
            this.PageManual = new Crownwood.Magic.Controls.TabPage();
            this.PageMaterial = new Crownwood.Magic.Controls.TabPage();
            this.PageMachine = new Crownwood.Magic.Controls.TabPage();
            this.PageAssort = new Crownwood.Magic.Controls.TabPage();
            this.PageSemi = new Crownwood.Magic.Controls.TabPage();
            this.pageFoundationRation = new Crownwood.Magic.Controls.TabPage();
            this.pageAppendRation = new Crownwood.Magic.Controls.TabPage();
            this.pageSubPrice = new Crownwood.Magic.Controls.TabPage();
            this.PageOther = new Crownwood.Magic.Controls.TabPage();
            this.PanelTop = new System.Windows.Forms.Panel();
            this.PanelBottom.SuspendLayout();
            this.panel2.SuspendLayout();
            this.panel4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_SelectedGrid)).BeginInit();
            this.panel5.SuspendLayout();
            this.panel1.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.PanelTop.SuspendLayout();
            this.SuspendLayout();
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter1.Location = new System.Drawing.Point(0, 408);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(896, 4);
            this.splitter1.TabIndex = 2;
            this.splitter1.TabStop = false;
            // 
            // PanelBottom
            // 
            this.PanelBottom.Controls.Add(this.panel2);
            this.PanelBottom.Controls.Add(this.panel5);
            this.PanelBottom.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PanelBottom.Location = new System.Drawing.Point(0, 412);
            this.PanelBottom.Name = "PanelBottom";
            this.PanelBottom.Size = new System.Drawing.Size(896, 154);
            this.PanelBottom.TabIndex = 3;
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.panel4);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel2.Location = new System.Drawing.Point(0, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(896, 122);
            this.panel2.TabIndex = 14;
            // 
            // panel4
            // 
            this.panel4.Controls.Add(this.m_SelectedGrid);
            this.panel4.Controls.Add(this.ButtonUnSel);
            this.panel4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel4.Location = new System.Drawing.Point(0, 0);
            this.panel4.Name = "panel4";
            this.panel4.Size = new System.Drawing.Size(896, 122);
            this.panel4.TabIndex = 15;
            // 
            // m_SelectedGrid
            // 
            this.m_SelectedGrid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.m_SelectedGrid.AutoResize = false;
            this.m_SelectedGrid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
                "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom" +
                ";}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignF" +
                "ixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_SelectedGrid.ExtendLastCol = true;
            this.m_SelectedGrid.GridCaption = "";
            this.m_SelectedGrid.GridName = "";
            this.m_SelectedGrid.Location = new System.Drawing.Point(0, 0);
            this.m_SelectedGrid.Name = "m_SelectedGrid";
            this.m_SelectedGrid.ParentGrid = null;
            this.m_SelectedGrid.PrimaryKeyName = "";
            this.m_SelectedGrid.Rows.DefaultSize = 18;
            this.m_SelectedGrid.ShowCursor = true;
            this.m_SelectedGrid.Size = new System.Drawing.Size(768, 116);
            this.m_SelectedGrid.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColo" +
                "r:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDar" +
                "k,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor" +
                "{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;" +
                "}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" +
                "\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDar" +
                "k;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubto" +
                "tal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDark" +
                "Dark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSu" +
                "btotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_SelectedGrid.TabIndex = 13;
            this.m_SelectedGrid.UIElement = null;
            this.m_SelectedGrid.UserData = null;
            this.m_SelectedGrid.UserData2 = null;
            this.m_SelectedGrid.UserData3 = null;
            this.m_SelectedGrid.UserData4 = null;
            // 
            // ButtonUnSel
            // 
            this.ButtonUnSel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.ButtonUnSel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonUnSel.Location = new System.Drawing.Point(792, 32);
            this.ButtonUnSel.Name = "ButtonUnSel";
            this.ButtonUnSel.Size = new System.Drawing.Size(90, 23);
            this.ButtonUnSel.TabIndex = 6;
            this.ButtonUnSel.Text = "移除(&U)";
            this.ButtonUnSel.Click += new System.EventHandler(this.m_SelectedGrid_DoubleClick);
            // 
            // panel5
            // 
            this.panel5.Controls.Add(this.ButtonOk);
            this.panel5.Controls.Add(this.ButtonCancel);
            this.panel5.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel5.Location = new System.Drawing.Point(0, 122);
            this.panel5.Name = "panel5";
            this.panel5.Size = new System.Drawing.Size(896, 32);
            this.panel5.TabIndex = 15;
            // 
            // ButtonOk
            // 
            this.ButtonOk.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System;

            this.ButtonOk.Location = new System.Drawing.Point(584, 7);
            this.ButtonOk.Name = "ButtonOk";
            this.ButtonOk.Size = new System.Drawing.Size(94, 23);
            this.ButtonOk.TabIndex = 10;
            this.ButtonOk.Text = "确定(&O)";
            this.ButtonOk.Click += new System.EventHandler(this.ButtonOk_Click);
            // 
            // ButtonCancel
            // 
            this.ButtonCancel.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;

            this.ButtonCancel.Location = new System.Drawing.Point(720, 7);
            this.ButtonCancel.Name = "ButtonCancel";
            this.ButtonCancel.Size = new System.Drawing.Size(90, 23);
            this.ButtonCancel.TabIndex = 11;
            this.ButtonCancel.Text = "取消(&C)";
            this.ButtonCancel.Click += new System.EventHandler(this.ButtonCancel_Click);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.TxtContext);
            this.panel1.Controls.Add(this.groupBox1);
            this.panel1.Controls.Add(this.ButtonSel);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Right;
            this.panel1.Location = new System.Drawing.Point(768, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(128, 408);
            this.panel1.TabIndex = 16;
            // 
            // TxtContext
            // 
            this.TxtContext.BackColor = System.Drawing.SystemColors.Control;
            this.TxtContext.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.TxtContext.Location = new System.Drawing.Point(16, 192);
            this.TxtContext.Multiline = true;
            this.TxtContext.Name = "TxtContext";
            this.TxtContext.ReadOnly = true;
            this.TxtContext.Size = new System.Drawing.Size(96, 160);
            this.TxtContext.TabIndex = 20;
            this.TxtContext.Text = "";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.LabelFind);
            this.groupBox1.Controls.Add(this.txtResult);
            this.groupBox1.Controls.Add(this.CheckBoxBig0);
            this.groupBox1.Controls.Add(this.CheckBoxSoSo);
            this.groupBox1.Location = new System.Drawing.Point(8, 16);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(112, 160);
            this.groupBox1.TabIndex = 19;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "查询";
            // 
            // LabelFind
            // 
            this.LabelFind.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
            this.LabelFind.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.LabelFind.Location = new System.Drawing.Point(16, 24);
            this.LabelFind.Name = "LabelFind";
            this.LabelFind.Size = new System.Drawing.Size(54, 12);
            this.LabelFind.TabIndex = 16;
            this.LabelFind.Text = "关键字:";
            this.LabelFind.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtResult
            // 
            this.txtResult.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
            this.txtResult.Location = new System.Drawing.Point(16, 48);
            this.txtResult.Name = "txtResult";
            this.txtResult.Size = new System.Drawing.Size(83, 21);
            this.txtResult.TabIndex = 17;
            this.txtResult.Text = "";
            this.txtResult.TextChanged += new System.EventHandler(this.FilterChanged);
            // 
            // CheckBoxBig0
            // 
            this.CheckBoxBig0.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
            this.CheckBoxBig0.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CheckBoxBig0.Location = new System.Drawing.Point(16, 88);
            this.CheckBoxBig0.Name = "CheckBoxBig0";
            this.CheckBoxBig0.Size = new System.Drawing.Size(93, 19);
            this.CheckBoxBig0.TabIndex = 15;
            this.CheckBoxBig0.Text = "只显示单价>0";
            this.CheckBoxBig0.CheckedChanged += new System.EventHandler(this.FilterChanged);
            // 
            // CheckBoxSoSo
            // 
            this.CheckBoxSoSo.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
            this.CheckBoxSoSo.Checked = true;
            this.CheckBoxSoSo.CheckState = System.Windows.Forms.CheckState.Checked;
            this.CheckBoxSoSo.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CheckBoxSoSo.Location = new System.Drawing.Point(16, 120);
            this.CheckBoxSoSo.Name = "CheckBoxSoSo";
            this.CheckBoxSoSo.Size = new System.Drawing.Size(75, 19);
            this.CheckBoxSoSo.TabIndex = 18;
            this.CheckBoxSoSo.Text = "模糊查询";
            this.CheckBoxSoSo.CheckedChanged += new System.EventHandler(this.FilterChanged);
            // 
            // ButtonSel
            // 
            this.ButtonSel.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.ButtonSel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonSel.Location = new System.Drawing.Point(24, 376);
            this.ButtonSel.Name = "ButtonSel";
            this.ButtonSel.Size = new System.Drawing.Size(90, 23);
            this.ButtonSel.TabIndex = 13;
            this.ButtonSel.Text = "选择(&E)";
            this.ButtonSel.Visible = false;
            this.ButtonSel.Click += new System.EventHandler(this.ButtonSel_Click);
            // 
            // MagicTab
            // 
            this.MagicTab.BoldSelectedPage = true;

            this.MagicTab.Dock = System.Windows.Forms.DockStyle.Fill;
            this.MagicTab.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
            this.MagicTab.Location = new System.Drawing.Point(0, 0);
            this.MagicTab.Name = "MagicTab";
            this.MagicTab.PositionTop = true;
            this.MagicTab.SelectedIndex = 0;
            this.MagicTab.SelectedTab = this.PageManual;
            this.MagicTab.Size = new System.Drawing.Size(768, 408);
            this.MagicTab.TabIndex = 11;
            this.MagicTab.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
            this.PageManual,
            this.PageMaterial,
            this.PageMachine,
            this.PageAssort,
            this.PageSemi,
            this.pageFoundationRation,
            this.pageAppendRation,
            this.pageSubPrice,
            this.PageOther});
            // 
            // PageManual
            // 
            this.PageManual.Location = new System.Drawing.Point(0, 0);
            this.PageManual.Name = "PageManual";
            this.PageManual.Size = new System.Drawing.Size(768, 383);
            this.PageManual.TabIndex = 0;
            this.PageManual.Title = "人工列表";
            // 
            // PageMaterial
            // 
            this.PageMaterial.Location = new System.Drawing.Point(0, 0);
            this.PageMaterial.Name = "PageMaterial";
            this.PageMaterial.Selected = false;
            this.PageMaterial.Size = new System.Drawing.Size(768, 383);
            this.PageMaterial.TabIndex = 1;
            this.PageMaterial.Title = "材料列表";
            // 
            // PageMachine
            // 
            this.PageMachine.Location = new System.Drawing.Point(0, 0);
            this.PageMachine.Name = "PageMachine";
            this.PageMachine.Selected = false;
            this.PageMachine.Size = new System.Drawing.Size(768, 383);
            this.PageMachine.TabIndex = 3;
            this.PageMachine.Title = "机械列表";
            // 
            // PageAssort
            // 
            this.PageAssort.Location = new System.Drawing.Point(0, 0);
            this.PageAssort.Name = "PageAssort";
            this.PageAssort.Selected = false;
            this.PageAssort.Size = new System.Drawing.Size(768, 383);
            this.PageAssort.TabIndex = 2;
            this.PageAssort.Title = "配合比";
            // 
            // PageSemi
            // 
            this.PageSemi.Location = new System.Drawing.Point(0, 0);
            this.PageSemi.Name = "PageSemi";
            this.PageSemi.Selected = false;
            this.PageSemi.Size = new System.Drawing.Size(768, 383);
            this.PageSemi.TabIndex = 4;
            this.PageSemi.Title = "中间单价";
            // 
            // pageFoundationRation
            // 
            this.pageFoundationRation.Location = new System.Drawing.Point(0, 0);
            this.pageFoundationRation.Name = "pageFoundationRation";
            this.pageFoundationRation.Selected = false;
            this.pageFoundationRation.Size = new System.Drawing.Size(768, 383);
            this.pageFoundationRation.TabIndex = 6;
            this.pageFoundationRation.Title = "基础定额";
            // 
            // pageAppendRation
            // 
            this.pageAppendRation.Location = new System.Drawing.Point(0, 0);
            this.pageAppendRation.Name = "pageAppendRation";
            this.pageAppendRation.Selected = false;
            this.pageAppendRation.Size = new System.Drawing.Size(768, 383);
            this.pageAppendRation.TabIndex = 7;
            this.pageAppendRation.Title = "补充定额";
            // 
            // pageSubPrice
            // 
            this.pageSubPrice.Location = new System.Drawing.Point(0, 0);
            this.pageSubPrice.Name = "pageSubPrice";
            this.pageSubPrice.Selected = false;
            this.pageSubPrice.Size = new System.Drawing.Size(768, 383);
            this.pageSubPrice.TabIndex = 8;
            this.pageSubPrice.Title = "子单价";
            // 
            // PageOther
            // 
            this.PageOther.Location = new System.Drawing.Point(0, 0);
            this.PageOther.Name = "PageOther";
            this.PageOther.Selected = false;
            this.PageOther.Size = new System.Drawing.Size(768, 383);
            this.PageOther.TabIndex = 5;
            this.PageOther.Title = "其他项";
            // 
            // PanelTop
            // 
            this.PanelTop.Controls.Add(this.MagicTab);
            this.PanelTop.Controls.Add(this.panel1);
            this.PanelTop.Dock = System.Windows.Forms.DockStyle.Top;
            this.PanelTop.Location = new System.Drawing.Point(0, 0);
            this.PanelTop.Name = "PanelTop";
            this.PanelTop.Size = new System.Drawing.Size(896, 408);
            this.PanelTop.TabIndex = 0;
            // 
            // DlgInsertDetail
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(896, 566);
            this.Controls.Add(this.PanelBottom);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.PanelTop);
            this.MaximizeBox = false;
            this.Name = "DlgInsertDetail";
            this.ShowInTaskbar = false;
            this.Text = "选择组成";
            this.PanelBottom.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.panel4.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_SelectedGrid)).EndInit();
            this.panel5.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.PanelTop.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        #region manual列表处理
        /// <summary>
        /// Source columns are found as enum offset plus ColFixed. With one fixed column, the field
        /// at enum value k is read from grid column k+1. The pick points at the grid's current row.
        /// </summary>
        private void GridManual_DoubleClick(object sender, EventArgs e)
        {
            int nFixCol = this.manualCtrl.GridManual.ColFixed;
            int _row = this.manualCtrl.GridManual.Row;
            DataRow _selectRow = this.selectedTable.NewRow();
            _selectRow["parentGljCode"] = this.SelectFlag.gljCode;
            // The C1 Row object is kept so the row can be hidden now and made visible again on
            // removal or OK.
            _selectRow["UserData"] = this.manualCtrl.GridManual.Rows[this.manualCtrl.GridManual.Row];
            _selectRow["GljType"] = Business.Static.GljType.Manual;
            _selectRow["代号"] = this.manualCtrl.GridManual[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjManualCols.GljCode + nFixCol];
            _selectRow["名称"] = this.manualCtrl.GridManual[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjManualCols.Name + nFixCol];
            _selectRow["单位"] = this.manualCtrl.GridManual[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjManualCols.Unit + nFixCol];
            try
            {
                // Both prices start at 0, so a conversion error in the next assignments leaves 0
                // rather than DBNull. When 基价 ends up printing as "0", it takes 预算单价: price 12.5
                // with 基价 0 stores 12.5 in both.
                _selectRow["预算单价"] = _selectRow["基价"] = 0;
                _selectRow["预算单价"] = this.manualCtrl.GridManual[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjManualCols.Price + nFixCol];
                _selectRow["基价"] = this.manualCtrl.GridManual[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjManualCols.LimitPrice + nFixCol];
                if (_selectRow["基价"] == null || "0".Equals(_selectRow["基价"].ToString()))
                    _selectRow["基价"] = _selectRow["预算单价"];
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
            // New picks start with quantity 1. The user can change it afterwards, because 数量 stays
            // editable in m_SelectedGrid.
            _selectRow["数量"] = 1m;
            _selectRow["类型"] = 1;
            // Earlier picks go through RemoveSelectedRows so their source rows become visible
            // again before the replacement is added.
            if (IsReplace)
            {
                for (int i = 0; i < selectedTable.Rows.Count; i++)
                {
                    RemoveSelectedRows(selectedTable.Rows[i]);
                }
            }
            // The row is added before its source row is hidden, so the same item is no longer
            // offered for a second pick.
            this.selectedTable.Rows.Add(_selectRow);
            ((Row)_selectRow["UserData"]).Visible = false;

            // Rebinding makes m_SelectedGrid show the grown table.
            this.m_SelectedGrid.BindData(selectedTable);
        }
        #endregion
        #region 材料列表处理
        /// <summary>
        /// Follows the labour pick. Unit and prices are read into locals first so they can be
        /// converted before being stored.
        /// </summary>
        private void MaterialGrid_DoubleClick(object sender, EventArgs e)
        {
            int nFixCol = this.materialCtrl.MaterialGrid.ColFixed;
            int _row = this.materialCtrl.MaterialGrid.Row;
            DataRow _selectRow = this.selectedTable.NewRow();
            _selectRow["parentGljCode"] = this.SelectFlag.gljCode;
            _selectRow["UserData"] = materialCtrl.MaterialGrid.Rows[materialCtrl.MaterialGrid.Row];
            _selectRow["GljType"] = Business.Static.GljType.Meterial;
            _selectRow["代号"] = this.materialCtrl.MaterialGrid[_row, nFixCol + (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjMaterialDetailCols.ColGLjCode];
            _selectRow["名称"] = this.materialCtrl.MaterialGrid[_row, nFixCol + (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjMaterialDetailCols.ColName];
            string tempUnit = this.materialCtrl.MaterialGrid[_row, nFixCol + (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjMaterialDetailCols.ColUnit].ToString() + "";
            object tempPrice = this.materialCtrl.MaterialGrid[_row, nFixCol + (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjMaterialDetailCols.ColPrice];
            object tempLimitPrice = this.materialCtrl.MaterialGrid[_row, nFixCol + (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjMaterialDetailCols.ColLimitPrice];

            if (IsReplace)
            {
                // Replace mode converts to the unit of the item being replaced. For example, 5.2
                // per kg becomes 5200 per t, and 3000 per t becomes 3 per kg. 预算单价 and 基价 are
                // scaled alike.
                if (_unitCode.ToLower().Trim().Equals("t") && tempUnit.Trim().ToLower().Equals("kg"))
                {
                    tempUnit = "t";
                    tempPrice = CommonCSharp.Function.Multi(tempPrice, 1000);
                    tempLimitPrice = CommonCSharp.Function.Multi(tempLimitPrice, 1000);
                }
                else if (_unitCode.ToLower().Trim().Equals("kg") && tempUnit.Trim().ToLower().Equals("t"))
                {
                    tempUnit = "kg";
                    tempPrice = CommonCSharp.Function.Div(tempPrice, 1000);//将单位为t的材料转换为kg单位保存
                    tempLimitPrice = CommonCSharp.Function.Div(tempLimitPrice, 1000);
                }
            }
            else if (tempUnit.ToLower().Trim().Equals("t"))
            {
                tempUnit = "kg";
                tempPrice = CommonCSharp.Function.Div(tempPrice, 1000);//将单位为t的材料转换为kg单位保存
                tempLimitPrice = CommonCSharp.Function.Div(tempLimitPrice, 1000);
            }
            _selectRow["单位"] = tempUnit;

            // The same zero preset and 基价 fallback as the labour pick, applied to the converted
            // values.
            try
            {
                _selectRow["预算单价"] = _selectRow["基价"] = 0;
                _selectRow["预算单价"] = tempPrice;
                _selectRow["基价"] = tempLimitPrice;
                if (_selectRow["基价"] == null || "0".Equals(_selectRow["基价"].ToString()))
                    _selectRow["基价"] = _selectRow["预算单价"];
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
            _selectRow["数量"] = 1m;
            _selectRow["类型"] = 1;
            if (IsReplace)
            {
                for (int i = 0; i < selectedTable.Rows.Count; i++)
                {
                    RemoveSelectedRows(selectedTable.Rows[i]);
                }
            }
            this.selectedTable.Rows.Add(_selectRow);
            ((Row)_selectRow["UserData"]).Visible = false;

            this.m_SelectedGrid.BindData(selectedTable);
        }
        #endregion

        #region machine列表处理
        /// <summary>
        /// Machine picks store 类型 0, which makes m_SelectedGrid_BeforeEdit refuse edits to that
        /// cell.
        /// </summary>
        private void MachineGrid_DoubleClick(object sender, EventArgs e)
        {
            int nFixCol = this.machineCtrl.MachineGrid.ColFixed;
            int _row = this.machineCtrl.MachineGrid.Row;
            DataRow _selectRow = this.selectedTable.NewRow();
            _selectRow["parentGljCode"] = this.SelectFlag.gljCode;
            _selectRow["UserData"] = this.machineCtrl.MachineGrid.Rows[this.machineCtrl.MachineGrid.Row];
            _selectRow["GljType"] = Business.Static.GljType.Machine;
            _selectRow["代号"] = this.machineCtrl.MachineGrid[_row, nFixCol + (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjMachineMainCols.GLJCode];
            _selectRow["名称"] = this.machineCtrl.MachineGrid[_row, nFixCol + (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjMachineMainCols.Name];
            _selectRow["单位"] = this.machineCtrl.MachineGrid[_row, nFixCol + (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjMachineMainCols.Unit];
            try
            {
                _selectRow["预算单价"] = _selectRow["基价"] = 0;
                _selectRow["预算单价"] = this.machineCtrl.MachineGrid[_row, nFixCol + (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjMachineMainCols.Price];
                _selectRow["基价"] = this.machineCtrl.MachineGrid[_row, nFixCol + (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjMachineMainCols.LimitPrice];
                if (_selectRow["基价"] == null || "0".Equals(_selectRow["基价"].ToString()))
                    _selectRow["基价"] = _selectRow["预算单价"];
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }

            _selectRow["数量"] = 1m;
            _selectRow["类型"] = 0;
            // 额定容量 is read using the Business.PrjMachine column enum, not this dialog's
            // PrjMachineMainCols.
            _selectRow["额定容量"] = this.machineCtrl.MachineGrid[_row, nFixCol + (int)Business.PrjMachine.PrjMachineMainCols.ColGGNumeric];
            if (IsReplace)
            {
                for (int i = 0; i < selectedTable.Rows.Count; i++)
                {
                    RemoveSelectedRows(selectedTable.Rows[i]);
                }
            }
            this.selectedTable.Rows.Add(_selectRow);
            ((Row)_selectRow["UserData"]).Visible = false;

            this.m_SelectedGrid.BindData(selectedTable);
        }
        #endregion

        #region 补充定额列表处理
        /// <summary>
        /// Supplementary-ration picks set no parentGljCode, prices or 类型, so those cells stay
        /// DBNull for the caller.
        /// </summary>
        private void m_GridAppend_DoubleClick(object sender, EventArgs e)
        {
            int nFixCol = this.appendCtrl.m_GridAppend.ColFixed;
            int _row = this.appendCtrl.m_GridAppend.Row;
            DataRow _selectRow = this.selectedTable.NewRow();
            _selectRow["UserData"] = this.appendCtrl.m_GridAppend.Rows[_row];
            _selectRow["GljType"] = Business.Static.GljType.Append;
            _selectRow["代号"] = this.appendCtrl.m_GridAppend[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjAppendCols.AppendRationCode + nFixCol];
            _selectRow["名称"] = this.appendCtrl.m_GridAppend[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjAppendCols.Name + nFixCol];
            _selectRow["数量"] = 1m;
            _selectRow["单位"] = this.appendCtrl.m_GridAppend[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjAppendCols.Unit + nFixCol];

            if (IsReplace)
            {
                for (int i = 0; i < selectedTable.Rows.Count; i++)
                {
                    RemoveSelectedRows(selectedTable.Rows[i]);
                }
            }
            this.selectedTable.Rows.Add(_selectRow);
            ((Row)_selectRow["UserData"]).Visible = false;

            this.m_SelectedGrid.BindData(selectedTable);
        }
        #endregion

        #region 子单价
        /// <summary>
        /// Follows the supplementary pick, plus one extra step for the link checkbox.
        /// </summary>
        private void m_GridSubprice_DoubleClick(object sender, EventArgs e)
        {
            int nFixCol = this.subPriceSelect.m_GridSubprice.ColFixed;
            int _row = this.subPriceSelect.m_GridSubprice.Row;
            DataRow _selectRow = this.selectedTable.NewRow();
            // The link checkbox state is stored on the source Row. ButtonOk_Click later moves it
            // into this pick's UserData cell, so the caller receives the bool and not the Row.
            this.subPriceSelect.m_GridSubprice.Rows[_row].UserData = this.subPriceSelect.CheckBoxLink.Checked;
            _selectRow["UserData"] = this.subPriceSelect.m_GridSubprice.Rows[_row];
            _selectRow["GljType"] = Business.Static.GljType.SubPrice;
            _selectRow["代号"] = this.subPriceSelect.m_GridSubprice[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjSubpriceCols.RationCode + nFixCol];
            _selectRow["名称"] = this.subPriceSelect.m_GridSubprice[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjSubpriceCols.Name + nFixCol];
            _selectRow["数量"] = 1m;
            _selectRow["单位"] = this.subPriceSelect.m_GridSubprice[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjSubpriceCols.Unit + nFixCol];

            if (IsReplace)
            {
                for (int i = 0; i < selectedTable.Rows.Count; i++)
                {
                    RemoveSelectedRows(selectedTable.Rows[i]);
                }
            }
            this.selectedTable.Rows.Add(_selectRow);
            ((Row)_selectRow["UserData"]).Visible = false;

            this.m_SelectedGrid.BindData(selectedTable);
        }
        #endregion

        #region 中间单价
        /// <summary>
        /// Intermediate-price picks set no 类型. A conversion error is swallowed by the empty catch,
        /// leaving the price cells DBNull because there is no zero preset.
        /// </summary>
        private void m_GridSemiPrice_DoubleClick(object sender, EventArgs e)
        {
            int nFixCol = this.semiPriceSelect.m_GridSemiPrice.ColFixed;
            int _row = this.semiPriceSelect.m_GridSemiPrice.Row;
            DataRow _selectRow = this.selectedTable.NewRow();
            _selectRow["parentGljCode"] = this.SelectFlag.gljCode;
            _selectRow["UserData"] = this.semiPriceSelect.m_GridSemiPrice.Rows[this.semiPriceSelect.m_GridSemiPrice.Row];
            _selectRow["GljType"] = Business.Static.GljType.Semi;
            _selectRow["代号"] = this.semiPriceSelect.m_GridSemiPrice[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjSemiPriceCols.PriceCode + nFixCol];
            _selectRow["名称"] = this.semiPriceSelect.m_GridSemiPrice[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjSemiPriceCols.Name + nFixCol];
            _selectRow["数量"] = 1m;
            try
            {
                // Both prices are read from the same Price column, so 基价 always equals 预算单价 here.
                _selectRow["预算单价"] = this.semiPriceSelect.m_GridSemiPrice[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjSemiPriceCols.Price + nFixCol];
                _selectRow["基价"] = this.semiPriceSelect.m_GridSemiPrice[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjSemiPriceCols.Price + nFixCol];
                if (_selectRow["基价"] == null || "0".Equals(_selectRow["基价"].ToString()))
                    _selectRow["基价"] = _selectRow["预算单价"];
            }
            catch (Exception)
            {

            }
            _selectRow["单位"] = this.semiPriceSelect.m_GridSemiPrice[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjSemiPriceCols.Unit + nFixCol];

            if (IsReplace)
            {
                for (int i = 0; i < selectedTable.Rows.Count; i++)
                {
                    RemoveSelectedRows(selectedTable.Rows[i]);
                }
            }
            this.selectedTable.Rows.Add(_selectRow);
            ((Row)_selectRow["UserData"]).Visible = false;

            this.m_SelectedGrid.BindData(selectedTable);
        }
        #endregion

        #region 配合比列表处理
        /// <summary>
        /// Mix-ratio picks are tagged GljType.Meterial, the same tag as material picks, so the
        /// caller cannot tell the two apart by GljType.
        /// </summary>
        private void m_GridAssort_DoubleClick(object sender, EventArgs e)
        {
            int nFixCol = this.assortSelect.m_GridAssort.ColFixed;
            int _row = this.assortSelect.m_GridAssort.Row;
            DataRow _selectRow = this.selectedTable.NewRow();
            _selectRow["parentGljCode"] = this.SelectFlag.gljCode;
            _selectRow["UserData"] = this.assortSelect.m_GridAssort.Rows[this.assortSelect.m_GridAssort.Row];
            _selectRow["GljType"] = Business.Static.GljType.Meterial;
            _selectRow["代号"] = this.assortSelect.m_GridAssort[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjAssortCols.GljCode + nFixCol];
            _selectRow["名称"] = this.assortSelect.m_GridAssort[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjAssortCols.Name + nFixCol];
            _selectRow["数量"] = 1m;
            try
            {
                _selectRow["预算单价"] = this.assortSelect.m_GridAssort[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjAssortCols.Price + nFixCol];
                _selectRow["基价"] = this.assortSelect.m_GridAssort[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjAssortCols.LimitPrice + nFixCol];
                if (_selectRow["基价"] == null || "0".Equals(_selectRow["基价"].ToString()))
                    _selectRow["基价"] = _selectRow["预算单价"];
            }
            catch (Exception)
            { }
            _selectRow["单位"] = this.assortSelect.m_GridAssort[_row, (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjAssortCols.Unit + nFixCol];


            if (IsReplace)
            {
                for (int i = 0; i < selectedTable.Rows.Count; i++)
                {
                    RemoveSelectedRows(selectedTable.Rows[i]);
                }
            }
            this.selectedTable.Rows.Add(_selectRow);
            ((Row)_selectRow["UserData"]).Visible = false;

            this.m_SelectedGrid.BindData(selectedTable);
        }
        #endregion

        #region 基础定额单击
        /// <summary>
        /// PrjRation builds the picked rations from the detail grid and fills selectedRows with a
        /// quantity for each returned DataRow. A null table means no pick. One double-click can add
        /// several rows.
        /// </summary>
        private void m_GridDetail_DoubleClick(object sender, EventArgs e)
        {
            Business.Dialog.DlgInsertDetail.PrjRation _PrjRation = rationSelect.m_GridDetail.PrjDataAccess as Business.Dialog.DlgInsertDetail.PrjRation;
            System.Collections.Hashtable selectedRows = new Hashtable();
            DataTable _tabSelected = _PrjRation.OnRationDoubleClicked(rationSelect.m_GridDetail, ref selectedRows);
            if (null == _tabSelected)
                return;
            foreach (DataRow _row in _tabSelected.Rows)
            {
                DataRow _selectRow = this.selectedTable.NewRow();
                object curFoundationGljCode = _row[(int)Business.Dialog.DlgInsertDetail.PrjRationCols.RationCode];
                // For base rations parentGljCode holds the ration's sort column and not
                // SelectFlag.gljCode.
                _selectRow["parentGljCode"] = _row[(int)Business.Dialog.DlgInsertDetail.PrjRationCols.RationSort].ToString();
                _selectRow["GljType"] = Business.Static.GljType.BaseRation;
                _selectRow["代号"] = curFoundationGljCode;
                _selectRow["名称"] = _row[(int)Business.Dialog.DlgInsertDetail.PrjRationCols.Name];
                _selectRow["单位"] = _row[(int)Business.Dialog.DlgInsertDetail.PrjRationCols.Unit];
                // The quantity comes from the hashtable keyed by the same DataRow object, not the
                // fixed 1 used by the other tabs.
                _selectRow["数量"] = selectedRows[_row];
                // Replace mode clears the table before each row, so a multi-row pick leaves only
                // its last row.
                if (IsReplace)
                    this.selectedTable.Rows.Clear();
                this.selectedTable.Rows.Add(_selectRow);
            }
            this.m_SelectedGrid.BindData(selectedTable);
        }

        private void ButtonSel_Click(object sender, EventArgs e)
        {
        }
        #endregion

        #region 已选择定额处理
        /// <summary>
        /// Removes one pick and makes its source grid row visible again. Rows without a Row in
        /// UserData, such as base-ration picks, are only removed. A failure while unhiding is
        /// passed to the handler, and the row is removed anyway.
        /// </summary>
        private void RemoveSelectedRows(DataRow _row)
        {
            try
            {
                if(System.DBNull.Value!=_row["UserData"])
                    ((Row)_row["UserData"]).Visible = true;
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, null);
            }
            this.selectedTable.Rows.Remove(_row);
        }
        /// <summary>
        /// Handles both double-click on m_SelectedGrid and the ButtonUnSel click. Grid row minus
        /// fixed rows gives the table index: grid row 3 with one fixed row removes table row 2.
        /// This mapping holds only while the grid's row order matches the table's.
        /// </summary>
        private void m_SelectedGrid_DoubleClick(object sender, EventArgs e)
        {
            try
            {
              
                //若是替换，则不允许进行已选择定额操作
                if (IsReplace)
                    return;
                 // A double-click on an editable column (数量 or 类型) is taken as the start of an
                 // edit, not a removal.
                 if(((C1.Win.C1FlexGrid.Column)(m_SelectedGrid.Cols[m_SelectedGrid.Col])).AllowEditing==true)
                     return;
                DataRow _selectedrow = this.selectedTable.Rows[this.m_SelectedGrid.Row - this.m_SelectedGrid.Rows.Fixed];
                RemoveSelectedRows(_selectedrow);
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, null);
            }
        }
        private void m_SelectedGrid_BeforeEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            try
            {
                // A row whose 类型 is 0, a machine row, cannot have its 类型 cell edited. Text that
                // is not an integer throws, goes to the handler and leaves editing allowed.
                int gLJType = (int)int.Parse(this.m_SelectedGrid[e.Row, "类型"].ToString());
                if (0 == gLJType && e.Col == this.m_SelectedGrid.Cols["类型"].Index)
                { e.Cancel = true; }
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, null);
            }
        }
        #endregion
        #region 确定处理
        /// <summary>
        /// DialogResult is set first so the value is in place when Close runs.
        /// </summary>
        private void ButtonOk_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            foreach (DataRow _row in this.selectedTable.Rows)
            {
                // Each source row is made visible again. The pick's UserData cell then receives
                // that row's own UserData, or DBNull when it has none, and the source row's
                // UserData is cleared. Afterwards the caller sees payloads such as the sub-price
                // link flag, not grid rows.
                if (System.DBNull.Value != _row["UserData"])
                {
                    Row _UserData = (Row)_row["UserData"];
                    _UserData.Visible = true;
                    _row["UserData"] = (_UserData.UserData == null) ? System.DBNull.Value : _UserData.UserData;
                    _UserData.UserData = null;
                }
            }
            this.Close();
            System.Windows.Forms.Application.DoEvents();
        }
        #endregion

        /// <summary>
        /// Declares a void ShowDialog with the same signature as Form.ShowDialog and hides it. A
        /// call through a Form or BaseForm reference runs the base method and skips this refresh
        /// and reset. Callers read DialogResult afterwards.
        /// </summary>
        public void ShowDialog()
        {
            // Only visible tabs reload their data. The mix-ratio, base-ration and supplementary
            // tabs keep what the Connection setter loaded.
            if (this.MagicTab.TabPages.Contains(this.PageManual))
                this.manualCtrl.UpdateData(true);
            if (this.MagicTab.TabPages.Contains(this.PageMaterial))
                this.materialCtrl.UpdateData(true);
            if (this.MagicTab.TabPages.Contains(this.PageMachine))
                this.machineCtrl.UpdateData(true);
            if (this.MagicTab.TabPages.Contains(this.PageSemi))
                this.semiPriceSelect.UpdateData(true);
            if (this.MagicTab.TabPages.Contains(this.pageSubPrice))
                this.subPriceSelect.UpdateData(true);

           
            if (this._gljtype != -1)
            {
                // A gljtype outside the range of current tab indices would be passed straight to
                // MagicTab.
                this.MagicTab.SelectedIndex = this._gljtype;
                if (!this._gljcode_Like.Equals(""))
                {
                    if (this._gljtype == 1)
                    {
                        BaseGrid gdCur = materialCtrl.MaterialGrid;
                        // Moves the current row to the first match of the code text in the
                        // material code column, searching from the first non-fixed row.
                        gdCur.Row = gdCur.FindRow(_gljcode_Like, gdCur.Rows.Fixed, gdCur.ColFixed + (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjMaterialDetailCols.ColGLjCode, false);
                    
                    }
                    if (this._gljtype == 2)
                    {
                        BaseGrid gdCur = machineCtrl.MachineGrid;
                        gdCur.Row = gdCur.FindRow(_gljcode_Like, gdCur.Rows.Fixed, gdCur.ColFixed + (int)WaterCost.Ixtator.Dialog.DlgInsertDetail.PrjMachineMainCols.GLJCode, false);

                    }
                }
            }
            // The loop walks backwards so each removal does not shift rows still to be visited. It
            // clears the previous session's picks and unhides their source rows, and any error is
            // swallowed.
            for (int i = selectedTable.Rows.Count - 1; i >= 0; i--)
            {
                try
                {
                    RemoveSelectedRows(selectedTable.Rows[i]);
                }
                catch
                {

                }
            }
            base.ShowDialog();
        }

        /// <summary>
        /// Shared by the keyword box and both checkboxes. The trimmed keyword, the price-above-zero
        /// flag and the fuzzy flag go to the current tab's filter. Tabs without a filterable
        /// control ignore the change.
        /// </summary>
        private void FilterChanged(object sender, EventArgs e)
        {
            Business.Dialog.DlgInsertDetail.PageBaseWithFilter page = this.GetCurrentPage();

            if (null == page)
                return;

            page.FilterGrid(this.txtResult.Text.Trim(), this.CheckBoxBig0.Checked, this.CheckBoxSoSo.Checked);
        }

        /// <summary>
        /// Returns the first PageBaseWithFilter found on the selected tab, or null. The foreach
        /// casts every child to UserControl, so each page must contain only UserControl children.
        /// </summary>
        public Business.Dialog.DlgInsertDetail.PageBaseWithFilter GetCurrentPage()
        {
            Crownwood.Magic.Controls.TabPage _curPage = MagicTab.SelectedTab;
            foreach (UserControl _uc in _curPage.Controls)
            {
                if (_uc is Business.Dialog.DlgInsertDetail.PageBaseWithFilter)
                    return _uc as Business.Dialog.DlgInsertDetail.PageBaseWithFilter;
            }

            return null;
        }

        /// <summary>
        /// The designer sets DialogResult.Cancel on this button, so the form closes without this
        /// code. Picks and hidden source rows stay as they are until the next ShowDialog clears
        /// them.
        /// </summary>
        private void ButtonCancel_Click(object sender, System.EventArgs e)
        {
            System.Windows.Forms.Application.DoEvents();
        }
    }
}
