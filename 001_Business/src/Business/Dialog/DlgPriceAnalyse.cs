/*
 * Shows how one engineering unit price breaks down, as a tree grid. On load it fetches the price's
 * resource detail rows and category totals, asks ThePrice.TheDetail for the fee items of
 * FeeSortID, and computes each fee. It then loads the fee-item rows from dbo.ItemFetchFee into the
 * in-memory analyseTable and writes the computed totals into them. BindTableToGrid turns those
 * rows into tree nodes and records the category heading rows in ConstRow. Finally each detail row
 * is hung under its category. TheModule, ThePrice, PriceID and FeeSortID must be set before the
 * form loads, because Load dereferences them directly.
 */
namespace Business.Dialog {
    using System;
    using System.Drawing;
    using System.Collections;
    using System.ComponentModel;
    using System.Windows.Forms;
    using System.Data;
    using C1.Win.C1FlexGrid;
    using VbLibrary;
    using WaterCost.Ixtator;
    using UI.Setting;
    using CommonCSharp;
    using Business.Static;
    using C1.Win.C1FlexGrid.Util;
    using System.Drawing.Drawing2D;

    // 工程单价分析
    public class DlgPriceAnalyse : WaterCost.Ixtator.BaseForm {
        internal System.Windows.Forms.Button ButtonSetPrice;
        internal System.Windows.Forms.Button ButtonCopy;
        internal System.Windows.Forms.Label LablePrice;
        internal System.Windows.Forms.Button ButtonSave;
        internal System.Windows.Forms.Button ButtonDown;
        internal System.Windows.Forms.Button ButtonUp;
        internal System.Windows.Forms.Button ButtonClose;
        internal System.Windows.Forms.Button ButtonRefresh;
        /// <summary>
        /// Tree grid whose non-fixed columns and rows are rebuilt from analyseTable by each
        /// BindTableToGrid call.
        /// </summary>
        private BaseTree m_GridAnalyseGrid;

        public EnumAnalyseKind AnalyseKine = EnumAnalyseKind.EngineePrice;
        /// <summary>
        /// PriceID selects the detail rows and totals in Load. FeeSortID selects the fee items and
        /// is parsed as a long for the SQL text.
        /// </summary>
        public object PriceID = 0, RationID = 0, FeeSortID = 0;

        public PrjModule TheModule = null;
        public Business.EngineePrice.PrjPrice ThePrice = null;

        private System.Windows.Forms.CheckBox checkBoxDispalyAll;
        /// <summary>
        /// Filled by CreateAnalyseTable. Grid columns are created in the same order, so column
        /// positions must match the AnalyseTableCols indices used throughout.
        /// </summary>
        private DataTable analyseTable = new DataTable();
        /// <summary>
        /// Maps a category name to its heading grid row. BindTableToGrid clears and fills it, and
        /// InsertToNode reads it.
        /// </summary>
        private Hashtable ConstRow = new Hashtable();
        private Label lblDj;

        private System.ComponentModel.Container components = null;

        public DlgPriceAnalyse() {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing) {
            if(disposing) {
                if(components != null) components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows 窗体设计器生成的代码
        private void InitializeComponent() {
            this.ButtonSetPrice = new System.Windows.Forms.Button();
            this.ButtonCopy = new System.Windows.Forms.Button();
            this.LablePrice = new System.Windows.Forms.Label();
            this.ButtonSave = new System.Windows.Forms.Button();
            this.ButtonDown = new System.Windows.Forms.Button();
            this.ButtonUp = new System.Windows.Forms.Button();
            this.ButtonClose = new System.Windows.Forms.Button();
            this.ButtonRefresh = new System.Windows.Forms.Button();
            this.m_GridAnalyseGrid = new WaterCost.Ixtator.BaseTree();
            this.checkBoxDispalyAll = new System.Windows.Forms.CheckBox();
            this.lblDj = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridAnalyseGrid)).BeginInit();
            this.SuspendLayout();
            // 
            // ButtonSetPrice
            // 
            this.ButtonSetPrice.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.ButtonSetPrice.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonSetPrice.Location = new System.Drawing.Point(739, 176);
            this.ButtonSetPrice.Name = "ButtonSetPrice";
            this.ButtonSetPrice.Size = new System.Drawing.Size(98, 23);
            this.ButtonSetPrice.TabIndex = 18;
            this.ButtonSetPrice.Text = "次材单价(&P)";
            this.ButtonSetPrice.Visible = false;
            // 
            // ButtonCopy
            // 
            this.ButtonCopy.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.ButtonCopy.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonCopy.Location = new System.Drawing.Point(739, 296);
            this.ButtonCopy.Name = "ButtonCopy";
            this.ButtonCopy.Size = new System.Drawing.Size(98, 23);
            this.ButtonCopy.TabIndex = 17;
            this.ButtonCopy.Text = "复制到内存(&A)";
            this.ButtonCopy.Visible = false;
            this.ButtonCopy.Click += new System.EventHandler(this.ButtonCopy_Click);
            // 
            // LablePrice
            // 
            this.LablePrice.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
            this.LablePrice.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.LablePrice.Location = new System.Drawing.Point(8, 458);
            this.LablePrice.Name = "LablePrice";
            this.LablePrice.Size = new System.Drawing.Size(40, 13);
            this.LablePrice.TabIndex = 16;
            this.LablePrice.Text = "合计:";
            this.LablePrice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.LablePrice.Visible = false;
            // 
            // ButtonSave
            // 
            this.ButtonSave.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.ButtonSave.Enabled = false;
            this.ButtonSave.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonSave.Location = new System.Drawing.Point(739, 336);
            this.ButtonSave.Name = "ButtonSave";
            this.ButtonSave.Size = new System.Drawing.Size(98, 23);
            this.ButtonSave.TabIndex = 15;
            this.ButtonSave.Text = "保存(&S)";
            this.ButtonSave.Visible = false;
            // 
            // ButtonDown
            // 
            this.ButtonDown.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.ButtonDown.Enabled = false;
            this.ButtonDown.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonDown.Location = new System.Drawing.Point(739, 256);
            this.ButtonDown.Name = "ButtonDown";
            this.ButtonDown.Size = new System.Drawing.Size(98, 23);
            this.ButtonDown.TabIndex = 14;
            this.ButtonDown.Text = "下移(&D)";
            this.ButtonDown.Visible = false;
            // 
            // ButtonUp
            // 
            this.ButtonUp.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.ButtonUp.Enabled = false;
            this.ButtonUp.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonUp.Location = new System.Drawing.Point(739, 216);
            this.ButtonUp.Name = "ButtonUp";
            this.ButtonUp.Size = new System.Drawing.Size(98, 23);
            this.ButtonUp.TabIndex = 13;
            this.ButtonUp.Text = "上移(&U)";
            this.ButtonUp.Visible = false;
            // 
            // ButtonClose
            // 
            this.ButtonClose.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.ButtonClose.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonClose.Location = new System.Drawing.Point(739, 416);
            this.ButtonClose.Name = "ButtonClose";
            this.ButtonClose.Size = new System.Drawing.Size(98, 23);
            this.ButtonClose.TabIndex = 12;
            this.ButtonClose.Text = "关闭(&C)";
            // 
            // ButtonRefresh
            // 
            this.ButtonRefresh.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.ButtonRefresh.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonRefresh.Location = new System.Drawing.Point(739, 376);
            this.ButtonRefresh.Name = "ButtonRefresh";
            this.ButtonRefresh.Size = new System.Drawing.Size(98, 23);
            this.ButtonRefresh.TabIndex = 11;
            this.ButtonRefresh.Text = "重新计算(&R)";
            this.ButtonRefresh.Visible = false;
            // 
            // m_GridAnalyseGrid
            // 
            this.m_GridAnalyseGrid.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_GridAnalyseGrid.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
            this.m_GridAnalyseGrid.AutoResize = false;
            this.m_GridAnalyseGrid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:C" +
                "enterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6" +
                "{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:C" +
                "enterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridAnalyseGrid.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_GridAnalyseGrid.ExtendLastCol = true;
            this.m_GridAnalyseGrid.GridCaption = "";
            this.m_GridAnalyseGrid.GridName = "";
            this.m_GridAnalyseGrid.Location = new System.Drawing.Point(8, 8);
            this.m_GridAnalyseGrid.Name = "m_GridAnalyseGrid";
            this.m_GridAnalyseGrid.ParentGrid = null;
            this.m_GridAnalyseGrid.PrimaryKeyName = "";
            this.m_GridAnalyseGrid.Rows.DefaultSize = 18;
            this.m_GridAnalyseGrid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
            this.m_GridAnalyseGrid.ShowCursor = true;
            this.m_GridAnalyseGrid.Size = new System.Drawing.Size(722, 442);
            this.m_GridAnalyseGrid.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixe" +
                "d{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Co" +
                "ntrolDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\t" +
                "Editor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:B" +
                "eige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Bo" +
                "th;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDar" +
                "kDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSub" +
                "total2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDar" +
                "kDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSub" +
                "total5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_GridAnalyseGrid.TabIndex = 19;
            this.m_GridAnalyseGrid.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_GridAnalyseGrid.UIElement = null;
            this.m_GridAnalyseGrid.UserData = null;
            this.m_GridAnalyseGrid.UserData2 = null;
            this.m_GridAnalyseGrid.UserData3 = null;
            this.m_GridAnalyseGrid.UserData4 = null;
            // 
            // checkBoxDispalyAll
            // 
            this.checkBoxDispalyAll.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.checkBoxDispalyAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.checkBoxDispalyAll.Location = new System.Drawing.Point(739, 136);
            this.checkBoxDispalyAll.Name = "checkBoxDispalyAll";
            this.checkBoxDispalyAll.Size = new System.Drawing.Size(78, 24);
            this.checkBoxDispalyAll.TabIndex = 20;
            this.checkBoxDispalyAll.Text = "显示所有";
            this.checkBoxDispalyAll.Visible = false;
            this.checkBoxDispalyAll.CheckedChanged += new System.EventHandler(this.checkBoxDispalyAll_CheckedChanged);
            // 
            // lblDj
            // 
            this.lblDj.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblDj.Location = new System.Drawing.Point(56, 456);
            this.lblDj.Name = "lblDj";
            this.lblDj.Size = new System.Drawing.Size(216, 16);
            this.lblDj.TabIndex = 21;
            this.lblDj.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lblDj.Visible = false;
            // 
            // DlgPriceAnalyse
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(848, 478);
            this.Controls.Add(this.lblDj);
            this.Controls.Add(this.checkBoxDispalyAll);
            this.Controls.Add(this.m_GridAnalyseGrid);
            this.Controls.Add(this.ButtonSetPrice);
            this.Controls.Add(this.ButtonCopy);
            this.Controls.Add(this.LablePrice);
            this.Controls.Add(this.ButtonSave);
            this.Controls.Add(this.ButtonDown);
            this.Controls.Add(this.ButtonUp);
            this.Controls.Add(this.ButtonClose);
            this.Controls.Add(this.ButtonRefresh);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DlgPriceAnalyse";
            this.ShowInTaskbar = false;
            this.Text = "工程单价分析";
            this.Load += new System.EventHandler(this.DlgPriceAnalyse_Load);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridAnalyseGrid)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// The order of steps matters: the table schema must exist before fee rows are added, and
        /// fees must be computed before their totals are copied. BindTableToGrid must run before
        /// the detail loop, because it fills ConstRow.
        /// </summary>
        private void DlgPriceAnalyse_Load(object sender, System.EventArgs e) {
            m_GridAnalyseGrid.SetGridFace(TheModule.TheItemForm.m_PrjGridSetting);
            m_GridAnalyseGrid.GridName = "Grid_EngineePriceAnalyse";
            m_GridAnalyseGrid.AllowDelete = false;
            m_GridAnalyseGrid.AllowEditing = false;

            m_GridAnalyseGrid.OwnerDrawCell += new C1.Win.C1FlexGrid.OwnerDrawCellEventHandler(m_GridAnalyseGrid_OwnerDrawCell);

            CreateAnalyseTable();
            Hashtable h = new Hashtable();
            // h receives the category totals. Each key read below must be present with a numeric
            // value, or Load throws.
            DataTable dt = ThePrice.TheDetail.GetRationDetailPrice("GS_ProjRationDetail_SelectPriceDetail", PriceID, null, ref h);
            double manualCost = double.Parse(h["ManualTotal"].ToString());        //计算人工费基数
            double materialCost = double.Parse(h["MaterialTotal"].ToString());    //计算材料费基数
            double machineCost = double.Parse(h["MachineTotal"].ToString());      //计算机械使用费基数
            double otherCost = double.Parse(h["OtherTotal"].ToString());          //计算其它费基数
            double notFeeMaterial = double.Parse(h["NotFeeMaterial"].ToString());          //计算未计价装置性材料费基数
            double diffPrice = double.Parse(h["DiffPrice"].ToString());          //机差金额
            string[] feeNames = null;
            Hashtable fee = null;
            //提取该定额类别对应的全部费用项目
            ThePrice.TheDetail.FetchFee(FeeSortID, diffPrice, manualCost, materialCost, machineCost, otherCost, notFeeMaterial, ref feeNames, ref fee);
            CreateFetchFrmTable(feeNames, fee);
            //依次计算全部费用项目
            for (int i = 0; i < feeNames.Length; i++) ThePrice.TheDetail.calcluteFee(feeNames[i], fee);
            //从提取费用计算表中读取数据到分析表中
            SetFetchFee2analyseTable(fee);
            BindTableToGrid();
            // GljSort must hold a boxed int for the cast. A row whose category matches none of the
            // five types is not shown.
            foreach (DataRow row in dt.Rows) {
                int gljType = (int)row["GljSort"];              //该工料机的类别
                if (gljType == Static.FetchFeeType.Manual) InsertToNode("人工费", row);
                if (gljType == Static.FetchFeeType.Material) InsertToNode("材料费", row);
                if (gljType == Static.FetchFeeType.Machine) InsertToNode("机械使用费", row);
                if (gljType == Static.FetchFeeType.OtherFee) InsertToNode("其它费用", row);
                if (gljType == Static.FetchFeeType.NotFeeMaterial) InsertToNode("未计价装置性材料费", row);
            }
            //设置列宽
            m_GridAnalyseGrid.m_Status = (GridStatus)ConfigManager.Read(m_GridAnalyseGrid.GridName);
            if (m_GridAnalyseGrid.m_Status != null) {
                m_GridAnalyseGrid.SetFixedColsInfo();
            }
            else {
                m_GridAnalyseGrid.AutoSizeCols(2);

                for (int i = m_GridAnalyseGrid.Cols.Fixed; i < m_GridAnalyseGrid.Cols.Count; i++)
                    if (Function.IsletterOrDigit(m_GridAnalyseGrid.Cols[i].Caption) || m_GridAnalyseGrid.Cols[i].Caption == null || m_GridAnalyseGrid.Cols[i].Caption.Trim().Length == 0)
                        m_GridAnalyseGrid.Cols[i].Width = 0;
            }
            // Absolute column index 1 is hidden in both branches.
            m_GridAnalyseGrid.Cols[1].Width = 0;
        }

        /// <summary>
        /// Adds one detail row as the last child of its category heading. If that heading was not
        /// bound, a warning tip with empty text is shown and the row is dropped.
        /// </summary>
        private void InsertToNode(string name, DataRow drow) {
            C1.Win.C1FlexGrid.Row row = (C1.Win.C1FlexGrid.Row)ConstRow[name];
            if (row == null) {
                ShowGridTip(this.m_GridAnalyseGrid, "", EnumStatusMode.Warring);
                return;
            }

            C1.Win.C1FlexGrid.Node n = row.Node.AddNode(NodeTypeEnum.LastChild, null);
            int offset = m_GridAnalyseGrid.Cols.Fixed;
            n.Row[offset + AnalyseTableCols.Name] = drow["Name"];
            n.Row[offset + AnalyseTableCols.Unit] = drow["Unit"];
            n.Row[offset + AnalyseTableCols.Amount] = drow["Amount"];
            n.Row[offset + AnalyseTableCols.Price] = drow["Price"];
            n.Row[offset + AnalyseTableCols.Total] = drow["Total"];
            // Children are added after SetRowVisible has run, so they start visible. Once the
            // show-all box has been checked and then cleared, they are hidden, because IsShow is
            // false.
            n.Row[offset + AnalyseTableCols.IsShow] = false;
        }

        /// <summary>
        /// 创建工程单价表结构
        /// </summary>
        private void CreateAnalyseTable() {
            // Column position is significant: BindTableToGrid reads the name as dr[3], so 名称 must
            // stay fourth. Amount, price and total are Decimal.
            DataColumn dcol = new DataColumn("ID", System.Type.GetType("System.String"), "");
            analyseTable.Columns.Add(dcol);

            dcol = new DataColumn("TreeCode", System.Type.GetType("System.String"), "");
            analyseTable.Columns.Add(dcol);

            dcol = new DataColumn("编号", System.Type.GetType("System.String"), "");
            analyseTable.Columns.Add(dcol);

            dcol = new DataColumn("名称", System.Type.GetType("System.String"), "");
            analyseTable.Columns.Add(dcol);

            dcol = new DataColumn("计算基础", System.Type.GetType("System.String"), "");
            analyseTable.Columns.Add(dcol);

            dcol = new DataColumn("单位", System.Type.GetType("System.String"), "");
            analyseTable.Columns.Add(dcol);

            dcol = new DataColumn("数量", System.Type.GetType("System.Decimal"), "");
            analyseTable.Columns.Add(dcol);

            dcol = new DataColumn("单价", System.Type.GetType("System.Decimal"), "");
            analyseTable.Columns.Add(dcol);

            dcol = new DataColumn("合价", System.Type.GetType("System.Decimal"), "");
            analyseTable.Columns.Add(dcol);

            dcol = new DataColumn("Custom", System.Type.GetType("System.Int32"), "");
            analyseTable.Columns.Add(dcol);

            dcol = new DataColumn("GljSort", System.Type.GetType("System.Int32"), "");
            analyseTable.Columns.Add(dcol);

            dcol = new DataColumn("显示", System.Type.GetType("System.Boolean"), "");
            analyseTable.Columns.Add(dcol);
        }

        /// <summary>
        /// //提取全部可能相关的提取费用项目，并将这些项目的基本数据填充到分析表中
        /// </summary>
        /// <param name="feeNames">最终结果的费用项目名称</param>
        /// <param name="fee">最终结果的费用项目</param>
        private void CreateFetchFrmTable(string[] feeNames, Hashtable fee) {
            // The rows come back ordered by TreeCode, and that order becomes the order of the grid
            // rows.
            string sql = "select Name,Unit,CalBase,Fee,TreeID*10000 as TreeID,TreeCode,UserCode,IsShow from dbo.ItemFetchFee where FeeSortID={0} order by TreeCode ";
            long feeSortID;
            // If FeeSortID is not numeric, TryParse leaves 0, so the query then looks for
            // FeeSortID=0.
            long.TryParse(Convert.ToString(FeeSortID), out feeSortID);
            sql = string.Format(sql, feeSortID);
            DataSet ds = TheModule.ExecuteDataset(CommandType.Text, sql);
            DataTable dt = ds.Tables[0];
            // 合价 stays empty here and is filled later by SetFetchFee2analyseTable. 显示 is copied as
            // stored, and BindTableToGrid later casts it to bool.
            for (int i = 0; i < dt.Rows.Count; i++) {
                DataRow dr = analyseTable.NewRow();
                dr["ID"] = dt.Rows[i][FetchFeeCols.TreeID];
                dr["TreeCode"] = dt.Rows[i][FetchFeeCols.TreeCode];
                dr["编号"] = dt.Rows[i][FetchFeeCols.UserCode];
                dr["名称"] = dt.Rows[i][FetchFeeCols.Name];
                dr["计算基础"] = dt.Rows[i][FetchFeeCols.CalBase];
                dr["单位"] = dt.Rows[i][FetchFeeCols.Unit];
                // The fee rate from ItemFetchFee goes into the 数量 column. OwnerDrawCell blanks it
                // on screen when it equals 100.
                dr["数量"] = dt.Rows[i][FetchFeeCols.Fee];
                dr["显示"] = dt.Rows[i][FetchFeeCols.IsShow];
                analyseTable.Rows.Add(dr);
            }
        }

        /// <summary>
        /// Matches each row to a computed fee by its 名称 text, so names must equal the keys used in
        /// fee.
        /// </summary>
        private void SetFetchFee2analyseTable(Hashtable fee) {
            string name;
            foreach (DataRow dr in analyseTable.Rows) {
                name = dr["名称"].ToString();
                dr["合价"] = fee[name];
            }
        }

        /// <summary>
        /// The grid is rebuilt from scratch on each call. Removing every non-fixed column and row
        /// first keeps repeated calls from stacking duplicates.
        /// </summary>
        private void BindTableToGrid() {
            ConstRow.Clear();
            analyseTable.DefaultView.Sort = "ID";
            m_GridAnalyseGrid.Cols.RemoveRange(m_GridAnalyseGrid.Cols.Fixed, m_GridAnalyseGrid.Cols.Count - m_GridAnalyseGrid.Cols.Fixed);
            m_GridAnalyseGrid.Rows.RemoveRange(m_GridAnalyseGrid.Rows.Fixed, m_GridAnalyseGrid.Rows.Count - m_GridAnalyseGrid.Rows.Fixed);

            foreach (DataColumn dcol in analyseTable.Columns) {
                C1.Win.C1FlexGrid.Column col = m_GridAnalyseGrid.Cols.Add();
                col.DataType = dcol.DataType;
                col.Caption = dcol.Caption;
            }

            int baseRec = m_GridAnalyseGrid.Rows.Fixed;
            int maxLevel = 0;
            foreach (DataRow dr in analyseTable.Rows) {
                // Rows whose 显示 is false never enter the grid, so the show-all box cannot reveal
                // them.
                if (!(bool)dr[AnalyseTableCols.IsShow]) continue;

                // Each row is inserted at baseRec, which starts after the fixed rows and advances
                // by one, so table order is kept.
                C1.Win.C1FlexGrid.Row row = m_GridAnalyseGrid.AddItem(dr.ItemArray, baseRec, m_GridAnalyseGrid.ColFixed);
                row.UserData = dr;
                row.IsNode = true;
                // Each four characters of TreeCode is one tree level: "0001" gives level 0 and
                // "00010002" gives level 1.
                int level = dr["TreeCode"].ToString().Trim().Length / 4 - 1;
                row.Node.Level = level;
                maxLevel = (maxLevel > level ? maxLevel : level);
                baseRec++;
                string name = dr[3].ToString();
                if (name.Equals("人工费")) ConstRow["人工费"] = row;
                if (name.Equals("材料费")) ConstRow["材料费"] = row;
                if (name.Equals("机械使用费")) ConstRow["机械使用费"] = row;
                // The table row is named "{其它费用}" with braces, but it is stored under the key
                // "其它费用", which is the key InsertToNode uses.
                if (name.Equals("{其它费用}")) ConstRow["其它费用"] = row;
                if (name.Equals("未计价装置性材料费")) ConstRow["未计价装置性材料费"] = row;
                row.Visible = (bool)dr[AnalyseTableCols.IsShow];
            }

            int offset = m_GridAnalyseGrid.Cols.Fixed;
            // The tree lines and expand buttons are drawn in the 编号 column.
            m_GridAnalyseGrid.Tree.Column = offset + AnalyseTableCols.UserCode;
            m_GridAnalyseGrid.Cols[offset + AnalyseTableCols.ID].Width = 0;
            m_GridAnalyseGrid.Cols[offset + AnalyseTableCols.TreeCode].Width = 0;
            m_GridAnalyseGrid.Cols[offset + AnalyseTableCols.UserCode].Width = 60;
            m_GridAnalyseGrid.Cols[offset + AnalyseTableCols.Name].Width = 100;
            m_GridAnalyseGrid.Cols[offset + AnalyseTableCols.CalBase].Width = 0;
            m_GridAnalyseGrid.Cols[offset + AnalyseTableCols.Unit].Width = 50;
            m_GridAnalyseGrid.Cols[offset + AnalyseTableCols.Custom].Width = 0;
            m_GridAnalyseGrid.Cols[offset + AnalyseTableCols.GljSort].Width = 0;
            m_GridAnalyseGrid.Cols[offset + AnalyseTableCols.IsShow].Width = 0;
            m_GridAnalyseGrid.Cols[offset + AnalyseTableCols.Amount].Format = "0.00";
            m_GridAnalyseGrid.Cols[offset + AnalyseTableCols.Price].Format = "0.00";
            m_GridAnalyseGrid.Cols[offset + AnalyseTableCols.Total].Format = "0.00";
            // Absolute index 3, unlike the offset-based lines above it.
            m_GridAnalyseGrid.Cols[3].TextAlign = TextAlignEnum.LeftCenter;
            SetRowVisible();
        }

        //根据是否显示所有项目设置相应的可见性
        private void SetRowVisible() {
            // Each row's IsShow cell decides its visibility, and a checked show-all box overrides
            // it to visible. A non-bool IsShow cell would fail the cast.
            for (int i = m_GridAnalyseGrid.Rows.Fixed; i < m_GridAnalyseGrid.Rows.Count; i++) {
                bool isshow = (bool)m_GridAnalyseGrid[i, m_GridAnalyseGrid.Cols.Fixed + AnalyseTableCols.IsShow];
                if (checkBoxDispalyAll.Checked == true) isshow = true;
                m_GridAnalyseGrid.Rows[i].Visible = isshow;
            }
        }

        //根据订复选框的状态确定是否显示所有费用构成项目
        private void checkBoxDispalyAll_CheckedChanged(object sender, System.EventArgs e) => SetRowVisible();


        /// <summary>
        /// Only the displayed text changes; the cell value itself is left intact. Cells outside the
        /// data area are ignored.
        /// </summary>
        private void m_GridAnalyseGrid_OwnerDrawCell(object sender, C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e) {
            if (e.Row < m_GridAnalyseGrid.Rows.Fixed || e.Row >= m_GridAnalyseGrid.Rows.Count || e.Col < m_GridAnalyseGrid.Cols.Fixed || e.Col >= m_GridAnalyseGrid.Cols.Count) return;
            if (e.Col == m_GridAnalyseGrid.Cols.Fixed + AnalyseTableCols.Amount) {
                // An amount within 1e-7 of exactly 100 is drawn blank. The tolerance absorbs
                // floating-point error. An empty cell is left as it is.
                double amount;
                if (!double.TryParse(Convert.ToString(m_GridAnalyseGrid[e.Row, e.Col]), out amount)) return;
                if (Math.Abs(amount - 100) < 0.0000001) e.Text = "";
            }
        }

        private void ButtonCopy_Click(object sender, System.EventArgs e) {
            // After binding there are Fixed + 12 columns, so Count - 4 equals Fixed + 8. The clip
            // therefore spans the table columns 编号 through 合价, for every data row.
            Clipboard.SetDataObject(m_GridAnalyseGrid.GetCellRange(m_GridAnalyseGrid.Rows.Fixed, m_GridAnalyseGrid.Cols.Fixed + 2, m_GridAnalyseGrid.Rows.Count - 1, m_GridAnalyseGrid.Cols.Count - 4).Clip);
        }
    }
}
